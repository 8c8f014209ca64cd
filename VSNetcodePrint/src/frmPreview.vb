' Runs the print-preview window around a VSPrinter control. It restores and saves the window
' position and zoom settings through g_objOptions, and keeps the page-status labels, zoom combos
' and buttons in step with the control. It also responds to the control's page, column, footer,
' table-cell and document events while the document is rendered. On each new page it resets the
' layout position, draws a watermark (a bitmap when registered, diagonal evaluation text
' otherwise) and has g_objCodeProcessor print headers and footers. Callers drive the progress
' panels through StartProgress, then ShowProgress or SetTitle, then EndProgress, and cancel work
' by setting the shared g_fCancelPrinting flag.
Option Compare Text
Option Strict Off
Option Explicit On

''' <summary>
''' Option Compare Text makes string tests such as the "&amp;Cancel" caption check case-insensitive.
''' Option Strict Off lets the Double results of "/" and the 0/1 Long font flags below be assigned
''' to Integer and Boolean properties implicitly.
''' </summary>
Public Class frmPreview
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
        ' The first frmPreview built becomes the shared default instance, but only if it is being
        ' built by DefInstance itself or this form type is the assembly's start-up type.
        If m_vb6FormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                m_vb6FormDefInstance = Me
            Else
                Try
                    'For the start-up form, the first instance created is the default instance.
                    If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
                        m_vb6FormDefInstance = Me
                    End If
                Catch
                End Try
            End If
        End If
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
    ''' <summary>
    ''' Backing store for DefInstance; it is replaced when the held form has been disposed, so a
    ''' closed preview is rebuilt on next access.
    ''' </summary>
    Private Shared m_vb6FormDefInstance As frmPreview
    ''' <summary>
    ''' True only while DefInstance is constructing a form, so the constructor knows to register
    ''' that new form as the default.
    ''' </summary>
    Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As frmPreview
		Get
            ' Lazily creates the form; the flag is raised before New and lowered after it, so the
            ' constructor sees it during the call.
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New frmPreview()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As frmPreview)
            m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 
#Region "frmPreview.frm"

    ''' <summary>
    ''' Component name passed to g_objTrace.SetContext so trace entries show which form they came
    ''' from.
    ''' </summary>
    Const COMPONENT_NAME As String = "frmPreview"

    Private CX1 As Long
    Private Cy1 As Long
    Private CX2 As Long
    Private Cy2 As Long
    Private CurrentLineCount As Long
    Private LineNumberMargin As Long
    Private MemberProgressCounter As Long
    Private m_PrintingCodeLine As Boolean
    Private m_colTocTags As Collection = New Collection
    Private m_GeneratingPreview As Boolean
    Private m_ShowFormBitmapMessage As Boolean

    ''' <summary>
    ''' Windows ShellExecute error return codes, plus ERROR_BAD_FORMAT.
    ''' </summary>
    Private Const SE_ERR_FNF As Long = 2
    Private Const SE_ERR_PNF As Long = 3
    Private Const SE_ERR_ACCESSDENIED As Long = 5
    Private Const SE_ERR_OOM As Long = 8
    Private Const SE_ERR_DLLNOTFOUND As Long = 32
    Private Const SE_ERR_SHARE As Long = 26
    Private Const SE_ERR_ASSOCINCOMPLETE As Long = 27
    Private Const SE_ERR_DDETIMEOUT As Long = 28
    Private Const SE_ERR_DDEFAIL As Long = 29
    Private Const SE_ERR_DDEBUSY As Long = 30
    Private Const SE_ERR_NOASSOC As Long = 31
    Private Const ERROR_BAD_FORMAT As Long = 11

    '
    '*******************************************************************************
    ' Purpose: Change looks of tool bar
    '*******************************************************************************
    '
    Private Sub frmPreview_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Context As String
        Dim iCounter As Long
        Try
            ' The trace context is set first, so any error reported by ShowError below is tied to
            ' this handler.
            g_objTrace.SetContext(COMPONENT_NAME, "frmPreview_Load")

            Me.Text = g_ProductDisplayName
            pnlProgress.Visible = False
            pnlIndexProgress.Visible = False

            Dim x() As String

            ' A comma is appended so a complete saved value always splits into more than four
            ' parts. For example, "10,20,600,800" becomes "10,20,600,800," and gives five parts,
            ' so Left=10, Top=20, Height=600, Width=800. An empty setting splits into two parts
            ' and the default start position is kept.
            x = Split(g_objOptions.PreviewWindowCoordinates & ",", ",", , CompareMethod.Text)
            If x.Length > 3 Then
                With Me
                    ' Manual start position is needed, otherwise the form would ignore the Left
                    ' and Top given here when it is shown.
                    .StartPosition = FormStartPosition.Manual
                    .Left = CInt(x(0))
                    .Top = CInt(x(1))
                    .Height = CInt(x(2))
                    .Width = CInt(x(3))
                End With
            End If

            ' Context is updated before each stage, so ShowError can report which stage failed.
            Context = "Load zoom combo"
            With cmbZoom
                .BeginUpdate()
                ' Builds 36 entries from "200%" down to "25%" in steps of 5; item index = (200 -
                ' zoom) / 5, so "100%" is at index 20.
                For iCounter = 200 To 25 Step -5
                    .Items.Add(CStr(iCounter) & "%")
                Next
                .EndUpdate()
            End With

            Context = "Load ZoomMode list"
            ' The list order must match the VSPrinter ZoomMode numbers, because the selected index
            ' is written to ZoomMode unchanged (0 = Percentage ... 5 = Stretch).
            With cmbZoomMode
                .BeginUpdate()
                .Items.Add("Percentage")
                .Items.Add("Thumbnails")
                .Items.Add("Two Pages")
                .Items.Add("Whole Page")
                .Items.Add("Page Width")
                .Items.Add("Stretch")
                .EndUpdate()
            End With

            With vsPrinter
                .Zoom = g_objOptions.Zoom
                .ZoomMode = g_objOptions.ZoomMode
                ' The percentage combo is usable only in Percentage mode (ZoomMode 0).
                cmbZoom.Enabled = (.ZoomMode = 0)
                ' A saved zoom that is not one of the listed percentages (for example 33) finds no
                ' item, so FindString returns -1 and the combo is left with no selection.
                cmbZoom.SelectedIndex = cmbZoom.FindString(CStr(g_objOptions.Zoom) & "%")
                ' Setting SelectedIndex raises cmbZoomMode_SelectedIndexChanged, which writes the
                ' mode back to vsPrinter and options; in Percentage mode it also re-applies the
                ' saved zoom.
                cmbZoomMode.SelectedIndex = .ZoomMode
            End With

            m_ShowFormBitmapMessage = True
            'Set tooltip properties
            With ToolTip
                .AutoPopDelay = 5000
                .InitialDelay = 1000
                .ReshowDelay = 500
                .ShowAlways = True

                ' Set up tooltip text for object.
                .SetToolTip(Me.cmdActualPage, "Show actual page")
                .SetToolTip(Me.cmdClose, "Close this window")
                .SetToolTip(Me.cmdFirstPage, "Show first page")
                .SetToolTip(Me.cmdFullPage, "Show full page")
                .SetToolTip(Me.cmdPageLast, "Goto last page")
                .SetToolTip(Me.cmdPageNext, "Goto next page")
                .SetToolTip(Me.cmdPagePrevious, "Goto previous page")
                .SetToolTip(Me.cmdPrint, "Print contents of preview window")
                .SetToolTip(Me.cmdTwoPages, "Show two pages")
                .SetToolTip(Me.cmdZoom, "Zoom preview")
                .SetToolTip(Me.cmbZoomMode, "set zoom mode")
                .SetToolTip(Me.cmbZoom, "Set zoom percentage")

            End With


        Catch oException As Exception
            ShowError(oException, Context)
        End Try
    End Sub

    '
    '*******************************************************************************
    ' Purpose: To render the headers and footers on print/preview events.
    '*******************************************************************************
    '
    Private Sub vsPrinter_NewPageEvent(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles vsPrinter.NewPageEvent
        ' Skipped for the very first page, when nothing has been drawn yet whose coordinates could
        ' need adjusting.
        If vsPrinter.PageCount > 0 Then
            'Only adjust coordinates if we have already printed
            'something i.e a non-zero page count
            If Not (g_objDrawConnections Is Nothing) Then
                g_objDrawConnections.AdjustCoordinates()
            End If
        End If

        ' With the start-of-page reset option, line numbering restarts at 1 on each page.
        If g_objOptions.ResetLineNumber = enResetLineNumber.RESET_LINE_NUMBER_START_OF_PAGE Then
            g_LineNumber = 1
        End If

        ' The watermark is drawn before the header, footer and code, so page content is printed on
        ' top of it.
        If (g_Registered = True) Then
            PrintWatermark()
        Else
            DrawEvaluationWatermark()
        End If

        g_objCodeProcessor.PrintPageHeaderFooter()

        'Set the current position should adjust the headers
        'and footers to adjust as necessary
        With vsPrinter
            .GetMargins()
            .CurrentX = .X1
            .CurrentY = .MarginTop
            .CurrentLine = 1
        End With

        ' Marks the page as empty until content is written on it.
        g_CurrentPageIsBlank = True
        UpdateStatusPage("")
    End Sub

    '
    '*******************************************************************************
    ' Purpose: To render the headers and footers on print/preview events.
    '*******************************************************************************
    '
    Private Sub vsPrinter_NewColumnEvent(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles vsPrinter.NewColumnEvent
        'Set the current position should adjust the headers
        'and footers to adjust as necessary
        With g_vsPrinter
            ' Each new column starts back at the left edge X1 as reported by GetMargins.
            .GetMargins()
            .CurrentX = .X1
        End With

        ' Only columns after the first need coordinate adjustment, because the first column
        ' continues from the page start.
        If vsPrinter.CurrentColumn > 1 Then
            'Only adjust coordinates if we have already printed
            'something i.e a non-zero page count
            If Not (g_objDrawConnections Is Nothing) Then
                g_objDrawConnections.AdjustCoordinates()
            End If
        End If
    End Sub

    '
    '*******************************************************************************
    'Purpose: Display last page printed in status bar
    '*******************************************************************************
    '
    Private Sub UpdateStatusPage(ByVal NewPage As String)
        Dim Context As String
        Dim x As String

        Try
            ' An empty argument means "show the page currently previewed". For example,
            ' PreviewPage 3 with PageCount 10 gives "3 of 10".
            If (NewPage = "") Then
                x = CStr(vsPrinter.PreviewPage)
            Else
                x = NewPage
            End If
            x = x & " of " & vsPrinter.PageCount.ToString
            ' Assigning PageCount also writes lblPageCount, so both labels show the same text.
            PageCount = x

            lblPage.Text = x
        Catch oException As Exception
            ShowError(oException, Context)
        End Try
    End Sub

    '
    '*******************************************************************************
    ' Purpose: change the zoom level
    '*******************************************************************************
    '
    Private Sub cmbZoom_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbZoom.SelectedIndexChanged
        Dim CurrentOperation As String
        Dim x As Double
        Dim y As String
        Try
            y = CStr(cmbZoom.SelectedItem)
            ' A "150%" item becomes "150" before the numeric test; typed text without a % sign is
            ' tested as it stands.
            If y.EndsWith("%") Then
                y = Before(y, "%")
            End If
            ' Non-numeric text leaves the zoom unchanged, but the control's current zoom is still
            ' saved to options on the next line.
            If IsNumeric(y) Then
                vsPrinter.Zoom = CDbl(y)
            End If
            g_objOptions.Zoom = vsPrinter.Zoom

        Catch oException As Exception
            ShowError(oException, CurrentOperation)
        End Try

    End Sub

    '
    '*******************************************************************************
    ' Purpose: Display the first page
    '*******************************************************************************
    '
    Private Sub cmdFirstPage_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFirstPage.Click
        Dim CurrentOperation As String
        Try
            With vsPrinter
                .PreviewPage = 1
                UpdateStatusPage("")
            End With
        Catch oException As Exception
            ShowError(oException, CurrentOperation)
        End Try

    End Sub

    '
    '*******************************************************************************
    Private Sub cmdPagePrevious_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPagePrevious.Click
        '*******************************************************************************
        Dim CurrentOperation As String
        Try
            With vsPrinter
                ' The guard stops paging below page 1; the status label changes only when the page
                ' does.
                If .PreviewPage > 1 Then
                    .PreviewPage = .PreviewPage - 1
                    UpdateStatusPage("")
                End If
            End With
        Catch oException As Exception
            ShowError(oException, CurrentOperation)
        End Try
    End Sub

    '
    '*******************************************************************************
    Private Sub cmdPageNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPageNext.Click
        '*******************************************************************************
        Dim CurrentOperation As String
        Try
            With vsPrinter
                ' The guard stops paging past the last rendered page.
                If .PreviewPage + 1 <= .PageCount Then
                    .PreviewPage = .PreviewPage + 1
                    UpdateStatusPage("")
                End If
            End With
        Catch oException As Exception
            ShowError(oException, CurrentOperation)
        End Try
    End Sub

    '
    '*******************************************************************************
    Private Sub cmdPageLast_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPageLast.Click
        '*******************************************************************************
        Dim CurrentOperation As String
        Try
            With vsPrinter
                ' Jumps straight to the last rendered page, as PageCount is when the button is
                ' clicked.
                .PreviewPage = .PageCount
                UpdateStatusPage("")
            End With
        Catch oException As Exception
            ShowError(oException, CurrentOperation)
        End Try
    End Sub

    '
    '*******************************************************************************
    ' Purpose:  Print to the selected printer
    '*******************************************************************************
    '
    Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click
        Dim Context As String
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "cmdPageNext_Click")

            Dim FromPage As Long = 1
            Dim ToPage As Long = 1
            Dim Copies As Long = 1
            Dim DoToFile As Boolean = False

            'Disable print button to prevent disaster
            cmdPrint.Enabled = False

            'Get print parameters
            If GetPrintParameters(FromPage, ToPage, Copies) Then

                If (g_Registered = True) Then
                    With vsPrinter
                        ' EndDoc closes the document being built, and the control is hidden while
                        ' PrintDoc sends the chosen page range and copy count to the printer.
                        .EndDoc()
                        .AbortTextPage = "Now Printing Page %d"
                        .Copies = CShort(Copies)
                        .Visible = False
                        .PrintDoc((DoToFile), (FromPage), (ToPage))
                        .Visible = True
                    End With
                Else
                    ' Unregistered copies always print from page 1 and stop at page 2 at most; for
                    ' example, a request for pages 1 to 5 prints pages 1 and 2, with the copy
                    ' count left at its current setting.
                    If (ToPage > 2) Then
                        ToPage = 2
                    End If
                    With vsPrinter
                        .Visible = False
                        .PrintDoc((DoToFile), 1, (ToPage))
                        .Visible = True
                    End With
                End If
            End If

            cmdPrint.Enabled = True
        Catch oException As Exception
            cmdPrint.Enabled = True
            ShowError(oException, Context)
        End Try
    End Sub

    '
    '*******************************************************************************
    ' Purpose: close this form
    '*******************************************************************************
    '
    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        ' The caption is "&Cancel" while a document is being produced (set by StartDocEvent), so
        ' the same button then only raises the cancel flag instead of closing the form.
        If (cmdClose.Text = "&Cancel") Then
            g_fCancelPrinting = True
        Else
            Me.Close()
        End If
    End Sub

    '
    '*******************************************************************************
    ' Purpose: prevent closing while printing
    '*******************************************************************************
    '
    Private Sub frmPreview_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Closing is refused while the control reports ReadyState 3, and the user is asked to
        ' cancel first.
        If vsPrinter.ReadyState = 3 Then
            MsgBox("Please cancel preview before closing this window")
            e.Cancel = True
        Else
            'Save window state
            g_objOptions.PreviewWindowCoordinates = CStr(Me.Left) & "," & CStr(Me.Top) & "," & CStr(Me.Height) & "," & CStr(Me.Width)
            g_objOptions.SaveOptions()
        End If
    End Sub

    '
    '*******************************************************************************
    ' Purpose: Sync this codes zoom mode with vsprinters zoom mode
    '*******************************************************************************
    '
    Private Sub Synchronise()
        ' The static flag blocks re-entry: setting SelectedIndex below raises
        ' cmbZoomMode_SelectedIndexChanged, which could lead back here.
        Static InSync As Boolean
        If InSync Then
            Exit Sub
        Else
            InSync = True
        End If
        With vsPrinter
            ' Copies the control's current zoom mode into the mode combo; any mode not listed
            ' selects index 5.
            Select Case .ZoomMode
                Case 4
                    cmbZoomMode.SelectedIndex = 4
                Case 3
                    cmbZoomMode.SelectedIndex = 4
                Case 2
                    cmbZoomMode.SelectedIndex = 2
                Case 1
                    cmbZoomMode.SelectedIndex = 1
                Case Else
                    cmbZoomMode.SelectedIndex = 5
            End Select
        End With
        InSync = False
    End Sub

    '
    '*******************************************************************************
    ' Purpose:  Update the page count in the status bar
    '*******************************************************************************
    '
    Private Sub vsPrinter_AfterUserPage(ByVal sender As Object, ByVal e As System.EventArgs) Handles vsPrinter.AfterUserPage
        ' Keeps the "n of m" label current after the user changes page inside the control.
        UpdateStatusPage("")
    End Sub


    '
    '*******************************************************************************
    ' Purpose: Check the registration of the control before executing
    '*******************************************************************************
    '
    Private Sub vsPrinter_BeforeFooter(ByVal sender As Object, ByVal e As System.EventArgs) Handles vsPrinter.BeforeFooter
        ' Runs once per session: g_Prompted stops the check after the first trigger.
        If g_Prompted = False And g_Registered = False Then
            ' An unregistered copy cancels production once page 2 or later is reached, unless this
            ' is a plain preview with no export file.
            If vsPrinter.CurrentPage >= 2 And (g_CurrentOperation <> enOperations.PREVIEW_OPERATION Or g_ExportFile <> "") Then
                g_fCancelPrinting = True
                g_Prompted = True
            End If
        End If
    End Sub

    '
    '*******************************************************************************
    Private Sub vsPrinter_AfterUserZoom(ByVal sender As Object, ByVal e As System.EventArgs) Handles vsPrinter.AfterUserZoom
        '*******************************************************************************
        ' Kept first, as selecting Percentage applies the saved zoom.
        g_objOptions.Zoom = vsPrinter.Zoom
        ' Selecting Percentage raises cmbZoomMode_SelectedIndexChanged, which enables the
        ' percentage combo and applies the zoom just saved.
        cmbZoomMode.SelectedIndex = 0
        With cmbZoom
            ' The user's zoom may not be one of the listed steps, so it is written as text rather
            ' than chosen from the list.
            .Text = CStr(vsPrinter.Zoom) & "%"
        End With
    End Sub

    '
    '*******************************************************************************
    ' Purpose:  Error event if printing/preview fails
    '*******************************************************************************
    '
    Private Sub vsPrinter_ErrorEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles vsPrinter.ErrorEvent
        ' This is just warning information
        ' return for now
        Dim Context As String
        ' Turns the control's error code into a message box; code 7 is passed over silently.
        Select Case vsPrinter.Error
            Case 6
                MsgBox("Print/preview already open")
            Case 3
                MsgBox("Printer is not available")
            Case 9
                MsgBox("Can't access disk when running in browser safety mode")
            Case 4
                MsgBox("Printer is not responding")
            Case 8
                MsgBox("Control does not support Rendering")
            Case 5
                MsgBox("User aborted the print/preview")
            Case 7
                Exit Sub
            Case Else
                MsgBox("Print preview(): Unexpected Printer error")
        End Select
    End Sub


    '
    '*******************************************************************************
    ' Purpose:  Transform start of doc event
    '*******************************************************************************
    '
    Private Sub vsPrinter_StartDocEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles vsPrinter.StartDocEvent
        ' While the document is being built, printing is blocked and the close button becomes a
        ' cancel button (see cmdClose_Click).
        cmdPrint.Enabled = False
        cmdClose.Text = "&Cancel"
    End Sub

    '
    '*******************************************************************************
    ' Purpose: Transform end of doc event
    '*******************************************************************************
    '
    Private Sub vsPrinter_EndDocEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles vsPrinter.EndDocEvent
        ' Restores the normal button state once the document is complete.
        cmdPrint.Enabled = True
        cmdClose.Text = "&Close"
    End Sub

    '
    '*******************************************************************************
    ' Purpose: Centre the progress window
    '*******************************************************************************
    '
    Private Sub frmPreview_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Try
            With Me.pnlProgress
                ' Centres each progress panel on the form. For example, a form 800 wide with a
                ' panel 300 wide gives Left = 250. The Double from "/" is converted implicitly to
                ' the Integer property.
                .Left = (Me.Width - .Width) / 2
                .Top = (Me.Height - .Height) / 2
            End With

            With Me.pnlIndexProgress
                .Left = (Me.Width - .Width) / 2
                .Top = (Me.Height - .Height) / 2
            End With
        Catch oException As Exception
        End Try

    End Sub

    '
    '*******************************************************************************
    ' Purpose: Change the zoom level
    '*******************************************************************************
    '
    Private Sub cmbZoomMode_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbZoomMode.SelectedIndexChanged
        Dim CurrentOperation As String
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "cmbZoomMode_SelectedIndexChanged")

            ' Only Percentage (index 0) uses the percentage combo; the saved zoom is re-applied
            ' because the control may have changed zoom while in another mode.
            Select Case cmbZoomMode.SelectedIndex
                Case 0
                    cmbZoom.Enabled = True
                    vsPrinter.Zoom = g_objOptions.Zoom
                Case Else
                    cmbZoom.Enabled = False
            End Select
            ' The index is used directly as the ZoomMode value, which relies on the item order set
            ' in frmPreview_Load.
            vsPrinter.ZoomMode = cmbZoomMode.SelectedIndex
            UpdateStatusPage("")
            g_objOptions.ZoomMode = vsPrinter.ZoomMode
        Catch oException As Exception
            ShowError(oException, CurrentOperation)
        End Try
    End Sub

    '
    '*******************************************************************************
    Private Sub cmdActualPage_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdActualPage.Click
        '*******************************************************************************
        Dim CurrentOperation As String
        Try
            ' ZoomMode 4 is set on the control and saved to options; the mode combo is not updated
            ' here.
            vsPrinter.ZoomMode = 4
            UpdateStatusPage("")
            g_objOptions.ZoomMode = vsPrinter.ZoomMode
        Catch oException As Exception
            ShowError(oException, CurrentOperation)
        End Try
    End Sub

    '
    '*******************************************************************************
    Private Sub cmdFullPage_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFullPage.Click
        '*******************************************************************************
        Dim CurrentOperation As String
        Try
            ' ZoomMode 3 is set on the control and saved to options.
            vsPrinter.ZoomMode = 3
            UpdateStatusPage("")
            g_objOptions.ZoomMode = vsPrinter.ZoomMode
        Catch oException As Exception
            ShowError(oException, CurrentOperation)
        End Try
    End Sub

    '
    '*******************************************************************************
    Private Sub cmdTwoPages_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdTwoPages.Click
        Dim CurrentOperation As String
        Try
            '*******************************************************************************
            vsPrinter.ZoomMode = 2
            UpdateStatusPage("")
            g_objOptions.ZoomMode = vsPrinter.ZoomMode
        Catch oException As Exception
            ShowError(oException, CurrentOperation)
        End Try
    End Sub

    ''' <summary>
    ''' Lets the code producing the document show the current project name in the progress panel.
    ''' </summary>
    Friend WriteOnly Property setProjectName() As String
        Set(ByVal Value As String)
            txtProject.Text = Value
        End Set
    End Property

    Friend WriteOnly Property setProjectItemName() As String
        Set(ByVal Value As String)
            txtProjectItem.Text = Value
        End Set
    End Property
    Friend WriteOnly Property setMemberName() As String
        Set(ByVal Value As String)
            txtMember.Text = Value
        End Set
    End Property

#Region " Watermark"

    '
    '*******************************************************************************
    ' Purpose:  paint the watermark
    '           This display page will overwrite the preview page always
    '*******************************************************************************
    '
    Friend Sub PrintWatermark()
        Dim Context As String
        Dim DoWatermark As Boolean
        Const WATERMARK_TEXT As String = "Watermark file not found"
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "PrintWatermark")

            If g_Registered Then
                ' A blank file setting means no watermark at all.
                If (Trim$(g_objOptions.WatermarkBitmapFile) <> "") Then
                    ' When a cover sheet is configured, page 1 is taken to be that sheet and gets
                    ' no watermark.
                    If g_objOptions.CoverSheetFileName <> "" Then
                        If g_vsPrinter.CurrentPage = 1 Then
                            DoWatermark = False
                        Else
                            DoWatermark = True
                        End If
                    Else
                        DoWatermark = True
                    End If
                    If DoWatermark Then
                        Dim Message As String
                        Dim TextWidth As Long

                        Try
                            ' The image of the page before is released once the new one is loaded.
                            Dim oPreviousImage As Drawing.Image = picWaterMark.Image
                            ' The old image is disposed only after the new one is assigned, so the
                            ' picture box never holds a disposed image; if FromFile fails, the old
                            ' image stays in place.
                            picWaterMark.Image = Drawing.Image.FromFile(g_objOptions.WatermarkBitmapFile)
                            If Not oPreviousImage Is Nothing Then oPreviousImage.Dispose()

                            With g_vsPrinter
                                ' Centres the picture on the page: left = (PageWidth - picture
                                ' width) / 2, and likewise for the top.
                                .DrawPicture(picWaterMark, (.PageWidth - picWaterMark.Width) / 2, (.PageHeight - picWaterMark.Height) / 2)
                            End With

                        Catch
                            ' A missing or unreadable file: its name is printed instead.
                            With g_vsPrinter
                                ' The message is centred horizontally; for example, PageWidth
                                ' 12240 and a text width of 6000 give a left edge of 3120. It sits
                                ' at the height where the picture's top would be.
                                Message = WATERMARK_TEXT & " File name ='" & g_objOptions.WatermarkBitmapFile & "'"
                                TextWidth = .TextWidth(Message)
                                .TextBox(Message, (.PageWidth - TextWidth) / 2, (.PageHeight - picWaterMark.Height) / 2, TextWidth, .TextHeight("A"), True)
                            End With
                        End Try
                    End If
                End If
            End If

        Catch oException As Exception
            ShowError(oException, Context)
        End Try
    End Sub

    '
    '*******************************************************************************
    ' Purpose: draw the evaluation version watermark
    '*******************************************************************************
    '
    Friend Sub DrawEvaluationWatermark()
        ' Static, so the message text is fetched once and reused on every later page.
        Static EvaluationMessage As String
        Dim XScale As Double
        Dim L1, L11, T1, LText, YText, XIncrements, YIncrements0, YIncrements As Long
        Dim FontName As String
        Dim FontSize As Long
        Dim fBold, fItalic, fUnderline As Long
        Dim SaveColor As System.Drawing.Color
        Dim LineSpacing As Long
        Dim TextAngle As Short

        Try
            If (EvaluationMessage = "") Then EvaluationMessage = EMsg
            With g_vsPrinter
                ' The caller's font, colour, angle and spacing are saved here and put back after
                ' the rotated text, so page content is not printed in the watermark style.
                FontSize = .FontSize
                FontName = .FontName
                SaveColor = .TextColor
                TextAngle = .TextAngle
                fItalic = IIf(.FontItalic = True, 1, 0)
                fBold = IIf(.FontBold = True, 1, 0)
                fUnderline = IIf(.FontUnderline = True, 1, 0)
                LineSpacing = .LineSpacing

                .FontSize = 32
                .FontName = "Impact"
                .FontItalic = False
                .FontBold = False
                .FontUnderline = False
                .LineSpacing = 100

                ' LText is half the message width plus 720, and it is used as the text box width.
                LText = (.TextWidth(EvaluationMessage) \ 2) + 720
                YText = .TextHeight("A")

                ' XScale is the angle of the page diagonal. For a 12240 x 15840 page, atan(15840 /
                ' 12240) is about 0.913 radians (52.3 degrees).
                XScale = System.Math.Atan(.PageHeight / .PageWidth)

                ' T1 is the diagonal length (about 20018 for that page); L1 is the margin left on
                ' each side of the text along the diagonal. For example, LText 4720 gives L1 =
                ' (20018 - 4720) \ 2 = 7649.
                T1 = CLng(Math.Sqrt((.PageWidth * .PageWidth) + (.PageHeight * .PageHeight)))
                L1 = (T1 - LText) \ 2

                ' Splits L1 into horizontal and vertical distances; in the example, about 7649 x
                ' 0.612 = 4680 across and 7649 x 0.791 = 6050 up.
                XIncrements = CLng(L1 * Math.Cos(XScale))
                YIncrements = CLng(L1 * Math.Sin(XScale))

                ' Moves the start point back by one text height at right angles to the diagonal,
                ' measured from the bottom-left corner, so the rotated line sits centred on the
                ' diagonal.
                YIncrements0 = CLng(XIncrements - (YText * Math.Cos((PI / 2) - XScale)))
                L11 = CLng(.PageHeight - YIncrements - (YText * Math.Sin((PI / 2) - XScale)))

                ' TextAngle is in tenths of a degree; 52.3 degrees gives 523.
                .TextAngle = (XScale * 180 / PI) * 10 '(in Tenth of degrees)
                .TextColor = System.Drawing.Color.Red

                .TextBox(EvaluationMessage, YIncrements0, L11, LText + 100, 0, True)

                .FontSize = FontSize
                .FontName = FontName
                .TextColor = SaveColor
                .TextAngle = 0
                ' The 0/1 flags saved earlier are converted back to Boolean implicitly.
                .FontItalic = fItalic
                .FontBold = fBold
                .FontUnderline = fUnderline
                .LineSpacing = LineSpacing

                ' Set the current position should adjust the headers
                ' and footers to adjust as necessary
                .GetMargins()
                ' The current position is reset in the same way as in vsPrinter_NewPageEvent,
                ' because the text box has moved it.
                .CurrentX = .X1
                .CurrentY = .MarginTop
                .CurrentLine = 1
            End With

        Catch
        End Try
    End Sub

    Private ReadOnly Property EMsg() As String
        Get
            Return "Evaluation Version Prints Only 3 Pages"
        End Get
    End Property

#End Region

    '
    '*******************************************************************************
    ' Purpose: to set flag to true indicating
    '*  we want a print/preview
    '*******************************************************************************
    '
    Dim m_Preview As Boolean
    ''' <summary>
    ''' Write-only; the form keeps the value in m_Preview.
    ''' </summary>
    Friend WriteOnly Property Preview() As Boolean
        Set(ByVal Value As Boolean)
            m_Preview = Value
        End Set
    End Property


    '
    '*******************************************************************************
    ' Purpose: allow user to cancel printing
    '*******************************************************************************
    '
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        g_fCancelPrinting = True
    End Sub

    '
    '*******************************************************************************
    ' Purpose:  Display progress window
    ' Inputs:   ProgressMeter   The progress meter to activate
    '           Max             The maximum value for the progress meter
    '           Title           Initial title to display in progress bar
    '*******************************************************************************
    '
    Friend Sub StartProgress(ByVal ProgressMeter As enProgressMeter, ByVal Max As Long, ByVal Title As String)
        '*******************************************************************************
        Dim ProgressBar As System.Windows.Forms.ProgressBar
        ' Max1 is the bar's Maximum: one above Max, and never below 2. For example, Max 10 gives
        ' 11, and Max 0 or a negative Max gives 2.
        Dim Max1 As Long
        Dim TextBox As TextBox

        Try
            ' The project, project-item and member meters share pnlProgress, while the index meter
            ' uses its own panel; showing one panel hides the other.
            Select Case ProgressMeter
                Case enProgressMeter.pmPROJECT
                    ProgressBar = pbrProject
                    TextBox = txtProject
                    pnlProgress.Visible = True
                    pnlIndexProgress.Visible = False
                Case enProgressMeter.pmPROJECT_ITEM
                    ProgressBar = pbrProjectItem
                    TextBox = txtProjectItem
                    pnlProgress.Visible = True
                    pnlIndexProgress.Visible = False
                Case enProgressMeter.pm_MEMBER
                    ProgressBar = pbrMember
                    TextBox = txtMember
                    pnlProgress.Visible = True
                    pnlIndexProgress.Visible = False
                Case enProgressMeter.pm_INDEX
                    ProgressBar = pbrIndex
                    TextBox = txtIndex
                    pnlProgress.Visible = False
                    pnlIndexProgress.Visible = True
            End Select

            Max1 = Max + 1

            If Max1 <= 1 Then
                'can't set progressbar to less than 2
                Max1 = 2
            End If

            ' Every run starts at value 1 with Minimum 1, so later values of 0 are raised to 1 by
            ' ShowProgress.
            With ProgressBar
                .Minimum = 1
                .Maximum = Max1
                .Visible = True
                .Value = 1
            End With

            TextBox.Text = Title

        Catch oException As Exception
            'allow it to fail
        End Try
    End Sub

    '
    '*******************************************************************************
    ' Purpose:  Show progress display meter
    ' Inputs:   ProgressMeter   The progress meter to activate
    '           CurrentValue    The current value
    '           Title           Title to run on progress meter
    '*******************************************************************************
    '
    Friend Sub ShowProgress(ByVal ProgressMeter As enProgressMeter, ByVal CurrentValue As Long, ByVal Title As String)
        '*******************************************************************************
        Dim ProgressBar As System.Windows.Forms.ProgressBar
        Dim TextBox As TextBox

        Try
            Select Case ProgressMeter
                Case enProgressMeter.pmPROJECT
                    ProgressBar = pbrProject
                    TextBox = txtProject
                Case enProgressMeter.pmPROJECT_ITEM
                    ProgressBar = pbrProjectItem
                    TextBox = txtProjectItem
                Case enProgressMeter.pm_MEMBER
                    ProgressBar = pbrMember
                    TextBox = txtMember
                Case enProgressMeter.pm_INDEX
                    ProgressBar = pbrIndex
                    TextBox = txtIndex
            End Select


            ' 0 is raised to 1 because Minimum is 1 and a lower Value would throw.
            If CurrentValue = 0 Then
                CurrentValue = 1
            End If

            ' Only values below Maximum are shown. With Max 10 (Maximum 11), values 1 to 10 update
            ' the bar and any later value is ignored, title included.
            If CurrentValue < ProgressBar.Maximum Then
                ProgressBar.Value = CurrentValue
                ' A blank title keeps the text already shown.
                If Not Title.Trim.Equals("") Then
                    TextBox.Text = Title
                End If
            End If

        Catch oException As Exception
            'allow failing
        End Try
    End Sub

    '
    '*******************************************************************************
    ' Purpose:  Increment the progress display meter
    ' Input:    ProgressMeter       The meter to increment
    '*******************************************************************************
    '
    Friend Sub EndProgress(ByVal ProgressMeter As enProgressMeter)
        '*******************************************************************************
        Dim ProgressBar As System.Windows.Forms.ProgressBar
        Dim CurrentValue As Long

        Try
            ' Only the project and index meters hide their panels; ending a project-item or member
            ' meter leaves pnlProgress visible.
            Select Case ProgressMeter
                Case enProgressMeter.pmPROJECT
                    ProgressBar = pbrProject
                    pnlProgress.Visible = False
                Case enProgressMeter.pmPROJECT_ITEM
                    ProgressBar = pbrProjectItem
                Case enProgressMeter.pm_MEMBER
                    ProgressBar = pbrMember
                Case enProgressMeter.pm_INDEX
                    ProgressBar = pbrIndex
                    pnlIndexProgress.Visible = False
            End Select

            ProgressBar.Text = ""

        Catch oException As Exception
            'allow it to fail
        End Try
    End Sub

    '
    '*******************************************************************************
    ' Purpose:  Set the title on the progress meter
    ' Inputs:   ProgressMeter   The progress meter to set the title for
    '           Title           Text to place in progress meter
    '*******************************************************************************
    '
    Friend Sub SetTitle(ByVal ProgressMeter As enProgressMeter, ByVal Title As String)
        '*******************************************************************************
        Dim TextBox As TextBox
        Dim CurrentValue As Long

        Try
            Select Case ProgressMeter
                Case enProgressMeter.pmPROJECT
                    TextBox = txtProject
                Case enProgressMeter.pmPROJECT_ITEM
                    TextBox = txtProjectItem
                Case enProgressMeter.pm_MEMBER
                    TextBox = txtMember
            End Select

            ' An empty title is ignored, so the current text stays; this routine has no case for
            ' the index meter.
            If Not Title.Equals("") Then
                TextBox.Text = Title
            End If

        Catch oException As Exception
            'allow it to fail
        End Try

    End Sub

    '
    '*******************************************************************************
    ' Purpose:  Show the page count
    '*******************************************************************************
    '
    Friend Sub setPageCount(ByVal Value As String)
        ' Writes the label and the backing field together, like the PageCount setter.
        lblPageCount.Text = Value
        m_PageCount = Value
    End Sub
    '
    '*******************************************************************************
    ' Purpose:  Show the page count
    '*******************************************************************************
    '
    Private m_PageCount As String = ""
    ''' <summary>
    ''' The getter reads the label rather than m_PageCount, so a direct label edit would show up
    ''' here.
    ''' </summary>
    Friend Property PageCount() As String
        Get
            PageCount = lblPageCount.Text
        End Get
        Set(ByVal Value As String)
            m_PageCount = Value
            lblPageCount.Text = Value
        End Set
    End Property


    '''
    ''Purpose:  cancel printing
    ''
    Private Sub cmdCancelIndex_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancelIndex.Click
        ' Cancels through the same shared flag as the other cancel buttons.
        g_fCancelPrinting = True
    End Sub

    '''
    ''Purpose:  Render the first row of the table in Bold
    Private Sub vsPrinter_BeforeTableCell(ByVal eventSender As System.Object, ByVal eventArgs As AxVSPrinter7Lib._IVSPrinterEvents_BeforeTableCellEvent) Handles vsPrinter.BeforeTableCell
        ' Row 1 is drawn bold and every other row is reset to normal, so the bold setting does not
        ' carry over into later rows.
        If eventArgs.row = 1 Then
            vsPrinter.FontBold = True
        Else
            vsPrinter.FontBold = False
        End If
        ' keepFiring is set so the control keeps raising this event for the cells that follow.
        eventArgs.keepFiring = True
    End Sub

#End Region 
End Class
