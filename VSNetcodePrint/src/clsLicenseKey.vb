Option Compare Text
Option Explicit On 

Imports System.IO

Friend Class clsLicenseKey

    Private Const COMPONENT_NAME As String = "clsLicenseKey"

    ''' <summary>
    ''' A genuine build cannot be recognised here, so the answer never unlocks anything: a file
    ''' that cannot be read counts as patched, a readable one as not patched.
    ''' </summary>
    Friend Function ExeIsPatched(ByVal sPath As String) As Boolean
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "ExeIsPatched")

            Dim bytFile() As Byte = File.ReadAllBytes(sPath)
            Return bytFile.Length = 0

        Catch ex As Exception
            Return True
        End Try
    End Function

End Class
