Option Explicit On 

Partial Class frmExport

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

    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents lblExportFileName As System.Windows.Forms.Label
    Friend WithEvents btnSelectExportFile As System.Windows.Forms.Button
    Friend WithEvents dlgOpenFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents grpExportFormat As System.Windows.Forms.GroupBox
    Friend WithEvents rbtnRtf As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnPDF As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnHTMLPlain As System.Windows.Forms.RadioButton
    Friend WithEvents chkOpenExportedFile As System.Windows.Forms.CheckBox
    Friend WithEvents picTop As System.Windows.Forms.PictureBox
    Friend WithEvents txtFilename As System.Windows.Forms.TextBox
    Friend WithEvents rbtnHTMLPaged As System.Windows.Forms.RadioButton

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmExport))

        Me.txtFilename = New System.Windows.Forms.TextBox
        Me.lblExportFileName = New System.Windows.Forms.Label
        Me.btnSelectExportFile = New System.Windows.Forms.Button
        Me.grpExportFormat = New System.Windows.Forms.GroupBox
        Me.rbtnHTMLPaged = New System.Windows.Forms.RadioButton
        Me.rbtnHTMLPlain = New System.Windows.Forms.RadioButton
        Me.rbtnPDF = New System.Windows.Forms.RadioButton
        Me.rbtnRtf = New System.Windows.Forms.RadioButton
        Me.chkOpenExportedFile = New System.Windows.Forms.CheckBox
        Me.btnExport = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.dlgOpenFile = New System.Windows.Forms.OpenFileDialog
        Me.picTop = New System.Windows.Forms.PictureBox
        Me.grpExportFormat.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtFilename
        '
        Me.txtFilename.Location = New System.Drawing.Point(12, 28)
        Me.txtFilename.Name = "txtFilename"
        Me.txtFilename.Size = New System.Drawing.Size(248, 20)
        Me.txtFilename.TabIndex = 0
        Me.txtFilename.Text = ""
        '
        'lblExportFileName
        '
        Me.lblExportFileName.Location = New System.Drawing.Point(12, 12)
        Me.lblExportFileName.Name = "lblExportFileName"
        Me.lblExportFileName.Size = New System.Drawing.Size(156, 16)
        Me.lblExportFileName.TabIndex = 1
        Me.lblExportFileName.Text = "Export Filename"
        '
        'btnSelectExportFile
        '
        Me.btnSelectExportFile.BackColor = System.Drawing.SystemColors.Control
        Me.btnSelectExportFile.Location = New System.Drawing.Point(264, 28)
        Me.btnSelectExportFile.Name = "btnSelectExportFile"
        Me.btnSelectExportFile.Size = New System.Drawing.Size(20, 24)
        Me.btnSelectExportFile.TabIndex = 2
        Me.btnSelectExportFile.Text = "..."
        '
        'grpExportFormat
        '
        Me.grpExportFormat.Controls.AddRange(New System.Windows.Forms.Control() {Me.rbtnHTMLPaged, Me.rbtnHTMLPlain, Me.rbtnPDF, Me.rbtnRtf})
        Me.grpExportFormat.Location = New System.Drawing.Point(12, 60)
        Me.grpExportFormat.Name = "grpExportFormat"
        Me.grpExportFormat.Size = New System.Drawing.Size(272, 124)
        Me.grpExportFormat.TabIndex = 3
        Me.grpExportFormat.TabStop = False
        Me.grpExportFormat.Text = "Export Format"
        '
        'rbtnHTMLPaged
        '
        Me.rbtnHTMLPaged.Location = New System.Drawing.Point(12, 95)
        Me.rbtnHTMLPaged.Name = "rbtnHTMLPaged"
        Me.rbtnHTMLPaged.Size = New System.Drawing.Size(256, 16)
        Me.rbtnHTMLPaged.TabIndex = 3
        Me.rbtnHTMLPaged.Text = "HTML - Paged"
        '
        'rbtnHTMLPlain
        '
        Me.rbtnHTMLPlain.Location = New System.Drawing.Point(12, 72)
        Me.rbtnHTMLPlain.Name = "rbtnHTMLPlain"
        Me.rbtnHTMLPlain.Size = New System.Drawing.Size(256, 16)
        Me.rbtnHTMLPlain.TabIndex = 2
        Me.rbtnHTMLPlain.Text = "HTML - Plain"
        '
        'rbtnPDF
        '
        Me.rbtnPDF.Checked = True
        Me.rbtnPDF.Location = New System.Drawing.Point(12, 47)
        Me.rbtnPDF.Name = "rbtnPDF"
        Me.rbtnPDF.Size = New System.Drawing.Size(256, 16)
        Me.rbtnPDF.TabIndex = 1
        Me.rbtnPDF.TabStop = True
        Me.rbtnPDF.Text = "PDF - Portable Document Format"
        '
        'rbtnRtf
        '
        Me.rbtnRtf.Location = New System.Drawing.Point(12, 24)
        Me.rbtnRtf.Name = "rbtnRtf"
        Me.rbtnRtf.Size = New System.Drawing.Size(256, 16)
        Me.rbtnRtf.TabIndex = 0
        Me.rbtnRtf.Text = "RTF - Rich Text Format"
        '
        'chkOpenExportedFile
        '
        Me.chkOpenExportedFile.Location = New System.Drawing.Point(12, 204)
        Me.chkOpenExportedFile.Name = "chkOpenExportedFile"
        Me.chkOpenExportedFile.Size = New System.Drawing.Size(280, 16)
        Me.chkOpenExportedFile.TabIndex = 4
        Me.chkOpenExportedFile.Text = "Open Exported file"
        '
        'btnExport
        '
        Me.btnExport.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnExport.Location = New System.Drawing.Point(128, 244)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(76, 24)
        Me.btnExport.TabIndex = 5
        Me.btnExport.Text = "&Export"
        '
        'btnCancel
        '
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnCancel.Location = New System.Drawing.Point(212, 244)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(72, 24)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "&Cancel"
        '
        'picTop
        '
        Me.picTop.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.picTop.Location = New System.Drawing.Point(0, 232)
        Me.picTop.Name = "picTop"
        Me.picTop.Size = New System.Drawing.Size(320, 2)
        Me.picTop.TabIndex = 56
        Me.picTop.TabStop = False
        '
        'frmExport
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(294, 272)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.picTop, Me.btnCancel, Me.btnExport, Me.chkOpenExportedFile, Me.grpExportFormat, Me.btnSelectExportFile, Me.lblExportFileName, Me.txtFilename})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmExport"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "VS.NetcodePrint - Export"
        Me.grpExportFormat.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
