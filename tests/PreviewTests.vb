''' <summary>Preview of each scope, through the add-in's own output run in the Visual Studio stand-in.</summary>
Public Class PreviewTests

    <Fact>
    Public Sub PreviewOfCurrentProcedureShowsTheNagFirstAndOnlyThatProcedure()
        ' The caret sits in a procedure that uses decPrice but not m_lngQuantity.
        OpenAt("Inventory.vb", "m_sCode = sCode")
        Dim oPrinter = Output(enOutputType.otPreview, enPrintWhat.pwCurrentProcedure)
        Assert.True(Seen("evaluation copy"), String.Join(vbLf, DialogsSeen))
        Assert.True(Holds(oPrinter, "decPrice"))
        Assert.False(Holds(oPrinter, "m_lngQuantity"))
        With Application.OpenForms.OfType(Of frmPreview)().Single()
            Assert.True(.Visible)
            ' The window's left and top open the saved coordinates, so the preview was placed from
            ' the saved option.
            Assert.StartsWith(.Left & "," & .Top & ",", g_objOptions.PreviewWindowCoordinates)
        End With
    End Sub

    ''' <summary>A second output asked for while the nag of the first is up is refused, and the first goes on.</summary>
    <Fact>
    Public Sub OutputAskedDuringARunIsRefusedAndTheRunGoesOn()
        OpenAt("Program.vb")
        ClosePreviews()
        CType(ToolbarItem("Print What?"), ToolStripComboBox).SelectedItem = "Current ProjectItem"
        DialogsSeen.Clear()
        DialogHandler = Function(oForm)
                            ' A second output is requested from inside the first run while its nag
                            ' is showing. It must be refused with "is in progress", the first run
                            ' still finishes, and g_CurrentOperation returns to NO_OPERATION.
                            If TypeOf oForm Is frmRegisterNag Then g_objCodeProcessor.OutputSourceCode(enOutputType.otPreview, Nothing)
                            Return False
                        End Function
        Try
            ToolbarItem("Preview").PerformClick()
            Application.DoEvents()
        Finally
            DialogHandler = Nothing
        End Try
        Assert.True(Seen("is in progress"), String.Join(vbLf, DialogsSeen))
        Assert.False(Seen("Component:"), String.Join(vbLf, DialogsSeen))
        Assert.True(Application.OpenForms.OfType(Of frmPreview)().Single().Visible)
        Assert.True(Holds(g_vsPrinter, "aArgs"))
        Assert.Equal(enOperations.NO_OPERATION, g_CurrentOperation)
        ClosePreviews()
    End Sub

    <Fact>
    Public Sub MenuItemPreviewsTheClassAtTheCaret()
        OpenAt("Inventory.vb", "Return m_colItems.Count")
        ClosePreviews()
        ClickMenu("Preview", "Current Class/Module")
        ' The menu command writes its scope into PrintWhat as well.
        Assert.Equal(enPrintWhat.pwCurrentClass, g_objOptions.PrintWhat)
        Assert.True(Holds(g_vsPrinter, "TotalValue"))
        Assert.False(Holds(g_vsPrinter, "PriceWithTax"))
    End Sub

    <Fact>
    Public Sub PrintWhatComboChoosesTheScopeOfTheToolbarPreview()
        OpenAt("Program.vb", "oWarehouse.Take")
        ClosePreviews()
        CType(ToolbarItem("Print What?"), ToolStripComboBox).SelectedItem = "Current Project"
        Assert.Equal(enPrintWhat.pwCurrentProject, g_objOptions.PrintWhat)
        ' As a Custom Selection preview leaves it: the toolbar still outputs what its combo shows.
        g_objOptions.PrintWhat = enPrintWhat.pwCustomSelection
        ' PrintWhat was overwritten after the combo choice, yet the preview shows the whole
        ' project (StockReport and ItemsToOrder), so the toolbar takes its scope from the combo.
        ToolbarItem("Preview").PerformClick()
        Application.DoEvents()
        Assert.True(Holds(g_vsPrinter, "StockReport"))
        Assert.True(Holds(g_vsPrinter, "ItemsToOrder"))
    End Sub
End Class
