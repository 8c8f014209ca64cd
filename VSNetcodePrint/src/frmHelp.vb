' Opens the compiled help file in the add-in folder through the WinForms Help class, or tells the
' user where it was expected.
Option Explicit On 

Imports System.IO

Partial Friend Class frmHelp
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Sub DisplayHelp(Optional ByVal HelpNavigator As System.Windows.Forms.HelpNavigator = System.Windows.Forms.HelpNavigator.TableOfContents, Optional ByVal topic As Integer = 1)


        Dim sHelpFilename As String = Main.getAddinPath() & "\VSNETcodePrint.chm"

        ' Checking first lets the message name the full expected path.
        If File.Exists(sHelpFilename) = True Then
            Help.ShowHelp(Me, sHelpFilename, HelpNavigator)
        Else
            MsgBox("Help file '" & sHelpFilename & "' cannot be found. Please contact BelveNex Limited support." _
                , vbOKOnly, Nothing)
        End If


    End Sub

End Class
