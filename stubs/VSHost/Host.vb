' Stand-in for Visual Studio, the add-in's host: a small IDE window over a folder of VB projects (menu bar,
' toolbars, solution tree, editor, tool-window area) whose EnvDTE objects (see DTE.vb, Solution.vb, Editor.vb,
' CodeModel.vb) are handed to the add-in. Start: VSHost.exe <solution folder>; the add-in VSNETcodePrint.dll is
' loaded from beside the program, found by its ProgId, connected on start and disconnected on close.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Extensibility

Public Module modHost
    Friend Const ADDIN_PROGID As String = "VSNETcodePrint.Connect"

    Public Sub Main(ByVal aArgs() As String)
        Dim sAddInPath As String = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "VSNETcodePrint.dll")
        Application.EnableVisualStyles()
        Dim oHost As New frmHost(If(aArgs.Length > 0, aArgs(0), Environment.CurrentDirectory))
        Try
            oHost.LoadAddIn(sAddInPath)
            AddHandler oHost.Shown, Sub() oHost.Connect()
        Catch ex As Exception
            ShowError(ex, sAddInPath)
        End Try
        Application.Run(oHost)
    End Sub

    ''' <summary>A path as Visual Studio reports it: every / turned into \.</summary>
    Friend Function WinPath(ByVal sPath As String) As String
        Return sPath.Replace("/", "\")
    End Function

    ''' <summary>A path as this machine's file system writes it.</summary>
    Friend Function LocalPath(ByVal sPath As String) As String
        Return Path.GetFullPath(sPath.Replace("\", Path.DirectorySeparatorChar))
    End Function

    ''' <summary>A member of an automation collection by its 1-based index or its name (case ignored).</summary>
    Friend Function ItemOf(Of T)(ByVal colItems As List(Of T), ByVal oIndex As Object) As T
        If Not TypeOf oIndex Is String Then Return colItems(CInt(oIndex) - 1)
        Dim lngFound As Integer = colItems.FindIndex(Function(oItem) String.Equals(CStr(CallByName(oItem, "Name", CallType.Get)), CStr(oIndex), StringComparison.OrdinalIgnoreCase))
        If lngFound < 0 Then Throw New ArgumentException(CStr(oIndex))
        Return colItems(lngFound)
    End Function

    ''' <summary>For the interface members the add-in never calls.</summary>
    Friend Function NotImplemented() As Exception
        Return New NotImplementedException()
    End Function

    Friend Sub ShowError(ByVal ex As Exception, Optional ByVal sDetail As String = "")
        Console.Error.WriteLine("VSHost: " & ex.ToString() & " " & sDetail)
        MsgBox(ex.Message & vbNewLine & sDetail, MsgBoxStyle.Critical, "VSHost")
    End Sub
End Module

''' <summary>The host window. Its public members are the user's own actions, for tests without Main.</summary>
Public Class frmHost
    Inherits Form
    Private m_oDTE As clsDTE
    Private m_oAddIn As clsAddIn
    Private m_colSelected As New List(Of TreeNode)

    Friend mnuMain As New MenuStrip
    Friend tscMain As New ToolStripContainer With {.Dock = DockStyle.Fill}
    Friend WithEvents trvSolution As New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False}
    Friend txtEditor As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .WordWrap = False, .HideSelection = False, .ScrollBars = ScrollBars.Both, .BackColor = SystemColors.Window, .Font = New Font(FontFamily.GenericMonospace, 10)}
    Friend tabToolWindows As New TabControl With {.Dock = DockStyle.Fill}
    Private splMain As New SplitContainer With {.Dock = DockStyle.Fill, .FixedPanel = FixedPanel.Panel1}
    Private splEditor As New SplitContainer With {.Dock = DockStyle.Fill, .FixedPanel = FixedPanel.Panel2, .Panel2Collapsed = True}

    Public Sub New(ByVal sSolutionFolder As String)
        Dim oSolutionNode As TreeNode
        Me.Size = New Size(1100, 760)
        splEditor.Panel1.Controls.Add(txtEditor)
        splEditor.Panel2.Controls.Add(tabToolWindows)
        splMain.Panel1.Controls.Add(trvSolution)
        splMain.Panel2.Controls.Add(splEditor)
        tscMain.ContentPanel.Controls.Add(splMain)
        Me.Controls.Add(tscMain)
        Me.Controls.Add(mnuMain)
        splMain.SplitterDistance = 220
        Me.MainMenuStrip = mnuMain
        CType(mnuMain.Items.Add("&File"), ToolStripMenuItem).DropDownItems.Add("E&xit", Nothing, Sub() Me.Close())
        m_oDTE = New clsDTE(Me, LocalPath(sSolutionFolder))
        Dim oSolution As clsSolution = CType(m_oDTE.Solution, clsSolution)
        Me.Text = oSolution.m_sName & " - VSHost"
        oSolutionNode = trvSolution.Nodes.Add("Solution '" & oSolution.m_sName & "' (" & oSolution.Count & " projects)")
        oSolutionNode.Tag = oSolution
        For Each oProject As clsProject In oSolution.Projects
            Dim oProjectNode As TreeNode = oSolutionNode.Nodes.Add(oProject.Name)
            oProjectNode.Tag = oProject
            AddItemNodes(oProjectNode, oProject.ProjectItems)
        Next
        trvSolution.ExpandAll()
    End Sub

    Public ReadOnly Property DTE As EnvDTE.DTE
        Get
            Return m_oDTE
        End Get
    End Property

    ''' <summary>The add-in as the host knows it; its Object is the add-in's Connect instance.</summary>
    Public ReadOnly Property AddIn As EnvDTE.AddIn
        Get
            Return m_oAddIn
        End Get
    End Property

    ''' <summary>Loads the add-in assembly and creates its class whose ProgId is VSNETcodePrint.Connect.</summary>
    Public Function LoadAddIn(ByVal sAssemblyPath As String) As Object
        For Each oType As Type In Assembly.LoadFrom(sAssemblyPath).GetExportedTypes()
            Dim oProgId As ProgIdAttribute = CType(Attribute.GetCustomAttribute(oType, GetType(ProgIdAttribute)), ProgIdAttribute)
            If oProgId IsNot Nothing AndAlso oProgId.Value = ADDIN_PROGID Then
                Dim oGuid As GuidAttribute = CType(Attribute.GetCustomAttribute(oType, GetType(GuidAttribute)), GuidAttribute)
                m_oAddIn = New clsAddIn(m_oDTE, Activator.CreateInstance(oType), ADDIN_PROGID, If(oGuid Is Nothing, "", "{" & oGuid.Value & "}"))
                Return m_oAddIn.Object
            End If
        Next
        Throw New TypeLoadException("No class with ProgId " & ADDIN_PROGID & " in " & sAssemblyPath)
    End Function

    ''' <summary>OnConnection then OnStartupComplete, as at the host's start.</summary>
    Public Sub Connect()
        Dim aCustom As Array = New Object() {}
        If m_oAddIn Is Nothing OrElse m_oAddIn.Connected Then Exit Sub
        Dim oConnect As IDTExtensibility2 = CType(m_oAddIn.Object, IDTExtensibility2)
        m_oAddIn.Connected = True
        oConnect.OnConnection(m_oDTE, ext_ConnectMode.ext_cm_Startup, m_oAddIn, aCustom)
        oConnect.OnStartupComplete(aCustom)
    End Sub

    ''' <summary>OnBeginShutdown then OnDisconnection, as at the host's close.</summary>
    Public Sub Disconnect()
        Dim aCustom As Array = New Object() {}
        If m_oAddIn Is Nothing OrElse Not m_oAddIn.Connected Then Exit Sub
        Dim oConnect As IDTExtensibility2 = CType(m_oAddIn.Object, IDTExtensibility2)
        m_oAddIn.Connected = False
        oConnect.OnBeginShutdown(aCustom)
        oConnect.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, aCustom)
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        Try
            Disconnect()
        Catch ex As Exception
            ShowError(ex, "Disconnect")
        End Try
        MyBase.OnFormClosing(e)
    End Sub

    ''' <summary>A node for each item, with a folder's own items under its node.</summary>
    Private Sub AddItemNodes(ByVal oParent As TreeNode, ByVal colItems As EnvDTE.ProjectItems)
        For Each oItem As clsProjectItem In colItems
            Dim oNode As TreeNode = oParent.Nodes.Add(oItem.Name)
            oNode.Tag = oItem
            AddItemNodes(oNode, oItem.ProjectItems)
        Next
    End Sub

    ''' <summary>Opens a file in the editor (a solution item or any file; relative to the solution folder) as the active document.</summary>
    Public Sub OpenFile(ByVal sPath As String)
        Dim sFile As String = LocalPath(Path.Combine(CType(m_oDTE.Solution, clsSolution).m_sFolder, sPath.Replace("\", Path.DirectorySeparatorChar)))
        Dim oItem As clsProjectItem = Nothing
        For Each oNode As TreeNode In AllNodes(trvSolution.Nodes)
            Dim oProjectItem As clsProjectItem = TryCast(oNode.Tag, clsProjectItem)
            If oProjectItem IsNot Nothing AndAlso String.Equals(oProjectItem.m_sPath, sFile, StringComparison.OrdinalIgnoreCase) Then oItem = oProjectItem
        Next
        Dim oBuffer As clsFileCodeModel = If(oItem Is Nothing, New clsFileCodeModel(Nothing, sFile), oItem.Buffer())
        txtEditor.Lines = oBuffer.m_aLines
        m_oDTE.ActiveDocument = New clsDocument(m_oDTE, Me, oItem, oBuffer)
        SetSelection(1, 1, 1, 1)
    End Sub

    ''' <summary>Closes the active document: the add-in then works from the selected projects.</summary>
    Public Sub CloseFile()
        m_oDTE.ActiveDocument = Nothing
        txtEditor.Clear()
    End Sub

    ''' <summary>Selects text from (line, column) to (line, column), all 1-based; the caret ends at the second point.</summary>
    Public Sub SetSelection(ByVal lngStartLine As Integer, ByVal lngStartColumn As Integer, ByVal lngEndLine As Integer, ByVal lngEndColumn As Integer)
        Dim lngStart As Integer = txtEditor.GetFirstCharIndexFromLine(lngStartLine - 1) + lngStartColumn - 1
        Dim lngEnd As Integer = txtEditor.GetFirstCharIndexFromLine(lngEndLine - 1) + lngEndColumn - 1
        txtEditor.Select(Min(lngStart, lngEnd), Abs(lngEnd - lngStart))
        txtEditor.ScrollToCaret()
    End Sub

    ''' <summary>The editor's selection as {start line, start column, end line, end column}, 1-based.</summary>
    Friend Function GetSelection() As Integer()
        Dim aSelection(3) As Integer
        Dim lngIndex As Integer = txtEditor.SelectionStart
        Dim lngLines As Integer = txtEditor.Lines.Length
        For i As Integer = 0 To 2 Step 2
            ' Counted with GetFirstCharIndexFromLine: Mono's GetLineFromCharIndex answers one line too far.
            aSelection(i) = 1
            Do While aSelection(i) < lngLines AndAlso txtEditor.GetFirstCharIndexFromLine(aSelection(i)) <= lngIndex
                aSelection(i) += 1
            Loop
            aSelection(i + 1) = lngIndex - txtEditor.GetFirstCharIndexFromLine(aSelection(i) - 1) + 1
            lngIndex = txtEditor.SelectionStart + txtEditor.SelectionLength
        Next
        Return aSelection
    End Function

    ''' <summary>Selects solution-tree nodes by their text (project or item names); none clears the selection.</summary>
    Public Sub SelectItems(ByVal ParamArray aNames() As String)
        m_colSelected.Clear()
        For Each sName As String In aNames
            For Each oNode As TreeNode In AllNodes(trvSolution.Nodes)
                If String.Equals(oNode.Text, sName, StringComparison.OrdinalIgnoreCase) Then m_colSelected.Add(oNode)
            Next
        Next
        ShowSelection()
    End Sub

    ''' <summary>The tags (clsProject, clsProjectItem, clsSolution) of the selected tree nodes.</summary>
    Friend Function SelectedTags() As List(Of Object)
        Return m_colSelected.ConvertAll(Function(oNode) oNode.Tag)
    End Function

    ''' <summary>Shows a tool window's control in the tool-window area, or takes it away.</summary>
    Friend Sub ShowToolWindow(ByVal pgWindow As TabPage, ByVal bVisible As Boolean)
        If bVisible AndAlso Not tabToolWindows.TabPages.Contains(pgWindow) Then tabToolWindows.TabPages.Add(pgWindow)
        If Not bVisible Then tabToolWindows.TabPages.Remove(pgWindow)
        If bVisible Then tabToolWindows.SelectedTab = pgWindow
        If splEditor.Panel2Collapsed AndAlso bVisible Then
            splEditor.Panel2Collapsed = False
            splEditor.SplitterDistance = Max(splEditor.Width - 380, 100)
        End If
        splEditor.Panel2Collapsed = (tabToolWindows.TabCount = 0)
    End Sub

    Private Function AllNodes(ByVal colNodes As TreeNodeCollection) As List(Of TreeNode)
        Dim colAll As New List(Of TreeNode)
        For Each oNode As TreeNode In colNodes
            colAll.Add(oNode)
            colAll.AddRange(AllNodes(oNode.Nodes))
        Next
        Return colAll
    End Function

    Private Sub ShowSelection()
        For Each oNode As TreeNode In AllNodes(trvSolution.Nodes)
            oNode.BackColor = If(m_colSelected.Contains(oNode), SystemColors.Highlight, trvSolution.BackColor)
            oNode.ForeColor = If(m_colSelected.Contains(oNode), SystemColors.HighlightText, trvSolution.ForeColor)
        Next
    End Sub

    ''' <summary>A click selects one node; Ctrl+click adds it to the selection or takes it out.</summary>
    Private Sub trvSolution_NodeMouseClick(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs) Handles trvSolution.NodeMouseClick
        If (Control.ModifierKeys And Keys.Control) = 0 Then m_colSelected.Clear()
        If m_colSelected.Contains(e.Node) Then m_colSelected.Remove(e.Node) Else m_colSelected.Add(e.Node)
        ShowSelection()
    End Sub

    Private Sub trvSolution_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs) Handles trvSolution.NodeMouseDoubleClick
        Try
            If TypeOf e.Node.Tag Is clsProjectItem AndAlso File.Exists(CType(e.Node.Tag, clsProjectItem).m_sPath) Then OpenFile(CType(e.Node.Tag, clsProjectItem).m_sPath)
        Catch ex As Exception
            ShowError(ex, e.Node.Text)
        End Try
    End Sub
End Class
