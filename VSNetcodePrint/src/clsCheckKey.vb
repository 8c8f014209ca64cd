Option Compare Text
Option Explicit On 

''' <summary>
''' Checks the registration held in the options. This build holds no key algorithm, so every key is
''' refused: no Registered event is raised and g_Registered stays False (evaluation copy).
''' </summary>
Friend Class clsCheckKey

    Private Const COMPONENT_NAME As String = "clsCheckKey"

    Friend Event RegisteredKey(ByRef Key As String)
    Friend Event RegisteredVersion(ByRef Version As Short)
    Friend Event RegisteredUser(ByRef User As String)

    Friend Sub CheckKey()
        Dim szDetail As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "CheckKey")

            szDetail = "Check registration held in the options"
            g_Registered = KeyIsValid(g_objOptions.UserName, g_objOptions.UserCode)

        Catch ex As Exception
            g_Registered = False
            ShowError(ex, szDetail)
        End Try
    End Sub

    ''' <summary>
    ''' Refuses every user name and key, filled in or not.
    ''' </summary>
    Friend Shared Function KeyIsValid(ByVal UserName As String, ByVal Key As String) As Boolean
        Return False
    End Function

End Class
