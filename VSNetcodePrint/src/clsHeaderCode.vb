''' <summary>
''' Holds three strings, one each for the left, centre and right position.
''' </summary>
Friend Class clsHeaderCode

    Friend Left As String
    Friend Centre As String
    Friend Right As String

End Class
