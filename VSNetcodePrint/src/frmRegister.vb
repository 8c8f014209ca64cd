Option Compare Text
Option Explicit On 

Partial Friend Class frmRegister
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Component name passed to SetContext, so errors raised here are reported as coming from
    ''' frmRegister.
    ''' </summary>
    Private Const COMPONENT_NAME As String = "frmRegister"

    ''' <summary>
    ''' The user name already held in the options is shown, so only the key has to be typed.
    ''' </summary>
    Private Sub frmRegister_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "frmRegister_Load")

            Me.Text = Main.g_ProductDisplayName & " - Register"
            txtUserName.Text = Main.g_objOptions.UserName

        Catch ex As Exception
            Main.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Both fields are trimmed before they are checked, so spaces around a pasted name or key are
    ''' ignored.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "btnOK_Click")

            ' Each empty field is reported in turn, and focus moves to it so the user can fill it
            ' in.
            If Trim(txtUserName.Text) = "" Then
                MsgBox("Please enter the user name", MsgBoxStyle.Information)
                txtUserName.Focus()
                Exit Sub
            End If

            If Trim(txtRegistrationKey.Text) = "" Then
                MsgBox("Please enter the registration key", MsgBoxStyle.Information)
                txtRegistrationKey.Focus()
                Exit Sub
            End If

            ' Nothing is stored: a refused key leaves the options and g_Registered as they were.
            If Not clsCheckKey.KeyIsValid(Trim(txtUserName.Text), Trim(txtRegistrationKey.Text)) Then
                ' Since clsCheckKey.KeyIsValid refuses every name and key, this message appears on
                ' every complete entry.
                MsgBox("The registration key is not valid for this user name." & vbCrLf & Main.g_ProductDisplayName & " remains an evaluation copy.", MsgBoxStyle.Exclamation)
                txtRegistrationKey.Focus()
                ' Selecting the key lets the user type over it at once.
                txtRegistrationKey.SelectAll()
            End If

        Catch ex As Exception
            Main.ShowError(ex)
        End Try
    End Sub

End Class
