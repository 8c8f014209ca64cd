Imports Microsoft.Office.Core

''' <summary>Connect, disconnect and the command target, through the Visual Studio stand-in.</summary>
Public Class ConnectTests

    ''' <summary>
    ''' These tests check connect, disconnect and command handling on the single shared host that
    ''' Host() starts and connects on first use. They inspect the globals the add-in sets and its
    ''' menus, seen both through the command-bar objects and the host's menu strip. Every test
    ''' shares that host and the options.xml beside the add-in. So any test that disconnects or
    ''' changes either reconnects, and puts the shipped options back, before it ends.
    ''' </summary>
    Private Function AddinMenu() As CommandBarPopup
        Return CType(CType(Host().DTE.CommandBars, CommandBars).Item(1).Controls.Item("VS.NETcodePrint"), CommandBarPopup)
    End Function

    <Fact>
    Public Sub ConnectLoadsOptionsAndKeywordsAndBuildsToolbarMenuAndHiddenToolWindow()
        Host()
        Assert.True(g_Initialised)
        Assert.False(g_Registered)
        ' An item with an empty caption is named by its tool tip instead, which is how the Print
        ' What? entry is matched.
        Dim aCaptions = Enumerable.Range(1, 7).Select(Function(i) g_oToolbar.Controls.Item(i)).Select(Function(c) If(c.Caption = "", c.TooltipText, c.Caption)).ToArray()
        Assert.Equal(New String() {"Options", "Print What?", "Print", "Preview", "Export", "Help", "Register"}, aCaptions)
        Dim oMenu As CommandBarPopup = AddinMenu()
        Assert.Equal(New String() {"Print", "Preview", "Export", "Custom Selection", "Options", "Register", "Help", "About"}, Enumerable.Range(1, 8).Select(Function(i) oMenu.Controls.Item(i).Caption).ToArray())
        ' Each menu item carries its command argument in Parameter, e.g. Preview_CurrentClass for
        ' Preview, Current Class/Module.
        Assert.Equal("Preview_CurrentClass", CType(oMenu.Controls.Item("Preview"), CommandBarPopup).Controls.Item("Current Class/Module").Parameter)
        Assert.False(g_wndCustomSelection.Visible)
        Assert.IsType(Of CustomSelection)(g_objCustomSelection)
    End Sub

    <Fact>
    Public Sub QueryStatusAndExecAnswerOnlyTheAddinCommand()
        ' QueryStatus gets the command name in lower case and Exec gets it in mixed case, so the
        ' name match is expected to ignore case.
        Dim oConnect As EnvDTE.IDTCommandTarget = CType(Host().AddIn.Object, EnvDTE.IDTCommandTarget)
        Dim iStatus As EnvDTE.vsCommandStatus, oText As Object = Nothing, bHandled As Boolean
        oConnect.QueryStatus("vsnetcodeprint.connect.VSNETcodePrint", EnvDTE.vsCommandStatusTextWanted.vsCommandStatusTextWantedNone, iStatus, oText)
        Assert.Equal(EnvDTE.vsCommandStatus.vsCommandStatusSupported Or EnvDTE.vsCommandStatus.vsCommandStatusEnabled, iStatus)
        oConnect.QueryStatus("Other.Command", EnvDTE.vsCommandStatusTextWanted.vsCommandStatusTextWantedNone, iStatus, oText)
        Assert.Equal(EnvDTE.vsCommandStatus.vsCommandStatusUnsupported, iStatus)
        oConnect.Exec("VSNETcodePrint.Connect.VSNETcodePrint", EnvDTE.vsCommandExecOption.vsCommandExecOptionDoDefault, Nothing, Nothing, bHandled)
        Assert.True(bHandled)
        ' Only the DoDefault option counts as handled; prompting the user leaves bHandled False.
        oConnect.Exec("VSNETcodePrint.Connect.VSNETcodePrint", EnvDTE.vsCommandExecOption.vsCommandExecOptionPromptUser, Nothing, Nothing, bHandled)
        Assert.False(bHandled)
    End Sub
    ''' <summary>
    ''' 0 after a disconnect, 1 after a connect; 2 would mean a reconnect added the menu twice.
    ''' </summary>
    Private Function MenuCount() As Integer
        Return Host().MainMenuStrip.Items.Cast(Of ToolStripItem)().Count(Function(o) o.Text = "VS.NETcodePrint")
    End Function

    <Fact>
    Public Sub DisconnectSavesToolbarPlacementAndRemovesMenuThenReconnects()
        Host()
        ' The placement is put back in Finally, and the options file restored and reloaded,
        ' because Disconnect writes the toolbar placement into options.xml.
        Dim iPosition As MsoBarPosition = g_oToolbar.Position
        Try
            g_oToolbar.Position = MsoBarPosition.msoBarBottom
            Host().Disconnect()
            Dim xmlSaved As New Xml.XmlDocument
            xmlSaved.Load(OptionsFile)
            Dim oToolbar As Xml.XmlElement = CType(xmlSaved.SelectSingleNode("Options/Toolbar"), Xml.XmlElement)
            ' Position, Index and Left are read back from the Toolbar element as integers.
            Assert.Equal({CInt(MsoBarPosition.msoBarBottom), g_oToolbar.RowIndex, g_oToolbar.Left}, {"Position", "Index", "Left"}.Select(Function(s) CInt(oToolbar.GetAttribute(s))).ToArray())
            Assert.Equal(0, MenuCount())
            Host().Connect()
            Assert.True(g_Initialised)
            Assert.Equal(1, MenuCount())
        Finally
            g_oToolbar.Position = iPosition
            RestoreOptions()
            g_objOptions.LoadOptions(OptionsFile, True)
        End Try
    End Sub

    <Fact>
    Public Sub MissingOptionsFileGivesItsMessageAndLeavesAddinUninitialised()
        Dim sAway As String = OptionsFile & ".away"
        Host().Disconnect()
        ' As in a host started afresh, which has no commands object yet.
        g_objCommands = Nothing
        ' Moved rather than deleted, so the Finally block can put the same file back.
        File.Move(OptionsFile, sAway)
        Try
            DialogsSeen.Clear()
            Host().Connect()
            Assert.False(g_Initialised)
            Assert.True(Seen("options.xml ' does not exist"), String.Join(vbLf, DialogsSeen))
            Assert.Equal(0, MenuCount())
        Finally
            DialogsSeen.Clear()
            Host().Disconnect()
            File.Copy(sAway, OptionsFile, True)
            File.Delete(sAway)
            Host().Connect()
        End Try
        ' With the file back, the reconnect must raise no dialog and rebuild exactly one menu.
        Assert.Empty(DialogsSeen)
        Assert.True(g_Initialised)
        Assert.Equal(1, MenuCount())
    End Sub
End Class
