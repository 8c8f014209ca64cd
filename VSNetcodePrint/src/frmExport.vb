' Lets the user choose an export format and target file, keeping both in the shared options object
' and passing the chosen path on through Main.g_ExportFile. On load the filename box is built from
' the stored export path, a fixed base name and the extension for the stored format, and the radio
' buttons are set from that format. Picking a format stores it at once and rebuilds the filename
' in the same directory. Export rebuilds the name with the format's extension, Cancel empties
' g_ExportFile, and every close saves the options. Option Compare Text makes the string
' comparisons here case-insensitive.
Option Compare Text
Option Explicit On 

Imports System.ComponentModel
Imports System.IO

Partial Friend Class frmExport
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Const COMPONENT_NAME As String = "frmExport"

    ''' <summary>
    ''' True while Load copies stored options into the controls, so
    ''' chkOpenExportedFile_CheckedChanged does not write them straight back.
    ''' </summary>
    Dim m_Loading As Boolean
    Dim m_Registered As Boolean
    Dim m_RegisteredKey As String
    Dim m_RegisteredUser As String

    Private Sub frmExport_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Const PROCEDURE_NAME As String = "frmExport_Load"

        Try
            Main.g_objTrace.SetContext(frmExport.COMPONENT_NAME, PROCEDURE_NAME)

            Me.Text = Main.g_ProductDisplayName

            ' All four buttons share rbtnCheckedChanged, which tells from the sender which format
            ' was chosen.
            AddHandler rbtnHTMLPlain.CheckedChanged, AddressOf rbtnCheckedChanged
            AddHandler rbtnHTMLPaged.CheckedChanged, AddressOf rbtnCheckedChanged
            AddHandler rbtnPDF.CheckedChanged, AddressOf rbtnCheckedChanged
            AddHandler rbtnRtf.CheckedChanged, AddressOf rbtnCheckedChanged

            Dim sPath As String = Main.g_objOptions.ExportPath

            If sPath = "" Then
                'If no value selected then assign value of addin path
                sPath = Main.getAddinPath()
                Main.g_objOptions.ExportPath = sPath
            End If


            Dim sFullPath As String

            ' Adds a separator only when the stored path lacks one, so "C:\Out" and "C:\Out\" both
            ' give "C:\Out\" followed by the fixed base name.
            If Main.EndsWith(sPath, "\") Then
                sFullPath = sPath & "VSNETcodePrint"
            Else
                sFullPath = sPath & "\VSNETcodePrint"
            End If

            Dim sFileExt As String = GetFileExt(txtFilename.Text)

            m_Loading = True

            txtFilename.Text = sFullPath & sFileExt

            ' Unregistered copies can pick only PDF; the other buttons are disabled but can still
            ' be checked below if the stored format is one of them.
            If Main.g_Registered Then
                rbtnHTMLPlain.Enabled = True
                rbtnRtf.Enabled = True
                rbtnPDF.Enabled = True
                rbtnHTMLPaged.Enabled = True
            Else
                rbtnHTMLPlain.Enabled = False
                rbtnHTMLPaged.Enabled = False
                rbtnRtf.Enabled = False
                rbtnPDF.Enabled = True
            End If

            ' At most one comparison is true; setting Checked raises rbtnCheckedChanged for that
            ' button, which stores the same format again and rebuilds txtFilename from its
            ' directory.
            rbtnHTMLPlain.Checked = (Main.g_objOptions.ExportFormat = Main.ExportFormatSettings.vpxDHTML)
            rbtnHTMLPaged.Checked = (Main.g_objOptions.ExportFormat = Main.ExportFormatSettings.vpxPagedDHTML)
            rbtnPDF.Checked = (Main.g_objOptions.ExportFormat = Main.ExportFormatSettings.vpxPDF)
            rbtnRtf.Checked = (Main.g_objOptions.ExportFormat = Main.ExportFormatSettings.vpxRTF)

            chkOpenExportedFile.Checked = Main.g_objOptions.ViewExportedFile

            m_Loading = False

        Catch ex As Exception
            Main.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' The extension depends only on g_objOptions.ExportFormat and keeps its leading dot: both HTML
    ''' variants give ".html", and any other value falls back to ".txt".
    ''' </summary>
    Private Function GetFileExt(ByVal Filename As String) As String

        Dim sFileExt As String = ".txt"

        Select Case g_objOptions.ExportFormat

            Case Main.ExportFormatSettings.vpxDHTML
                sFileExt = ".html"

            Case Main.ExportFormatSettings.vpxPagedDHTML
                sFileExt = ".html"

            Case Main.ExportFormatSettings.vpxRTF
                sFileExt = ".rtf"

            Case Main.ExportFormatSettings.vpxPDF
                sFileExt = ".pdf"

            Case Else

        End Select

        Return sFileExt

    End Function

    ''' <summary>
    ''' Writes through at once, so the choice is kept even on Cancel, because Closing saves the
    ''' options either way.
    ''' </summary>
    Private Sub chkOpenExportedFile_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOpenExportedFile.CheckedChanged
        If m_Loading = False Then
            g_objOptions.ViewExportedFile = chkOpenExportedFile.Checked
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Main.g_ExportFile = ""
        Me.Close()
    End Sub

    Private Sub btnExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExport.Click
        ' The format is stored before the empty-name check, so it is kept and later saved even
        ' when that check stops the export.
        Main.g_objOptions.ExportFormat = GetExportFormat()

        If Me.txtFilename.Text = "" Then
            MsgBox("Please specify a valid export filename", MsgBoxStyle.Information)
            txtFilename.Focus()
            Exit Sub
        End If

        ' Rebuilds the name from its directory part and base name plus the extension for the
        ' format just stored, so the extension follows the selected button; no separator is added
        ' between directory and name.
        Dim sPath As String = Main.ParsePath(Me.txtFilename.Text, Main.ParseParts.DrvDir)
        Dim sFileName As String = Main.ParsePath(Me.txtFilename.Text, Main.ParseParts.FileNameBase)
        Dim sFileExt As String = GetFileExt(txtFilename.Text)

        ' ExportPath is kept without a trailing slash; Load and rbtnCheckedChanged add one when
        ' needed.
        g_objOptions.ExportPath = Main.ParsePath(sPath, Main.ParseParts.DirOnlyNoSlash)

        sFileName = sPath & sFileName & sFileExt

        txtFilename.Text = sFileName

        Main.g_ExportFile = sFileName

        If Main.g_ExportFile <> "" Then

            ' Close runs frmExport_Closing first, so the format and path set above are saved
            ' before any files are removed.
            Me.Close()

            ' For paged HTML, files sharing the export's base name and extension are deleted, e.g.
            ' "C:\Out\report.html" removes every "C:\Out\report*.html".
            If Main.g_objOptions.ExportFormat = Main.ExportFormatSettings.vpxPagedDHTML Then

                Dim sAllExportFiles As String = Main.ParsePath(Main.g_ExportFile, Main.ParseParts.DrvDirFileNameBase)

                Dim sFileExt_2 As String = Main.ParsePath(Main.g_ExportFile, Main.ParseParts.FileNameExt)

                ' Kill raises an error when nothing matches or a file cannot be deleted; any such
                ' error is ignored and the click ends normally.
                Try
                    Kill(sAllExportFiles & "*" & sFileExt_2)
                Catch ex As Exception

                End Try

            End If

        End If

    End Sub

    ''' <summary>
    ''' Tests the buttons in a fixed order; if none is checked, the enum's default zero value is
    ''' returned.
    ''' </summary>
    Private Function GetExportFormat() As Main.ExportFormatSettings

        If rbtnHTMLPlain.Checked Then
            GetExportFormat = Main.ExportFormatSettings.vpxDHTML
        ElseIf rbtnHTMLPaged.Checked Then
            GetExportFormat = Main.ExportFormatSettings.vpxPagedDHTML
        ElseIf rbtnRtf.Checked Then
            GetExportFormat = Main.ExportFormatSettings.vpxRTF
        ElseIf rbtnPDF.Checked Then
            GetExportFormat = Main.ExportFormatSettings.vpxPDF
        End If
    End Function

    Private Sub btnSelectExportFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelectExportFile.Click
        With dlgOpenFile

            ' Starts in the stored export directory; CheckFileExists is off so a new name can be
            ' typed, but the folder must already exist.
            .InitialDirectory = Main.ParsePath(Main.g_objOptions.ExportPath, Main.ParseParts.DrvDir)

            .ReadOnlyChecked = False
            .CheckFileExists = False
            .CheckPathExists = True

            .Filter = "All Files (*.*)|*.*|RTF File(*.rtf)|*.rtf|HTML File(*.html)|*.html|PDF File(*.pdf)|*.PDF"

            .RestoreDirectory = True

            ' FilterIndex is one-based against the Filter string: 2 is RTF, 3 is HTML for both
            ' variants, 4 is PDF; any other format leaves the index as it was.
            Select Case Main.g_objOptions.ExportFormat

                Case Main.ExportFormatSettings.vpxDHTML
                    .FilterIndex = 3

                Case Main.ExportFormatSettings.vpxPagedDHTML
                    .FilterIndex = 3

                Case Main.ExportFormatSettings.vpxRTF
                    .FilterIndex = 2

                Case Main.ExportFormatSettings.vpxPDF
                    .FilterIndex = 4

            End Select

            .DefaultExt = GetFileExt(Me.txtFilename.Text)

            .FileName = Trim(Me.txtFilename.Text)
            ' Only OK changes anything; the chosen name is stored as-is, without the extension
            ' rebuild that Export performs.
            If .ShowDialog() = DialogResult.OK Then
                Main.g_ExportFile = .FileName
                Main.g_objOptions.ExportPath = Main.ParsePath(.FileName, Main.ParseParts.DrvDir)
                Me.txtFilename.Text = Main.g_ExportFile
            End If

        End With

    End Sub

    Private Sub frmExport_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Runs on every close, through Export, Cancel or the window's close box, so option changes
        ' made in the form are always saved.
        Call g_objOptions.SaveOptions()
    End Sub

    Private Sub rbtnCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Static keeps the guard across calls so the handler cannot re-enter while it edits the
        ' filename; only the newly checked button passes the first test, since unchecking the old
        ' one also raises CheckedChanged.
        Static m_CheckChanging As Boolean

        If Not CType(sender, RadioButton).Checked Then Exit Sub
        If m_CheckChanging = True Then Exit Sub
        m_CheckChanging = True

        Const PROCEDURE_NAME As String = "rbtnCheckedChanged"
        Try
            Main.g_objTrace.SetContext(frmExport.COMPONENT_NAME, PROCEDURE_NAME)

            If sender Is rbtnRtf Then
                Main.g_objOptions.ExportFormat = Main.ExportFormatSettings.vpxRTF
            ElseIf sender Is rbtnPDF Then
                Main.g_objOptions.ExportFormat = Main.ExportFormatSettings.vpxPDF
            ElseIf sender Is rbtnHTMLPlain Then
                Main.g_objOptions.ExportFormat = Main.ExportFormatSettings.vpxDHTML
            ElseIf sender Is rbtnHTMLPaged Then
                Main.g_objOptions.ExportFormat = Main.ExportFormatSettings.vpxPagedDHTML
            End If

            Dim sPath As String
            Dim sFileName As String
            Dim sFileExt As String

            ' GetFullPath resolves a relative name against the current directory; a blank or
            ' invalid name throws, and the empty Catch swallows it.
            sPath = Path.GetDirectoryName(Path.GetFullPath(txtFilename.Text))

            ' A missing directory leaves the new format stored but the filename untouched.
            If System.IO.Directory.Exists(sPath) = False Then
                MsgBox("Path '" & sPath & "' does not exist. Please select a valid path", MsgBoxStyle.Information)

                Me.Show()

                txtFilename.Focus()
            Else
                If sPath = "" Then sPath = Main.getAddinPath()


                Main.g_objOptions.ExportPath = sPath

                ' The typed name is replaced by the fixed base name in the same directory with the
                ' new extension, e.g. "C:\Out\report.pdf" becomes "C:\Out\" plus the base name
                ' plus ".rtf" after picking RTF.
                If Main.EndsWith(sPath, "\") Then
                    sFileName = sPath & "VSNETcodePrint"
                Else
                    sFileName = sPath & "\VSNETcodePrint"
                End If

                sFileExt = GetFileExt(txtFilename.Text)

                sFileName = sFileName & sFileExt

                If sFileName = "" Then
                    MsgBox("Please specify export filename", MsgBoxStyle.Information)
                    Me.Show()
                    txtFilename.Focus()
                Else
                    txtFilename.Text = sFileName
                    Main.g_ExportFile = sFileName
                    Main.g_objOptions.ExportPath = sPath
                End If
            End If

        Catch ex As Exception

        End Try


        ' Reset outside the Try so an exception cannot leave the guard set and block every later
        ' format change.
        m_CheckChanging = False

    End Sub

End Class
