' Shows the open solution as a tree of projects, code files, namespaces, classes and their
' functions and properties, with a checkbox on each node, and turns the checked functions and
' properties into output. LoadSolution rebuilds the tree from the environment objects and stores
' each element in its node's Tag. The Load and VisibleChanged handlers and the Refresh button
' start that rebuild. Checking a node checks all its descendants and unchecks its ancestors, and
' the busy flag guards this cascade. The top toolbar gathers the checked members in tree order for
' the code processor, while the bottom toolbar saves checked node paths to a text file and
' restores them by path. Option Compare Text makes string comparisons here ignore case, including
' the Select Case on button tags.
Option Compare Text
Option Explicit On 

Imports EnvDTE

Public Class CustomSelection
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Passed as the component part of every trace context set in this control.
    ''' </summary>
    Private Const COMPONENT_NAME As String = "CustomSelection"

    Private m_Members As New Hashtable

#Region "Private functions"

    ''' <summary>
    ''' Asks for a target file, with the .ssl filter preselected, then writes the checked nodes of
    ''' the whole tree to it as one full path per line.
    ''' </summary>
    Private Sub SaveSelection()
        Try
            Dim sFullFileName As String
            Dim nFile As Integer
            Dim aFileNumbers(0) As Integer
            g_objTrace.SetContext(COMPONENT_NAME, "SaveSelection")

            With dlgSaveFile
                .Filter = "All Files (*.*)|*.*|Saved Selection File (*.ssl)|*.ssl"
                .FilterIndex = 2
                .DefaultExt = "ssl"
                .CheckPathExists = True
                .FileName = "VSNETcodePrint"

                If .ShowDialog() = DialogResult.OK Then
                    sFullFileName = .FileName
                End If
            End With

            ' If the dialog is cancelled, sFullFileName stays Nothing, and VB treats Nothing as
            ' equal to "", so nothing is written.
            If sFullFileName <> "" Then
                nFile = FreeFile()
                FileOpen(nFile, sFullFileName, OpenMode.Output)
                ' Starts at the root node, so the tree must already be loaded; with an empty tree,
                ' Nodes(0) throws and ShowError reports it.
                SaveNode(trwSolution.Nodes(0), nFile)

                aFileNumbers(0) = nFile
                ' FileClose takes an array of file numbers, so the single open number is wrapped
                ' in a one-element array.
                FileClose(aFileNumbers)
            End If


        Catch oExcept As Exception
            Dim Method As String

            ShowError(oExcept, Method)
        End Try

    End Sub

    ''' <summary>
    ''' Walks depth first, parent before children, writing FullPath for each checked node. FullPath
    ''' joins the node texts from the root with the tree's path separator, so a saved line matches
    ''' only a node whose whole chain of labels is unchanged.
    ''' </summary>
    Private Sub SaveNode(node As TreeNode, FileNumber As Integer)
        Try
            Dim Method As String
            Dim n As TreeNode

            g_objTrace.SetContext(COMPONENT_NAME, "SaveNode")

            If node.Checked Then
                PrintLine(FileNumber, node.FullPath)
            End If

            For Each n In node.Nodes
                SaveNode(n, FileNumber)
            Next

        Catch oExcept As Exception
            Dim Method As String
            ShowError(oExcept, Method)
        End Try

    End Sub

    ''' <summary>
    ''' Reads the chosen file into a set of paths, then sets the checkbox of every node in the tree
    ''' from that set. Nodes whose path is absent are unchecked, so the restore replaces the current
    ''' selection rather than adding to it.
    ''' </summary>
    Private Sub RestoreSelection()
        Dim sltCheckedNodes As New Hashtable()
        Try
            Dim sFullFileName As String
            Dim sLine As String
            Dim nFile As Integer
            Dim aFileNumbers(0) As Integer
            g_objTrace.SetContext(COMPONENT_NAME, "RestoreSelection")

            With dlgOpenFile
                .Filter = "All Files (*.*)|*.*|Saved Selection File (*.ssl)|*.ssl"
                .FilterIndex = 2
                .DefaultExt = "ssl"
                .CheckFileExists = True
                .FileName = "VSNetcodePrint.ssl"

                If .ShowDialog() = DialogResult.OK Then
                    sFullFileName = .FileName
                End If
            End With

            If sFullFileName <> "" Then
                nFile = FreeFile()
                FileOpen(nFile, sFullFileName, OpenMode.Input)

                While Not EOF(nFile)
                    sLine = LineInput(nFile)
                    ' Overloads share one node path, so a line may come twice; it is kept once.
                    sltCheckedNodes(sLine) = sLine
                End While

                aFileNumbers(0) = nFile
                FileClose(aFileNumbers)

                ' Runs only after the file is closed and the whole set is built, so each node is
                ' checked against every saved path.
                CheckNodes(trwSolution.Nodes(0), sltCheckedNodes)
            End If


        Catch oExcept As Exception
            Dim Method As String

            ShowError(oExcept, Method)
        End Try

    End Sub

    ''' <summary>
    ''' Sets each node's Checked to whether its FullPath is a key of the set, recursing through all
    ''' descendants. Changing Checked raises AfterCheck, so the cascade in trwSolution_AfterCheck
    ''' also runs during a restore.
    ''' </summary>
    Private Sub CheckNodes(node As TreeNode, CheckedNodes As Hashtable)
        Try

            Dim Method As String
            Dim n As TreeNode

            g_objTrace.SetContext(COMPONENT_NAME, "CheckNodes")

            If CheckedNodes.ContainsKey(node.FullPath) Then
                node.Checked = True
            Else
                node.Checked = False
            End If

            For Each n In node.Nodes
                CheckNodes(n, CheckedNodes)
            Next

        Catch oExcept As Exception
            Dim Method As String

            ShowError(oExcept, Method)
        End Try

    End Sub

    ''' <summary>
    ''' Clears and rebuilds the tree. A root node named after the solution gets the projects beneath
    ''' it, then the root is expanded.
    ''' </summary>
    Private Sub LoadSolution(Solution As Solution)
        Dim sLoadSolutionName As String = Solution.FullName
        Try

            Dim i As Integer
            Dim sName As String
            Dim Method As String
            Dim n As TreeNode
            Dim projs As EnvDTE.Projects

            g_objTrace.SetContext(COMPONENT_NAME, "LoadSolution")

            With trwSolution

                ' BeginUpdate suspends redrawing while nodes are added. Every exit path must reach
                ' EndUpdate, which is why the early exit below calls it first.
                .BeginUpdate()

                .Nodes.Clear()

                ' With no solution open, FullName holds no backslash, so i is -1 and loading stops
                ' with an empty tree.
                i = sLoadSolutionName.LastIndexOf("\")
                If i = -1 Then
                    MsgBox("There is no Solution open for loading", MsgBoxStyle.Critical)
                    .EndUpdate()
                    Exit Sub
                End If

                ' Substring(i) keeps the backslash. For "C:\Src\App.sln", i is 6 and sName is
                ' "\App.sln".
                sName = sLoadSolutionName.Substring(i)
                sLoadSolutionName = Before(sName, ".")

                n = .Nodes.Add("Solution """ & sLoadSolutionName & """")
                ' ImageIndex and SelectedImageIndex are set to the same image-list position
                ' throughout, so a node's icon does not change when it is selected.
                n.ImageIndex = 7
                n.SelectedImageIndex = 7
                ' Each node's Tag holds the object it was built from. RecurseChildren and
                ' RecurseParents later decide what a node is by the type of its Tag.
                n.Tag = Solution

                ' The project list comes from the environment object "VBProjects", not from the
                ' Solution argument.
                projs = CType(g_objDTE.GetObject("VBProjects"), EnvDTE.Projects)
                LoadProjects(n, projs)

                n.Expand()

                .EndUpdate()
            End With
        Catch oExcept As Exception
            Dim Method As String

            ShowError(oExcept, Method)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one node per project. After each project, the global cancel flag is checked, and a set
    ''' flag stops the loop while keeping the projects already added.
    ''' </summary>
    Private Sub LoadProjects(ParentNode As TreeNode, Projects As Projects)
        Try
            Dim Method As String
            Dim p As EnvDTE.Project

            g_objTrace.SetContext(COMPONENT_NAME, "LoadProjects")

            With trwSolution
                For Each p In Projects
                    LoadProject(ParentNode, p)
                    If g_fCancelPrinting Then Exit For
                Next
            End With

        Catch oExcept As Exception
            Dim Method As String

            ShowError(oExcept, Method)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a project node, loads each of its items beneath it, stops early when the cancel flag is
    ''' set, and expands the node.
    ''' </summary>
    Private Sub LoadProject(ParentNode As TreeNode, Project As EnvDTE.Project)
        Try
            Dim Method As String
            Dim pi As ProjectItem
            Dim ns As EnvDTE.FileCodeModel
            Dim l As Long
            Dim n As TreeNode

            g_objTrace.SetContext(COMPONENT_NAME, "LoadProject")

            n = ParentNode.Nodes.Add(Project.Name)
            n.Tag = Project
            n.ImageIndex = 5
            n.SelectedImageIndex = 5

            For Each pi In Project.ProjectItems
                LoadProjectItem(n, pi)
                If g_fCancelPrinting Then Exit For
            Next

            n.Expand()


        Catch oExcept As Exception
            Dim Method As String

            ShowError(oExcept, Method)
        End Try

    End Sub

    ''' <summary>
    ''' Turns one project item into a file node holding its namespaces and types. Items without a
    ''' code model are treated as containers and searched recursively.
    ''' </summary>
    Private Sub LoadProjectItem(ParentNode As TreeNode, ProjectItem As ProjectItem)
        Try
            Dim Method As String
            Dim n As TreeNode

            g_objTrace.SetContext(COMPONENT_NAME, "LoadProjectItem")

            If ProjectItem Is Nothing Then
                Exit Sub
            End If

            If ProjectItem.FileCodeModel Is Nothing Then
                ' A folder has no code model: its own items are loaded in its place.
                For Each oItem As ProjectItem In ProjectItem.ProjectItems
                    LoadProjectItem(ParentNode, oItem)
                Next
                Exit Sub
            End If

            Dim els As CodeElements = ProjectItem.FileCodeModel.CodeElements

            Dim el As EnvDTE.CodeElement

            ' This inner handler shows only the error text and skips the rest of this file, while
            ' the caller goes on with the next item.
            Try
                If els.Count > 0 Then
                    ' Every top-level namespace and type of the file is loaded; its option and
                    ' imports statements are not. Files without a code model or with no elements
                    ' get no node.
                    n = ParentNode.Nodes.Add(ProjectItem.Name)
                    n.ForeColor = Color.Blue
                    n.Tag = ProjectItem
                    n.ImageIndex = 1
                    n.SelectedImageIndex = 1
                    For Each el In els
                        If TypeOf el Is CodeNamespace Or el.IsCodeType Then LoadCodeElement(n, el)
                    Next
                    n.Expand()
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try


        Catch oExcept As Exception
            Dim Method As String

            ShowError(oExcept, Method)
        End Try

    End Sub

    ''' <summary>
    ''' Passes the element to LoadClass with the file node as parent. The top-level element gets no
    ''' node of its own, so its members and nested types appear directly under the file.
    ''' </summary>
    Private Sub LoadCodeElement(ParentNode As TreeNode, CodeElement As CodeElement)
        Try
            Dim Method As String

            g_objTrace.SetContext(COMPONENT_NAME, "LoadCodeElement")

            LoadClass(ParentNode, CodeElement)

        Catch oExcept As Exception
            Dim Method As String
            ShowError(oExcept, Method)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one node per function and one per property of a code type, labelled as name plus kind.
    ''' Variables, events and other member kinds get no node, and nested types are left to
    ''' LoadClass.
    ''' </summary>
    Private Sub LoadMembers(ParentNode As TreeNode, CodeElement As CodeElement)
        Try
            Dim Method As String
            Dim [Class] As CodeType
            Dim Member As CodeElement
            Dim Function1 As CodeFunction
            Dim Property1 As CodeProperty
            Dim n As TreeNode

            g_objTrace.SetContext(COMPONENT_NAME, "getMembers")
            If CodeElement.IsCodeType Then
                [Class] = CType(CodeElement, CodeType)
                For Each Member In [Class].Members
                    If Member.Kind = vsCMElement.vsCMElementFunction Then
                        Function1 = CType(Member, CodeFunction)
                        ' Kind.ToString gives the enum name, such as vsCMElementFunction, which
                        ' getKindString hands to After together with the prefix vsCMElement.
                        n = ParentNode.Nodes.Add(Function1.Name & " (" & getKindString(Function1.Kind.ToString) & ")")
                        n.Tag = Function1
                        n.ImageIndex = 2
                        n.SelectedImageIndex = 2
                    ElseIf Member.Kind = vsCMElement.vsCMElementProperty Then
                        Property1 = CType(Member, CodeProperty)
                        n = ParentNode.Nodes.Add(Property1.Name & " (" & getKindString(Property1.Kind.ToString) & ")")
                        n.Tag = Property1
                        n.ImageIndex = 6
                        n.SelectedImageIndex = 6
                    End If
                Next
            End If

        Catch oExcept As Exception
            Dim Method As String

            ShowError(oExcept, Method)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the text of a vsCMElement enum name and returns what After yields for it with the
    ''' prefix "vsCMElement".
    ''' </summary>
    Private Function getKindString(kind As String) As String
        Return After(kind, "vsCMElement")
    End Function

    ''' <summary>
    ''' Loads functions and properties only for CodeClass elements, then adds a blue node for each
    ''' nested namespace or class and recurses into it. Elements of other type kinds contribute only
    ''' their nested namespaces and classes.
    ''' </summary>
    Private Sub LoadClass(ParentNode As TreeNode, ct As CodeElement)
        Try
            Dim nd As CodeElement
            Dim ans As CodeNamespace
            Dim Method As String
            Dim n As TreeNode
            g_objTrace.SetContext(COMPONENT_NAME, "LoadClass")
            If TypeOf ct Is CodeClass Then
                LoadMembers(ParentNode, ct)
            End If
            ' ct is typed as CodeElement, so members is resolved late-bound on the underlying
            ' object. An element without that property throws, and ShowError reports it.
            For Each nd In ct.members
                If TypeOf nd Is CodeNamespace Or TypeOf nd Is CodeClass Then
                    n = ParentNode.Nodes.Add(nd.Name & " (" & getKindString(nd.Kind.ToString) & ")")
                    n.ForeColor = Color.Blue
                    n.Tag = nd
                    n.ImageIndex = 0
                    n.SelectedImageIndex = 0
                    LoadClass(n, nd)
                End If
            Next
        Catch oExcept As Exception
            Dim Method As String

            ShowError(oExcept, Method)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the given state on the node and every descendant, so checking a file or class selects
    ''' all of its functions and properties.
    ''' </summary>
    Private Sub CheckChildren(n As TreeNode, Checked As Boolean)
        Try
            Dim Method As String
            Dim c As TreeNode

            g_objTrace.SetContext(COMPONENT_NAME, "CheckChildren")

            n.Checked = Checked
            For Each c In n.Nodes
                CheckChildren(c, Checked)
            Next


        Catch oExcept As Exception
            Dim Method As String

            ShowError(oExcept, Method)
        End Try
    End Sub

    ''' <summary>
    ''' The Checked argument is only passed upward. Each node from n to the root is set to False, so
    ''' no ancestor stays checked once one of its descendants changes.
    ''' </summary>
    Private Sub CheckParents(n As TreeNode, Checked As Boolean)
        Try
            Dim Method As String
            g_objTrace.SetContext(COMPONENT_NAME, "CheckParents")
            If Not n Is Nothing Then
                n.Checked = False
                If Not IsNothing(n.Parent) Then
                    CheckParents(n.Parent, Checked)
                End If
            End If
        Catch oExcept As Exception
            Dim Method As String
            ShowError(oExcept, Method)
        End Try
    End Sub

    ''' <summary>
    ''' Collects, in depth-first tree order, the Tag of each checked node holding a CodeFunction or
    ''' CodeProperty. Checked file, class and namespace nodes add nothing themselves and count only
    ''' through their checked descendants.
    ''' </summary>
    Private Sub RecurseChildren(n As TreeNode, Members As Collection)
        Try
            Dim Method As String
            Dim c As TreeNode

            g_objTrace.SetContext(COMPONENT_NAME, "RecurseChildren")

            If n.Checked Then
                If TypeOf n.Tag Is CodeFunction Or TypeOf n.Tag Is CodeProperty Then
                    Members.Add(n.Tag)
                End If
            End If

            For Each c In n.Nodes
                RecurseChildren(c, Members)
            Next

        Catch oExcept As Exception
            Dim Method As String

            ShowError(oExcept, Method)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a debug line for the node and then for each ancestor up to the root, with a prefix
    ''' chosen by the type of the Tag. For any other Tag type, s stays Nothing and only the node
    ''' text follows.
    ''' </summary>
    Private Sub RecurseParents(n As TreeNode)
        Try
            Dim Method As String
            Dim s As String

            g_objTrace.SetContext(COMPONENT_NAME, "RecurseParents")

            If TypeOf n.Tag Is CodeElement Then
                Dim ce As CodeElement = CType(n.Tag, CodeElement)

                If TypeOf ce Is CodeFunction Then
                    Dim cf As CodeFunction = CType(ce, CodeFunction)

                    s = "Function: " & cf.Name
                ElseIf TypeOf ce Is CodeProperty Then
                    Dim cp As CodeProperty = CType(ce, CodeProperty)

                    s = "Property: " & cp.Name
                End If

            ElseIf TypeOf n.Tag Is ProjectItem Then
                Dim i As ProjectItem = CType(n.Tag, ProjectItem)

                s = "ProjectItem: " & i.Name

            ElseIf TypeOf n.Tag Is String Then
                s = "String: " & n.Tag
            End If

            System.Diagnostics.Debug.WriteLine(s & " " & n.Text)

            If Not IsNothing(n.Parent) Then
                RecurseParents(n.Parent)
            End If

        Catch oExcept As Exception
            Dim Method As String

            ShowError(oExcept, Method)
        End Try
    End Sub


#End Region

#Region "Handlers"

    ''' <summary>
    ''' Builds the tree when the control first loads.
    ''' </summary>
    Private Sub CustomSelection_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        RefreshTreeView()
    End Sub

    ''' <summary>
    ''' Rebuilds the tree only when it is empty, for example when no solution was open at the
    ''' previous load, so existing checks survive hiding and showing.
    ''' </summary>
    Private Sub CustomSelection_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged

        If trwSolution.Nodes.Count = 0 Then
            RefreshTreeView()
        End If
    End Sub


    ''' <summary>
    ''' True while trwSolution_AfterCheck is cascading. The cascade sets Checked on other nodes,
    ''' which raises AfterCheck again, and this flag makes those nested calls return at once.
    ''' </summary>
    Private busy As Boolean

    Private Sub trwSolution_AfterCheck(sender As Object, e As System.Windows.Forms.TreeViewEventArgs) Handles trwSolution.AfterCheck
        If busy Then Exit Sub

        busy = True

        Dim n As TreeNode = e.Node

        CheckChildren(n, n.Checked)
        ' For the root node, Parent is Nothing, which CheckParents accepts and ignores.
        CheckParents(n.Parent, False)

        busy = False

    End Sub

#End Region

    ''' <summary>
    ''' Options opens the options dialog and produces no output. Print, Preview and Export choose
    ''' the output type, switch the options to custom selection, and pass the checked functions and
    ''' properties to the code processor.
    ''' </summary>
    Private Sub tbrTop_ButtonClick(sender As Object, e As ToolBarButtonClickEventArgs) Handles tbrTop.ButtonClick
        Try
            Dim Method As String
            Dim ot As enOutputType
            Dim m As Collection

            g_objTrace.SetContext(COMPONENT_NAME, "tbrTop_ButtonClick")

            Select Case e.Button.Tag
                Case "Options"
                    g_frmOptions.ShowDialog()
                    Exit Sub

                Case "Print"
                    ot = enOutputType.otPrint

                Case "Preview"
                    ot = enOutputType.otPreview

                Case "Export"
                    ot = enOutputType.otExport
            End Select

            g_objOptions.PrintWhat = enPrintWhat.pwCustomSelection

            m = New Collection

            ' Gathers from the root, so the tree must be loaded; Nodes(0) throws on an empty tree.
            RecurseChildren(trwSolution.Nodes(0), m)

            g_objCodeProcessor.OutputSourceCode(ot, m)

        Catch oExcept As Exception
            Dim Method As String

            ShowError(oExcept, Method)
        End Try

    End Sub

    ''' <summary>
    ''' Refresh rebuilds the tree from the solution, which clears all current checks. Save and
    ''' Restore write the selection to a file and read it back.
    ''' </summary>
    Private Sub tbrBottom_ButtonClick(sender As Object, e As ToolBarButtonClickEventArgs) Handles tbrBottom.ButtonClick
        Try
            Dim Method As String
            g_objTrace.SetContext(COMPONENT_NAME, "tbrBottom_ButtonClick")

            Select Case e.Button.Tag
                Case "Refresh"
                    RefreshTreeView()

                Case "Save"
                    SaveSelection()

                Case "Restore"
                    RestoreSelection()

            End Select

        Catch oExcept As Exception
            Dim Method As String

            ShowError(oExcept, Method)
        End Try

    End Sub

    ''' <summary>
    ''' Reloads from the solution currently open in the environment, discarding every existing node
    ''' and check.
    ''' </summary>
    Private Sub RefreshTreeView()
        LoadSolution(g_objDTE.Solution)
    End Sub

    ''' <summary>
    ''' Writes the full path of the newly selected node to the debug output.
    ''' </summary>
    Private Sub trwSolution_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles trwSolution.AfterSelect
        System.Diagnostics.Debug.WriteLine(trwSolution.SelectedNode.FullPath.ToString)
    End Sub
End Class
