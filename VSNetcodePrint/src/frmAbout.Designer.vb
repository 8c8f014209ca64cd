Option Explicit On 

Partial Class frmAbout

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblProduct As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblRegisteredUser As System.Windows.Forms.Label
    Friend WithEvents picTop As System.Windows.Forms.PictureBox
    Friend WithEvents btnOK As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblProduct = New System.Windows.Forms.Label
        Me.lblVersion = New System.Windows.Forms.Label
        Me.lblRegisteredUser = New System.Windows.Forms.Label
        Me.picTop = New System.Windows.Forms.PictureBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblProduct
        '
        Me.lblProduct.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblProduct.Location = New System.Drawing.Point(12, 12)
        Me.lblProduct.Name = "lblProduct"
        Me.lblProduct.Size = New System.Drawing.Size(272, 24)
        Me.lblProduct.TabIndex = 0
        '
        'lblVersion
        '
        Me.lblVersion.Location = New System.Drawing.Point(12, 44)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(272, 16)
        Me.lblVersion.TabIndex = 1
        '
        'lblRegisteredUser
        '
        Me.lblRegisteredUser.Location = New System.Drawing.Point(12, 64)
        Me.lblRegisteredUser.Name = "lblRegisteredUser"
        Me.lblRegisteredUser.Size = New System.Drawing.Size(272, 16)
        Me.lblRegisteredUser.TabIndex = 2
        '
        'picTop
        '
        Me.picTop.BackColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.picTop.Location = New System.Drawing.Point(0, 92)
        Me.picTop.Name = "picTop"
        Me.picTop.Size = New System.Drawing.Size(296, 2)
        Me.picTop.TabStop = False
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnOK.Location = New System.Drawing.Point(208, 104)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(76, 23)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "&OK"
        '
        'frmAbout
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.CancelButton = Me.btnOK
        Me.ClientSize = New System.Drawing.Size(296, 137)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnOK, Me.picTop, Me.lblRegisteredUser, Me.lblVersion, Me.lblProduct})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "About VS.NETcodePrint"
        Me.ResumeLayout(False)

    End Sub

End Class
