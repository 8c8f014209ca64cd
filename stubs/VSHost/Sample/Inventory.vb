' Stock items and the warehouse that holds them.
Imports System.Collections.Generic

Namespace Inventory

    Public Enum StockStatus
        InStock = 0
        Low = 1
        OutOfStock = 2
    End Enum

    Public Interface IPriced
        ReadOnly Property Price As Decimal
        Function PriceWithTax(ByVal dblRate As Double) As Decimal
    End Interface

    Public Structure StockLevel
        Public Minimum As Integer
        Public Maximum As Integer
    End Structure

    ''' <summary>One article of the warehouse.</summary>
    Public Class StockItem
        Implements IPriced

        Private m_sCode As String
        Private m_decPrice As Decimal
        Private m_lngQuantity As Integer

        Public Property Description As String
        Public Property Level As StockLevel

        Public Sub New(ByVal sCode As String, ByVal decPrice As Decimal)
            m_sCode = sCode
            m_decPrice = decPrice
        End Sub

        Public ReadOnly Property Code As String
            Get
                Return m_sCode
            End Get
        End Property

        Public ReadOnly Property Price As Decimal Implements IPriced.Price
            Get
                Return m_decPrice
            End Get
        End Property

        Public Property Quantity As Integer
            Get
                Return m_lngQuantity
            End Get
            Set(ByVal Value As Integer)
                If Value < 0 Then
                    Throw New ArgumentOutOfRangeException("Value", "A quantity cannot be negative")
                End If
                m_lngQuantity = Value
            End Set
        End Property

        Public Function PriceWithTax(ByVal dblRate As Double) As Decimal Implements IPriced.PriceWithTax
            Return Math.Round(m_decPrice * CDec(1 + dblRate), 2)
        End Function

        Public Function Status() As StockStatus
            Select Case m_lngQuantity
                Case 0
                    Return StockStatus.OutOfStock
                Case Is < Level.Minimum
                    Return StockStatus.Low
                Case Else
                    Return StockStatus.InStock
            End Select
        End Function
    End Class

    ''' <summary>All stock items, by code.</summary>
    Public Class Warehouse
        Private m_colItems As New Dictionary(Of String, StockItem)

        Public ReadOnly Property Count As Integer
            Get
                Return m_colItems.Count
            End Get
        End Property

        Public Sub Add(ByVal oItem As StockItem)
            If m_colItems.ContainsKey(oItem.Code) Then
                m_colItems(oItem.Code).Quantity += oItem.Quantity
            Else
                m_colItems.Add(oItem.Code, oItem)
            End If
        End Sub

        Public Function Take(ByVal sCode As String, ByVal lngQuantity As Integer) As Boolean
            Dim oItem As StockItem = Nothing
            If Not m_colItems.TryGetValue(sCode, oItem) Then
                Return False
            End If
            Try
                oItem.Quantity -= lngQuantity
                Return True
            Catch ex As ArgumentOutOfRangeException
                Return False
            End Try
        End Function

        Public Function TotalValue() As Decimal
            Dim decTotal As Decimal = 0
            For Each oItem As StockItem In m_colItems.Values
                decTotal += oItem.Price * oItem.Quantity
            Next
            Return decTotal
        End Function

        Public Function ItemsToOrder() As List(Of StockItem)
            Dim colOrder As New List(Of StockItem)
            For Each oItem As StockItem In m_colItems.Values
                With oItem
                    If .Status() <> StockStatus.InStock Then
                        Dim lngMissing As Integer = .Level.Maximum - .Quantity
                        Do While lngMissing > 0
                            colOrder.Add(oItem)
                            lngMissing -= .Level.Maximum
                        Loop
                    End If
                End With
            Next
            Return colOrder
        End Function

        Public Sub Clear()
            m_colItems.Clear()
        End Sub
    End Class

End Namespace
