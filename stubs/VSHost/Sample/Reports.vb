' Text reports of the warehouse.
Imports System.Text
Imports Sample.Inventory

Public Module ReportWriter
    Public Const REPORT_WIDTH As Integer = 60

    Public Function Header(ByVal sTitle As String) As String
        Dim sLine As New String("="c, REPORT_WIDTH)
        Return sLine & vbNewLine & sTitle.PadLeft((REPORT_WIDTH + sTitle.Length) \ 2) & vbNewLine & sLine
    End Function

    Public Function StockReport(ByVal oWarehouse As Warehouse, ByVal colItems As IEnumerable(Of StockItem)) As String
        Dim oText As New StringBuilder(Header("Stock report"))
        Dim lngLow As Integer = 0
        oText.AppendLine()
        For Each oItem As StockItem In colItems
            Select Case oItem.Status()
                Case StockStatus.OutOfStock
                    oText.AppendLine(oItem.Code & " " & oItem.Description & " - out of stock")
                Case StockStatus.Low
                    lngLow += 1
                    oText.AppendLine(oItem.Code & " " & oItem.Description & " - low: " & oItem.Quantity)
                Case Else
                    oText.AppendLine(oItem.Code & " " & oItem.Description & " " & oItem.Quantity)
            End Select
        Next
        If lngLow > 0 Then
            oText.AppendLine(lngLow & " items are low")
        End If
        oText.AppendLine("Value: " & oWarehouse.TotalValue().ToString("N2"))
        Return oText.ToString()
    End Function

    Public Sub WriteReport(ByVal sPath As String, ByVal sReport As String)
        Try
            IO.File.WriteAllText(sPath, sReport)
        Catch ex As IO.IOException
            Console.Error.WriteLine("Cannot write " & sPath & ": " & ex.Message)
        End Try
    End Sub
End Module
