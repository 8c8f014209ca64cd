Partial Class CustomSelection
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents btnPrint As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnRestore As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnSave As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnPreview As System.Windows.Forms.ToolBarButton
    Friend WithEvents imgCustomSelection As System.Windows.Forms.ImageList
    Friend WithEvents btnRefresh As System.Windows.Forms.ToolBarButton
    Friend WithEvents trwSolution As System.Windows.Forms.TreeView
    Friend WithEvents tbrBottom As System.Windows.Forms.ToolBar
    Friend WithEvents dlgSaveFile As System.Windows.Forms.SaveFileDialog
    Friend WithEvents dlgOpenFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnExport As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnOptions As System.Windows.Forms.ToolBarButton
    Friend WithEvents imgToolbars As System.Windows.Forms.ImageList
    Friend WithEvents tbrTop As System.Windows.Forms.ToolBar
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CustomSelection))
        Me.imgCustomSelection = New System.Windows.Forms.ImageList(Me.components)
        Me.trwSolution = New System.Windows.Forms.TreeView
        Me.dlgSaveFile = New System.Windows.Forms.SaveFileDialog
        Me.dlgOpenFile = New System.Windows.Forms.OpenFileDialog
        Me.imgToolbars = New System.Windows.Forms.ImageList(Me.components)
        Me.tbrTop = New System.Windows.Forms.ToolBar
        Me.btnPreview = New System.Windows.Forms.ToolBarButton
        Me.btnPrint = New System.Windows.Forms.ToolBarButton
        Me.btnExport = New System.Windows.Forms.ToolBarButton
        Me.btnOptions = New System.Windows.Forms.ToolBarButton
        Me.tbrBottom = New System.Windows.Forms.ToolBar
        Me.btnRefresh = New System.Windows.Forms.ToolBarButton
        Me.btnSave = New System.Windows.Forms.ToolBarButton
        Me.btnRestore = New System.Windows.Forms.ToolBarButton
        Me.SuspendLayout()
        '
        'imgCustomSelection
        '
        Me.imgCustomSelection.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.imgCustomSelection.ImageSize = New System.Drawing.Size(16, 16)
        Me.imgCustomSelection.ImageStream = CType(resources.GetObject("imgCustomSelection.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgCustomSelection.TransparentColor = System.Drawing.Color.Transparent
        '
        'trwSolution
        '
        Me.trwSolution.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trwSolution.CheckBoxes = True
        Me.trwSolution.ImageList = Me.imgCustomSelection
        Me.trwSolution.Indent = 20
        Me.trwSolution.Location = New System.Drawing.Point(3, 28)
        Me.trwSolution.Name = "trwSolution"
        Me.trwSolution.Size = New System.Drawing.Size(232, 204)
        Me.trwSolution.TabIndex = 0
        '
        'dlgSaveFile
        '
        Me.dlgSaveFile.FileName = "doc1"
        '
        'imgToolbars
        '
        Me.imgToolbars.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imgToolbars.ImageSize = New System.Drawing.Size(16, 16)
        Me.imgToolbars.ImageStream = CType(resources.GetObject("imgToolbars.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgToolbars.TransparentColor = System.Drawing.Color.Red
        '
        'tbrTop
        '
        Me.tbrTop.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.tbrTop.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.btnPreview, Me.btnPrint, Me.btnExport, Me.btnOptions})
        Me.tbrTop.DropDownArrows = True
        Me.tbrTop.ImageList = Me.imgToolbars
        Me.tbrTop.Name = "tbrTop"
        Me.tbrTop.ShowToolTips = True
        Me.tbrTop.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right
        Me.tbrTop.Size = New System.Drawing.Size(240, 25)
        Me.tbrTop.TabIndex = 1
        '
        'btnPreview
        '
        Me.btnPreview.ImageIndex = 5
        Me.btnPreview.Tag = "Preview"
        Me.btnPreview.Text = "Preview"
        Me.btnPreview.ToolTipText = "Preview selected nodes"
        '
        'btnPrint
        '
        Me.btnPrint.ImageIndex = 0
        Me.btnPrint.Tag = "Print"
        Me.btnPrint.Text = "Print"
        Me.btnPrint.ToolTipText = "Print selected nodes"
        '
        'btnExport
        '
        Me.btnExport.ImageIndex = 1
        Me.btnExport.Tag = "Export"
        Me.btnExport.Text = "Export"
        Me.btnExport.ToolTipText = "Export selected nodes"
        '
        'btnOptions
        '
        Me.btnOptions.Tag = "Options"
        Me.btnOptions.Text = "Options"
        Me.btnOptions.ToolTipText = "Options"
        '
        'tbrBottom
        '
        Me.tbrBottom.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.tbrBottom.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.btnRefresh, Me.btnSave, Me.btnRestore})
        Me.tbrBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tbrBottom.DropDownArrows = True
        Me.tbrBottom.ImageList = Me.imgToolbars
        Me.tbrBottom.Location = New System.Drawing.Point(0, 231)
        Me.tbrBottom.Name = "tbrBottom"
        Me.tbrBottom.ShowToolTips = True
        Me.tbrBottom.Size = New System.Drawing.Size(240, 25)
        Me.tbrBottom.TabIndex = 2
        '
        'btnRefresh
        '
        Me.btnRefresh.ImageIndex = 4
        Me.btnRefresh.Tag = "Refresh"
        Me.btnRefresh.Text = "Refresh"
        Me.btnRefresh.ToolTipText = "Refresh the Solution explorer above"
        '
        'btnSave
        '
        Me.btnSave.ImageIndex = 3
        Me.btnSave.Tag = "Save"
        Me.btnSave.Text = "Save"
        Me.btnSave.ToolTipText = "Save the nodes selection above to a file"
        '
        'btnRestore
        '
        Me.btnRestore.ImageIndex = 2
        Me.btnRestore.Tag = "Restore"
        Me.btnRestore.Text = "Restore"
        Me.btnRestore.ToolTipText = "Restore the nodes selection above from a file"
        '
        'CustomSelection
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.tbrBottom, Me.tbrTop, Me.trwSolution})
        Me.Name = COMPONENT_NAME
        Me.Size = New System.Drawing.Size(240, 256)
        Me.ResumeLayout(False)

    End Sub

End Class
