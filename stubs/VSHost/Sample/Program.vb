' Start of the sample: fills a warehouse and prints its report.
Imports Sample.Inventory

Module Program
    Sub Main(ByVal aArgs() As String)
        Dim oWarehouse As New Warehouse
        Dim colItems As New List(Of StockItem)
        For lngIndex As Integer = 1 To 5
            Dim oItem As New StockItem("A" & lngIndex, 2.5D * lngIndex)
            oItem.Description = "Article " & lngIndex
            oItem.Quantity = lngIndex * 3
            oItem.Level = New StockLevel With {.Minimum = 5, .Maximum = 20}
            oWarehouse.Add(oItem)
            colItems.Add(oItem)
        Next
        oWarehouse.Take("A1", 3)
        Console.WriteLine(StockReport(oWarehouse, colItems))
        If aArgs.Length > 0 Then
            WriteReport(aArgs(0), StockReport(oWarehouse, colItems))
        End If
    End Sub
End Module
