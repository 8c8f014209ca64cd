''' <summary>Preview of each scope, through the add-in's own output run in the Visual Studio stand-in.</summary>
Public Class PreviewTests

    <Fact>
    Public Sub PreviewOfCurrentProcedureShowsTheNagFirstAndOnlyThatProcedure()
        OpenAt("Inventory.vb", "m_sCode = sCode")
        Dim oPrinter = Output(enOutputType.otPreview, enPrintWhat.pwCurrentProcedure)
        Assert.True(Seen("evaluation copy"), String.Join(vbLf, DialogsSeen))
        Assert.True(Holds(oPrinter, "decPrice"))
        Assert.False(Holds(oPrinter, "m_lngQuantity"))
        Assert.True(Application.OpenForms.OfType(Of frmPreview)().Single().Visible)
    End Sub
End Class
