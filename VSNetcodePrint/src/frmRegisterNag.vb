Option Compare Text
Option Explicit On 

Partial Friend Class frmRegisterNag
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Component name passed to SetContext, so errors raised here are reported as coming from
    ''' frmRegisterNag.
    ''' </summary>
    Private Const COMPONENT_NAME As String = "frmRegisterNag"

    ''' <summary>
    ''' Builds the caption and message each time the form loads, using the product display name from
    ''' the module.
    ''' </summary>
    Private Sub frmRegisterNag_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "frmRegisterNag_Load")

            ' The caption always names the evaluation copy, since this form is meant for
            ' unregistered use.
            Me.Text = Main.g_ProductDisplayName & " - Evaluation Copy"

            ' The limits listed are those the output code applies while g_Registered is False.
            lblMessage.Text = "This is an evaluation copy of " & Main.g_ProductDisplayName & "." & vbCrLf & vbCrLf & _
                "Until it is registered:" & vbCrLf & _
                "  - every page carries an evaluation watermark, and your own watermark is not printed;" & vbCrLf & _
                "  - printing and export stop after the first pages (at most three are printed);" & vbCrLf & _
                "  - export is to PDF only." & vbCrLf & vbCrLf & _
                "Choose Register in the " & Main.g_ProductDisplayName & " menu to enter your registration key."

        Catch ex As Exception
            Main.ShowError(ex)
        End Try
    End Sub

End Class
