Option Compare Text
Option Explicit On 

Partial Friend Class frmAbout
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' InitializeComponent creates the labels before the Load handler fills them in.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Const COMPONENT_NAME As String = "frmAbout"

    ''' <summary>
    ''' The caption, product name, version and registration line all come from the module's globals.
    ''' </summary>
    Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "frmAbout_Load")

            Me.Text = "About " & Main.g_ProductDisplayName
            lblProduct.Text = Main.g_ProductDisplayName
            lblVersion.Text = "Version " & Main.g_ProductVersion

            ' g_UserName is shown only when g_Registered is True. Otherwise the form says
            ' "Evaluation Copy".
            If Main.g_Registered Then
                lblRegisteredUser.Text = "Registered to " & Main.g_UserName
            Else
                lblRegisteredUser.Text = "Evaluation Copy"
            End If

        Catch ex As Exception
            Main.ShowError(ex)
        End Try
    End Sub

End Class
