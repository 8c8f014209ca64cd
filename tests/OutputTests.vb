''' <summary>Each scope's own branch, the output's rules (pages, header/footer, TOC, index, options), the preview
''' window and printing, through the add-in's own calls in the Visual Studio stand-in.</summary>
Public Class OutputTests

    ''' <summary>A field of the printer stand-in's document, read as the test's eyes on a page.</summary>
    Private Shared Function Field(ByVal oObject As Object, ByVal sName As String) As Object
        ' Reads a private instance field by reflection. A wrong name makes GetField return
        ' Nothing, and the GetValue call on it then throws.
        Return oObject.GetType().GetField(sName, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oObject)
    End Function

    ''' <summary>The text runs of a page in the order written, header and footer included, each as "text|ARGB".</summary>
    Private Shared Function Runs(ByVal intPage As Integer) As List(Of String)
        Dim colRuns As New List(Of String)
        ' The chain is g_vsPrinter.m_oDoc.Pages, indexed from 0, so page intPage is item intPage -
        ' 1. Only items of Kind 0 are text runs. Hex gives eight digits for an opaque colour, for
        ' example opaque black -16777216 becomes FF000000.
        For Each oItem As Object In CType(Field(CType(Field(Field(g_vsPrinter, "m_oDoc"), "Pages"), IList)(intPage - 1), "Items"), IList)
            If CInt(Field(oItem, "Kind")) = 0 Then colRuns.Add(CStr(Field(oItem, "Text")) & "|" & Hex(CInt(Field(oItem, "Color"))))
        Next
        Return colRuns
    End Function

    ''' <summary>The text of the run written intNext runs after the first run that is exactly sText on the page.</summary>
    Private Shared Function After(ByVal intPage As Integer, ByVal sText As String, Optional ByVal intNext As Integer = 1) As String
        Dim colRuns As List(Of String) = Runs(intPage)
        ' Matches the whole text before the "|", so "Inventory" does not match "Inventory.vb". For
        ' example, with runs "ItemsToOrder|FF000000" then "3, 5|FF000000", After(p,
        ' "ItemsToOrder") returns "3, 5".
        Return colRuns(colRuns.FindIndex(Function(s) s.StartsWith(sText & "|")) + intNext).Split("|"c)(0)
    End Function

    Private Shared Function LineOf(ByVal sFile As String, ByVal sText As String) As Integer
        ' The 1-based number of the first source line containing the text, or 0 when none does
        ' (FindIndex gives -1).
        Return Array.FindIndex(File.ReadAllLines(Path.Combine(SolutionFolder, sFile)), Function(s) s.Contains(sText)) + 1
    End Function

    Private Shared Function Preview() As frmPreview
        ' Single throws unless exactly one preview form is open, so tests must close the previews
        ' of earlier runs.
        Return Application.OpenForms.OfType(Of frmPreview)().Single()
    End Function

    ''' <summary>A fresh folder for the printer stand-in's page images, set as the Device option.</summary>
    Private Shared Function PrinterFolder() As String
        ' A unique folder under the temp path; setting Device to it makes printing write PNG page
        ' images there, which Printed reads back.
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "VSNETcodePrintTests", "Printer" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sFolder)
        g_objOptions.Device = sFolder
        Return sFolder
    End Function

    <Theory>
    <InlineData(enPrintWhat.pwCurrentSolution, "Program.vb", "", "ItemsToOrder", "")>
    <InlineData(enPrintWhat.pwCurrentProjectItem, "Program.vb", "", "aArgs", "ItemsToOrder")>
    <InlineData(enPrintWhat.pwCurrentNamespace, "Inventory.vb", "Return m_colItems.Count", "StockStatus", "Generic")>
    <InlineData(enPrintWhat.pwSelectedProjects, "", "Sample", "DeliveryDays", "")>
    <InlineData(enPrintWhat.pwSelectedProjectItems, "", "Reports.vb", "REPORT_WIDTH", "ItemsToOrder")>
    <InlineData(enPrintWhat.pwSolutionDetails, "", "", "Project Details for 'Sample'", "ItemsToOrder")>
    Public Sub EachScopePreviewsItsOwnCode(ByVal intWhat As Integer, ByVal sFile As String, ByVal sSelect As String, ByVal sHeld As String, ByVal sNotHeld As String)
        Dim pwWhat As enPrintWhat = CType(intWhat, enPrintWhat)
        Try
            ' Rows with no file close the open document, so the scope cannot lean on it. Only the
            ' Inventory.vb row places the caret, so that Current Namespace has a namespace around
            ' it.
            If sFile = "" Then Host().CloseFile() Else OpenAt(sFile, If(sFile = "Inventory.vb", sSelect, Nothing))
            ' For the two Selected scopes, sSelect names the items to select instead of a caret
            ' text.
            If pwWhat = enPrintWhat.pwSelectedProjects Or pwWhat = enPrintWhat.pwSelectedProjectItems Then Host().SelectItems(sSelect)
            Dim oPrinter = Output(enOutputType.otPreview, pwWhat)
            Assert.True(Holds(oPrinter, sHeld), String.Join(vbLf, DialogsSeen))
            If sNotHeld <> "" Then Assert.False(Holds(oPrinter, sNotHeld))
        Finally
            ' Called with no items, so the selection made above does not carry over to later
            ' tests.
            Host().SelectItems()
            ClosePreviews()
        End Try
    End Sub

    <Fact>
    Public Sub OnlyTheDeclarationLineOfAnElementTakesTheHeaderFont()
        OpenAt("Inventory.vb", "Return m_colItems.Count")
        Dim oPrinter = Output(enOutputType.otPreview, enPrintWhat.pwCurrentClass)
        Dim colFonts As New List(Of String)
        For intPage As Integer = 1 To oPrinter.PageCount
            For Each oItem As Object In CType(Field(CType(Field(Field(g_vsPrinter, "m_oDoc"), "Pages"), IList)(intPage - 1), "Items"), IList)
                ' Collects only the Class and Return runs of every page, in order. The first must
                ' be the declaration's Class in the header font, and every later Return must be in
                ' the Keyword font.
                If CInt(Field(oItem, "Kind")) = 0 AndAlso {"Class", "Return"}.Contains(CStr(Field(oItem, "Text"))) Then colFonts.Add(CStr(Field(oItem, "Text")) & "|" & CStr(Field(oItem, "FontName")))
            Next
        Next
        Dim sHeader As String = CType(g_objOptions.Fonts("ClassModuleHeader"), clsFont).Name, sKeyword As String = CType(g_objOptions.Fonts("Keyword"), clsFont).Name
        Assert.Equal("Class|" & sHeader, colFonts.First())
        Assert.Equal(New String() {"Return|" & sKeyword}, colFonts.Skip(1).Distinct().ToArray())
        ClosePreviews()
    End Sub

    <Fact>
    Public Sub PreviewOfSelectionShowsOnlyTheSelectedLines()
        OpenAt("Inventory.vb")
        ' Selects from the start of TotalValue's line up to the start of the line after its
        ' Return, so decTotal is inside the selection and colOrder is outside it.
        Host().SetSelection(LineOf("Inventory.vb", "Function TotalValue"), 1, LineOf("Inventory.vb", "Return decTotal") + 1, 1)
        Dim oPrinter = Output(enOutputType.otPreview, enPrintWhat.pwCurrentSelection)
        Assert.True(Holds(oPrinter, "decTotal"))
        Assert.False(Holds(oPrinter, "colOrder"))
        ClosePreviews()
    End Sub

    <Fact>
    Public Sub ProjectDetailsListPropertiesReferencesAndItemLineCounts()
        OpenAt("Program.vb")
        ' A property without a value, as Visual Studio has some.
        Dim oVersion As EnvDTE.Property = Host().DTE.Solution.Projects.Item(1).Properties.Item("Version")
        ' Covers a property without a value; the Finally block puts "1.2.0" back.
        oVersion.Value = Nothing
        Try
            Dim oPrinter = Output(enOutputType.otPreview, enPrintWhat.pwProjectDetails)
            Assert.Equal(VSPrinter7Lib.OrientationSettings.orLandscape, oPrinter.Orientation)
            Assert.Equal("Sample", After(1, "RootNamespace"))
            Assert.True(Holds(oPrinter, "Microsoft.VisualBasic"))
            Assert.Equal(CStr(LineOf("Program.vb", "End Module") - LineOf("Program.vb", "Module Program") + 1), After(oPrinter.FindText("Project Items", True, 1, 0, 0), "Program.vb", 2))
            Assert.True(Holds(oPrinter, "Supplier.vb"))
            Assert.True(Holds(oPrinter, "Total Number of source code lines"))
        Finally
            oVersion.Value = "1.2.0"
            ClosePreviews()
        End Try
    End Sub

    <Fact>
    Public Sub LongProjectItemBreaksIntoPagesEachWithHeaderAndNumberedFooter()
        OpenAt("Inventory.vb")
        Dim oPrinter = Output(enOutputType.otPreview, enPrintWhat.pwCurrentProjectItem)
        Dim sColor As String = Hex(CType(g_objOptions.Fonts("PageHeaderFooter"), clsFont).Color.ToArgb())
        Assert.True(oPrinter.FindText("00" & LineOf("Inventory.vb", "End Namespace"), False, 1, 0, 0) > oPrinter.FindText("00001", False, 1, 0, 0) + 1)
        ' Page 1 is the table of contents, so the footer number on page intPage is intPage - 1.
        ' Both header and footer runs use the PageHeaderFooter colour.
        For intPage As Integer = 2 To oPrinter.PageCount
            Assert.Contains("Inventory.vb|" & sColor, Runs(intPage))
            Assert.Contains(CStr(intPage - 1) & "|" & sColor, Runs(intPage))
        Next
        ClosePreviews()
    End Sub

    <Fact>
    Public Sub TableOfContentsIsMovedInFrontOfTheCodeAndGivesItsPages()
        OpenAt("Inventory.vb")
        Dim oPrinter = Output(enOutputType.otPreview, enPrintWhat.pwCurrentProjectItem)
        Assert.Equal(1, oPrinter.FindText("Table of Contents", True, 1, 0, 0))
        ' FindText returns 0 when the text is not found from the start page on, so the contents
        ' title is on page 1 only.
        Assert.Equal(0, oPrinter.FindText("Table of Contents", True, 2, 0, 0))
        Assert.Equal(2, oPrinter.FindText("00001", True, 1, 0, 0))
        ' A contents entry ends with "." and the footer number of the page holding Namespace,
        ' which is its page minus one.
        Assert.EndsWith("." & CStr(oPrinter.FindText("Namespace", True, 2, 0, 0) - 1), After(1, "   Inventory"))
        ClosePreviews()
    End Sub

    ''' <summary>The footer numbers of the code pages (after the TOC, before the index) holding the word.</summary>
    Private Shared Function PagesHolding(ByVal sWord As String) As String
        Dim sPages As String = ""
        ' Pages 2 to PageCount - 1 skip the contents page and the index page. Each page is turned
        ' into its footer number, for example pages 3, 4 and 6 give "2, 3, 5", which compresses to
        ' "2-3, 5".
        For intPage As Integer = 2 To g_vsPrinter.PageCount - 1
            ' With the start and end page both set to intPage, FindText returns intPage only if
            ' the word is on that page.
            If g_vsPrinter.FindText(sWord, False, intPage, intPage, 0) = intPage Then sPages &= If(sPages = "", "", ", ") & CStr(intPage - 1)
        Next
        Return CompressPageRange(sPages)
    End Function

    <Fact>
    Public Sub ProcedureIndexAtTheEndListsThePagesWhereEachWordIsFound()
        OpenAt("Program.vb")
        Dim oPrinter = Output(enOutputType.otPreview, enPrintWhat.pwCurrentProject)
        ' The index is the last page; the short word "ex" checks that page lists are built for
        ' short words as well as long names.
        Dim intIndex As Integer = oPrinter.PageCount
        Assert.True(Runs(intIndex).Exists(Function(s) s.StartsWith("Index|")))
        Assert.Equal(PagesHolding("ItemsToOrder"), After(intIndex, "ItemsToOrder"))
        Assert.Equal(PagesHolding("ex"), After(intIndex, "ex"))
        ClosePreviews()
    End Sub

    <Fact>
    Public Sub LineNumbersOnlyWhenTheOptionIsSet()
        OpenAt("Inventory.vb", "decTotal += ")
        Try
            ' Line numbers are on by default here; the Finally block sets them back on after the
            ' test turns them off.
            Assert.True(Holds(Output(enOutputType.otPreview, enPrintWhat.pwCurrentProcedure), "00001"))
            g_objOptions.PrintLineNumbers = False
            Dim oPrinter = Output(enOutputType.otPreview, enPrintWhat.pwCurrentProcedure)
            Assert.False(Holds(oPrinter, "00001"))
            Assert.True(Holds(oPrinter, "decTotal"))
        Finally
            g_objOptions.PrintLineNumbers = True
            ClosePreviews()
        End Try
    End Sub

    <Fact>
    Public Sub TokensTakeTheirFontColoursOnlyWhenColourPrinting()
        OpenAt("Inventory.vb", "decTotal += ")
        Dim sKeyword As String = Hex(CType(g_objOptions.Fonts("Keyword"), clsFont).Color.ToArgb())
        Try
            Output(enOutputType.otPreview, enPrintWhat.pwCurrentProcedure)
            ' With colour printing on, keywords take their font colour and identifiers stay black.
            ' With it off, keywords turn black too.
            Assert.Contains("Return|" & sKeyword, Runs(1))
            Assert.Contains("decTotal|FF000000", Runs(1))
            g_objOptions.ColorPrinting = False
            Output(enOutputType.otPreview, enPrintWhat.pwCurrentProcedure)
            Assert.Contains("Return|FF000000", Runs(1))
        Finally
            g_objOptions.ColorPrinting = True
            ClosePreviews()
        End Try
    End Sub

    <Fact>
    Public Sub PreviewPageButtonsStayWithinTheDocument()
        OpenAt("Inventory.vb")
        Dim oPrinter = Output(enOutputType.otPreview, enPrintWhat.pwCurrentProjectItem)
        Dim intLast As Integer = oPrinter.PageCount
        With Preview()
            ' Previous on the first page and Next on the last page leave the page unchanged; the
            ' label reads "n of last".
            .cmdFirstPage.PerformClick()
            .cmdPagePrevious.PerformClick()
            Assert.Equal(1, oPrinter.PreviewPage)
            Assert.Equal("1 of " & intLast, .lblPage.Text)
            .cmdPageNext.PerformClick()
            Assert.Equal("2 of " & intLast, .lblPage.Text)
            .cmdPageLast.PerformClick()
            .cmdPageNext.PerformClick()
            Assert.Equal(intLast, oPrinter.PreviewPage)
            Assert.Equal(intLast & " of " & intLast, .lblPage.Text)
            .cmdPagePrevious.PerformClick()
            Assert.Equal(intLast - 1, oPrinter.PreviewPage)
        End With
        ClosePreviews()
    End Sub

    <Fact>
    Public Sub ZoomCombosAndViewButtonsChangeTheView()
        Dim dblZoom As Double = g_objOptions.Zoom, iMode As VSPrinter7Lib.ZoomModeSettings = g_objOptions.ZoomMode
        OpenAt("Program.vb")
        Dim oPrinter = Output(enOutputType.otPreview, enPrintWhat.pwCurrentProjectItem)
        Try
            With Preview()
                ' Index 0 is percentage mode, the only mode that keeps cmbZoom enabled. Index 5 is
                ' stretch, and the zoom choice is written to both the printer and the options.
                .cmbZoomMode.SelectedIndex = 0
                Assert.True(.cmbZoom.Enabled)
                .cmbZoom.SelectedItem = "50%"
                Assert.Equal(50.0, oPrinter.Zoom)
                Assert.Equal(50.0, g_objOptions.Zoom)
                .cmbZoomMode.SelectedIndex = 5
                Assert.False(.cmbZoom.Enabled)
                Assert.Equal(VSPrinter7Lib.ZoomModeSettings.zmStretch, oPrinter.ZoomMode)
                .cmdTwoPages.PerformClick()
                Assert.Equal(VSPrinter7Lib.ZoomModeSettings.zmTwoPages, oPrinter.ZoomMode)
                .cmdFullPage.PerformClick()
                Assert.Equal(VSPrinter7Lib.ZoomModeSettings.zmWholePage, oPrinter.ZoomMode)
                .cmdActualPage.PerformClick()
                Assert.Equal(VSPrinter7Lib.ZoomModeSettings.zmPageWidth, oPrinter.ZoomMode)
                Assert.Equal(VSPrinter7Lib.ZoomModeSettings.zmPageWidth, g_objOptions.ZoomMode)
                ' A click on the page zooms in by a quarter and switches to percentage.
                Dim dblShown As Double = oPrinter.Zoom
                ' OnMouseDown is invoked by reflection to act as a left click at (50, 50). Zoom
                ' grows by a quarter, for example 80 becomes 100, and the combo then shows "100%".
                GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oPrinter, {New MouseEventArgs(MouseButtons.Left, 1, 50, 50, 0)})
                Assert.Equal(0, .cmbZoomMode.SelectedIndex)
                Assert.Equal(dblShown * 1.25, oPrinter.Zoom)
                Assert.Equal(CStr(oPrinter.Zoom) & "%", .cmbZoom.Text)
            End With
        Finally
            g_objOptions.Zoom = dblZoom
            g_objOptions.ZoomMode = iMode
            ClosePreviews()
        End Try
    End Sub

    <Fact>
    Public Sub CloseButtonClosesThePreviewAndSavesItsPosition()
        Dim sCoordinates As String = g_objOptions.PreviewWindowCoordinates
        OpenAt("Program.vb")
        Output(enOutputType.otPreview, enPrintWhat.pwCurrentProjectItem)
        Try
            Dim frmWindow As frmPreview = Preview()
            ' SetBounds takes left, top, width and height, but the coordinates are saved as left,
            ' top, height, width, so 640 by 480 is saved as "31,42,480,640".
            frmWindow.SetBounds(31, 42, 640, 480)
            frmWindow.cmdClose.PerformClick()
            Application.DoEvents()
            Assert.Empty(Application.OpenForms.OfType(Of frmPreview)())
            Assert.Equal("31,42,480,640", g_objOptions.PreviewWindowCoordinates)
            ' Closing the window also writes the options file, not only g_objOptions.
            Assert.Contains("PreviewWindowCoordinates=""31,42,480,640""", File.ReadAllText(OptionsFile))
        Finally
            g_objOptions.PreviewWindowCoordinates = sCoordinates
            RestoreOptions()
        End Try
    End Sub

    Private Shared Function Printed(ByVal sFolder As String) As String()
        ' Keeps the part of each file name after "_Page", for example "x_Page002_Copy1" gives
        ' "Page002_Copy1", sorted so that the page order is fixed.
        Return Directory.GetFiles(sFolder, "*.png").Select(Function(s) Path.GetFileNameWithoutExtension(s)).Select(Function(s) s.Substring(s.IndexOf("_Page") + 1)).OrderBy(Function(s) s).ToArray()
    End Function

    <Fact>
    Public Sub PrintFromPreviewAsksPagesAndCopiesButPrintsOnlyTwoPagesUnregistered()
        Dim sFolder As String = PrinterFolder()
        Try
            OpenAt("Inventory.vb")
            Output(enOutputType.otPreview, enPrintWhat.pwCurrentProjectItem)
            DialogHandler = Function(oForm)
                                ' The print dialog's second and third NumericUpDown controls are
                                ' set to 5 and 3. Returning False lets the dialog go on, and still
                                ' only pages 1 and 2 are printed, one copy each.
                                Dim colValues As List(Of NumericUpDown) = oForm.Controls.OfType(Of NumericUpDown)().ToList()
                                colValues(1).Value = 5
                                colValues(2).Value = 3
                                Return False
                            End Function
            Preview().cmdPrint.PerformClick()
            Assert.True(Seen("From page"), String.Join(vbLf, DialogsSeen))
            Assert.Equal({"Page001_Copy1", "Page002_Copy1"}, Printed(sFolder))
        Finally
            ' Clearing Device keeps later tests from printing into this folder.
            g_objOptions.Device = ""
            ClosePreviews()
        End Try
    End Sub

    <Fact>
    Public Sub PrintMenuAsksFirstThenPrintsOnlyTheFirstThreePagesUnregistered()
        Dim sFolder As String = PrinterFolder()
        Dim fCancel As Boolean = True
        Try
            OpenAt("Inventory.vb")
            ClosePreviews()
            DialogsSeen.Clear()
            DialogHandler = Function(oForm)
                                ' The first menu run cancels the "Print" dialog and must print
                                ' nothing and show no nag; once fCancel is False, the second run
                                ' prints.
                                If Not fCancel OrElse oForm.Text <> "Print" Then Return False
                                oForm.CancelButton.PerformClick()
                                Return True
                            End Function
            ClickMenu("Print", "Current ProjectItem")
            Assert.Empty(Printed(sFolder))
            Assert.False(Seen("evaluation copy"))
            fCancel = False
            ClickMenu("Print", "Current ProjectItem")
            Assert.True(Seen("Printer: " & sFolder), String.Join(vbLf, DialogsSeen))
            Assert.True(Seen("evaluation copy"))
            Assert.Equal({"Page001_Copy1", "Page002_Copy1", "Page003_Copy1"}, Printed(sFolder))
            Assert.Empty(Application.OpenForms.OfType(Of frmPreview)())
            ' Printing leaves no preview form to dispose.
            g_objCodeProcessor.Dispose()
        Finally
            g_objOptions.Device = ""
            ClosePreviews()
        End Try
    End Sub
End Class
