Imports System.Reflection

''' <summary>The Custom Selection tool window: its tree, its checks, its toolbars and its selection files.</summary>
Public Class CustomSelectionTests

    ''' <summary>The tree node under the solution node reached by the texts, e.g. Node("Sample", "Program.vb").</summary>
    Private Function Node(ByVal ParamArray aPath() As String) As TreeNode
        Dim oNode As TreeNode = g_objCustomSelection.trwSolution.Nodes(0)
        For Each sText As String In aPath
            oNode = oNode.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = sText)
        Next
        Return oNode
    End Function

    ''' <summary>What a click on a button of the old-style ToolBar raises: its ButtonClick event.</summary>
    Private Sub Click(ByVal oBar As ToolBar, ByVal oButton As ToolBarButton)
        GetType(ToolBar).GetMethod("OnButtonClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oBar, {New ToolBarButtonClickEventArgs(oButton)})
        Application.DoEvents()
    End Sub

    Private Function CheckedPaths() As List(Of String)
        Dim colPaths As New List(Of String)
        Dim oAdd As Action(Of TreeNode) = Sub(n)
                                              If n.Checked Then colPaths.Add(n.FullPath)
                                              For Each c As TreeNode In n.Nodes : oAdd(c) : Next
                                          End Sub
        oAdd(g_objCustomSelection.trwSolution.Nodes(0))
        Return colPaths
    End Function

    ''' <summary>Answers the open or save file dialog as a user would: types the name, then its OK button is clicked.</summary>
    Private Function TypeFileName(ByVal sFile As String) As Func(Of Form, Boolean)
        Return Function(oForm)
                   Dim oName As ComboBox = oForm.Controls.OfType(Of ComboBox)().FirstOrDefault(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown)
                   If oName IsNot Nothing Then oName.Text = sFile
                   Return False
               End Function
    End Function

    ''' <summary>Clears the checks with Refresh and hides the window again, as the host left it.</summary>
    Private Sub CloseWindow()
        Click(g_objCustomSelection.tbrBottom, g_objCustomSelection.btnRefresh)
        g_wndCustomSelection.Visible = False
    End Sub

    <Fact>
    Public Sub CheckedMembersAreTheOnesPreviewed()
        Dim pwSaved As enPrintWhat = g_objOptions.PrintWhat
        Try
            ClosePreviews()
            ClickMenu("Custom Selection")
            Assert.True(g_wndCustomSelection.Visible)
            Dim nClass As TreeNode = Node("Sample", "Inventory.vb", "StockItem (Class)")
            nClass.Checked = True
            Assert.True(nClass.Nodes.Cast(Of TreeNode)().All(Function(n) n.Checked))
            Node("Sample", "Inventory.vb", "StockItem (Class)", "Quantity (Property)").Checked = False
            Node("Sample", "Inventory.vb", "StockItem (Class)", "Status (Function)").Checked = False
            Assert.False(nClass.Checked)
            Node("Sample", "Reports.vb", "WriteReport (Function)").Checked = True
            ' A file in a folder, and the second class of its file.
            Node("Sample", "Supplier.vb", "DeliveryDays (Function)").Checked = True
            Click(g_objCustomSelection.tbrTop, g_objCustomSelection.btnPreview)
            Assert.True(Holds(g_vsPrinter, "PriceWithTax") And Holds(g_vsPrinter, "m_decPrice") And Holds(g_vsPrinter, "WriteReport") And Holds(g_vsPrinter, "DeliveryDays"))
            Assert.False(Holds(g_vsPrinter, "m_lngQuantity") Or Holds(g_vsPrinter, "TotalValue") Or Holds(g_vsPrinter, "REPORT_WIDTH"))
        Finally
            ClosePreviews()
            g_objOptions.PrintWhat = pwSaved
            CloseWindow()
        End Try
    End Sub

    <Fact>
    Public Sub SavedSelectionIsRestoredAfterRefresh()
        Dim sFile As String = Path.Combine(SolutionFolder, "Selection.ssl")
        Try
            ClickMenu("Custom Selection")
            Node("Sample", "Program.vb").Checked = True
            Node("Sample", "Inventory.vb", "Warehouse (Class)", "Take (Function)").Checked = True
            Dim colChecked As List(Of String) = CheckedPaths()
            DialogHandler = TypeFileName(sFile)
            Click(g_objCustomSelection.tbrBottom, g_objCustomSelection.btnSave)
            Assert.Equal(colChecked, File.ReadAllLines(sFile).ToList())
            ' Two overloads of a method share their node path, so a saved line may come twice.
            File.AppendAllText(sFile, colChecked.Last() & vbCrLf)
            Click(g_objCustomSelection.tbrBottom, g_objCustomSelection.btnRefresh)
            Assert.Empty(CheckedPaths())
            Assert.Equal(4, Node("Sample").Nodes.Count)
            DialogHandler = TypeFileName(sFile)
            Click(g_objCustomSelection.tbrBottom, g_objCustomSelection.btnRestore)
            Assert.Equal(colChecked, CheckedPaths())
        Finally
            DialogHandler = Nothing
            CloseWindow()
        End Try
    End Sub
    <Fact>
    Public Sub OptionsButtonOpensTheOptionsDialog()
        ClickMenu("Custom Selection")
        DialogsSeen.Clear()
        DialogHandler = Function(oForm)
                            oForm.DialogResult = DialogResult.Cancel
                            Return True
                        End Function
        Click(g_objCustomSelection.tbrTop, g_objCustomSelection.btnOptions)
        DialogHandler = Nothing
        g_wndCustomSelection.Visible = False
        Assert.True(DialogsSeen.Exists(Function(s) s.StartsWith("frmOptions")), String.Join(vbLf, DialogsSeen))
    End Sub
End Class
