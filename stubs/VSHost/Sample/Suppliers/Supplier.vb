' Suppliers of the warehouse's articles.
Public MustInherit Class Supplier
    Public Property Name As String

    Public MustOverride Function DeliveryDays() As Integer

    Public Function Contact() As String
        Return Name & ", delivers in " & DeliveryDays() & " days"
    End Function
End Class

Public Class LocalSupplier
    Inherits Supplier

    Public Overrides Function DeliveryDays() As Integer
        Return 2
    End Function
End Class
