' Stand-in for Visual Studio's automation root (EnvDTE): the DTE object and its windows, events, add-in and
' selection objects, over the host window (Host.vb). They implement the interfaces of the envdte package; members
' the add-in never calls throw NotImplementedException or are plain properties left empty.
Imports System.Runtime.InteropServices
Imports EnvDTE
Imports Microsoft.Office.Core

Public Class clsDTE
    Implements DTE
    Private m_oHost As frmHost

    Friend Sub New(ByVal oHost As frmHost, ByVal sSolutionFolder As String)
        m_oHost = oHost
        Solution = New clsSolution(Me, sSolutionFolder)
        Windows = New clsWindows(Me, oHost)
        Events = New clsEvents()
        CommandBars = New CommandBars(oHost.mnuMain, oHost.tscMain)
    End Sub

    ReadOnly Property Solution As Solution Implements DTE.Solution : ReadOnly Property Windows As Windows Implements DTE.Windows
    ReadOnly Property Events As Events Implements DTE.Events : ReadOnly Property CommandBars As Object Implements DTE.CommandBars
    ''' <summary>The document open in the editor, Nothing when none is.</summary>
    Property ActiveDocument As Document Implements DTE.ActiveDocument

    ReadOnly Property DTE As DTE Implements DTE.DTE, DTE.Application
        Get
            Return Me
        End Get
    End Property

    ''' <summary>The solution-tree nodes selected.</summary>
    ReadOnly Property SelectedItems As SelectedItems Implements DTE.SelectedItems
        Get
            Return New clsSelectedItems(Me, m_oHost.SelectedTags())
        End Get
    End Property

    ''' <summary>The projects selected in the tree (an item stands for its project), else the active document's project.</summary>
    ReadOnly Property ActiveSolutionProjects As Object Implements DTE.ActiveSolutionProjects
        Get
            Dim colProjects As New List(Of Object)
            For Each oTag As Object In m_oHost.SelectedTags()
                Dim oProject As Project = If(TypeOf oTag Is ProjectItem, CType(oTag, ProjectItem).ContainingProject, TryCast(oTag, Project))
                If oProject IsNot Nothing AndAlso Not colProjects.Contains(oProject) Then colProjects.Add(oProject)
            Next
            If colProjects.Count = 0 AndAlso ActiveDocument IsNot Nothing AndAlso ActiveDocument.ProjectItem IsNot Nothing Then colProjects.Add(ActiveDocument.ProjectItem.ContainingProject)
            Return colProjects.ToArray()
        End Get
    End Property

    ''' <summary>Only the Basic text editor's settings page, with the editor's tab and indent sizes.</summary>
    ReadOnly Property Properties(ByVal Category As String, ByVal Page As String) As Properties Implements DTE.Properties
        Get
            Dim oProperties As New clsProperties(Me, Me)
            ' Only the TextEditor/Basic page is accepted; any other category or page throws here,
            ' unlike Visual Studio, which serves many option pages such as Environment/General.
            If LCase(Category & "/" & Page) <> "texteditor/basic" Then Throw New ArgumentException(Category & "/" & Page)
            ' TabSize and IndentSize are always 4 in this stub, whatever the user has set, where
            ' Visual Studio returns the editor's configured values. This page also has only these
            ' two entries, where Visual Studio's has many more.
            oProperties.Add("TabSize", 4)
            oProperties.Add("IndentSize", 4)
            Return oProperties
        End Get
    End Property

    ''' <summary>"VBProjects": the solution's VB projects.</summary>
    Function GetObject(ByVal Name As String) As Object Implements DTE.GetObject
        Dim colProjects As New List(Of Project)
        If Name <> "VBProjects" Then Throw New ArgumentException(Name)
        For Each oProject As Project In Solution.Projects
            If oProject.Kind = clsProject.VB_PROJECT_KIND Then colProjects.Add(oProject)
        Next
        Return New clsProjects(Me, colProjects)
    End Function
    Sub Quit() Implements DTE.Quit
        Throw NotImplemented() : End Sub
    Function OpenFile(ViewKind As String, FileName As String) As Window Implements DTE.OpenFile
        Throw NotImplemented() : End Function
    Sub ExecuteCommand(CommandName As String, Optional CommandArgs As String = "") Implements DTE.ExecuteCommand
        Throw NotImplemented() : End Sub
    Function LaunchWizard(VSZFile As String, ByRef ContextParams As Object()) As wizardResult Implements DTE.LaunchWizard
        Throw NotImplemented() : End Function
    Function SatelliteDllPath(Path As String, Name As String) As String Implements DTE.SatelliteDllPath
        Throw NotImplemented() : End Function : ReadOnly Property Unused1 As String Implements DTE.Name, DTE.FileName, DTE.Version, DTE.CommandLineArguments, DTE.FullName, DTE.RegistryRoot, DTE.Edition
    ReadOnly Property AddIns As AddIns Implements DTE.AddIns : ReadOnly Property Unused2 As Window Implements DTE.MainWindow, DTE.ActiveWindow : Property DisplayMode As vsDisplay Implements DTE.DisplayMode
    ReadOnly Property Commands As Commands Implements DTE.Commands
    ReadOnly Property IsOpenFile(ViewKind As String, FileName As String) As Boolean Implements DTE.IsOpenFile
        Get
            Throw NotImplemented() : End Get : End Property : ReadOnly Property LocaleID As Integer Implements DTE.LocaleID : ReadOnly Property WindowConfigurations As WindowConfigurations Implements DTE.WindowConfigurations
    ReadOnly Property Documents As Documents Implements DTE.Documents : ReadOnly Property Globals As Globals Implements DTE.Globals : ReadOnly Property StatusBar As StatusBar Implements DTE.StatusBar
    Property Unused3 As Boolean Implements DTE.UserControl, DTE.SuppressUI : ReadOnly Property ObjectExtenders As ObjectExtenders Implements DTE.ObjectExtenders : ReadOnly Property Find As Find Implements DTE.Find
    ReadOnly Property Mode As vsIDEMode Implements DTE.Mode : ReadOnly Property ItemOperations As ItemOperations Implements DTE.ItemOperations : ReadOnly Property UndoContext As UndoContext Implements DTE.UndoContext
    ReadOnly Property Macros As Macros Implements DTE.Macros : ReadOnly Property MacrosIDE As DTE Implements DTE.MacrosIDE : ReadOnly Property ContextAttributes As ContextAttributes Implements DTE.ContextAttributes
    ReadOnly Property SourceControl As SourceControl Implements DTE.SourceControl : ReadOnly Property Debugger As Debugger Implements DTE.Debugger
End Class

Public Class clsEvents
    Implements Events

    ''' <summary>The Click event of a command-bar control (the add-in's menu items).</summary>
    ReadOnly Property CommandBarEvents(ByVal oControl As Object) As CommandBarEvents Implements Events.CommandBarEvents
        Get
            Return New clsCommandBarEvents(CType(oControl, CommandBarControl))
        End Get
    End Property
    Function GetObject(Name As String) As Object Implements Events.GetObject
        Throw NotImplemented() : End Function
    ReadOnly Property CommandEvents(Optional Guid As String = "{00000000-0000-0000-0000-000000000000}", Optional ID As Integer = 0) As CommandEvents Implements Events.CommandEvents
        Get
            Throw NotImplemented() : End Get : End Property : ReadOnly Property SelectionEvents As SelectionEvents Implements Events.SelectionEvents : ReadOnly Property SolutionEvents As SolutionEvents Implements Events.SolutionEvents
    ReadOnly Property BuildEvents As BuildEvents Implements Events.BuildEvents
    ReadOnly Property WindowEvents(Optional WindowFilter As Window = Nothing) As WindowEvents Implements Events.WindowEvents
        Get
            Throw NotImplemented() : End Get : End Property
    ReadOnly Property OutputWindowEvents(Optional Pane As String = "") As OutputWindowEvents Implements Events.OutputWindowEvents
        Get
            Throw NotImplemented() : End Get : End Property : ReadOnly Property FindEvents As FindEvents Implements Events.FindEvents
    ReadOnly Property TaskListEvents(Optional Filter As String = "") As TaskListEvents Implements Events.TaskListEvents
        Get
            Throw NotImplemented() : End Get : End Property : ReadOnly Property DTEEvents As DTEEvents Implements Events.DTEEvents
    ReadOnly Property DocumentEvents(Optional Document As Document = Nothing) As DocumentEvents Implements Events.DocumentEvents
        Get
            Throw NotImplemented() : End Get : End Property : ReadOnly Property Unused1 As ProjectItemsEvents Implements Events.SolutionItemsEvents, Events.MiscFilesEvents
    ReadOnly Property DebuggerEvents As DebuggerEvents Implements Events.DebuggerEvents
    ReadOnly Property TextEditorEvents(Optional TextDocumentFilter As TextDocument = Nothing) As TextEditorEvents Implements Events.TextEditorEvents
        Get
            Throw NotImplemented() : End Get : End Property
End Class

''' <summary>Raises Click when its command-bar control is clicked (the control's Execute event).</summary>
Public Class clsCommandBarEvents
    Implements CommandBarEvents
    Public Event Click As _dispCommandBarControlEvents_ClickEventHandler Implements _dispCommandBarControlEvents_Event.Click

    Friend Sub New(ByVal oControl As CommandBarControl)
        AddHandler oControl.Execute, AddressOf Control_Execute
    End Sub

    Private Sub Control_Execute(ByVal oControl As CommandBarControl)
        ' Both flags start False and are dropped after the event is raised. Unlike Visual Studio,
        ' a handler that sets Handled or CancelDefault changes nothing.
        Dim bHandled As Boolean, bCancelDefault As Boolean
        RaiseEvent Click(oControl, bHandled, bCancelDefault)
    End Sub
End Class

Public Class clsAddIn
    Implements AddIn

    Friend Sub New(ByVal oDTE As DTE, ByVal oObject As Object, ByVal sProgId As String, ByVal sGuid As String)
        DTE = oDTE : [Object] = oObject : ProgID = sProgId : Guid = sGuid : Name = oObject.GetType().Assembly.GetName().Name
    End Sub

    ReadOnly Property DTE As DTE Implements AddIn.DTE : Property [Object] As Object Implements AddIn.[Object] : ReadOnly Property ProgID As String Implements AddIn.ProgID
    ReadOnly Property Guid As String Implements AddIn.Guid : ReadOnly Property Name As String Implements AddIn.Name : Property Connected As Boolean Implements AddIn.Connected
    Sub Remove() Implements AddIn.Remove
        Throw NotImplemented() : End Sub : Property Description As String Implements AddIn.Description : ReadOnly Property Collection As AddIns Implements AddIn.Collection
    ReadOnly Property SatelliteDllPath As String Implements AddIn.SatelliteDllPath
End Class

Public Class clsWindows
    Implements Windows
    Private m_oHost As frmHost
    Private m_colWindows As New List(Of Window)

    Friend Sub New(ByVal oDTE As DTE, ByVal oHost As frmHost)
        DTE = oDTE : Parent = oDTE : m_oHost = oHost
    End Sub

    ReadOnly Property DTE As DTE Implements Windows.DTE : ReadOnly Property Parent As DTE Implements Windows.Parent

    ''' <summary>
    ''' Counts only the tool windows made through CreateToolWindow. Visual Studio's Windows
    ''' collection also holds the IDE's own windows and open document windows.
    ''' </summary>
    ReadOnly Property Count As Integer Implements Windows.Count
        Get
            Return m_colWindows.Count
        End Get
    End Property

    Function Item(ByVal index As Object) As Window Implements Windows.Item
        Return ItemOf(m_colWindows, index)
    End Function

    Function GetEnumerator() As IEnumerator Implements Windows.GetEnumerator, IEnumerable.GetEnumerator
        Return m_colWindows.GetEnumerator()
    End Function

    ''' <summary>Creates the add-in's control whose ProgId or full name is ProgID (case ignored), hidden in the tool-window area.</summary>
    Function CreateToolWindow(ByVal AddInInst As AddIn, ByVal ProgID As String, ByVal Caption As String, ByVal GuidPosition As String, ByRef DocObj As Object) As Window Implements Windows.CreateToolWindow
        For Each oType As System.Type In AddInInst.Object.GetType().Assembly.GetExportedTypes()
            Dim oProgId As ProgIdAttribute = CType(Attribute.GetCustomAttribute(oType, GetType(ProgIdAttribute)), ProgIdAttribute)
            If String.Equals(oType.FullName, ProgID, StringComparison.OrdinalIgnoreCase) OrElse (oProgId IsNot Nothing AndAlso String.Equals(oProgId.Value, ProgID, StringComparison.OrdinalIgnoreCase)) Then
                DocObj = Activator.CreateInstance(oType)
                m_colWindows.Add(New clsWindow(m_oHost, Me, CType(DocObj, Control), Caption, GuidPosition))
                Return m_colWindows(m_colWindows.Count - 1)
            End If
        Next
        Return Nothing
    End Function
    Function CreateLinkedWindowFrame(Window1 As Window, Window2 As Window, Link As vsLinkedWindowType) As Window Implements Windows.CreateLinkedWindowFrame
        Throw NotImplemented() : End Function
End Class

''' <summary>A tool window: the add-in's control on a tab page of the host's tool-window area.</summary>
Public Class clsWindow
    Implements [Window]
    Private m_oHost As frmHost
    Private m_pgWindow As New TabPage

    Friend Sub New(ByVal oHost As frmHost, ByVal oCollection As Windows, ByVal oControl As Control, ByVal sCaption As String, ByVal sObjectKind As String)
        m_oHost = oHost : Collection = oCollection : DTE = oCollection.DTE : [Object] = oControl : ObjectKind = sObjectKind : Caption = sCaption
        m_pgWindow.Text = sCaption
        oControl.Dock = DockStyle.Fill
        m_pgWindow.Controls.Add(oControl)
    End Sub

    ReadOnly Property Collection As Windows Implements [Window].Collection : ReadOnly Property DTE As DTE Implements [Window].DTE : ReadOnly Property [Object] As Object Implements [Window].[Object]
    ReadOnly Property ObjectKind As String Implements [Window].ObjectKind : Property Caption As String Implements [Window].Caption

    Property Visible As Boolean Implements [Window].Visible
        Get
            Return m_oHost.tabToolWindows.TabPages.Contains(m_pgWindow)
        End Get
        Set(ByVal Value As Boolean)
            m_oHost.ShowToolWindow(m_pgWindow, Value)
        End Set
    End Property
    Sub Unused1() Implements [Window].SetFocus, [Window].Detach, [Window].Activate
        Throw NotImplemented() : End Sub
    Sub SetKind(eKind As vsWindowType) Implements [Window].SetKind
        Throw NotImplemented() : End Sub
    Sub Attach(lWindowHandle As IntPtr) Implements [Window].Attach
        Throw NotImplemented() : End Sub
    Sub Close(Optional SaveChanges As vsSaveChanges = vsSaveChanges.vsSaveChangesNo) Implements [Window].Close
        Throw NotImplemented() : End Sub
    Sub SetSelectionContainer(ByRef Objects As Object()) Implements [Window].SetSelectionContainer
        Throw NotImplemented() : End Sub
    Sub SetTabPicture(Picture As Object) Implements [Window].SetTabPicture
        Throw NotImplemented() : End Sub : Property Unused2 As Integer Implements [Window].Left, [Window].Top, [Window].Width, [Window].Height : Property WindowState As vsWindowState Implements [Window].WindowState
    ReadOnly Property [Type] As vsWindowType Implements [Window].[Type] : ReadOnly Property LinkedWindows As LinkedWindows Implements [Window].LinkedWindows
    ReadOnly Property LinkedWindowFrame As Window Implements [Window].LinkedWindowFrame : ReadOnly Property HWnd As IntPtr Implements [Window].HWnd : ReadOnly Property Kind As String Implements [Window].Kind
    ReadOnly Property DocumentData(Optional bstrWhichData As String = "") As Object Implements [Window].DocumentData
        Get
            Throw NotImplemented() : End Get : End Property : ReadOnly Property ProjectItem As ProjectItem Implements [Window].ProjectItem : ReadOnly Property Project As Project Implements [Window].Project
    ReadOnly Property Document As Document Implements [Window].Document : ReadOnly Property Selection As Object Implements [Window].Selection
    Property Unused3 As Boolean Implements [Window].Linkable, [Window].IsFloating, [Window].AutoHides : ReadOnly Property ContextAttributes As ContextAttributes Implements [Window].ContextAttributes
End Class

Public Class clsSelectedItems
    Implements SelectedItems
    Private m_colItems As New List(Of SelectedItem)

    Friend Sub New(ByVal oDTE As DTE, ByVal colTags As List(Of Object))
        DTE = oDTE : Parent = oDTE
        For Each oTag As Object In colTags
            m_colItems.Add(New clsSelectedItem(Me, oTag))
        Next
        Count = m_colItems.Count : MultiSelect = Count > 1
    End Sub

    ReadOnly Property DTE As DTE Implements SelectedItems.DTE : ReadOnly Property Parent As DTE Implements SelectedItems.Parent
    ReadOnly Property Count As Integer Implements SelectedItems.Count : ReadOnly Property MultiSelect As Boolean Implements SelectedItems.MultiSelect

    Function Item(ByVal index As Object) As SelectedItem Implements SelectedItems.Item
        Return ItemOf(m_colItems, index)
    End Function

    Function GetEnumerator() As IEnumerator Implements SelectedItems.GetEnumerator, IEnumerable.GetEnumerator
        Return m_colItems.GetEnumerator()
    End Function
    ReadOnly Property SelectionContainer As SelectionContainer Implements SelectedItems.SelectionContainer
End Class

''' <summary>A selected tree node: a project, a project item or the solution.</summary>
Public Class clsSelectedItem
    Implements SelectedItem

    Friend Sub New(ByVal oCollection As SelectedItems, ByVal oTag As Object)
        Collection = oCollection : DTE = oCollection.DTE : ProjectItem = TryCast(oTag, ProjectItem) : Project = TryCast(oTag, Project)
        Name = If(ProjectItem IsNot Nothing, ProjectItem.Name, If(Project IsNot Nothing, Project.Name, CType(oTag, clsSolution).m_sName))
    End Sub

    ReadOnly Property Collection As SelectedItems Implements SelectedItem.Collection : ReadOnly Property DTE As DTE Implements SelectedItem.DTE : ReadOnly Property Name As String Implements SelectedItem.Name
    ReadOnly Property Project As Project Implements SelectedItem.Project : ReadOnly Property ProjectItem As ProjectItem Implements SelectedItem.ProjectItem
    ReadOnly Property InfoCount As Short Implements SelectedItem.InfoCount
    ReadOnly Property Info(index As Short) As Object Implements SelectedItem.Info
        Get
            Throw NotImplemented() : End Get : End Property
End Class
