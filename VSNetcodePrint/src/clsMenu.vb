' Builds the VS.NETcodePrint popup on the first command bar, routes its clicks, and removes it
' again. CreateMenu first writes every menu row into the m_Menu table as a level, a caption and a
' parameter, then walks the table to add popups and buttons. It stores each button's event source
' in the WithEvents field named by its parameter. HandleMenuClick turns a parameter such as
' Print_CurrentProject into an output type and g_objOptions.PrintWhat, then calls the code
' processor. DeleteMenu and EnableMenu find the popup again by its caption. Option Compare Text
' makes the Select Case and InStr tests below ignore case.
Option Compare Text

Imports EnvDTE
Imports Microsoft.Office.Core

Friend Class clsMenu
    Implements IDisposable
    Private Const COMPONENT_NAME As String = "clsMenu"

    ''' <summary>
    ''' Menu table with 51 rows: column 0 is the nesting level (1 = top popup, 2 = action or
    ''' command, 3 = scope), column 1 the caption and column 2 the button parameter. Rows past the
    ''' last one written stay Nothing, and both CreateMenu and DeleteMenu rely on that as an end
    ''' marker.
    ''' </summary>
    Private m_Menu(50, 4) As Object
    ''' <summary>
    ''' Number of rows written, which is also the index of the next free row; CreateMenu fills 42
    ''' rows (1 + 3 × 12 + 5).
    ''' </summary>
    Private m_Rowcount As Integer


    ''' <summary>
    ''' Each field keeps the event source of one menu button referenced for as long as this object
    ''' lives. Only CustomSelection, Options, Register, Help and About have Handles clauses; the
    ''' scope fields receive their handler through AddHandler in CreateMenu.
    ''' </summary>
    Private WithEvents ExportSelectedProjects As CommandBarEvents
    Private WithEvents ExportCurrentSolutionDetails As CommandBarEvents
    Private WithEvents ExportCurrentProcedure As CommandBarEvents
    Private WithEvents ExportCurrentProjectDetails As CommandBarEvents
    Private WithEvents ExportCurrentClass As CommandBarEvents
    Private WithEvents ExportCurrentNamespace As CommandBarEvents
    Private WithEvents ExportCurrentProjectItem As CommandBarEvents
    Private WithEvents ExportCurrentProject As CommandBarEvents
    Private WithEvents CustomSelection As CommandBarEvents
    Private WithEvents Options As CommandBarEvents
    Private WithEvents Register As CommandBarEvents
    Private WithEvents ExportCurrentSelection As CommandBarEvents
    Private WithEvents Help As CommandBarEvents
    Private WithEvents About As CommandBarEvents
    Private WithEvents PrintCurrentSolution As CommandBarEvents
    Private WithEvents ExportCurrentSolution As CommandBarEvents
    Private WithEvents PrintCurrentSelection As CommandBarEvents
    Private WithEvents PrintCurrentProject As CommandBarEvents
    Private WithEvents PrintCurrentProjectItem As CommandBarEvents
    Private WithEvents PreviewCurrentProjectDetails As CommandBarEvents
    Private WithEvents PrintCurrentNamespace As CommandBarEvents
    Private WithEvents PrintCurrentClass As CommandBarEvents
    Private WithEvents PrintCurrentProcedure As CommandBarEvents
    Private WithEvents PreviewCurrentSolutionDetails As CommandBarEvents
    Private WithEvents PrintSelectedProjects As CommandBarEvents
    Private WithEvents PrintSelectedProjectItems As CommandBarEvents
    Private WithEvents PrintCurrentSolutionDetails As CommandBarEvents
    Private WithEvents PreviewSelectedProjectItems As CommandBarEvents
    Private WithEvents PrintCurrentProjectDetails As CommandBarEvents
    Private WithEvents PreviewCurrentSolution As CommandBarEvents
    Private WithEvents PreviewSelectedProjects As CommandBarEvents
    Private WithEvents PreviewCurrentSelection As CommandBarEvents
    Private WithEvents PreviewCurrentProject As CommandBarEvents
    Private WithEvents PreviewCurrentProjectItem As CommandBarEvents
    Private WithEvents PreviewCurrentNamespace As CommandBarEvents
    Private WithEvents PreviewCurrentClass As CommandBarEvents
    Private WithEvents PreviewCurrentProcedure As CommandBarEvents
    Private WithEvents ExportSelectedProjectItems As CommandBarEvents

    ''' <summary>
    ''' Fills m_Menu and builds from it the VS.NETcodePrint popup on the menu bar: Print, Preview
    ''' and Export, each holding the scopes, then Custom Selection, Options, Register, Help and
    ''' About. Returns True when the menu was built.
    ''' </summary>
    Public Function CreateMenu() As Boolean
        Const PROC_NAME As String = "CreateMenu"
        Dim sScopes() As String = {"Current Solution", "Current Project", "Current ProjectItem", "Current Namespace", "Current Class/Module", "Current Procedure", "Current Selection", "Selected Projects", "Selected Project Items", "Current Solution Details", "Current Project Details"}
        ' Only indexes 1 to 3 are used: oLevels(n) is the control collection into which rows of
        ' level n are added.
        Dim oLevels(3) As CommandBarControls
        Dim oControl As CommandBarControl
        Dim oEvents As CommandBarEvents
        Dim lngLevel As Integer
        Dim i As Integer

        Try
            g_objTrace.SetContext(COMPONENT_NAME, PROC_NAME)

            ' Column 2 holds the parameter: Action_Scope for a scope item (as HandleMenuClick splits
            ' it), the command's name for the others.
            m_Rowcount = 0
            AddMenuRow(1, "VS.NETcodePrint", "")
            For Each sAction As String In New String() {"Print", "Preview", "Export"}
                AddMenuRow(2, sAction, "")
                For Each sScope As String In sScopes
                    ' The parameter joins the action and the scope with spaces and "/Module"
                    ' removed, e.g. "Print" and "Current Class/Module" give "Print_CurrentClass",
                    ' which is the form HandleMenuClick splits on "_".
                    AddMenuRow(3, sScope, sAction & "_" & Replace(Replace(sScope, "/Module", ""), " ", ""))
                Next
            Next
            For Each sCommand As String In New String() {"Custom Selection", "Options", "Register", "Help", "About"}
                ' These parameters carry no "_", e.g. "Custom Selection" becomes
                ' "CustomSelection", so CreateMenu does not hook them to HandleMenuClick.
                AddMenuRow(2, sCommand, Replace(sCommand, " ", ""))
            Next

            ' A row followed by a deeper one is a popup holding the rows below it.
            oLevels(1) = CType(g_objDTE.CommandBars, CommandBars).Item(1).Controls
            For i = 0 To m_Rowcount - 1
                lngLevel = CInt(m_Menu(i, 0))
                ' Past the last row m_Menu holds Nothing, and CInt(Nothing) is 0, so the final row
                ' (About, index 41) is always a button. For example, row 1 "Print" (level 2) is
                ' followed by a level 3 row and becomes a popup, while row 12 "Current Project
                ' Details" (level 3) is followed by "Preview" (level 2) and becomes a button.
                If CInt(m_Menu(i + 1, 0)) > lngLevel Then
                    oControl = oLevels(lngLevel).Add(MsoControlType.msoControlPopup)
                    ' Each new popup replaces the collection for the next level, so the deeper
                    ' rows that follow land inside the most recently created popup.
                    oLevels(lngLevel + 1) = CType(oControl, CommandBarPopup).Controls
                Else
                    oControl = oLevels(lngLevel).Add(MsoControlType.msoControlButton)
                    ' The parameter stays on the control; HandleMenuClick reads it back from the
                    ' control passed to the click event.
                    oControl.Parameter = CStr(m_Menu(i, 2))
                    oEvents = CType(g_objDTE.Events.CommandBarEvents(oControl), CommandBarEvents)
                    ' Removing the "_" yields the field name, e.g. "Preview_CurrentNamespace"
                    ' gives "PreviewCurrentNamespace". Assigning a WithEvents field is also what
                    ' connects the Handles clauses of the five command buttons.
                    SetCommandEvents(Replace(oControl.Parameter, "_", ""), oEvents)
                    ' Scope items run through HandleMenuClick; the other five have Handles clauses.
                    If InStr(oControl.Parameter, "_") > 0 Then
                        AddHandler oEvents.Click, AddressOf HandleMenuClick
                    End If
                End If
                ' The caption is set for popups and buttons alike; DeleteMenu and EnableMenu later
                ' look the top popup up by this caption.
                oControl.Caption = CStr(m_Menu(i, 1))
            Next
            CreateMenu = True

        Catch ex As Exception
            ShowError(ex, Nothing)
            ' Controls added before a failure remain on the command bar; only the return value
            ' signals the error.
            CreateMenu = False

        End Try
    End Function

    ''' <summary>
    ''' Appends one row at m_Rowcount; the table has room for 51 rows.
    ''' </summary>
    Private Sub AddMenuRow(ByVal lngLevel As Integer, ByVal sCaption As String, ByVal sParameter As String)
        m_Menu(m_Rowcount, 0) = lngLevel
        m_Menu(m_Rowcount, 1) = sCaption
        m_Menu(m_Rowcount, 2) = sParameter
        m_Rowcount += 1
    End Sub

    ''' <summary>Stores a command source in the WithEvents field of that name.</summary>
    Private Sub SetCommandEvents(ByVal sName As String, ByVal oEvents As CommandBarEvents)
        ' A name that matches no case stores nothing, and under Option Compare Text the match
        ' ignores case.
        Select Case sName
            Case "PrintCurrentSolution" : PrintCurrentSolution = oEvents
            Case "PrintCurrentProject" : PrintCurrentProject = oEvents
            Case "PrintCurrentProjectItem" : PrintCurrentProjectItem = oEvents
            Case "PrintCurrentNamespace" : PrintCurrentNamespace = oEvents
            Case "PrintCurrentClass" : PrintCurrentClass = oEvents
            Case "PrintCurrentProcedure" : PrintCurrentProcedure = oEvents
            Case "PrintCurrentSelection" : PrintCurrentSelection = oEvents
            Case "PrintSelectedProjects" : PrintSelectedProjects = oEvents
            Case "PrintSelectedProjectItems" : PrintSelectedProjectItems = oEvents
            Case "PrintCurrentSolutionDetails" : PrintCurrentSolutionDetails = oEvents
            Case "PrintCurrentProjectDetails" : PrintCurrentProjectDetails = oEvents
            Case "PreviewCurrentSolution" : PreviewCurrentSolution = oEvents
            Case "PreviewCurrentProject" : PreviewCurrentProject = oEvents
            Case "PreviewCurrentProjectItem" : PreviewCurrentProjectItem = oEvents
            Case "PreviewCurrentNamespace" : PreviewCurrentNamespace = oEvents
            Case "PreviewCurrentClass" : PreviewCurrentClass = oEvents
            Case "PreviewCurrentProcedure" : PreviewCurrentProcedure = oEvents
            Case "PreviewCurrentSelection" : PreviewCurrentSelection = oEvents
            Case "PreviewSelectedProjects" : PreviewSelectedProjects = oEvents
            Case "PreviewSelectedProjectItems" : PreviewSelectedProjectItems = oEvents
            Case "PreviewCurrentSolutionDetails" : PreviewCurrentSolutionDetails = oEvents
            Case "PreviewCurrentProjectDetails" : PreviewCurrentProjectDetails = oEvents
            Case "ExportCurrentSolution" : ExportCurrentSolution = oEvents
            Case "ExportCurrentProject" : ExportCurrentProject = oEvents
            Case "ExportCurrentProjectItem" : ExportCurrentProjectItem = oEvents
            Case "ExportCurrentNamespace" : ExportCurrentNamespace = oEvents
            Case "ExportCurrentClass" : ExportCurrentClass = oEvents
            Case "ExportCurrentProcedure" : ExportCurrentProcedure = oEvents
            Case "ExportCurrentSelection" : ExportCurrentSelection = oEvents
            Case "ExportSelectedProjects" : ExportSelectedProjects = oEvents
            Case "ExportSelectedProjectItems" : ExportSelectedProjectItems = oEvents
            Case "ExportCurrentSolutionDetails" : ExportCurrentSolutionDetails = oEvents
            Case "ExportCurrentProjectDetails" : ExportCurrentProjectDetails = oEvents
            Case "CustomSelection" : CustomSelection = oEvents
            Case "Options" : Options = oEvents
            Case "Register" : Register = oEvents
            Case "Help" : Help = oEvents
            Case "About" : About = oEvents
        End Select
    End Sub

    ''' <summary>
    ''' Deletes the top popup by the caption stored in its level 1 row; its child controls go with
    ''' it. The scan stops at the first row whose level reads as an empty string, which CStr gives
    ''' for Nothing, so nothing is deleted if CreateMenu never ran.
    ''' </summary>
    Public Sub DeleteMenu()
        Const PROC_NAME As String = "DeleteMenu"
        Dim i As Integer
        Dim strMenuItem As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, PROC_NAME)

            'Loop through the menus deleting the main VS.NET Code Print menu and its submenus
            i = 0
            Do While Trim$(CStr(m_Menu(i, 0))) <> ""
                If m_Menu(i, 0) = 1 Then
                    'Delete the top level menu, the sub menus are deleted automatically
                    strMenuItem = CStr(m_Menu(i, 1))
                    ' Errors here, such as a popup that is already gone, are caught and shown
                    ' rather than raised.
                    CType(g_objDTE.CommandBars, CommandBars).Item(1).Controls.Item(strMenuItem).Delete()
                End If
                i += 1
            Loop

        Catch ex As Exception
            ShowError(ex, Nothing)

        End Try
    End Sub

    ''' <summary>
    ''' Shared click handler for all 33 scope buttons: the control's parameter, e.g.
    ''' "Export_SelectedProjectItems", splits into the action "Export" and the scope
    ''' "SelectedProjectItems".
    ''' </summary>
    Private Sub HandleMenuClick(ByVal CommandBarControl As Object, ByRef handled As Boolean, ByRef CancelDefault As Boolean)
        Const PROC_NAME As String = "HandleMenuClick"
        Dim otOp As enOutputType

        Try
            g_objTrace.SetContext(COMPONENT_NAME, PROC_NAME)
            ' g_LineNumber is shared global state; it is reset here so each output run starts at
            ' 1.
            g_LineNumber = 1

            ' Any "&" is removed before splitting; UBound = 1 means exactly two parts.
            Dim strCommands() As String = Split(Replace(CommandBarControl.Parameter, "&", ""), "_")
            If UBound(strCommands) <> 1 Then
                'Invalid menu item, check strings in MenuCommands class are synchronized with this class

            Else
                'Set output type and what to print
                Select Case strCommands(0)
                    Case "Print"
                        otOp = enOutputType.otPrint
                    Case "Preview"
                        otOp = enOutputType.otPreview
                    Case "Export"
                        otOp = enOutputType.otExport
                End Select
                ' "CurrentClass" is the form left after CreateMenu strips "/Module" from "Current
                ' Class/Module".
                Select Case strCommands(1)
                    Case "CurrentSolution"
                        g_objOptions.PrintWhat = enPrintWhat.pwCurrentSolution
                    Case "CurrentSelection"
                        g_objOptions.PrintWhat = enPrintWhat.pwCurrentSelection
                    Case "CurrentProject"
                        g_objOptions.PrintWhat = enPrintWhat.pwCurrentProject
                    Case "CurrentProjectItem"
                        g_objOptions.PrintWhat = enPrintWhat.pwCurrentProjectItem
                    Case "CurrentNamespace"
                        g_objOptions.PrintWhat = enPrintWhat.pwCurrentNamespace
                    Case "CurrentClass"
                        g_objOptions.PrintWhat = enPrintWhat.pwCurrentClass
                    Case "CurrentProcedure"
                        g_objOptions.PrintWhat = enPrintWhat.pwCurrentProcedure
                    Case "SelectedProjects"
                        g_objOptions.PrintWhat = enPrintWhat.pwSelectedProjects
                    Case "SelectedProjectItems"
                        g_objOptions.PrintWhat = enPrintWhat.pwSelectedProjectItems
                    Case "CurrentSolutionDetails"
                        g_objOptions.PrintWhat = enPrintWhat.pwSolutionDetails
                    Case "CurrentProjectDetails"
                        g_objOptions.PrintWhat = enPrintWhat.pwProjectDetails
                    Case "CustomSelection"
                        g_objOptions.PrintWhat = enPrintWhat.pwCustomSelection
                End Select
            End If
            ' The call runs on every click, including when the split did not give two parts; then
            ' otOp keeps its initial value and PrintWhat keeps whatever was set before. Only the
            ' output type and Nothing are passed, and the chosen scope is left in
            ' g_objOptions.PrintWhat.
            g_objCodeProcessor.OutputSourceCode(otOp, Nothing)

        Catch ex As Exception
            ShowError(ex, Nothing)

        End Try
    End Sub

    Private Sub CustomSelection_Click(ByVal CommandBarControl As Object, ByRef handled As Boolean, ByRef CancelDefault As Boolean) Handles CustomSelection.Click
        ' Only shows the shared window; unlike the other handlers it sets no trace context and
        ' catches nothing.
        g_wndCustomSelection.Visible = True
    End Sub

    Private Sub Options_Click(ByVal CommandBarControl As Object, ByRef handled As Boolean, ByRef CancelDefault As Boolean) Handles Options.Click
        Const PROC_NAME As String = "Options_Click"

        Try
            g_objTrace.SetContext(COMPONENT_NAME, PROC_NAME)
            ' The shared options form is shown modally, so the click returns only after it closes.
            g_frmOptions.ShowDialog()

        Catch ex As Exception
            ShowError(ex, Nothing)

        End Try
    End Sub

    Private Sub Register_Click(ByVal CommandBarControl As Object, ByRef handled As Boolean, ByRef CancelDefault As Boolean) Handles Register.Click
        'Open register form
        Dim frmRegister As New frmRegister
        ' A new form is created on each click and shown modally.
        frmRegister.ShowDialog()
    End Sub

    Private Sub Help_Click(ByVal CommandBarControl As Object, ByRef handled As Boolean, ByRef CancelDefault As Boolean) Handles Help.Click
        'Open Help File
        Dim frmHelp As New frmHelp
        ' Each click opens the help table of contents through a new frmHelp.
        frmHelp.DisplayHelp(System.Windows.Forms.HelpNavigator.TableOfContents, 1)
    End Sub

    Private Sub About_Click(ByVal CommandBarControl As Object, ByRef handled As Boolean, ByRef CancelDefault As Boolean) Handles About.Click
        Dim frmAbout As New frmAbout

        frmAbout.ShowDialog()
        ' A form shown with ShowDialog is not disposed when it closes, so it is released here.
        frmAbout.Dispose()

    End Sub

    Public WriteOnly Property EnableMenu() As Boolean
        Set(ByVal Value As Boolean)
            Dim objPopup As CommandBarPopup

            'Enable/disable the VS.NET Code Print popup menu
            objPopup = CType(CType(g_objDTE.CommandBars, CommandBars).Item(1).Controls.Item("VS.NETcodePrint"), CommandBarPopup)
            If Not objPopup Is Nothing Then
                objPopup.Enabled = Value
            End If

        End Set
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Removes the menu; DeleteMenu catches and shows its own errors, so Dispose does not raise
        ' them.
        DeleteMenu()
    End Sub

End Class
