Option Compare Text
Option Explicit On 

Partial Friend Class frmOptions
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Component name passed to SetContext, so errors raised here are reported as coming from
    ''' frmOptions.
    ''' </summary>
    Private Const COMPONENT_NAME As String = "frmOptions"

    ' Enum values in the order of the items of cboProcedureDivider and cboProcedureIndex.
    Private m_Dividers() As Main.enDivider = {Main.enDivider.DIVIDER_NONE, Main.enDivider.DIVIDER_LINE, Main.enDivider.DIVIDER_NEW_PAGE}
    Private m_ProcedureIndexes() As Main.enPrintProcedureIndex = {Main.enPrintProcedureIndex.pxa_NONE, Main.enPrintProcedureIndex.pxa_END_OF_PROJECT_ITEM, Main.enPrintProcedureIndex.pxa_END_OF_PROJECT, Main.enPrintProcedureIndex.pxa_END_OF_SOLUTION}

    ''' <summary>
    ''' The form is created once and shown many times, so the current options are loaded each time
    ''' it becomes visible.
    ''' </summary>
    Private Sub frmOptions_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        ' szDetail names the step under way, so ShowError can say which group of settings failed
        ' to load.
        Dim szDetail As String

        ' Hiding the form also raises VisibleChanged. That case returns at once, so the options
        ' are loaded only when the form is shown.
        If Not Me.Visible Then Exit Sub
        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "frmOptions_VisibleChanged")

            Me.Text = Main.g_ProductDisplayName & " - Options"
            With Main.g_objOptions
                szDetail = "Load margins"
                ' The group caption shows the measuring system in which the four margins are
                ' entered.
                grpMargins.Text = "Margins (" & .MeasuringSystem & ")"
                SetMargin(ctlMarginTop, .MarginTop)
                SetMargin(ctlMarginBottom, .MarginBottom)
                SetMargin(ctlMarginLeft, .MarginLeft)
                SetMargin(ctlMarginRight, .MarginRight)

                szDetail = "Load layout"
                ' A stored value of 2 selects the second item; any other column count shows the
                ' first item, one column.
                cboColumns.SelectedIndex = IIf(.Columns = 2, 1, 0)
                ' Landscape selects the second item; every other orientation is shown as portrait.
                cboOrientation.SelectedIndex = IIf(.PageOrientation = VSPrinter7Lib.OrientationSettings.orLandscape, 1, 0)
                ' Array.IndexOf gives -1 for a stored value not in the array. Max raises that to
                ' 0, so the first item (none) is selected.
                cboProcedureDivider.SelectedIndex = Math.Max(Array.IndexOf(m_Dividers, .ProcedureDivider), 0)
                cboProcedureIndex.SelectedIndex = Math.Max(Array.IndexOf(m_ProcedureIndexes, .PrintProcedureIndex), 0)

                szDetail = "Load print settings"
                chkLineNumbers.Checked = .PrintLineNumbers
                chkConnections.Checked = .PrintConnections
                chkIndentSourceCode.Checked = .IndentSourceCode
                chkColourPrinting.Checked = .ColorPrinting
                chkTableOfContents.Checked = .PrintToc
                chkKeepProcLinesTogether.Checked = .KeepProcLinesTogether

                szDetail = "Load tabs and indentation"
                ' The stored sizes are clamped to each box's Minimum and Maximum, because
                ' NumericUpDown throws on an out-of-range Value.
                nudTabSize.Value = Math.Min(Math.Max(.TabSize, nudTabSize.Minimum), nudTabSize.Maximum)
                nudIndentSize.Value = Math.Min(Math.Max(.IndentSize, nudIndentSize.Minimum), nudIndentSize.Maximum)
                ' These checkboxes raise CheckedChanged when set, which also enables or disables
                ' the matching size box.
                chkUseEditorTabSize.Checked = .UseVBTabSize
                chkUseEditorIndentSize.Checked = .UseVBIndentSize

                szDetail = "Load files"
                txtCoverSheet.Text = .CoverSheetFileName
                txtWatermark.Text = .WatermarkBitmapFile
            End With

        Catch ex As Exception
            Main.ShowError(ex, szDetail)
        End Try
    End Sub

    Private Sub SetMargin(ByVal ctlMargin As ctrlDecimal.ctrlDecimal, ByVal dblMargin As Double)
        ' A stored value outside the control's range is shown at the nearest limit. The text is
        ' set as well, so an entry left by a cancelled edit does not stay in the box.
        Dim decMargin As Decimal = Math.Min(Math.Max(CDec(dblMargin), ctlMargin.Minimum), ctlMargin.Maximum)
        ' For example, a stored margin above Maximum is shown as Maximum and will be saved as that
        ' value if OK is pressed.
        ctlMargin.Value = decMargin
        ' The text is formatted with the control's own number of decimals: with DecimalPlaces 2, a
        ' margin of 0.5 shows as "0.50".
        ctlMargin.NumericUpDown.Text = decMargin.ToString("F" & ctlMargin.DecimalPlaces)
        ' An empty message clears any error icon left beside the box.
        ctlMargin.ErrorProvider.SetError(ctlMargin.NumericUpDown, "")
    End Sub

    Private Sub chkUseEditorTabSize_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUseEditorTabSize.CheckedChanged
        ' While the editor's size is used, the box is disabled but keeps its value, which is still
        ' saved on OK.
        nudTabSize.Enabled = Not chkUseEditorTabSize.Checked
    End Sub

    Private Sub chkUseEditorIndentSize_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUseEditorIndentSize.CheckedChanged
        nudIndentSize.Enabled = Not chkUseEditorIndentSize.Checked
    End Sub

    Private Sub btnCoverSheet_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCoverSheet.Click
        SelectFile(txtCoverSheet, "Cover Sheet (*.rtf;*.txt)|*.rtf;*.txt|All Files (*.*)|*.*")
    End Sub

    Private Sub btnWatermark_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnWatermark.Click
        SelectFile(txtWatermark, "Pictures (*.bmp;*.gif;*.jpg;*.png)|*.bmp;*.gif;*.jpg;*.png|All Files (*.*)|*.*")
    End Sub

    ''' <summary>
    ''' The dialog opens on the current text. A cancelled dialog leaves the text box unchanged.
    ''' </summary>
    Private Sub SelectFile(ByVal txtFile As System.Windows.Forms.TextBox, ByVal sFilter As String)
        With dlgOpenFile
            .Filter = sFilter
            .FileName = Trim(txtFile.Text)
            ' CheckFileExists stops the dialog from returning a file that does not exist.
            ' RestoreDirectory puts the working folder back after the dialog closes.
            .CheckFileExists = True
            .RestoreDirectory = True
            If .ShowDialog() = DialogResult.OK Then txtFile.Text = .FileName
        End With
    End Sub

    ''' <summary>
    ''' Copies every control back into g_objOptions and saves, in the reverse of the mapping used
    ''' when loading.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "btnOK_Click")

            ' A margin refused by its ctrlDecimal keeps the dialog open with the message beside it.
            If Not Me.ValidateChildren() Then Exit Sub

            With Main.g_objOptions
                .MarginTop = CDbl(ctlMarginTop.Value)
                .MarginBottom = CDbl(ctlMarginBottom.Value)
                .MarginLeft = CDbl(ctlMarginLeft.Value)
                .MarginRight = CDbl(ctlMarginRight.Value)

                ' Item index 0 or 1 becomes 1 or 2 columns.
                .Columns = cboColumns.SelectedIndex + 1
                .PageOrientation = IIf(cboOrientation.SelectedIndex = 1, VSPrinter7Lib.OrientationSettings.orLandscape, VSPrinter7Lib.OrientationSettings.orPortrait)
                ' The selected index is mapped back through the same arrays used when loading, so
                ' the list items and the arrays must stay in the same order.
                .ProcedureDivider = m_Dividers(cboProcedureDivider.SelectedIndex)
                .PrintProcedureIndex = m_ProcedureIndexes(cboProcedureIndex.SelectedIndex)

                .PrintLineNumbers = chkLineNumbers.Checked
                .PrintConnections = chkConnections.Checked
                ' As in LoadOptions, printing connections turns indentation on.
                .IndentSourceCode = chkIndentSourceCode.Checked Or chkConnections.Checked
                .ColorPrinting = chkColourPrinting.Checked
                .PrintToc = chkTableOfContents.Checked
                .KeepProcLinesTogether = chkKeepProcLinesTogether.Checked

                ' The sizes are saved even while their boxes are disabled.
                .TabSize = CInt(nudTabSize.Value)
                .IndentSize = CInt(nudIndentSize.Value)
                .UseVBTabSize = chkUseEditorTabSize.Checked
                .UseVBIndentSize = chkUseEditorIndentSize.Checked

                .CoverSheetFileName = Trim(txtCoverSheet.Text)
                .WatermarkBitmapFile = Trim(txtWatermark.Text)

                ' Saving comes after every property is set, so the stored options contain all the
                ' changes at once.
                .SaveOptions()
            End With

            ' This is reached only when saving succeeded. Setting DialogResult then closes the
            ' modal dialog, while an error leaves it open with its message.
            Me.DialogResult = DialogResult.OK

        Catch ex As Exception
            Main.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Closing with any result other than OK clears e.Cancel, so a validation failure cannot hold
    ''' the dialog open.
    ''' </summary>
    Private Sub frmOptions_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Cancel closes even while a margin holds a refused entry.
        If Me.DialogResult <> DialogResult.OK Then e.Cancel = False
    End Sub

End Class
