Imports EnvDTE

''' <summary>Module Main's rules, the options file, the keywords and indentation, registration, About, Help and the Options dialog.</summary>
Public Class RulesTests

    <Theory>
    <InlineData("C:\Out\code.rtf", ParseParts.DrvDir, "C:\Out\")>
    <InlineData("C:\Out\code.rtf", ParseParts.DirOnlyNoSlash, "C:\Out")>
    <InlineData("C:\Out\code.rtf", ParseParts.FileNameBase, "code")>
    <InlineData("/tmp/a.b/code.part.rtf", ParseParts.FileNameExt, ".rtf")>
    <InlineData("/tmp/a.b/code.part.rtf", ParseParts.FileNameBaseExt, "code.part.rtf")>
    <InlineData("/tmp/a.b/code", ParseParts.DrvDirFileNameBase, "/tmp/a.b/code")>
    <InlineData("code", ParseParts.DrvDir, "")>
    <InlineData("code", ParseParts.FileNameExt, "")>
    Public Sub ParsePathGivesEachPart(ByVal sPath As String, ByVal intPart As Integer, ByVal sExpected As String)
        ' The directory part keeps its trailing slash only for DrvDir. The extension comes from
        ' the last dot of the file name, not from dots in folder names. A bare name gives "" for
        ' both directory and extension.
        Assert.Equal(sExpected, ParsePath(sPath, CType(intPart, ParseParts)))
    End Sub

    <Theory>
    <InlineData("Public Sub Run()", vsCMElement.vsCMElementFunction, True)>
    <InlineData("    Private Shared Function Total(ByVal x As Integer) As Integer", vsCMElement.vsCMElementFunction, True)>
    <InlineData("End Sub", vsCMElement.vsCMElementFunction, False)>
    <InlineData("Exit Function", vsCMElement.vsCMElementFunction, False)>
    <InlineData("' Public Sub Run()", vsCMElement.vsCMElementFunction, False)>
    <InlineData("Private Declare Function GetTickCount Lib ""kernel32"" () As Long", vsCMElement.vsCMElementFunction, False)>
    <InlineData("Private Declare Function GetTickCount Lib ""kernel32"" () As Long", vsCMElement.vsCMElementDeclareDecl, True)>
    <InlineData("Public Delegate Sub Handler()", vsCMElement.vsCMElementDelegate, True)>
    <InlineData("<Serializable()> Public MustInherit Class Widget", vsCMElement.vsCMElementClass, True)>
    <InlineData("Dim oClass As Class1", vsCMElement.vsCMElementClass, False)>
    <InlineData("Friend Module Main", vsCMElement.vsCMElementModule, True)>
    <InlineData("Namespace Acme.Tools", vsCMElement.vsCMElementNamespace, True)>
    <InlineData("Public ReadOnly Property Count() As Integer", vsCMElement.vsCMElementProperty, True)>
    <InlineData("Public Structure Point", vsCMElement.vsCMElementStruct, True)>
    <InlineData("Public Interface IShape", vsCMElement.vsCMElementInterface, True)>
    <InlineData("Public Enum Colour", vsCMElement.vsCMElementEnum, True)>
    <InlineData("Public Event Changed()", vsCMElement.vsCMElementEvent, True)>
    <InlineData("Public Sub Run()", vsCMElement.vsCMElementClass, False)>
    <InlineData("Dim x As Integer", vsCMElement.vsCMElementVariable, False)>
    Public Sub IsMemberDeclarationPerKind(ByVal sLine As String, ByVal kind As vsCMElement, ByVal bExpected As Boolean)
        ' Comment, End and Exit lines are not declarations, and a Declare line counts only for the
        ' DeclareDecl kind. Attributes before Class are allowed, "As Class1" is not a Class
        ' declaration, and a Dim line is false even for the Variable kind.
        Assert.Equal(bExpected, isMemberDeclaration(sLine, kind))
    End Sub

    <Fact>
    Public Sub CompressPageRangeJoinsRunsOfPages()
        ' Runs of two or more ascending consecutive pages become "a-b". A falling pair or a
        ' non-number breaks a run, and input without spaces still comes out with ", ".
        Assert.Equal("3-5, 7", CompressPageRange("3, 4, 5, 7"))
        Assert.Equal("1-2, 4, 6-8", CompressPageRange("1,2,4,6,7,8"))
        Assert.Equal("5, 4", CompressPageRange("5, 4"))
        Assert.Equal("1-2, x, 3", CompressPageRange("1, 2, x, 3"))
        Assert.Equal("9", CompressPageRange("9"))
        Assert.Equal("", CompressPageRange(""))
    End Sub

    <Fact>
    Public Sub HeaderAndFooterCodesBecomePrinterText()
        ' The three globals that GetHeaderText and GetFooterText read; they are saved here and put
        ' back in the Finally block.
        Dim aSaved() As Object = {g_CurrentSolution, g_CurrentProject, g_CurrentProjectItem}
        Dim oFooter As clsHeaderCode = CType(g_objOptions.HeaderCodes.Item("FooterCodes"), clsHeaderCode)
        Dim sLeft As String = oFooter.Left
        Try
            g_CurrentSolution = Host().DTE.Solution
            g_CurrentProject = g_CurrentSolution.Projects.Item(1)
            g_CurrentProjectItem = g_CurrentProject.ProjectItems.Item(1)
            ' The default header is project name, an empty centre and item name, joined by "|".
            Assert.Equal(g_CurrentProject.Name & "||" & g_CurrentProjectItem.Name, GetHeaderText())
            Dim aFooter() As String = GetFooterText().Split("|"c)
            ' The default footer is the solution folder's name, "%d" for the page number, then a
            ' date and time within the last two minutes.
            Assert.Equal({Path.GetFileName(SolutionFolder), "%d"}, aFooter.Take(2).ToArray())
            Assert.InRange(DateTime.Parse(aFooter(2)), Now.AddMinutes(-2), Now)
            ' Codes in braces are replaced: {page number} by %d, {Project Name} by the name, and
            ' {Blank} by nothing.
            oFooter.Left = "Page {page number} of {Project Name}{Blank}"
            Assert.StartsWith("Page %d of " & g_CurrentProject.Name & "|", GetFooterText())
        Finally
            oFooter.Left = sLeft
            g_CurrentSolution = aSaved(0) : g_CurrentProject = aSaved(1) : g_CurrentProjectItem = aSaved(2)
        End Try
    End Sub

    <Fact>
    Public Sub SavedOptionsReadBack()
        Host()
        Try
            With g_objOptions
                .UseVBTabSize = False
                .UseVBIndentSize = False
                .Columns = 2
                .MarginLeft = 1.25
                .PrintLineNumbers = False
                .PrintProcedureIndex = enPrintProcedureIndex.pxa_END_OF_SOLUTION
                .ToolbarPosition = 3
                CType(.HeaderCodes.Item("HeaderCodes"), clsHeaderCode).Centre = "{Datetime}"
                CType(.Fonts.Item("Keyword"), clsFont).Color = Color.FromArgb(1, 2, 3)
                .SaveOptions()
            End With
            ' A fresh clsOptions reads the saved file back. Each changed value, one of each kind
            ' (flag, integer, decimal margin, enum, header code, font colour), must survive.
            Dim oRead As New clsOptions
            Assert.True(oRead.LoadOptions(OptionsFile, True))
            With oRead
                Assert.Equal(New Object() {False, False, 2, 1.25, False, enPrintProcedureIndex.pxa_END_OF_SOLUTION, 3, "{Datetime}", Color.FromArgb(1, 2, 3)},
                             New Object() {.UseVBTabSize, .UseVBIndentSize, .Columns, .MarginLeft, .PrintLineNumbers, .PrintProcedureIndex, .ToolbarPosition, CType(.HeaderCodes.Item("HeaderCodes"), clsHeaderCode).Centre, CType(.Fonts.Item("Keyword"), clsFont).Color})
            End With
        Finally
            ' Puts the options back and reloads them, so later tests see the original settings.
            RestoreOptions()
            g_objOptions.LoadOptions(OptionsFile, True)
        End Try
    End Sub

    <Fact>
    Public Sub SettingsAreWrittenToTheirFile()
        Dim sFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "settings.xml")
        Dim bExisted As Boolean = File.Exists(sFile)
        ' Any earlier settings file is kept and written back in the Finally block; a file that did
        ' not exist before is deleted.
        Dim sBefore As String = If(bExisted, File.ReadAllText(sFile), "")
        Directory.CreateDirectory(Path.GetDirectoryName(sFile))
        Try
            Dim oSettings As New Settings
            Settings.SaveSetting("VSNETcodePrintTest", "42")
            Dim dsRead As New DataSet
            dsRead.ReadXml(sFile)
            ' Read as a DataSet, the file has one row in its first table and one column per
            ' setting name.
            Assert.Equal("42", CStr(dsRead.Tables(0).Rows(0)("VSNETcodePrintTest")))
        Finally
            If bExisted Then File.WriteAllText(sFile, sBefore) Else File.Delete(sFile)
        End Try
    End Sub

    <Fact>
    Public Sub KeywordsLoadWithTheirIndentAndConnection()
        Dim oKeywords As New clsKeywords
        ' isKeyword sets the state that GetIndentBefore, GetIndentAfter and the connection flags
        ' report for the word last matched, so each check must come before its reads. "End If"
        ' steps back one level before itself, "Select Case" adds two after itself, and AndAlso
        ' changes nothing.
        Assert.True(oKeywords.LoadLanguageKeywords(enSupportedLanguages.SUPPORTED_LANGUAGE_VB))
        Assert.True(oKeywords.isKeyword("End If"))
        Assert.Equal(New Object() {-1.0, 0.0, True, True}, New Object() {oKeywords.GetIndentBefore, oKeywords.GetIndentAfter, oKeywords.ConnectionEnd, oKeywords.TwoWordKeyword})
        Assert.True(oKeywords.isKeyword("Select Case"))
        Assert.Equal(New Object() {0.0, 2.0, True}, New Object() {oKeywords.GetIndentBefore, oKeywords.GetIndentAfter, oKeywords.ConnectionStart})
        Assert.True(oKeywords.isKeyword("AndAlso"))
        Assert.Equal(New Object() {0.0, 0.0, False}, New Object() {oKeywords.GetIndentBefore, oKeywords.GetIndentAfter, oKeywords.ConnectionStart})
        Assert.False(oKeywords.isKeyword("Widget"))
    End Sub

    <Fact>
    Public Sub NestedBlockIndentsThroughClsIndent()
        Host()
        Dim aLines() As String = {"Public Sub Run()", "If bReady Then", "For i = 1 To 3", "Select Case i", "Case 1", "Total += i",
            "End Select", "Next", "Else", "Total = 0", "End If", "If bReady Then Total = 1", "End Sub"}
        ' Starts from level 0. "Select Case" at 3 puts Case at 4 and its body at 5, and End Select
        ' returns to 3. Else goes back to 1, and a one-line If leaves the level at 1.
        Dim oIndent As New clsIndent With {.ResetIndentation = 0}
        Dim aLevels = aLines.Select(Function(s) oIndent.getIndentation(s, g_objCodeProcessor.ParseVBStatement(s))).ToArray()
        Assert.Equal(New Double() {0, 1, 2, 3, 4, 5, 3, 2, 1, 2, 1, 1, 0}, aLevels)
    End Sub

    ''' <summary>Interface members, MustOverride members and auto-implemented properties have no End: they open no level
    ''' and no connection.</summary>
    <Fact>
    Public Sub DeclarationsWithoutEndOpenNoBlock()
        Host()
        Dim aLines() As String = {"Public Interface IShape", "Function Area() As Double", "ReadOnly Property Name As String", "End Interface",
            "Public MustInherit Class Shape", "Public Property Id As Integer", "Public MustOverride Function Area() As Double",
            "Public Property Size As Integer", "Get", "Return 1", "End Get", "End Property", "End Class"}
        Dim oIndent As New clsIndent With {.ResetIndentation = 0}
        ' Interface members, the auto-implemented property and the MustOverride function stay at
        ' their level. Only the Property with Get opens levels, 2 and then 3.
        Dim aLevels = aLines.Select(Function(s) oIndent.getIndentation(s, g_objCodeProcessor.ParseVBStatement(s))).ToArray()
        Assert.Equal(New Double() {0, 0, 0, 0, 0, 1, 1, 1, 2, 3, 2, 1, 0}, aLevels)
        ' -1 means the stack of open connections is empty after the last line.
        Assert.Equal(-1, OpenConnections(aLines))
    End Sub

    ''' <summary>Analyses and draws each line as a preview does; returns the index of the top open connection (-1: none).</summary>
    Private Function OpenConnections(ByVal aLines() As String) As Integer
        ' Drawing needs g_vsPrinter, so one preview is run if no earlier test has made it; the
        ' preview is then closed.
        If g_vsPrinter Is Nothing Then Output(enOutputType.otPreview, enPrintWhat.pwCurrentSolution)
        ClosePreviews()
        DialogsSeen.Clear()
        Dim oConnections As New clsDrawConnections
        For Each sLine As String In aLines
            oConnections.AnalyseVBStatementForConnections(sLine, g_objCodeProcessor.ParseVBStatement(sLine))
            oConnections.DrawConnections()
        Next
        ' Any message box shown while analysing or drawing is recorded in DialogsSeen, so an empty
        ' list means that no error was reported.
        Assert.Empty(DialogsSeen)
        Return CInt(GetType(clsDrawConnections).GetField("m_TOS", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oConnections))
    End Function

    <Fact>
    Public Sub CaseWithABlockAfterItsColonDrawsWithoutError()
        Host()
        ' A block opened after the colon of a Case line; the test passes when OpenConnections
        ' reports no message box.
        OpenConnections({"Public Sub Run()", "Select Case i", "Case 1 : For j = 1 To 2", "Total += j", "Next", "End Select", "End Sub"})
    End Sub

    <Theory>
    <InlineData("", "ABCD-1234", "Please enter the user name")>
    <InlineData("Jo Bloggs", "", "Please enter the registration key")>
    <InlineData("Jo Bloggs", "ABCD-1234", "is not valid")>
    Public Sub RegisterRefusesEmptyFieldsAndEveryKey(ByVal sUser As String, ByVal sKey As String, ByVal sMessage As String)
        Host()
        DialogsSeen.Clear()
        Dim bStillOpen As Boolean
        DialogHandler = Function(oForm)
                            Dim frm As frmRegister = TryCast(oForm, frmRegister)
                            If frm Is Nothing Then Return False
                            ' After the timer's tick, so the timer can answer the message box that OK shows.
                            frm.BeginInvoke(Sub()
                                                frm.txtUserName.Text = sUser
                                                frm.txtRegistrationKey.Text = sKey
                                                frm.btnOK.PerformClick()
                                                ' DialogResult still None after OK means that OK
                                                ' refused the input and left the form open.
                                                bStillOpen = frm.DialogResult = DialogResult.None
                                                frm.btnCancel.PerformClick()
                                            End Sub)
                            Return True
                        End Function
        Try
            ClickMenu("Register")
        Finally
            DialogHandler = Nothing
        End Try
        Assert.True(Seen(sMessage), String.Join(vbLf, DialogsSeen))
        Assert.True(bStillOpen)
        ' Nothing from the refused input is kept: not registered, UserCode empty, and the key
        ' absent from the options file.
        Assert.False(g_Registered)
        Assert.Equal("", g_objOptions.UserCode)
        Assert.DoesNotContain("ABCD", File.ReadAllText(OptionsFile))
    End Sub

    <Fact>
    Public Sub AboutShowsEvaluationCopyAndHelpItsMissingFile()
        Host()
        DialogsSeen.Clear()
        ClickMenu("About")
        Assert.True(Seen("Evaluation Copy"), String.Join(vbLf, DialogsSeen))
        ClickMenu("Help")
        Assert.True(Seen("VSNETcodePrint.chm' cannot be found"), String.Join(vbLf, DialogsSeen))
    End Sub

    ''' <summary>Types into the margin's inner box key by key, as a user would (Mono lets the first change after a set text pass unmarked).</summary>
    Private Sub TypeMargin(ByVal ctlMargin As ctrlDecimal.ctrlDecimal, ByVal sText As String)
        For intLength As Integer = 1 To sText.Length
            ' Each prefix is set in turn, for example "1", "1.", "1.7", "1.75".
            ctlMargin.NumericUpDown.Controls.OfType(Of TextBox)().Single().Text = sText.Substring(0, intLength)
        Next
    End Sub

    <Fact>
    Public Sub OptionsDialogOKSavesChangedSettings()
        Host()
        DialogHandler = Function(oForm)
                            Dim frm As frmOptions = TryCast(oForm, frmOptions)
                            If frm Is Nothing Then Return False
                            ' Index 1 of the columns combo gives Columns = 2; flags are saved as
                            ' "0" or "1".
                            frm.cboColumns.SelectedIndex = 1
                            frm.chkLineNumbers.Checked = False
                            TypeMargin(frm.ctlMarginLeft, "1.75")
                            frm.btnOK.PerformClick()
                            Return True
                        End Function
        Try
            ClickMenu("Options")
            Assert.Equal(New Object() {2, False, 1.75}, New Object() {g_objOptions.Columns, g_objOptions.PrintLineNumbers, g_objOptions.MarginLeft})
            Dim sXml As String = File.ReadAllText(OptionsFile)
            Assert.Contains("Columns=""2""", sXml)
            Assert.Contains("PrintLineNumbers=""0""", sXml)
            Assert.Contains("Left=""1.75""", sXml)
        Finally
            DialogHandler = Nothing
            RestoreOptions()
            g_objOptions.LoadOptions(OptionsFile, True)
        End Try
    End Sub

    <Fact>
    Public Sub OptionsDialogRefusesMarginOutOfRangeAndCancelChangesNothing()
        Host()
        Dim sXml As String = File.ReadAllText(OptionsFile)
        Dim aBefore() As Object = {g_objOptions.Columns, g_objOptions.MarginLeft}
        Dim sError As String = Nothing
        DialogHandler = Function(oForm)
                            Dim frm As frmOptions = TryCast(oForm, frmOptions)
                            If frm Is Nothing Then Return False
                            frm.cboColumns.SelectedIndex = 1
                            TypeMargin(frm.ctlMarginLeft, "12")
                            frm.btnOK.PerformClick()
                            ' 12 is above the margin's maximum. After OK the error stays on the
                            ' inner NumericUpDown and the form stays open, so Cancel then closes
                            ' it.
                            sError = frm.ctlMarginLeft.ErrorProvider.GetError(frm.ctlMarginLeft.NumericUpDown)
                            frm.btnCancel.PerformClick()
                            Return True
                        End Function
        Try
            ClickMenu("Options")
        Finally
            DialogHandler = Nothing
        End Try
        Assert.Equal("Value > Expected maximum", sError)
        Assert.False(g_frmOptions.Visible)
        ' Cancel keeps both the values in memory and the options file exactly as they were.
        Assert.Equal(aBefore, New Object() {g_objOptions.Columns, g_objOptions.MarginLeft})
        Assert.Equal(sXml, File.ReadAllText(OptionsFile))
    End Sub
End Class
