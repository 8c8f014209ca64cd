''' <summary>
''' Plain holder for one set of font settings: a name, a Short size, a color, bold, italic and
''' underline flags, and a FontFor string.
''' </summary>
Friend Class clsFont

    Friend FontFor As String
    Friend Name As String
    Friend Size As Short
    Friend Color As System.Drawing.Color
    Friend Bold As Boolean
    Friend Italic As Boolean
    Friend Underline As Boolean

    Friend Sub New()
    End Sub

End Class
