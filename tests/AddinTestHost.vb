''' <summary>
''' One Visual Studio stand-in for the whole run, over a copy of the sample solution, with the add-in
''' loaded from its own folder and connected, as the host does at its start. Modal dialogs are closed
''' as a user would: by the test's own handler when it has one, else with OK.
''' </summary>
Friend Module AddinTestHost

    Friend ReadOnly AddinFolder As String = Path.GetDirectoryName(GetType(Connect).Assembly.Location)
    Friend ReadOnly RepoFolder As String = Path.GetFullPath(Path.Combine(AddinFolder, "../../../.."))
    Friend ReadOnly OptionsFile As String = Path.Combine(AddinFolder, "config/options.xml")

    ''' <summary>The text of each dialog met, in order: its type name, caption and control texts.</summary>
    Friend DialogsSeen As New List(Of String)
    ''' <summary>A test's own answer to a dialog; returns False to leave the dialog to the default OK.</summary>
    Friend DialogHandler As Func(Of Form, Boolean)

    Private m_frmHost As VSHost.frmHost
    Private m_sSolutionFolder As String
    Private WithEvents m_tmrDialogs As Timer
    Private m_colAnswered As New List(Of Form)

    ''' <summary>A fresh copy of the sample solution (Sample.vbproj, Inventory.vb, Program.vb, Reports.vb, Suppliers\Supplier.vb).</summary>
    Friend Function CopySample() As String
        Dim sSample As String = Path.Combine(RepoFolder, "stubs/VSHost/Sample")
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "VSNETcodePrintTests", Guid.NewGuid().ToString("N"))
        For Each sFile As String In Directory.GetFiles(sSample, "*.*", SearchOption.AllDirectories)
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(sFolder, sFile.Substring(sSample.Length + 1))))
            File.Copy(sFile, Path.Combine(sFolder, sFile.Substring(sSample.Length + 1)))
        Next
        Return sFolder
    End Function

    ''' <summary>Puts the shipped options back beside the add-in.</summary>
    Friend Sub RestoreOptions()
        File.Copy(Path.Combine(RepoFolder, "VSNetcodePrint/src/config/options.xml"), OptionsFile, True)
    End Sub

    ''' <summary>The host with the add-in connected; started on first use.</summary>
    Friend Function Host() As VSHost.frmHost
        If m_frmHost Is Nothing Then
            RestoreOptions()
            m_frmHost = StartHost(CopySample())
            m_frmHost.Connect()
            Application.DoEvents()
            ' Closed on this thread at the run's end: else the finalizer thread disposes the toolbar's combo box, which
            ' waits for this thread's message loop and can crash the runtime's exit.
            AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() m_frmHost.Dispose()
        End If
        Return m_frmHost
    End Function

    ''' <summary>Shows a new host over the folder and loads the add-in into it, unconnected.</summary>
    Friend Function StartHost(ByVal sFolder As String) As VSHost.frmHost
        Dim frmHost As New VSHost.frmHost(sFolder)
        m_sSolutionFolder = sFolder
        frmHost.Show()
        frmHost.LoadAddIn(Path.Combine(AddinFolder, "VSNETcodePrint.dll"))
        If m_tmrDialogs Is Nothing Then
            m_tmrDialogs = New Timer With {.Interval = 100}
            m_tmrDialogs.Start()
        End If
        Return frmHost
    End Function

    Friend ReadOnly Property SolutionFolder As String
        Get
            Host()
            Return m_sSolutionFolder
        End Get
    End Property

    ''' <summary>Opens a sample file in the host's editor with the caret on the first line holding the text.</summary>
    Friend Sub OpenAt(ByVal sFile As String, Optional ByVal sLineText As String = Nothing)
        Host().OpenFile(sFile)
        If sLineText IsNot Nothing Then
            Dim aLines() As String = File.ReadAllLines(Path.Combine(SolutionFolder, sFile))
            Dim lngLine As Integer = Array.FindIndex(aLines, Function(s) s.Contains(sLineText)) + 1
            Host().SetSelection(lngLine, 5, lngLine, 5)
        End If
    End Sub

    ''' <summary>Runs one output through the add-in and returns the printer control that holds the document.</summary>
    Friend Function Output(ByVal otType As enOutputType, ByVal pwWhat As enPrintWhat) As AxVSPrinter7Lib.AxVSPrinter
        ClosePreviews()
        DialogsSeen.Clear()
        g_objOptions.PrintWhat = pwWhat
        g_objCodeProcessor.OutputSourceCode(otType, Nothing)
        Application.DoEvents()
        Return g_vsPrinter
    End Function

    ''' <summary>True when the text was written on some page of the document.</summary>
    Friend Function Holds(ByVal oPrinter As AxVSPrinter7Lib.AxVSPrinter, ByVal sText As String) As Boolean
        Return oPrinter.FindText(sText, False, 1, oPrinter.PageCount, 0) > 0
    End Function

    Friend Sub ClosePreviews()
        For Each oForm As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form)())
            If TypeOf oForm Is frmPreview Then oForm.Close()
        Next
        DialogHandler = Nothing
    End Sub

    Private Sub m_tmrDialogs_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_tmrDialogs.Tick
        m_colAnswered.RemoveAll(Function(oForm) Not oForm.Visible)
        For Each oForm As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form)())
            If oForm.Modal AndAlso oForm.Visible AndAlso Not m_colAnswered.Contains(oForm) Then
                m_colAnswered.Add(oForm)
                AddHandler oForm.VisibleChanged, AddressOf AnsweredForm_VisibleChanged
                DialogsSeen.Add(oForm.GetType().Name & ": " & oForm.Text & ": " & AllText(oForm) & MessageText(oForm))
                ' Answered after this tick: Mono fires no tick while one runs, so a dialog that the answer opens
                ' (a message box) would never be answered.
                Dim frmDialog As Form = oForm
                oForm.BeginInvoke(New MethodInvoker(Sub() Answer(frmDialog)))
            End If
        Next
    End Sub

    Private Sub Answer(ByVal oForm As Form)
        If DialogHandler Is Nothing OrElse Not DialogHandler(oForm) Then
            If oForm.AcceptButton IsNot Nothing Then
                oForm.AcceptButton.PerformClick()
            Else
                oForm.DialogResult = DialogResult.OK
            End If
        End If
    End Sub

    ''' <summary>A form shown again (g_frmOptions is reused) is answered again even when no tick fell between its two showings.</summary>
    Private Sub AnsweredForm_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim oForm As Form = CType(sender, Form)
        If oForm.Visible Then Exit Sub
        m_colAnswered.Remove(oForm)
        RemoveHandler oForm.VisibleChanged, AddressOf AnsweredForm_VisibleChanged
    End Sub

    ''' <summary>Clicks an item of the VS.NETcodePrint menu, as a user would, e.g. ClickMenu("Preview", "Current Class/Module").</summary>
    Friend Sub ClickMenu(ByVal ParamArray aPath() As String)
        Dim oItem As ToolStripMenuItem = CType(Host().MainMenuStrip.Items.Cast(Of ToolStripItem)().First(Function(o) o.Text = "VS.NETcodePrint"), ToolStripMenuItem)
        For Each sCaption As String In aPath
            oItem = oItem.DropDownItems.OfType(Of ToolStripMenuItem)().First(Function(o) o.Text.Replace("&", "") = sCaption)
        Next
        oItem.PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>The item of the add-in's toolbar with that text or tool tip (a button, or the Print What? combo).</summary>
    Friend Function ToolbarItem(ByVal sCaption As String) As ToolStripItem
        Dim oStrip As ToolStrip = AllControls(Host()).OfType(Of ToolStrip)().First(Function(o) o.Name = "VS.NetcodePrint")
        Return oStrip.Items.Cast(Of ToolStripItem)().First(Function(o) o.Text = sCaption OrElse o.ToolTipText = sCaption)
    End Function

    Private Function AllControls(ByVal oControl As Control) As List(Of Control)
        Dim colAll As New List(Of Control)
        For Each oChild As Control In oControl.Controls
            colAll.Add(oChild)
            colAll.AddRange(AllControls(oChild))
        Next
        Return colAll
    End Function

    Friend Function AllText(ByVal oControl As Control) As String
        Dim sText As String = ""
        ' Mono's message box draws its text instead of holding it in a control.
        Dim oMessage As Reflection.FieldInfo = oControl.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        If oMessage IsNot Nothing Then sText = CStr(oMessage.GetValue(oControl)) & " "
        For Each oChild As Control In oControl.Controls
            sText &= oChild.Text & " " & AllText(oChild)
        Next
        Return sText
    End Function

    ''' <summary>The message of a message box (Mono draws it, so it is no control's text); "" for other forms.</summary>
    Private Function MessageText(ByVal oForm As Form) As String
        Return CStr(oForm.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(oForm))
    End Function

    ''' <summary>The dialogs met that contain the text.</summary>
    Friend Function Seen(ByVal sText As String) As Boolean
        Return DialogsSeen.Exists(Function(s) s.IndexOf(sText, StringComparison.OrdinalIgnoreCase) >= 0)
    End Function
End Module
