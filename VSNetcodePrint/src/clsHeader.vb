''' <summary>
''' Holds three text strings, one each for the left, centre and right position.
''' </summary>
Friend Class clsHeader

    Friend LeftText As String
    Friend CenterText As String
    Friend RightText As String

End Class
