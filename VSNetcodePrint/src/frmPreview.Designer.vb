Option Strict Off
Option Explicit On
Partial Class frmPreview
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Friend WithEvents pnlButtons As System.Windows.Forms.Panel
	Friend WithEvents picWaterMark As System.Windows.Forms.PictureBox
	Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
	Friend WithEvents lblIndexing As System.Windows.Forms.Label
	Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
	Friend WithEvents pbrProject As System.Windows.Forms.ProgressBar
	Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
	Friend WithEvents lblProject As System.Windows.Forms.Label
	Friend WithEvents pbrProjectItem As System.Windows.Forms.ProgressBar
	Friend WithEvents picFormTitle As System.Windows.Forms.PictureBox
	Friend WithEvents lblProjectItem As System.Windows.Forms.Label
	Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
	Friend WithEvents pbrMember As System.Windows.Forms.ProgressBar
	Friend WithEvents lblMember As System.Windows.Forms.Label
	Friend WithEvents vsPDF As AxVSPDFLib.AxVSPDF
	Friend WithEvents txtProject As System.Windows.Forms.TextBox
	Friend WithEvents pnlIndexProgress As System.Windows.Forms.Panel
	Friend WithEvents txtProjectItem As System.Windows.Forms.TextBox
	Friend WithEvents lblPageCount As System.Windows.Forms.Label
	Friend WithEvents lPage As System.Windows.Forms.Label
	Friend WithEvents txtMember As System.Windows.Forms.TextBox
	Friend WithEvents cmdClose As System.Windows.Forms.Button
	Friend WithEvents vsPrinter As AxVSPrinter7Lib.AxVSPrinter
	Friend WithEvents pbrIndex As System.Windows.Forms.ProgressBar
	Friend WithEvents rtfPicture As System.Windows.Forms.RichTextBox
	Friend WithEvents cmdPrint As System.Windows.Forms.Button
	Friend WithEvents pnlToolbar As System.Windows.Forms.Panel
	Friend WithEvents pnlProgress As System.Windows.Forms.Panel
	Friend WithEvents cmdCancelIndex As System.Windows.Forms.Button
	Friend WithEvents txtIndex As System.Windows.Forms.TextBox
	Friend WithEvents cmdFirstPage As System.Windows.Forms.Button
	Friend WithEvents lblPage As System.Windows.Forms.Label
	Friend WithEvents cmbZoom As System.Windows.Forms.ComboBox
	Friend WithEvents cmdPageLast As System.Windows.Forms.Button
	Friend WithEvents cmdPagePrevious As System.Windows.Forms.Button
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents cmdPageNext As System.Windows.Forms.Button
	Friend WithEvents cmdZoom As System.Windows.Forms.Button
	Friend WithEvents cmbZoomMode As System.Windows.Forms.ComboBox
	Friend WithEvents imgToolbar As System.Windows.Forms.ImageList
	Friend WithEvents cmdTwoPages As System.Windows.Forms.Button
	Friend WithEvents cmdActualPage As System.Windows.Forms.Button
	Friend WithEvents cmdFullPage As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmPreview))
		Me.pnlButtons = New System.Windows.Forms.Panel
		Me.cmdFullPage = New System.Windows.Forms.Button
		Me.cmdTwoPages = New System.Windows.Forms.Button
		Me.picWaterMark = New System.Windows.Forms.PictureBox
		Me.vsPrinter = New AxVSPrinter7Lib.AxVSPrinter
		Me.cmbZoomMode = New System.Windows.Forms.ComboBox
		Me.cmdZoom = New System.Windows.Forms.Button
		Me.cmdPageNext = New System.Windows.Forms.Button
		Me.cmdPagePrevious = New System.Windows.Forms.Button
		Me.cmdPageLast = New System.Windows.Forms.Button
		Me.pnlToolbar = New System.Windows.Forms.Panel
		Me.PictureBox2 = New System.Windows.Forms.PictureBox
		Me.cmbZoom = New System.Windows.Forms.ComboBox
		Me.PictureBox1 = New System.Windows.Forms.PictureBox
		Me.lblPage = New System.Windows.Forms.Label
		Me.cmdFirstPage = New System.Windows.Forms.Button
		Me.lblIndexing = New System.Windows.Forms.Label
		Me.txtIndex = New System.Windows.Forms.TextBox
		Me.imgToolbar = New System.Windows.Forms.ImageList(Me.components)
		Me.cmdCancelIndex = New System.Windows.Forms.Button
		Me.PictureBox3 = New System.Windows.Forms.PictureBox
		Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
		Me.vsPDF = New AxVSPDFLib.AxVSPDF
		Me.rtfPicture = New System.Windows.Forms.RichTextBox
		Me.pnlProgress = New System.Windows.Forms.Panel
		Me.pbrProject = New System.Windows.Forms.ProgressBar
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.lblProject = New System.Windows.Forms.Label
		Me.pbrProjectItem = New System.Windows.Forms.ProgressBar
		Me.picFormTitle = New System.Windows.Forms.PictureBox
		Me.lblProjectItem = New System.Windows.Forms.Label
		Me.lblMember = New System.Windows.Forms.Label
		Me.pbrMember = New System.Windows.Forms.ProgressBar
		Me.txtProject = New System.Windows.Forms.TextBox
		Me.pnlIndexProgress = New System.Windows.Forms.Panel
		Me.txtProjectItem = New System.Windows.Forms.TextBox
		Me.lblPageCount = New System.Windows.Forms.Label
		Me.lPage = New System.Windows.Forms.Label
		Me.txtMember = New System.Windows.Forms.TextBox
		Me.cmdClose = New System.Windows.Forms.Button
		Me.cmdPrint = New System.Windows.Forms.Button
		Me.cmdActualPage = New System.Windows.Forms.Button
		Me.pbrIndex = New System.Windows.Forms.ProgressBar
		Me.pnlButtons.SuspendLayout()
		CType(Me.picWaterMark, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.vsPrinter, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.pnlToolbar.SuspendLayout()
		CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.vsPDF, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.pnlProgress.SuspendLayout()
		CType(Me.picFormTitle, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.pnlIndexProgress.SuspendLayout()
		Me.SuspendLayout()
		'
		'pnlButtons
		'
		Me.pnlButtons.BackColor = System.Drawing.SystemColors.ControlLight
		Me.pnlButtons.Controls.Add(Me.cmdFullPage)
		Me.pnlButtons.Controls.Add(Me.cmdTwoPages)
		Me.pnlButtons.Controls.Add(Me.picWaterMark)
		Me.pnlButtons.Controls.Add(Me.cmdActualPage)
		Me.pnlButtons.Controls.Add(Me.cmdPrint)
		Me.pnlButtons.Controls.Add(Me.cmdClose)
		Me.pnlButtons.Controls.Add(Me.cmbZoomMode)
		Me.pnlButtons.Controls.Add(Me.cmdZoom)
		Me.pnlButtons.Controls.Add(Me.cmdPageNext)
		Me.pnlButtons.Controls.Add(Me.cmdPagePrevious)
		Me.pnlButtons.Controls.Add(Me.cmdPageLast)
		Me.pnlButtons.Cursor = System.Windows.Forms.Cursors.Default
		Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.pnlButtons.ForeColor = System.Drawing.SystemColors.ControlText
		Me.pnlButtons.Location = New System.Drawing.Point(0, 419)
		Me.pnlButtons.Name = "pnlButtons"
		Me.pnlButtons.Size = New System.Drawing.Size(648, 44)
		Me.pnlButtons.TabIndex = 0
		'
		'cmdFullPage
		'
		Me.cmdFullPage.BackColor = System.Drawing.SystemColors.Control
		Me.cmdFullPage.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdFullPage.Font = New System.Drawing.Font("Arial", 8.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdFullPage.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdFullPage.Image = CType(resources.GetObject("cmdFullPage.Image"), System.Drawing.Image)
		Me.cmdFullPage.Location = New System.Drawing.Point(237, 9)
		Me.cmdFullPage.Name = "cmdFullPage"
		Me.cmdFullPage.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdFullPage.Size = New System.Drawing.Size(32, 26)
		Me.cmdFullPage.TabIndex = 9
		Me.ToolTip.SetToolTip(Me.cmdFullPage, "Show Full Page")
		'
		'cmdTwoPages
		'
		Me.cmdTwoPages.BackColor = System.Drawing.SystemColors.Control
		Me.cmdTwoPages.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdTwoPages.Font = New System.Drawing.Font("Arial", 8.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdTwoPages.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdTwoPages.Image = CType(resources.GetObject("cmdTwoPages.Image"), System.Drawing.Image)
		Me.cmdTwoPages.Location = New System.Drawing.Point(197, 9)
		Me.cmdTwoPages.Name = "cmdTwoPages"
		Me.cmdTwoPages.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdTwoPages.Size = New System.Drawing.Size(40, 26)
		Me.cmdTwoPages.TabIndex = 8
		Me.ToolTip.SetToolTip(Me.cmdTwoPages, "Show Two Pages")
		'
		'picWaterMark
		'
		Me.picWaterMark.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.picWaterMark.Location = New System.Drawing.Point(187, -117)
		Me.picWaterMark.Name = "picWaterMark"
		Me.picWaterMark.Size = New System.Drawing.Size(198, 61)
		Me.picWaterMark.TabIndex = 11
		Me.picWaterMark.TabStop = False
		Me.picWaterMark.Visible = False
		'
		'vsPrinter
		'
		Me.vsPrinter.Enabled = True
		Me.vsPrinter.Dock = System.Windows.Forms.DockStyle.Fill
		Me.vsPrinter.OcxState = CType(resources.GetObject("vsPrinter.OcxState"), System.Windows.Forms.AxHost.State)
		Me.vsPrinter.Size = New System.Drawing.Size(111, 39)
		Me.vsPrinter.TabIndex = 16
		'
		'cmbZoomMode
		'
		Me.cmbZoomMode.BackColor = System.Drawing.SystemColors.Control
		Me.cmbZoomMode.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmbZoomMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbZoomMode.Font = New System.Drawing.Font("Arial", 8.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmbZoomMode.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmbZoomMode.Location = New System.Drawing.Point(9, 9)
		Me.cmbZoomMode.Name = "cmbZoomMode"
		Me.cmbZoomMode.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmbZoomMode.Size = New System.Drawing.Size(152, 22)
		Me.cmbZoomMode.TabIndex = 2
		'
		'cmdZoom
		'
		Me.cmdZoom.BackColor = System.Drawing.SystemColors.Control
		Me.cmdZoom.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdZoom.Enabled = False
		Me.cmdZoom.Font = New System.Drawing.Font("Arial", 8.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdZoom.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdZoom.Location = New System.Drawing.Point(166, 9)
		Me.cmdZoom.Name = "cmdZoom"
		Me.cmdZoom.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdZoom.Size = New System.Drawing.Size(9, 4)
		Me.cmdZoom.TabIndex = 6
		Me.cmdZoom.Visible = False
		'
		'cmdPageNext
		'
		Me.cmdPageNext.BackColor = System.Drawing.SystemColors.Control
		Me.cmdPageNext.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdPageNext.Font = New System.Drawing.Font("Arial", 8.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdPageNext.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdPageNext.Image = CType(resources.GetObject("cmdPageNext.Image"), System.Drawing.Image)
		Me.cmdPageNext.Location = New System.Drawing.Point(327, 9)
		Me.cmdPageNext.Name = "cmdPageNext"
		Me.cmdPageNext.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdPageNext.Size = New System.Drawing.Size(32, 26)
		Me.cmdPageNext.TabIndex = 12
		Me.ToolTip.SetToolTip(Me.cmdPageNext, "Next Page")
		'
		'cmdPagePrevious
		'
		Me.cmdPagePrevious.BackColor = System.Drawing.SystemColors.Control
		Me.cmdPagePrevious.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdPagePrevious.Font = New System.Drawing.Font("Arial", 8.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdPagePrevious.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdPagePrevious.Image = CType(resources.GetObject("cmdPagePrevious.Image"), System.Drawing.Image)
		Me.cmdPagePrevious.Location = New System.Drawing.Point(288, 9)
		Me.cmdPagePrevious.Name = "cmdPagePrevious"
		Me.cmdPagePrevious.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdPagePrevious.Size = New System.Drawing.Size(32, 26)
		Me.cmdPagePrevious.TabIndex = 11
		Me.ToolTip.SetToolTip(Me.cmdPagePrevious, "Previous Page")
		'
		'cmdPageLast
		'
		Me.cmdPageLast.BackColor = System.Drawing.SystemColors.Control
		Me.cmdPageLast.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdPageLast.Font = New System.Drawing.Font("Arial", 8.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdPageLast.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdPageLast.Image = CType(resources.GetObject("cmdPageLast.Image"), System.Drawing.Image)
		Me.cmdPageLast.Location = New System.Drawing.Point(367, 9)
		Me.cmdPageLast.Name = "cmdPageLast"
		Me.cmdPageLast.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdPageLast.Size = New System.Drawing.Size(32, 26)
		Me.cmdPageLast.TabIndex = 13
		Me.ToolTip.SetToolTip(Me.cmdPageLast, "Last Page")
		'
		'pnlToolbar
		'
		Me.pnlToolbar.BackColor = System.Drawing.SystemColors.ControlLight
		Me.pnlToolbar.Controls.Add(Me.PictureBox2)
		Me.pnlToolbar.Controls.Add(Me.cmbZoom)
		Me.pnlToolbar.Controls.Add(Me.PictureBox1)
		Me.pnlToolbar.Controls.Add(Me.lblPage)
		Me.pnlToolbar.Controls.Add(Me.cmdFirstPage)
		Me.pnlToolbar.Controls.Add(Me.lblIndexing)
		Me.pnlToolbar.Controls.Add(Me.txtIndex)
		Me.pnlToolbar.Controls.Add(Me.cmdCancelIndex)
		Me.pnlToolbar.Controls.Add(Me.PictureBox3)
		Me.pnlToolbar.Controls.Add(Me.rtfPicture)
		Me.pnlToolbar.Controls.Add(Me.pnlProgress)
		Me.pnlToolbar.Cursor = System.Windows.Forms.Cursors.Default
		Me.pnlToolbar.Dock = System.Windows.Forms.DockStyle.Top
		Me.pnlToolbar.ForeColor = System.Drawing.SystemColors.ControlText
		Me.pnlToolbar.Name = "pnlToolbar"
		Me.pnlToolbar.Size = New System.Drawing.Size(648, 42)
		Me.pnlToolbar.TabIndex = 2
		'
		'PictureBox2
		'
		Me.PictureBox2.Cursor = System.Windows.Forms.Cursors.Default
		Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
		Me.PictureBox2.Location = New System.Drawing.Point(430, 8)
		Me.PictureBox2.Name = "PictureBox2"
		Me.PictureBox2.Size = New System.Drawing.Size(2, 26)
		Me.PictureBox2.TabIndex = 31
		Me.PictureBox2.TabStop = False
		'
		'cmbZoom
		'
		Me.cmbZoom.BackColor = System.Drawing.SystemColors.Control
		Me.cmbZoom.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmbZoom.Font = New System.Drawing.Font("Arial", 8.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmbZoom.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmbZoom.Location = New System.Drawing.Point(573, 8)
		Me.cmbZoom.Name = "cmbZoom"
		Me.cmbZoom.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmbZoom.Size = New System.Drawing.Size(64, 22)
		Me.cmbZoom.Sorted = True
		Me.cmbZoom.TabIndex = 30
		'
		'PictureBox1
		'
		Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default
		Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
		Me.PictureBox1.Location = New System.Drawing.Point(544, 6)
		Me.PictureBox1.Name = "PictureBox1"
		Me.PictureBox1.Size = New System.Drawing.Size(2, 26)
		Me.PictureBox1.TabIndex = 29
		Me.PictureBox1.TabStop = False
		'
		'lblPage
		'
		Me.lblPage.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblPage.Font = New System.Drawing.Font("Arial", 10.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblPage.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblPage.Location = New System.Drawing.Point(451, 9)
		Me.lblPage.Name = "lblPage"
		Me.lblPage.Size = New System.Drawing.Size(90, 20)
		Me.lblPage.TabIndex = 28
		Me.lblPage.Text = "999 of 999"
		Me.lblPage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.ToolTip.SetToolTip(Me.lblPage, "Page count")
		'
		'cmdFirstPage
		'
		Me.cmdFirstPage.BackColor = System.Drawing.SystemColors.Control
		Me.cmdFirstPage.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdFirstPage.Font = New System.Drawing.Font("Arial", 8.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdFirstPage.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdFirstPage.Image = CType(resources.GetObject("cmdFirstPage.Image"), System.Drawing.Image)
		Me.cmdFirstPage.Location = New System.Drawing.Point(411, 9)
		Me.cmdFirstPage.Name = "cmdFirstPage"
		Me.cmdFirstPage.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdFirstPage.Size = New System.Drawing.Size(32, 26)
		Me.cmdFirstPage.TabIndex = 14
		Me.ToolTip.SetToolTip(Me.cmdFirstPage, "First Page")
		'
		'lblIndexing
		'
		Me.lblIndexing.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblIndexing.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblIndexing.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblIndexing.Location = New System.Drawing.Point(7, 5)
		Me.lblIndexing.Name = "lblIndexing"
		Me.lblIndexing.Size = New System.Drawing.Size(70, 22)
		Me.lblIndexing.TabIndex = 24
		Me.lblIndexing.Text = "Indexing"
		Me.lblIndexing.Visible = False
		'
		'txtIndex
		'
		Me.txtIndex.BackColor = System.Drawing.SystemColors.Control
		Me.txtIndex.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.txtIndex.Cursor = System.Windows.Forms.Cursors.Default
		Me.txtIndex.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtIndex.ForeColor = System.Drawing.SystemColors.ControlText
		Me.txtIndex.Location = New System.Drawing.Point(79, 5)
		Me.txtIndex.Name = "txtIndex"
		Me.txtIndex.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtIndex.Size = New System.Drawing.Size(228, 24)
		Me.txtIndex.TabIndex = 26
		Me.txtIndex.Text = "<Indexing Main on Extraordinary Object Orientation Photography Security Card Items>"
		Me.txtIndex.Visible = False
		'
		'imgToolbar
		'
		Me.imgToolbar.ImageSize = New System.Drawing.Size(16, 16)
		Me.imgToolbar.ImageStream = CType(resources.GetObject("imgToolbar.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.imgToolbar.TransparentColor = System.Drawing.Color.Transparent
		'
		'cmdCancelIndex
		'
		Me.cmdCancelIndex.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancelIndex.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancelIndex.Font = New System.Drawing.Font("Arial", 9.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancelIndex.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancelIndex.Location = New System.Drawing.Point(330, 5)
		Me.cmdCancelIndex.Name = "cmdCancelIndex"
		Me.cmdCancelIndex.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancelIndex.Size = New System.Drawing.Size(52, 23)
		Me.cmdCancelIndex.TabIndex = 27
		Me.cmdCancelIndex.Text = "Cancel"
		Me.cmdCancelIndex.Visible = False
		'
		'PictureBox3
		'
		Me.PictureBox3.Cursor = System.Windows.Forms.Cursors.Default
		Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
		Me.PictureBox3.Location = New System.Drawing.Point(394, 8)
		Me.PictureBox3.Name = "PictureBox3"
		Me.PictureBox3.Size = New System.Drawing.Size(2, 26)
		Me.PictureBox3.TabIndex = 25
		Me.PictureBox3.TabStop = False
		Me.PictureBox3.Visible = False
		'
		'ToolTip
		'
		Me.ToolTip.AutomaticDelay = 1000
		'
		'vsPDF
		'
		Me.vsPDF.Enabled = True
		Me.vsPDF.Location = New System.Drawing.Point(88, 8)
		Me.vsPDF.OcxState = CType(resources.GetObject("vsPDF.OcxState"), System.Windows.Forms.AxHost.State)
		Me.vsPDF.Size = New System.Drawing.Size(64, 64)
		Me.vsPDF.TabIndex = 7
		'
		'rtfPicture
		'
		Me.rtfPicture.Location = New System.Drawing.Point(336, 14)
		Me.rtfPicture.Name = "rtfPicture"
		Me.rtfPicture.Size = New System.Drawing.Size(112, 24)
		Me.rtfPicture.TabIndex = 3
		Me.rtfPicture.Text = ""
		Me.rtfPicture.Visible = False
		'
		'pnlProgress
		'
		Me.pnlProgress.BackColor = System.Drawing.SystemColors.Control
		Me.pnlProgress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlProgress.Controls.Add(Me.pbrProject)
		Me.pnlProgress.Controls.Add(Me.cmdCancel)
		Me.pnlProgress.Controls.Add(Me.lblProject)
		Me.pnlProgress.Controls.Add(Me.pbrProjectItem)
		Me.pnlProgress.Controls.Add(Me.picFormTitle)
		Me.pnlProgress.Controls.Add(Me.lblProjectItem)
		Me.pnlProgress.Controls.Add(Me.lblMember)
		Me.pnlProgress.Controls.Add(Me.pbrMember)
		Me.pnlProgress.Controls.Add(Me.txtProject)
		Me.pnlProgress.Controls.Add(Me.pnlIndexProgress)
		Me.pnlProgress.Controls.Add(Me.txtProjectItem)
		Me.pnlProgress.Controls.Add(Me.lblPageCount)
		Me.pnlProgress.Controls.Add(Me.lPage)
		Me.pnlProgress.Controls.Add(Me.txtMember)
		Me.pnlProgress.Cursor = System.Windows.Forms.Cursors.Default
		Me.pnlProgress.Location = New System.Drawing.Point(152, 16)
		Me.pnlProgress.Name = "pnlProgress"
		Me.pnlProgress.Size = New System.Drawing.Size(328, 110)
		Me.pnlProgress.TabIndex = 0
		'
		'pbrProject
		'
		Me.pbrProject.Cursor = System.Windows.Forms.Cursors.Default
		Me.pbrProject.Location = New System.Drawing.Point(11, 31)
		Me.pbrProject.Name = "pbrProject"
		Me.pbrProject.Size = New System.Drawing.Size(304, 17)
		Me.pbrProject.Step = 1
		Me.pbrProject.TabIndex = 2
		'
		'cmdCancel
		'
		Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancel.Location = New System.Drawing.Point(261, 87)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancel.Size = New System.Drawing.Size(53, 18)
		Me.cmdCancel.TabIndex = 18
		Me.cmdCancel.Text = "Cancel"
		'
		'lblProject
		'
		Me.lblProject.BackColor = System.Drawing.Color.Transparent
		Me.lblProject.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblProject.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblProject.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblProject.Location = New System.Drawing.Point(11, 6)
		Me.lblProject.Name = "lblProject"
		Me.lblProject.Size = New System.Drawing.Size(93, 18)
		Me.lblProject.TabIndex = 1
		Me.lblProject.Text = "Project:"
		'
		'pbrProjectItem
		'
		Me.pbrProjectItem.Cursor = System.Windows.Forms.Cursors.Default
		Me.pbrProjectItem.Location = New System.Drawing.Point(11, 47)
		Me.pbrProjectItem.Name = "pbrProjectItem"
		Me.pbrProjectItem.Size = New System.Drawing.Size(304, 17)
		Me.pbrProjectItem.Step = 1
		Me.pbrProjectItem.TabIndex = 4
		'
		'picFormTitle
		'
		Me.picFormTitle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.picFormTitle.Cursor = System.Windows.Forms.Cursors.Default
		Me.picFormTitle.Location = New System.Drawing.Point(9, 109)
		Me.picFormTitle.Name = "picFormTitle"
		Me.picFormTitle.Size = New System.Drawing.Size(8, 8)
		Me.picFormTitle.TabIndex = 19
		Me.picFormTitle.TabStop = False
		Me.picFormTitle.Visible = False
		'
		'lblProjectItem
		'
		Me.lblProjectItem.BackColor = System.Drawing.Color.Transparent
		Me.lblProjectItem.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblProjectItem.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblProjectItem.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblProjectItem.Location = New System.Drawing.Point(11, 22)
		Me.lblProjectItem.Name = "lblProjectItem"
		Me.lblProjectItem.Size = New System.Drawing.Size(93, 18)
		Me.lblProjectItem.TabIndex = 3
		Me.lblProjectItem.Text = "Project Item:"
		'
		'lblMember
		'
		Me.lblMember.BackColor = System.Drawing.Color.Transparent
		Me.lblMember.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblMember.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblMember.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblMember.Location = New System.Drawing.Point(11, 38)
		Me.lblMember.Name = "lblMember"
		Me.lblMember.Size = New System.Drawing.Size(93, 18)
		Me.lblMember.TabIndex = 5
		Me.lblMember.Text = "Member:"
		'
		'pbrMember
		'
		Me.pbrMember.Cursor = System.Windows.Forms.Cursors.Default
		Me.pbrMember.Location = New System.Drawing.Point(11, 63)
		Me.pbrMember.Name = "pbrMember"
		Me.pbrMember.Size = New System.Drawing.Size(304, 17)
		Me.pbrMember.Step = 1
		Me.pbrMember.TabIndex = 6
		'
		'txtProject
		'
		Me.txtProject.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.txtProject.Cursor = System.Windows.Forms.Cursors.Default
		Me.txtProject.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtProject.ForeColor = System.Drawing.SystemColors.ControlText
		Me.txtProject.Location = New System.Drawing.Point(103, 7)
		Me.txtProject.Name = "txtProject"
		Me.txtProject.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtProject.Size = New System.Drawing.Size(212, 16)
		Me.txtProject.TabIndex = 20
		Me.txtProject.Text = ""
		'
		'pnlIndexProgress
		'
		Me.pnlIndexProgress.BackColor = System.Drawing.SystemColors.Control
		Me.pnlIndexProgress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlIndexProgress.Controls.Add(Me.pbrIndex)
		Me.pnlIndexProgress.Cursor = System.Windows.Forms.Cursors.Default
		Me.pnlIndexProgress.Location = New System.Drawing.Point(6, 74)
		Me.pnlIndexProgress.Name = "pnlIndexProgress"
		Me.pnlIndexProgress.Size = New System.Drawing.Size(320, 34)
		Me.pnlIndexProgress.TabIndex = 23
		Me.pnlIndexProgress.Visible = False
		'
		'txtProjectItem
		'
		Me.txtProjectItem.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.txtProjectItem.Cursor = System.Windows.Forms.Cursors.Default
		Me.txtProjectItem.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtProjectItem.ForeColor = System.Drawing.SystemColors.ControlText
		Me.txtProjectItem.Location = New System.Drawing.Point(103, 23)
		Me.txtProjectItem.Name = "txtProjectItem"
		Me.txtProjectItem.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtProjectItem.Size = New System.Drawing.Size(212, 16)
		Me.txtProjectItem.TabIndex = 21
		Me.txtProjectItem.Text = ""
		'
		'lblPageCount
		'
		Me.lblPageCount.BackColor = System.Drawing.Color.Transparent
		Me.lblPageCount.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblPageCount.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblPageCount.Location = New System.Drawing.Point(272, 40)
		Me.lblPageCount.Name = "lblPageCount"
		Me.lblPageCount.Size = New System.Drawing.Size(44, 17)
		Me.lblPageCount.TabIndex = 8
		Me.lblPageCount.Text = "Page:"
		'
		'lPage
		'
		Me.lPage.BackColor = System.Drawing.Color.Transparent
		Me.lPage.Cursor = System.Windows.Forms.Cursors.Default
		Me.lPage.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lPage.Location = New System.Drawing.Point(220, 40)
		Me.lPage.Name = "lPage"
		Me.lPage.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lPage.Size = New System.Drawing.Size(52, 17)
		Me.lPage.TabIndex = 9
		Me.lPage.Text = "999 of 999"
		'
		'txtMember
		'
		Me.txtMember.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.txtMember.Cursor = System.Windows.Forms.Cursors.Default
		Me.txtMember.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtMember.ForeColor = System.Drawing.SystemColors.ControlText
		Me.txtMember.Location = New System.Drawing.Point(103, 39)
		Me.txtMember.Name = "txtMember"
		Me.txtMember.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtMember.Size = New System.Drawing.Size(158, 16)
		Me.txtMember.TabIndex = 22
		Me.txtMember.Text = ""
		'
		'cmdClose
		'
		Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdClose.Location = New System.Drawing.Point(588, 13)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.Size = New System.Drawing.Size(50, 18)
		Me.cmdClose.TabIndex = 9
		Me.cmdClose.Text = "&Close"
		Me.cmdPrint.Location = New System.Drawing.Point(530, 13)
		Me.cmdPrint.Name = "cmdPrint"
		Me.cmdPrint.Size = New System.Drawing.Size(50, 18)
		Me.cmdPrint.TabIndex = 10
		Me.cmdPrint.Text = "&Print"
		Me.cmdActualPage.Image = CType(resources.GetObject("cmdActualPage.Image"), System.Drawing.Image)
		Me.cmdActualPage.Location = New System.Drawing.Point(165, 9)
		Me.cmdActualPage.Name = "cmdActualPage"
		Me.cmdActualPage.Size = New System.Drawing.Size(32, 26)
		Me.cmdActualPage.TabIndex = 7
		'
		'pbrIndex
		'
		Me.pbrIndex.Cursor = System.Windows.Forms.Cursors.Default
		Me.pbrIndex.Location = New System.Drawing.Point(9, 11)
		Me.pbrIndex.Name = "pbrIndex"
		Me.pbrIndex.Size = New System.Drawing.Size(303, 17)
		Me.pbrIndex.Step = 1
		Me.pbrIndex.TabIndex = 2
		Me.pbrIndex.Text = "Progress"
		'
		'frmPreview
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
		Me.BackColor = System.Drawing.SystemColors.Window
		Me.ClientSize = New System.Drawing.Size(648, 463)
		Me.Controls.Add(Me.vsPrinter)
		Me.Controls.Add(Me.pnlToolbar)
		Me.Controls.Add(Me.pnlButtons)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ForeColor = System.Drawing.SystemColors.WindowText
		Me.Location = New System.Drawing.Point(159, 159)
		Me.Name = "frmPreview"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Preview"
		Me.pnlButtons.ResumeLayout(False)
		CType(Me.picWaterMark, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.vsPrinter, System.ComponentModel.ISupportInitialize).EndInit()
		Me.pnlToolbar.ResumeLayout(False)
		CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.vsPDF, System.ComponentModel.ISupportInitialize).EndInit()
		Me.pnlProgress.ResumeLayout(False)
		CType(Me.picFormTitle, System.ComponentModel.ISupportInitialize).EndInit()
		Me.pnlIndexProgress.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
#End Region
End Class
