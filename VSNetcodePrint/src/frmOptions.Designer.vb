Option Explicit On 

Partial Class frmOptions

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

    Friend WithEvents grpMargins As System.Windows.Forms.GroupBox
    Friend WithEvents lblMarginTop As System.Windows.Forms.Label
    Friend WithEvents ctlMarginTop As ctrlDecimal.ctrlDecimal
    Friend WithEvents lblMarginBottom As System.Windows.Forms.Label
    Friend WithEvents ctlMarginBottom As ctrlDecimal.ctrlDecimal
    Friend WithEvents lblMarginLeft As System.Windows.Forms.Label
    Friend WithEvents ctlMarginLeft As ctrlDecimal.ctrlDecimal
    Friend WithEvents lblMarginRight As System.Windows.Forms.Label
    Friend WithEvents ctlMarginRight As ctrlDecimal.ctrlDecimal
    Friend WithEvents grpLayout As System.Windows.Forms.GroupBox
    Friend WithEvents lblColumns As System.Windows.Forms.Label
    Friend WithEvents cboColumns As System.Windows.Forms.ComboBox
    Friend WithEvents lblOrientation As System.Windows.Forms.Label
    Friend WithEvents cboOrientation As System.Windows.Forms.ComboBox
    Friend WithEvents lblProcedureDivider As System.Windows.Forms.Label
    Friend WithEvents cboProcedureDivider As System.Windows.Forms.ComboBox
    Friend WithEvents lblProcedureIndex As System.Windows.Forms.Label
    Friend WithEvents cboProcedureIndex As System.Windows.Forms.ComboBox
    Friend WithEvents grpPrint As System.Windows.Forms.GroupBox
    Friend WithEvents chkLineNumbers As System.Windows.Forms.CheckBox
    Friend WithEvents chkConnections As System.Windows.Forms.CheckBox
    Friend WithEvents chkIndentSourceCode As System.Windows.Forms.CheckBox
    Friend WithEvents chkColourPrinting As System.Windows.Forms.CheckBox
    Friend WithEvents chkTableOfContents As System.Windows.Forms.CheckBox
    Friend WithEvents chkKeepProcLinesTogether As System.Windows.Forms.CheckBox
    Friend WithEvents grpTabs As System.Windows.Forms.GroupBox
    Friend WithEvents lblTabSize As System.Windows.Forms.Label
    Friend WithEvents nudTabSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkUseEditorTabSize As System.Windows.Forms.CheckBox
    Friend WithEvents lblIndentSize As System.Windows.Forms.Label
    Friend WithEvents nudIndentSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkUseEditorIndentSize As System.Windows.Forms.CheckBox
    Friend WithEvents grpFiles As System.Windows.Forms.GroupBox
    Friend WithEvents lblCoverSheet As System.Windows.Forms.Label
    Friend WithEvents txtCoverSheet As System.Windows.Forms.TextBox
    Friend WithEvents btnCoverSheet As System.Windows.Forms.Button
    Friend WithEvents lblWatermark As System.Windows.Forms.Label
    Friend WithEvents txtWatermark As System.Windows.Forms.TextBox
    Friend WithEvents btnWatermark As System.Windows.Forms.Button
    Friend WithEvents picTop As System.Windows.Forms.PictureBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents dlgOpenFile As System.Windows.Forms.OpenFileDialog

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.grpMargins = New System.Windows.Forms.GroupBox
        Me.lblMarginTop = New System.Windows.Forms.Label
        Me.ctlMarginTop = New ctrlDecimal.ctrlDecimal
        Me.lblMarginBottom = New System.Windows.Forms.Label
        Me.ctlMarginBottom = New ctrlDecimal.ctrlDecimal
        Me.lblMarginLeft = New System.Windows.Forms.Label
        Me.ctlMarginLeft = New ctrlDecimal.ctrlDecimal
        Me.lblMarginRight = New System.Windows.Forms.Label
        Me.ctlMarginRight = New ctrlDecimal.ctrlDecimal
        Me.grpLayout = New System.Windows.Forms.GroupBox
        Me.lblColumns = New System.Windows.Forms.Label
        Me.cboColumns = New System.Windows.Forms.ComboBox
        Me.lblOrientation = New System.Windows.Forms.Label
        Me.cboOrientation = New System.Windows.Forms.ComboBox
        Me.lblProcedureDivider = New System.Windows.Forms.Label
        Me.cboProcedureDivider = New System.Windows.Forms.ComboBox
        Me.lblProcedureIndex = New System.Windows.Forms.Label
        Me.cboProcedureIndex = New System.Windows.Forms.ComboBox
        Me.grpPrint = New System.Windows.Forms.GroupBox
        Me.chkLineNumbers = New System.Windows.Forms.CheckBox
        Me.chkConnections = New System.Windows.Forms.CheckBox
        Me.chkIndentSourceCode = New System.Windows.Forms.CheckBox
        Me.chkColourPrinting = New System.Windows.Forms.CheckBox
        Me.chkTableOfContents = New System.Windows.Forms.CheckBox
        Me.chkKeepProcLinesTogether = New System.Windows.Forms.CheckBox
        Me.grpTabs = New System.Windows.Forms.GroupBox
        Me.lblTabSize = New System.Windows.Forms.Label
        Me.nudTabSize = New System.Windows.Forms.NumericUpDown
        Me.chkUseEditorTabSize = New System.Windows.Forms.CheckBox
        Me.lblIndentSize = New System.Windows.Forms.Label
        Me.nudIndentSize = New System.Windows.Forms.NumericUpDown
        Me.chkUseEditorIndentSize = New System.Windows.Forms.CheckBox
        Me.grpFiles = New System.Windows.Forms.GroupBox
        Me.lblCoverSheet = New System.Windows.Forms.Label
        Me.txtCoverSheet = New System.Windows.Forms.TextBox
        Me.btnCoverSheet = New System.Windows.Forms.Button
        Me.lblWatermark = New System.Windows.Forms.Label
        Me.txtWatermark = New System.Windows.Forms.TextBox
        Me.btnWatermark = New System.Windows.Forms.Button
        Me.picTop = New System.Windows.Forms.PictureBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.dlgOpenFile = New System.Windows.Forms.OpenFileDialog
        Me.grpMargins.SuspendLayout()
        Me.grpLayout.SuspendLayout()
        Me.grpPrint.SuspendLayout()
        Me.grpTabs.SuspendLayout()
        Me.grpFiles.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpMargins
        '
        Me.grpMargins.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblMarginTop, Me.ctlMarginTop, Me.lblMarginBottom, Me.ctlMarginBottom, Me.lblMarginLeft, Me.ctlMarginLeft, Me.lblMarginRight, Me.ctlMarginRight})
        Me.grpMargins.Location = New System.Drawing.Point(12, 8)
        Me.grpMargins.Name = "grpMargins"
        Me.grpMargins.Size = New System.Drawing.Size(272, 80)
        Me.grpMargins.TabIndex = 0
        Me.grpMargins.TabStop = False
        Me.grpMargins.Text = "Margins"
        '
        'lblMarginTop
        '
        Me.lblMarginTop.Location = New System.Drawing.Point(12, 22)
        Me.lblMarginTop.Name = "lblMarginTop"
        Me.lblMarginTop.Size = New System.Drawing.Size(44, 16)
        Me.lblMarginTop.TabIndex = 0
        Me.lblMarginTop.Text = "Top"
        '
        'ctlMarginTop
        '
        Me.ctlMarginTop.DecimalPlaces = 2
        Me.ctlMarginTop.Minimum = New Decimal(0.5)
        Me.ctlMarginTop.Maximum = New Decimal(10.5)
        Me.ctlMarginTop.Location = New System.Drawing.Point(56, 18)
        Me.ctlMarginTop.Name = "ctlMarginTop"
        Me.ctlMarginTop.Size = New System.Drawing.Size(76, 24)
        Me.ctlMarginTop.TabIndex = 1
        '
        'lblMarginBottom
        '
        Me.lblMarginBottom.Location = New System.Drawing.Point(144, 22)
        Me.lblMarginBottom.Name = "lblMarginBottom"
        Me.lblMarginBottom.Size = New System.Drawing.Size(44, 16)
        Me.lblMarginBottom.TabIndex = 2
        Me.lblMarginBottom.Text = "Bottom"
        '
        'ctlMarginBottom
        '
        Me.ctlMarginBottom.DecimalPlaces = 2
        Me.ctlMarginBottom.Minimum = New Decimal(0.5)
        Me.ctlMarginBottom.Maximum = New Decimal(10.5)
        Me.ctlMarginBottom.Location = New System.Drawing.Point(188, 18)
        Me.ctlMarginBottom.Name = "ctlMarginBottom"
        Me.ctlMarginBottom.Size = New System.Drawing.Size(76, 24)
        Me.ctlMarginBottom.TabIndex = 3
        '
        'lblMarginLeft
        '
        Me.lblMarginLeft.Location = New System.Drawing.Point(12, 52)
        Me.lblMarginLeft.Name = "lblMarginLeft"
        Me.lblMarginLeft.Size = New System.Drawing.Size(44, 16)
        Me.lblMarginLeft.TabIndex = 4
        Me.lblMarginLeft.Text = "Left"
        '
        'ctlMarginLeft
        '
        Me.ctlMarginLeft.DecimalPlaces = 2
        Me.ctlMarginLeft.Minimum = New Decimal(0.5)
        Me.ctlMarginLeft.Maximum = New Decimal(10.5)
        Me.ctlMarginLeft.Location = New System.Drawing.Point(56, 48)
        Me.ctlMarginLeft.Name = "ctlMarginLeft"
        Me.ctlMarginLeft.Size = New System.Drawing.Size(76, 24)
        Me.ctlMarginLeft.TabIndex = 5
        '
        'lblMarginRight
        '
        Me.lblMarginRight.Location = New System.Drawing.Point(144, 52)
        Me.lblMarginRight.Name = "lblMarginRight"
        Me.lblMarginRight.Size = New System.Drawing.Size(44, 16)
        Me.lblMarginRight.TabIndex = 6
        Me.lblMarginRight.Text = "Right"
        '
        'ctlMarginRight
        '
        Me.ctlMarginRight.DecimalPlaces = 2
        Me.ctlMarginRight.Minimum = New Decimal(0.5)
        Me.ctlMarginRight.Maximum = New Decimal(10.5)
        Me.ctlMarginRight.Location = New System.Drawing.Point(188, 48)
        Me.ctlMarginRight.Name = "ctlMarginRight"
        Me.ctlMarginRight.Size = New System.Drawing.Size(76, 24)
        Me.ctlMarginRight.TabIndex = 7
        '
        'grpLayout
        '
        Me.grpLayout.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblColumns, Me.cboColumns, Me.lblOrientation, Me.cboOrientation, Me.lblProcedureDivider, Me.cboProcedureDivider, Me.lblProcedureIndex, Me.cboProcedureIndex})
        Me.grpLayout.Location = New System.Drawing.Point(12, 96)
        Me.grpLayout.Name = "grpLayout"
        Me.grpLayout.Size = New System.Drawing.Size(272, 128)
        Me.grpLayout.TabIndex = 1
        Me.grpLayout.TabStop = False
        Me.grpLayout.Text = "Page Layout"
        '
        'lblColumns
        '
        Me.lblColumns.Location = New System.Drawing.Point(12, 22)
        Me.lblColumns.Name = "lblColumns"
        Me.lblColumns.Size = New System.Drawing.Size(100, 16)
        Me.lblColumns.TabIndex = 0
        Me.lblColumns.Text = "Columns"
        '
        'cboColumns
        '
        Me.cboColumns.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboColumns.Items.AddRange(New Object() {"1", "2"})
        Me.cboColumns.Location = New System.Drawing.Point(116, 18)
        Me.cboColumns.Name = "cboColumns"
        Me.cboColumns.Size = New System.Drawing.Size(144, 21)
        Me.cboColumns.TabIndex = 1
        '
        'lblOrientation
        '
        Me.lblOrientation.Location = New System.Drawing.Point(12, 48)
        Me.lblOrientation.Name = "lblOrientation"
        Me.lblOrientation.Size = New System.Drawing.Size(100, 16)
        Me.lblOrientation.TabIndex = 2
        Me.lblOrientation.Text = "Orientation"
        '
        'cboOrientation
        '
        Me.cboOrientation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOrientation.Items.AddRange(New Object() {"Portrait", "Landscape"})
        Me.cboOrientation.Location = New System.Drawing.Point(116, 44)
        Me.cboOrientation.Name = "cboOrientation"
        Me.cboOrientation.Size = New System.Drawing.Size(144, 21)
        Me.cboOrientation.TabIndex = 3
        '
        'lblProcedureDivider
        '
        Me.lblProcedureDivider.Location = New System.Drawing.Point(12, 74)
        Me.lblProcedureDivider.Name = "lblProcedureDivider"
        Me.lblProcedureDivider.Size = New System.Drawing.Size(100, 16)
        Me.lblProcedureDivider.TabIndex = 4
        Me.lblProcedureDivider.Text = "Procedure divider"
        '
        'cboProcedureDivider
        '
        Me.cboProcedureDivider.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboProcedureDivider.Items.AddRange(New Object() {"None", "Line", "New page"})
        Me.cboProcedureDivider.Location = New System.Drawing.Point(116, 70)
        Me.cboProcedureDivider.Name = "cboProcedureDivider"
        Me.cboProcedureDivider.Size = New System.Drawing.Size(144, 21)
        Me.cboProcedureDivider.TabIndex = 5
        '
        'lblProcedureIndex
        '
        Me.lblProcedureIndex.Location = New System.Drawing.Point(12, 100)
        Me.lblProcedureIndex.Name = "lblProcedureIndex"
        Me.lblProcedureIndex.Size = New System.Drawing.Size(100, 16)
        Me.lblProcedureIndex.TabIndex = 6
        Me.lblProcedureIndex.Text = "Procedure index"
        '
        'cboProcedureIndex
        '
        Me.cboProcedureIndex.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboProcedureIndex.Items.AddRange(New Object() {"None", "End of project item", "End of project", "End of solution"})
        Me.cboProcedureIndex.Location = New System.Drawing.Point(116, 96)
        Me.cboProcedureIndex.Name = "cboProcedureIndex"
        Me.cboProcedureIndex.Size = New System.Drawing.Size(144, 21)
        Me.cboProcedureIndex.TabIndex = 7
        '
        'grpPrint
        '
        Me.grpPrint.Controls.AddRange(New System.Windows.Forms.Control() {Me.chkLineNumbers, Me.chkConnections, Me.chkIndentSourceCode, Me.chkColourPrinting, Me.chkTableOfContents, Me.chkKeepProcLinesTogether})
        Me.grpPrint.Location = New System.Drawing.Point(296, 8)
        Me.grpPrint.Name = "grpPrint"
        Me.grpPrint.Size = New System.Drawing.Size(184, 140)
        Me.grpPrint.TabIndex = 2
        Me.grpPrint.TabStop = False
        Me.grpPrint.Text = "Print"
        '
        'chkLineNumbers
        '
        Me.chkLineNumbers.Location = New System.Drawing.Point(12, 18)
        Me.chkLineNumbers.Name = "chkLineNumbers"
        Me.chkLineNumbers.Size = New System.Drawing.Size(168, 18)
        Me.chkLineNumbers.TabIndex = 0
        Me.chkLineNumbers.Text = "Line numbers"
        '
        'chkConnections
        '
        Me.chkConnections.Location = New System.Drawing.Point(12, 37)
        Me.chkConnections.Name = "chkConnections"
        Me.chkConnections.Size = New System.Drawing.Size(168, 18)
        Me.chkConnections.TabIndex = 1
        Me.chkConnections.Text = "Connections"
        '
        'chkIndentSourceCode
        '
        Me.chkIndentSourceCode.Location = New System.Drawing.Point(12, 56)
        Me.chkIndentSourceCode.Name = "chkIndentSourceCode"
        Me.chkIndentSourceCode.Size = New System.Drawing.Size(168, 18)
        Me.chkIndentSourceCode.TabIndex = 2
        Me.chkIndentSourceCode.Text = "Indent source code"
        '
        'chkColourPrinting
        '
        Me.chkColourPrinting.Location = New System.Drawing.Point(12, 75)
        Me.chkColourPrinting.Name = "chkColourPrinting"
        Me.chkColourPrinting.Size = New System.Drawing.Size(168, 18)
        Me.chkColourPrinting.TabIndex = 3
        Me.chkColourPrinting.Text = "Colour printing"
        '
        'chkTableOfContents
        '
        Me.chkTableOfContents.Location = New System.Drawing.Point(12, 94)
        Me.chkTableOfContents.Name = "chkTableOfContents"
        Me.chkTableOfContents.Size = New System.Drawing.Size(168, 18)
        Me.chkTableOfContents.TabIndex = 4
        Me.chkTableOfContents.Text = "Table of contents"
        '
        'chkKeepProcLinesTogether
        '
        Me.chkKeepProcLinesTogether.Location = New System.Drawing.Point(12, 113)
        Me.chkKeepProcLinesTogether.Name = "chkKeepProcLinesTogether"
        Me.chkKeepProcLinesTogether.Size = New System.Drawing.Size(168, 18)
        Me.chkKeepProcLinesTogether.TabIndex = 5
        Me.chkKeepProcLinesTogether.Text = "Keep procedure lines together"
        '
        'grpTabs
        '
        Me.grpTabs.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblTabSize, Me.nudTabSize, Me.chkUseEditorTabSize, Me.lblIndentSize, Me.nudIndentSize, Me.chkUseEditorIndentSize})
        Me.grpTabs.Location = New System.Drawing.Point(296, 156)
        Me.grpTabs.Name = "grpTabs"
        Me.grpTabs.Size = New System.Drawing.Size(184, 68)
        Me.grpTabs.TabIndex = 3
        Me.grpTabs.TabStop = False
        Me.grpTabs.Text = "Tabs and Indentation"
        '
        'lblTabSize
        '
        Me.lblTabSize.Location = New System.Drawing.Point(12, 22)
        Me.lblTabSize.Name = "lblTabSize"
        Me.lblTabSize.Size = New System.Drawing.Size(56, 16)
        Me.lblTabSize.TabIndex = 0
        Me.lblTabSize.Text = "Tab size"
        '
        'nudTabSize
        '
        Me.nudTabSize.Minimum = New Decimal(1)
        Me.nudTabSize.Maximum = New Decimal(16)
        Me.nudTabSize.Location = New System.Drawing.Point(68, 20)
        Me.nudTabSize.Name = "nudTabSize"
        Me.nudTabSize.Size = New System.Drawing.Size(36, 20)
        Me.nudTabSize.TabIndex = 1
        '
        'chkUseEditorTabSize
        '
        Me.chkUseEditorTabSize.Location = New System.Drawing.Point(108, 22)
        Me.chkUseEditorTabSize.Name = "chkUseEditorTabSize"
        Me.chkUseEditorTabSize.Size = New System.Drawing.Size(72, 18)
        Me.chkUseEditorTabSize.TabIndex = 2
        Me.chkUseEditorTabSize.Text = "Use editor"
        '
        'lblIndentSize
        '
        Me.lblIndentSize.Location = New System.Drawing.Point(12, 46)
        Me.lblIndentSize.Name = "lblIndentSize"
        Me.lblIndentSize.Size = New System.Drawing.Size(56, 16)
        Me.lblIndentSize.TabIndex = 3
        Me.lblIndentSize.Text = "Indent size"
        '
        'nudIndentSize
        '
        Me.nudIndentSize.Minimum = New Decimal(1)
        Me.nudIndentSize.Maximum = New Decimal(16)
        Me.nudIndentSize.Location = New System.Drawing.Point(68, 44)
        Me.nudIndentSize.Name = "nudIndentSize"
        Me.nudIndentSize.Size = New System.Drawing.Size(36, 20)
        Me.nudIndentSize.TabIndex = 4
        '
        'chkUseEditorIndentSize
        '
        Me.chkUseEditorIndentSize.Location = New System.Drawing.Point(108, 46)
        Me.chkUseEditorIndentSize.Name = "chkUseEditorIndentSize"
        Me.chkUseEditorIndentSize.Size = New System.Drawing.Size(72, 18)
        Me.chkUseEditorIndentSize.TabIndex = 5
        Me.chkUseEditorIndentSize.Text = "Use editor"
        '
        'grpFiles
        '
        Me.grpFiles.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblCoverSheet, Me.txtCoverSheet, Me.btnCoverSheet, Me.lblWatermark, Me.txtWatermark, Me.btnWatermark})
        Me.grpFiles.Location = New System.Drawing.Point(12, 232)
        Me.grpFiles.Name = "grpFiles"
        Me.grpFiles.Size = New System.Drawing.Size(468, 72)
        Me.grpFiles.TabIndex = 4
        Me.grpFiles.TabStop = False
        Me.grpFiles.Text = "Files"
        '
        'lblCoverSheet
        '
        Me.lblCoverSheet.Location = New System.Drawing.Point(12, 22)
        Me.lblCoverSheet.Name = "lblCoverSheet"
        Me.lblCoverSheet.Size = New System.Drawing.Size(76, 16)
        Me.lblCoverSheet.TabIndex = 0
        Me.lblCoverSheet.Text = "Cover sheet"
        '
        'txtCoverSheet
        '
        Me.txtCoverSheet.Location = New System.Drawing.Point(88, 20)
        Me.txtCoverSheet.Name = "txtCoverSheet"
        Me.txtCoverSheet.Size = New System.Drawing.Size(342, 20)
        Me.txtCoverSheet.TabIndex = 1
        '
        'btnCoverSheet
        '
        Me.btnCoverSheet.BackColor = System.Drawing.SystemColors.Control
        Me.btnCoverSheet.Location = New System.Drawing.Point(434, 20)
        Me.btnCoverSheet.Name = "btnCoverSheet"
        Me.btnCoverSheet.Size = New System.Drawing.Size(24, 22)
        Me.btnCoverSheet.TabIndex = 2
        Me.btnCoverSheet.Text = "..."
        '
        'lblWatermark
        '
        Me.lblWatermark.Location = New System.Drawing.Point(12, 46)
        Me.lblWatermark.Name = "lblWatermark"
        Me.lblWatermark.Size = New System.Drawing.Size(76, 16)
        Me.lblWatermark.TabIndex = 3
        Me.lblWatermark.Text = "Watermark"
        '
        'txtWatermark
        '
        Me.txtWatermark.Location = New System.Drawing.Point(88, 44)
        Me.txtWatermark.Name = "txtWatermark"
        Me.txtWatermark.Size = New System.Drawing.Size(342, 20)
        Me.txtWatermark.TabIndex = 4
        '
        'btnWatermark
        '
        Me.btnWatermark.BackColor = System.Drawing.SystemColors.Control
        Me.btnWatermark.Location = New System.Drawing.Point(434, 44)
        Me.btnWatermark.Name = "btnWatermark"
        Me.btnWatermark.Size = New System.Drawing.Size(24, 22)
        Me.btnWatermark.TabIndex = 5
        Me.btnWatermark.Text = "..."
        '
        'picTop
        '
        Me.picTop.BackColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.picTop.TabStop = False
        Me.picTop.Location = New System.Drawing.Point(0, 314)
        Me.picTop.Name = "picTop"
        Me.picTop.Size = New System.Drawing.Size(492, 2)
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnOK.Location = New System.Drawing.Point(320, 326)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(76, 23)
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "&OK"
        '
        'btnCancel
        '
        Me.btnCancel.CausesValidation = False
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnCancel.Location = New System.Drawing.Point(404, 326)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(76, 23)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "&Cancel"
        '
        'frmOptions
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(492, 359)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.grpMargins, Me.grpLayout, Me.grpPrint, Me.grpTabs, Me.grpFiles, Me.picTop, Me.btnOK, Me.btnCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOptions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "VS.NETcodePrint - Options"
        Me.grpMargins.ResumeLayout(False)
        Me.grpLayout.ResumeLayout(False)
        Me.grpPrint.ResumeLayout(False)
        Me.grpTabs.ResumeLayout(False)
        Me.grpFiles.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
