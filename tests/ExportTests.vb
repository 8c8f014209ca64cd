''' <summary>The export dialog and the files it leads to, through the toolbar's Export.</summary>
Public Class ExportTests

    ''' <summary>
    ''' Filled by the dialog handler with the text of each message box it answers during one Export
    ''' call; Export clears it first, so each test sees only its own run's messages.
    ''' </summary>
    Private m_colMessages As New List(Of String)

    ''' <summary>Runs the toolbar's Export on the class at the caret; the action answers the export dialog, message boxes get the answer given.</summary>
    Private Sub Export(ByVal efFormat As ExportFormatSettings, ByVal sFolder As String, ByVal oAnswer As Action(Of frmExport), Optional ByVal drMessage As DialogResult = DialogResult.OK)
        ' Puts the caret inside a class, so the Current Class/Module scope chosen below has one
        ' class to export; TotalValue, which the format test looks for, belongs to it.
        OpenAt("Inventory.vb", "Return m_colItems.Count")
        ClosePreviews()
        m_colMessages.Clear()
        ' Choosing the combo entry sets the scope that the toolbar's Export uses; PreviewTests
        ' show that this selection is written to g_objOptions.PrintWhat.
        CType(ToolbarItem("Print What?"), ToolStripComboBox).SelectedItem = "Current Class/Module"
        ' Format and folder are set before the click, so the dialog opens with them: the PDF
        ' button is preselected and the offered file name lies in sFolder.
        g_objOptions.ExportFormat = efFormat
        g_objOptions.ExportPath = sFolder
        DialogHandler = Function(oForm)
                            If TypeOf oForm Is frmExport Then
                                ' The action is queued with BeginInvoke, so it runs on the
                                ' dialog's own message loop after the handler has returned True,
                                ' while the dialog is showing.
                                oForm.BeginInvoke(Sub() oAnswer(CType(oForm, frmExport)))
                                Return True
                            End If
                            ' Any other form counts as a message box only if it has a private
                            ' msgbox_text field; its text is recorded, and it is closed with
                            ' drMessage (OK unless the caller passes another answer, as the viewer
                            ' test passes No).
                            Dim oText = oForm.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                            If oText Is Nothing Then Return False
                            m_colMessages.Add(CStr(oText.GetValue(oForm)))
                            oForm.DialogResult = drMessage
                            Return True
                        End Function
        ' DoEvents lets the queued BeginInvoke calls and pending messages run before the caller's
        ' asserts.
        ToolbarItem("Export").PerformClick()
        Application.DoEvents()
    End Sub

    Private Function NewFolder() As String
        ' A new, empty folder under the solution folder, named by a GUID without hyphens, so that
        ' Directory.GetFiles sees only this test's files.
        Return Directory.CreateDirectory(Path.Combine(SolutionFolder, Guid.NewGuid().ToString("N"))).FullName
    End Function

    ''' <summary>
    ''' Undoes the ExportFormat and ExportPath changes: previews are closed first, then the options
    ''' are restored and reloaded from OptionsFile, so g_objOptions matches the file again.
    ''' </summary>
    Private Sub PutOptionsBack()
        ClosePreviews()
        RestoreOptions()
        g_objOptions.LoadOptions(OptionsFile, True)
    End Sub

    <Fact>
    Public Sub UnregisteredDialogOffersPdfNamesTheFileInTheFolderAndRefusesAnEmptyName()
        ' aEnabled, sOffered and fStillOpen are filled inside the dialog action and asserted only
        ' once Export has returned.
        Dim sFolder As String = NewFolder(), sOffered As String = Nothing, aEnabled() As Boolean = Nothing, fStillOpen As Boolean
        Try
            Export(ExportFormatSettings.vpxPDF, sFolder, Sub(frm)
                                                             aEnabled = {frm.rbtnRtf.Enabled, frm.rbtnHTMLPlain.Enabled, frm.rbtnHTMLPaged.Enabled, frm.rbtnPDF.Enabled And frm.rbtnPDF.Checked}
                                                             sOffered = frm.txtFilename.Text
                                                             ' With the name emptied, Export must show the
                                                             ' "Please specify" message box and leave the dialog
                                                             ' visible; Cancel then closes it so that Export can
                                                             ' return.
                                                             frm.txtFilename.Text = ""
                                                             frm.btnExport.PerformClick()
                                                             fStillOpen = frm.Visible
                                                             frm.btnCancel.PerformClick()
                                                         End Sub)
            Assert.Equal({False, False, False, True}, aEnabled)
            Assert.Equal(sFolder & "\VSNETcodePrint.pdf", sOffered)
            Assert.True(fStillOpen)
            Assert.Equal({"Please specify a valid export filename"}, m_colMessages)
            ' The empty folder shows that the refused export wrote nothing.
            Assert.Empty(Directory.GetFiles(sFolder))
        Finally
            PutOptionsBack()
        End Try
    End Sub

    ''' <summary>The saved format (PDF 5, RTF 4, HTML 1, paged HTML 3) is kept for its disabled button; each has its own writer.</summary>
    <Theory>
    <InlineData(ExportFormatSettings.vpxPDF, "code.pdf", "%PDF")>
    <InlineData(ExportFormatSettings.vpxRTF, "code.rtf", "{\rtf")>
    <InlineData(ExportFormatSettings.vpxDHTML, "code.html", "<!DOCTYPE html>")>
    <InlineData(ExportFormatSettings.vpxPagedDHTML, "code1.html", "<!DOCTYPE html>")>
    Public Sub ExportWritesTheFileInTheChosenFormat(ByVal intFormat As Integer, ByVal sWritten As String, ByVal sStart As String)
        Dim sFolder As String = NewFolder()
        Try
            Export(CType(intFormat, ExportFormatSettings), sFolder, Sub(frm)
                                          ' With opening turned off, no viewer message box can
                                          ' appear, which is why m_colMessages must stay empty.
                                          frm.chkOpenExportedFile.Checked = False
                                          ' The typed extension is ignored: the format's own
                                          ' extension replaces it, and paged HTML adds 1 to the
                                          ' base name. For example, code.txt with vpxPagedDHTML
                                          ' leaves only code1.html in the folder.
                                          frm.txtFilename.Text = sFolder & "\code.txt"
                                          frm.btnExport.PerformClick()
                                      End Sub)
            Assert.Equal({sWritten}, Directory.GetFiles(sFolder).Select(Function(s) Path.GetFileName(s)).ToArray())
            Dim sText As String = File.ReadAllText(Path.Combine(sFolder, sWritten))
            Assert.StartsWith(sStart, sText)
            ' PDF content is not searched as text; every other format must contain TotalValue from
            ' the class at the caret.
            Assert.True(intFormat = ExportFormatSettings.vpxPDF OrElse sText.Contains("TotalValue"))
            Assert.Empty(m_colMessages)
        Finally
            PutOptionsBack()
        End Try
    End Sub

    <Fact>
    Public Sub OpenExportedFileOffersToLocateAViewerWhenNoneIsAssociated()
        Dim sFolder As String = NewFolder()
        Try
            ' The offered name is kept and opening is turned on. The single message box that
            ' follows is answered No, and the file must exist all the same.
            Export(ExportFormatSettings.vpxPDF, sFolder, Sub(frm)
                                                             frm.chkOpenExportedFile.Checked = True
                                                             frm.btnExport.PerformClick()
                                                         End Sub, DialogResult.No)
            Assert.True(File.Exists(Path.Combine(sFolder, "VSNETcodePrint.pdf")))
            Assert.Equal(1, m_colMessages.Count)
            Assert.StartsWith("The exported file cannot be viewed as there is no application associated", m_colMessages(0))
        Finally
            PutOptionsBack()
        End Try
    End Sub
End Class
