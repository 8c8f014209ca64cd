Option Compare Text
Option Strict Off
Option Explicit On

''' <summary>
''' The add-in's shared state, enumerations and helper functions. Called both as Main.x and
''' unqualified.
''' </summary>
Friend Module Main

    ''' <summary>
    ''' Component name that each method here passes to g_objTrace.SetContext, so ShowError reports
    ''' "Main" as the component.
    ''' </summary>
    Private Const COMPONENT_NAME As String = "Main"

#Region "Enumerations"
    Public Enum enOutputType
        otPrint = 0
        otPreview = 1
        otExport = 2
    End Enum

    ''' <summary>
    ''' Same order as the toolbar's "Print What?" list, so ListIndex - 1 gives the value.
    ''' </summary>
    Public Enum enPrintWhat
        ''' <summary>
        ''' The values run 0 to 11 with no gaps, so each list position minus one is a valid member.
        ''' </summary>
        pwCurrentSolution = 0
        pwCurrentProject = 1
        pwCurrentProjectItem = 2
        pwCurrentNamespace = 3
        pwCurrentClass = 4
        pwCurrentProcedure = 5
        pwCurrentSelection = 6
        pwSelectedProjects = 7
        pwSelectedProjectItems = 8
        pwSolutionDetails = 9
        pwProjectDetails = 10
        pwCustomSelection = 11
    End Enum

    Public Enum enSupportedLanguages
        SUPPORTED_LANGUAGE_VB = 0
    End Enum

    Public Enum enProgressMeter
        pmPROJECT = 0
        pmPROJECT_ITEM = 1
        pm_MEMBER = 2
        pm_INDEX = 3
    End Enum

    ''' <summary>
    ''' NO_OPERATION is 0, so an unset g_CurrentOperation means nothing is running.
    ''' </summary>
    Public Enum enOperations
        ''' <summary>
        ''' Any value other than NO_OPERATION means a print, preview or export is under way.
        ''' </summary>
        NO_OPERATION = 0
        PRINT_OPERATION = 1
        PREVIEW_OPERATION = 2
        EXPORT_OPERATION = 3
    End Enum

    Public Enum enPrinting
        PRINTING_NOTHING = 0
        PRINTING_COVERSHEET = 1
        PRINTING_TOC = 2
        PRINTING_SOURCE_CODE = 3
        PRINTING_PROCEDURE_INDEX = 4
    End Enum

    Public Enum enDivider
        DIVIDER_NONE = 0
        DIVIDER_LINE = 1
        DIVIDER_NEW_PAGE = 2
    End Enum

    Public Enum enResetLineNumber
        ''' <summary>
        ''' With NEVER the line numbers run on across pages; START_OF_PAGE restarts them at the top
        ''' of each page.
        ''' </summary>
        RESET_LINE_NUMBER__NEVER = 0
        RESET_LINE_NUMBER_START_OF_PAGE = 1
    End Enum

    ''' <summary>
    ''' Where the procedure index is printed; the options default 2 is the end of each project.
    ''' </summary>
    Public Enum enPrintProcedureIndex
        pxa_NONE = 0
        pxa_END_OF_PROJECT_ITEM = 1
        pxa_END_OF_PROJECT = 2
        pxa_END_OF_SOLUTION = 3
    End Enum

    ''' <summary>
    ''' Same numbers as the printer's picture alignment (left, centre, right).
    ''' </summary>
    Public Enum enFormBitmapsAlignments
        ALIGN_LEFT = 0
        ALIGN_CENTER = 1
        ALIGN_RIGHT = 2
    End Enum

    Public Enum enFormBitmapsPrintLocations
        PRINT_BEFORE_CODE = 0
        PRINT_AFTER_CODE = 1
    End Enum

    Public Enum enComponentSortOrder
        SORT_COMPONENTS_BY_NAME = 0
        SORT_COMPONENTS_BY_TYPE = 1
    End Enum

    Public Enum ParseParts
        DrvDir = 0
        DirOnlyNoSlash = 1
        FileNameBase = 2
        FileNameExt = 3
        FileNameBaseExt = 4
        DrvDirFileNameBase = 5
    End Enum

    Public Enum enShowWindowFlags
        SW_SHOWNORMAL = 1
    End Enum

    ''' <summary>
    ''' 0 to 4 are the printer's own ExportFormatSettings; PDF is converted from the document.
    ''' </summary>
    Public Enum ExportFormatSettings
        vpxHTML = 0
        vpxDHTML = 1
        vpxPagedHTML = 2
        vpxPagedDHTML = 3
        vpxRTF = 4
        vpxPDF = 5
    End Enum

    Friend Structure stSupportedLanguages
        Friend VB As Boolean
        Friend CSharp As Boolean
        Friend ASP As Boolean
    End Structure
#End Region

#Region "Globals"
    ''' <summary>
    ''' Every method calls g_objTrace.SetContext before it does its work, so ShowError can name the
    ''' component and member that failed.
    ''' </summary>
    Friend g_objTrace As New clsTrace
    Friend g_xmlOptions As New Xml.XmlDocument
    Friend g_objOptions As New clsOptions
    Friend g_objKeywords As New clsKeywords
    Friend g_objDrawConnections As New clsDrawConnections
    Friend g_objCodeProcessor As New clsCodeProcessor
    ''' <summary>
    ''' These objects are not created here, so they stay Nothing until they are assigned.
    ''' </summary>
    Friend g_objMenu As clsMenu
    Friend g_objCommands As clsCommands
    Friend g_objDTE As EnvDTE.DTE
    Friend g_objAddIn As EnvDTE.AddIn
    Friend g_objCustomSelection As CustomSelection
    Friend g_wndCustomSelection As EnvDTE.Window
    Friend g_frmOptions As frmOptions
    Friend g_oToolbar As Microsoft.Office.Core.CommandBar
    ''' <summary>
    ''' GetPrintParameters reads this printer's PageCount when it is set, and skips that step while
    ''' it is Nothing.
    ''' </summary>
    Friend g_vsPrinter As AxVSPrinter7Lib.AxVSPrinter

    Friend g_Initialised As Boolean
    ''' <summary>
    ''' Set by clsCheckKey.CheckKey. The About form reads it to choose between the registered user
    ''' and "Evaluation Copy".
    ''' </summary>
    Friend g_Registered As Boolean
    Friend g_Prompted As Boolean
    Friend g_fCancelPrinting As Boolean
    Friend g_LineNumber As Long
    Friend g_CurrentPageIsBlank As Boolean
    ''' <summary>
    ''' Starts at 0 (NO_OPERATION) because the field is not initialised.
    ''' </summary>
    Friend g_CurrentOperation As enOperations
    Friend g_CurrentPrintingMode As enPrinting
    Friend g_ExportFile As String = ""
    ''' <summary>
    ''' ReplaceHeaderCodes reads these objects for the {Solution Name}, {Project Name} and
    ''' {ProjectItem Name} header codes. Any of them may be Nothing.
    ''' </summary>
    Friend g_CurrentSolution As EnvDTE.Solution
    Friend g_CurrentProject As EnvDTE.Project
    Friend g_CurrentProjectItem As EnvDTE.ProjectItem
    Friend g_CurrentCodeElement As EnvDTE.CodeElement

    Friend g_ProductName As String
    Friend g_ProductVersion As String
    Friend g_ProductDisplayName As String
    Friend g_RegistrationCode As String
    Friend g_UserName As String
    Friend g_SupportedLanguages As stSupportedLanguages
#End Region

#Region "Helpers"
    ''' <summary>Folder of the add-in assembly, without a trailing slash.</summary>
    Friend Function getAddinPath() As String
        ' Takes the folder from the location of the executing assembly, so the result is the same
        ' wherever the host process was started.
        Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    Friend Function GetVersion() As String
        Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
    End Function

    ''' <summary>
    ''' Tells the user the component and member of the current trace context, the optional section
    ''' and the error message.
    ''' </summary>
    Friend Sub ShowError(ByVal ex As Exception, Optional ByVal Section As String = "")
        ' The component and member are read straight from the trace context, so the message names
        ' the last SetContext call made before the error.
        Dim szMessage As String
        Try
            szMessage = "Component: " & GetTraceContext("m_ComponentName") & vbCrLf & _
                "Member: " & GetTraceContext("m_MemberName") & vbCrLf
            If Section <> "" Then szMessage = szMessage & "Section: " & Section & vbCrLf
            If Not ex Is Nothing Then szMessage = szMessage & vbCrLf & ex.Message
            ' Line breaks become spaces so each error is written to the trace as one line.
            Trace.WriteLine(Now & " Error " & Replace(szMessage, vbCrLf, " "))
            ' Any failure while building or showing the message is swallowed by the empty Catch,
            ' so reporting an error never raises a second one.
            MsgBox(szMessage, MsgBoxStyle.Critical, g_ProductDisplayName)
        Catch
        End Try
    End Sub

    ' clsTrace keeps its context in private shared fields; they are read here without changing it.
    Private Function GetTraceContext(ByVal FieldName As String) As String
        ' The fields are looked up as non-public static members, so GetValue is passed Nothing as
        ' the instance.
        Dim oField As System.Reflection.FieldInfo = GetType(clsTrace).GetField(FieldName, System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Static)
        ' A field that cannot be found yields "", so the message still shows the label with an
        ' empty value.
        If oField Is Nothing Then Return ""
        Return CStr(oField.GetValue(Nothing))
    End Function

    Friend Sub DoEvents()
        ' Lets the form process pending window messages, such as repaints or a Cancel click,
        ' during a long loop.
        Application.DoEvents()
    End Sub

    ' Text compares follow Option Compare Text, so they ignore case.
    Friend Function StartsWith(ByVal Text As String, ByVal Prefix As String) As Boolean
        ' Left returns the whole of Text when Prefix is longer, so the match then fails unless the
        ' two are equal. An empty Prefix always matches.
        Return Left(Text, Len(Prefix)) = Prefix
    End Function

    Friend Function EndsWith(ByVal Text As String, ByVal Suffix As String) As Boolean
        ' The length test rejects a Suffix longer than Text. For example, EndsWith("Form1.VB",
        ' ".vb") is True because comparisons ignore case.
        Return Len(Text) >= Len(Suffix) And Right(Text, Len(Suffix)) = Suffix
    End Function

    Friend Function Includes(ByVal Text As String, ByVal Part As String) As Boolean
        ' InStr returns a 1-based position, or 0 when Part is absent. Without an explicit compare
        ' method it follows Option Compare Text.
        Return InStr(Text, Part) > 0
    End Function

    ''' <summary>Text before the first Separator, or all of Text when there is none.</summary>
    Friend Function Before(ByVal Text As String, ByVal Separator As String) As String
        ' For example, Before("Key=Value=2", "=") gives "Key".
        Dim lngPos As Integer = InStr(Text, Separator)
        If lngPos = 0 Then Return Text
        Return Left(Text, lngPos - 1)
    End Function

    ''' <summary>Text after the first Separator, or "" when there is none.</summary>
    Friend Function After(ByVal Text As String, ByVal Separator As String) As String
        Dim lngPos As Integer = InStr(Text, Separator)
        If lngPos = 0 Then Return ""
        ' Mid starts just past the separator, so After("Key=Value=2", "=") gives "Value=2" and
        ' later separators are kept.
        Return Mid(Text, lngPos + Len(Separator))
    End Function

    ''' <summary>
    ''' One part of a path written with \ or /: for C:\Out\code.rtf, DrvDir is C:\Out\,
    ''' DirOnlyNoSlash C:\Out, FileNameBase code, FileNameExt .rtf, FileNameBaseExt code.rtf and
    ''' DrvDirFileNameBase C:\Out\code.
    ''' </summary>
    Friend Function ParsePath(ByVal Path As String, ByVal Part As ParseParts) As String
        Dim lngSlash As Integer
        Dim lngDot As Integer
        Dim szDir As String
        Dim szName As String
        Dim szBase As String

        ' A Nothing path is treated as empty, so every part then comes back as "".
        If Path Is Nothing Then Path = ""
        ' The last separator of either kind marks the end of the folder. The position is 0 when
        ' the path has neither separator.
        lngSlash = Math.Max(InStrRev(Path, "\"), InStrRev(Path, "/"))
        ' The folder part keeps its trailing slash, and is "" for a bare file name.
        szDir = Left(Path, lngSlash)
        szName = Mid(Path, lngSlash + 1)
        ' The dot is searched for only in the name, so a dot in a folder name such as
        ' C:\a.b\readme is not taken as an extension.
        lngDot = InStrRev(szName, ".")
        ' For "code.rtf", lngDot is 5 and the base is "code". A name without a dot is all base,
        ' with an empty extension.
        If lngDot > 0 Then szBase = Left(szName, lngDot - 1) Else szBase = szName

        Select Case Part
            Case ParseParts.DrvDir
                Return szDir
            Case ParseParts.DirOnlyNoSlash
                ' For C:\Out\code.rtf, lngSlash is 7 and six characters are kept, giving C:\Out.
                ' Without a slash, Max(-1, 0) gives "".
                Return Left(szDir, Math.Max(lngSlash - 1, 0))
            Case ParseParts.FileNameBase
                Return szBase
            Case ParseParts.FileNameExt
                ' The extension keeps its dot and only the last dot counts, so "archive.tar.gz"
                ' splits into "archive.tar" and ".gz".
                Return Mid(szName, Len(szBase) + 1)
            Case ParseParts.FileNameBaseExt
                Return szName
            Case ParseParts.DrvDirFileNameBase
                Return szDir & szBase
        End Select
        ' A Part value outside the enumeration returns "".
        Return ""
    End Function

    ''' <summary>
    ''' True when Line declares an element of the given code model kind, such as "Public Sub Foo()"
    ''' for vsCMElementFunction; End, Exit, Declare and Delegate lines are not functions.
    ''' </summary>
    Friend Function isMemberDeclaration(ByVal Line As String, ByVal Kind As EnvDTE.vsCMElement) As Boolean
        Dim szKeyword As String

        ' Each kind supplies a keyword pattern. It must come after optional <attributes> and
        ' modifiers from a fixed list, then be followed by whitespace and a character that is
        ' neither a space nor "(". "End Sub" and "Exit Sub" fail because End and Exit are not in
        ' that modifier list. "Public Delegate Sub X" fails for vsCMElementFunction because
        ' Delegate is not in it either.
        Select Case Kind
            Case EnvDTE.vsCMElement.vsCMElementNamespace
                szKeyword = "Namespace"
            Case EnvDTE.vsCMElement.vsCMElementClass
                szKeyword = "Class"
            Case EnvDTE.vsCMElement.vsCMElementModule
                szKeyword = "Module"
            Case EnvDTE.vsCMElement.vsCMElementFunction
                ' Alternation inside the keyword group lets any of the three keywords match a
                ' function.
                szKeyword = "Sub|Function|Operator"
            Case EnvDTE.vsCMElement.vsCMElementProperty
                szKeyword = "Property"
            Case EnvDTE.vsCMElement.vsCMElementStruct
                szKeyword = "Structure"
            Case EnvDTE.vsCMElement.vsCMElementInterface
                szKeyword = "Interface"
            Case EnvDTE.vsCMElement.vsCMElementEnum
                szKeyword = "Enum"
            Case EnvDTE.vsCMElement.vsCMElementEvent
                szKeyword = "Event"
            Case EnvDTE.vsCMElement.vsCMElementDelegate
                szKeyword = "Delegate\s+(Sub|Function)"
            Case EnvDTE.vsCMElement.vsCMElementDeclareDecl
                szKeyword = "Declare\s+((Ansi|Unicode|Auto)\s+)?(Sub|Function)"
            Case Else
                ' Kinds without a keyword are never treated as declarations.
                Return False
        End Select

        ' Optional attributes and modifiers, the keyword, then a name.
        Return Text.RegularExpressions.Regex.IsMatch(Line & "", "^\s*(<[^>]*>\s*)*((Public|Private|Friend|Protected|Shared|Shadows|Overloads|Overrides|Overridable|NotOverridable|MustOverride|MustInherit|NotInheritable|Partial|ReadOnly|WriteOnly|Default|Static|Widening|Narrowing|Custom)\s+)*(" & szKeyword & ")\s+[^\s(]", Text.RegularExpressions.RegexOptions.IgnoreCase)
    End Function

    ''' <summary>
    ''' Asks for the first and last page and the number of copies; False when the user cancels.
    ''' </summary>
    Friend Function GetPrintParameters(ByRef FromPage As Long, ByRef ToPage As Long, ByRef Copies As Long) As Boolean
        ' The dialog is built in code, so this function needs no designer form.
        Dim frmParameters As New Form
        Dim nudValues() As NumericUpDown = {New NumericUpDown, New NumericUpDown, New NumericUpDown}
        Dim szCaptions() As String = {"From page", "To page", "Copies"}
        ' The values are copied, so the ByRef arguments change only after OK.
        Dim lngValues() As Long = {FromPage, ToPage, Copies}
        Dim btnOK As New Button
        Dim btnCancel As New Button
        Dim intIndex As Integer
        Dim szDetail As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "GetPrintParameters")

            szDetail = "Default the last page to the page count"
            ' The last page is raised to the printer's page count. For example, a ToPage of 0 with
            ' 12 pages becomes 12, while a larger ToPage is kept.
            If Not g_vsPrinter Is Nothing Then lngValues(1) = Math.Max(lngValues(1), g_vsPrinter.PageCount)

            With frmParameters
                .Text = g_ProductDisplayName & " Print"
                .FormBorderStyle = FormBorderStyle.FixedDialog
                .StartPosition = FormStartPosition.CenterScreen
                .MinimizeBox = False
                .MaximizeBox = False
                .ShowInTaskbar = False
                .ClientSize = New Size(200, 130)
                For intIndex = 0 To 2
                    ' Rows are 28 pixels apart, and each label sits 3 pixels lower than its box so
                    ' the text lines up.
                    .Controls.Add(New Label With {.Text = szCaptions(intIndex), .Left = 10, .Top = 13 + intIndex * 28, .Width = 80})
                    With nudValues(intIndex)
                        .SetBounds(100, 10 + intIndex * 28, 90, 20)
                        .Minimum = 1
                        .Maximum = 32767
                        ' Values are clamped to the control's range first, because NumericUpDown
                        ' throws when Value is set outside Minimum and Maximum. For example, a
                        ' copy count of 0 is shown as 1.
                        .Value = Math.Min(Math.Max(lngValues(intIndex), 1), 32767)
                    End With
                    .Controls.Add(nudValues(intIndex))
                Next
                btnOK.Text = "OK"
                btnOK.DialogResult = DialogResult.OK
                btnOK.SetBounds(30, 96, 75, 25)
                btnCancel.Text = "Cancel"
                btnCancel.DialogResult = DialogResult.Cancel
                btnCancel.SetBounds(115, 96, 75, 25)
                .Controls.Add(btnOK)
                .Controls.Add(btnCancel)
                ' Enter triggers OK and Esc triggers Cancel.
                .AcceptButton = btnOK
                .CancelButton = btnCancel

                ' Closing the window by any means other than OK returns False and leaves all three
                ' arguments unchanged.
                If .ShowDialog() <> DialogResult.OK Then Return False
            End With

            FromPage = CLng(nudValues(0).Value)
            ' The last page is never below the first: From 5 and To 3 gives pages 5 to 5.
            ToPage = Math.Max(FromPage, CLng(nudValues(1).Value))
            Copies = CLng(nudValues(2).Value)
            Return True

        Catch ex As Exception
            ShowError(ex, szDetail)
            Return False
        Finally
            ' Finally runs on every path, including the early Return, so the form is always
            ' disposed.
            frmParameters.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Joins runs of consecutive page numbers: "3, 4, 5, 7" becomes "3-5, 7".
    ''' </summary>
    Friend Function CompressPageRange(ByVal PageList As String) As String
        Dim szResult As String = ""
        Dim szPage As String
        ' lngStart = -1 means no run of numbers is open.
        Dim lngStart As Long = -1
        Dim lngPrevious As Long = -1

        ' Appending "" turns a Nothing list into an empty one. Empty entries, as between ",,", are
        ' skipped by the ElseIf.
        For Each szPage In Split(PageList & "", ",")
            szPage = Trim(szPage)
            ' Only a number exactly one above the previous one extends the run. For "3, 4, 5, 7",
            ' the 4 and 5 extend the run begun by 3, and 7 closes it as "3-5".
            If IsNumeric(szPage) AndAlso lngStart >= 0 AndAlso CLng(szPage) = lngPrevious + 1 Then
                lngPrevious = CLng(szPage)
            ElseIf szPage <> "" Then
                ' Any other entry first closes the open run. A repeated or lower number starts a
                ' new run, so "5, 5" stays "5, 5".
                szResult = AddPageRange(szResult, lngStart, lngPrevious)
                If IsNumeric(szPage) Then
                    lngStart = CLng(szPage)
                    lngPrevious = lngStart
                Else
                    lngStart = -1
                    ' A non-numeric entry such as "ii" is copied as written and leaves no run
                    ' open.
                    szResult = szResult & IIf(szResult = "", "", ", ") & szPage
                End If
            End If
        Next
        ' Closes the run still open at the end. In the example this adds ", 7".
        Return AddPageRange(szResult, lngStart, lngPrevious)
    End Function

    Private Function AddPageRange(ByVal Result As String, ByVal StartPage As Long, ByVal EndPage As Long) As String
        ' Without an open run the result is returned unchanged.
        If StartPage < 0 Then Return Result
        If Result <> "" Then Result = Result & ", "
        ' A run of one page is written without a dash.
        If EndPage > StartPage Then Return Result & StartPage & "-" & EndPage
        Return Result & StartPage
    End Function

    ''' <summary>The page header as "left|centre|right", with %d for the page number.</summary>
    Friend Function GetHeaderText() As String
        Return GetHeaderFooterText("HeaderCodes")
    End Function

    ''' <summary>The page footer as "left|centre|right", with %d for the page number.</summary>
    Friend Function GetFooterText() As String
        Return GetHeaderFooterText("FooterCodes")
    End Function

    ''' <summary>
    ''' Both public functions share this lookup, which differs only in the options key it uses.
    ''' </summary>
    Private Function GetHeaderFooterText(ByVal Key As String) As String
        Dim oHeader As clsHeaderCode
        Dim szDetail As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "GetHeaderFooterText")

            szDetail = "Get header codes for " & Key
            oHeader = g_objOptions.HeaderCodes.Item(Key)
            ' A missing header or footer entry gives "", not three empty parts.
            If oHeader Is Nothing Then Return ""
            ' The three parts stay separated by "|" even when one of them is empty, for example
            ' "||%d".
            Return ReplaceHeaderCodes(oHeader.Left) & "|" & ReplaceHeaderCodes(oHeader.Centre) & "|" & ReplaceHeaderCodes(oHeader.Right)

        Catch ex As Exception
            ShowError(ex, szDetail)
            Return ""
        End Try
    End Function

    ' Turns the codes in one header part into text; other text is kept as written.
    Private Function ReplaceHeaderCodes(ByVal Codes As String) As String
        ' Appending "" makes a Nothing part empty, so Replace always gets a string.
        Dim szText As String = Codes & ""

        ' CompareMethod.Text lets the codes match in any letter case, for example {page number}.
        szText = Replace(szText, "{Blank}", "", , , CompareMethod.Text)
        szText = Replace(szText, "{Page Number}", "%d", , , CompareMethod.Text)
        ' Format "g" gives the general date and short time at the moment the header is built.
        szText = Replace(szText, "{Datetime}", Format(Now, "g"), , , CompareMethod.Text)
        ' The solution, project and item objects are read only when their code appears in the
        ' text. A missing object gives "".
        If Includes(szText, "{Solution Name}") Then
            ' Only the base name of the solution file is used, so C:\Src\App.sln gives App.
            szText = Replace(szText, "{Solution Name}", If(g_CurrentSolution Is Nothing, "", ParsePath(g_CurrentSolution.FullName, ParseParts.FileNameBase)), , , CompareMethod.Text)
        End If
        If Includes(szText, "{Project Name}") Then
            szText = Replace(szText, "{Project Name}", If(g_CurrentProject Is Nothing, "", g_CurrentProject.Name), , , CompareMethod.Text)
        End If
        If Includes(szText, "{ProjectItem Name}") Then
            szText = Replace(szText, "{ProjectItem Name}", If(g_CurrentProjectItem Is Nothing, "", g_CurrentProjectItem.Name), , , CompareMethod.Text)
        End If
        Return szText
    End Function

    ''' <summary>
    ''' Opens a file with its associated program, returning the ShellExecute codes: above 32 on
    ''' success, 2 for a missing file, 31 when no program is associated with it.
    ''' </summary>
    Friend Function ShellExecute(ByVal hwnd As Long, ByVal Operation As String, ByVal FileName As String, ByVal Parameters As Object, ByVal Directory As Object, ByVal ShowCmd As enShowWindowFlags) As Long
        ' Opens the file through Process.Start with UseShellExecute and maps the outcome onto
        ' ShellExecute-style return codes.
        Dim oStartInfo As ProcessStartInfo

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "ShellExecute")

            ' A path that is neither a file nor a folder returns 2 before anything is started.
            If Not (System.IO.File.Exists(FileName) Or System.IO.Directory.Exists(FileName)) Then Return 2

            oStartInfo = New ProcessStartInfo(FileName)
            oStartInfo.UseShellExecute = True
            ' The verb, for example "open" or "print", picks the action registered for the file
            ' type.
            oStartInfo.Verb = Operation
            ' Parameters and Directory are Objects, and each is applied only when it holds a
            ' String, so Nothing keeps the default.
            If TypeOf Parameters Is String Then oStartInfo.Arguments = Parameters
            If TypeOf Directory Is String Then oStartInfo.WorkingDirectory = Directory
            Process.Start(oStartInfo)
            ' Any value above 32 means success; 42 is returned for every successful start.
            Return 42

        Catch ex As System.ComponentModel.Win32Exception
            Select Case ex.NativeErrorCode
                ' Win32 errors 2 and 3 (file or path not found) are passed back. Every other
                ' failure is reported as 31.
                Case 2, 3
                    Return ex.NativeErrorCode
                Case Else
                    Return 31
            End Select
        Catch ex As Exception
            Return 31
        End Try
    End Function
#End Region

End Module
