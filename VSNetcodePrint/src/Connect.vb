' Connects the add-in to the Visual Studio automation model. Connect receives the IDE's connection
' callbacks: it creates a hidden tool window, loads options from the add-in's config folder, runs
' a registration key check and builds a clsCommands object, which creates the toolbar and the
' menu. Most state sits in shared globals such as g_objOptions, g_objMenu, g_oToolbar and
' g_frmOptions, so OnConnection must run before any toolbar click. OnDisconnection writes the
' toolbar layout back into the options before saving them. Settings keeps named string values as
' columns of a one-row table stored as XML.
Option Compare Text
Option Strict On
#Region "using"
Imports System.Diagnostics
Imports extensibility
Imports EnvDTE
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core
Imports System.Windows.Forms
Imports System
#End Region

''' <summary>
''' The same GUID string, wrapped in braces, is passed as the tool window identifier in
''' OnConnection.
''' </summary>
<GuidAttribute("8AE6754A-1E8E-4FB9-82AA-0D831BA7A7B0")> _
<ProgIdAttribute("VSNETcodePrint.Connect")> _
Public Class Connect
    Implements IDisposable
    Implements Extensibility.IDTExtensibility2
    Implements EnvDTE.IDTCommandTarget

    Private Const COMPONENT_NAME As String = "Connect"
#Region "Private members"
    ''' <summary>
    ''' Declared WithEvents so the three handlers below receive this checker's events; ChabiCheck
    ''' sets it only for the duration of one check.
    ''' </summary>
    Private WithEvents CheckRegistration As clsCheckKey
    ''' <summary>
    ''' Kept alongside the global g_objDTE, which OnConnection sets to the same object.
    ''' </summary>
    Private applicationObject As EnvDTE.DTE
    Private addInInstance As EnvDTE.AddIn
#End Region

#Region "DTE events"
    ''' <summary>Handles the beginning of the VS.net shutdown process.</summary>
    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
    End Sub

    ''' <summary>Enables the menu when the add-ins are updated.</summary>
    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate
        ' The menu exists only after a successful OnConnection, so this must tolerate Nothing.
        If Not (g_objMenu Is Nothing) Then
            g_objMenu.EnableMenu = True
        End If
    End Sub

    ''' <summary>Enables the menu once VS.net has completed its start-up.</summary>
    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
        If Not (g_objMenu Is Nothing) Then
            g_objMenu.EnableMenu = True
        End If
    End Sub

    ''' <summary>Handles the disconnection of the VS.net addin.</summary>
    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
        Dim sSection As String
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "OnConnection")
            If Not (g_oToolbar Is Nothing) Then
                ' The layout is copied into the options before SaveOptions below, so the next
                ' CreateToolbar can restore the bar where the user left it; reversing these steps
                ' would save the old layout.
                g_objOptions.ToolbarVisible = g_oToolbar.Visible
                With g_oToolbar
                    g_objOptions.ToolbarPosition = CInt(.Position)
                    g_objOptions.ToolbarIndex = (.RowIndex)
                    g_objOptions.ToolbarLeft = (.Left)
                    g_objOptions.ToolbarTop = (.Top)
                End With
            End If
            If Not (g_objOptions Is Nothing) Then
                g_objOptions.SaveOptions()
            End If
            If Not (g_objCommands Is Nothing) Then
                ' Menu removal is delegated through clsCommands to the global menu object.
                g_objCommands.DeleteMenu()
            End If
            ' Clears the global references to the tool window and options form so nothing uses
            ' them after the add-in is unloaded.
            g_wndCustomSelection = Nothing
            If Not (g_frmOptions Is Nothing) Then g_frmOptions.Dispose()
            g_frmOptions = Nothing
        Catch ex As NullReferenceException
            ShowError(ex, sSection)
        Catch ex As Exception
            ShowError(ex, sSection)
        End Try
    End Sub

    ''' <summary>Handles the connection of the VS.NET addin.</summary>
    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        Dim sSection As String
        Dim sOptionsPath As String
        Dim oCustomSelectionWindow As EnvDTE.Window = Nothing

        Try
            ' If the IDE passes objects of other types, these casts throw and the general handler
            ' below reports the error and leaves g_Initialised False.
            applicationObject = CType(application, EnvDTE.DTE)
            addInInstance = CType(addInInst, EnvDTE.AddIn)
            g_objAddIn = CType(addInInst, EnvDTE.AddIn)
            g_objDTE = applicationObject

            ' Starts False and becomes True only at the keyword load, after every earlier step has
            ' succeeded.
            g_Initialised = False
            g_objTrace.SetContext(COMPONENT_NAME, "OnConnection")
            g_objTrace.TraceMemberEntry("Entry")

            ' CreateToolWindow takes its last argument ByRef As Object, so the typed global is
            ' passed through an Object variable that receives the hosted control and is then cast
            ' back to CustomSelection.
            Dim oDocObj As Object = g_objCustomSelection
            oCustomSelectionWindow = applicationObject.Windows.CreateToolWindow(addInInstance, "VSNETcodePrint.CustomSelection", "VS.NETcodePrint", "{8AE6754A-1E8E-4FB9-82AA-0D831BA7A7B0}", oDocObj)
            g_objCustomSelection = CType(oDocObj, CustomSelection)
            g_wndCustomSelection = oCustomSelectionWindow

            If g_wndCustomSelection Is Nothing Then
                g_Initialised = False
            Else
                ' The window is created hidden; it is not shown during connection.
                g_wndCustomSelection.Visible = False

                sSection = "Load Options"
                ' The options file is looked up under a config folder beside the add-in, for
                ' example <addin folder>/config/options.xml.
                sOptionsPath = getAddinPath() & "/config/options.xml"
                ' If loading fails, nothing further is set up: no version, no commands, no menu,
                ' and g_Initialised stays False.
                If (g_objOptions.LoadOptions(sOptionsPath, True)) Then
                    sSection = "Get product version"
                    g_ProductVersion = GetVersion()
                    g_ProductName = "VS.NETcodePrint"
                    g_ProductDisplayName = "VS.NETcodePrint"

                    ' Only VB is flagged as supported, which matches the single keyword load
                    ' below.
                    g_SupportedLanguages.VB = True
                    g_SupportedLanguages.CSharp = False
                    g_SupportedLanguages.ASP = False

                    ' Runs before the commands are created; its event handlers fill
                    ' g_RegistrationCode and g_UserName.
                    ChabiCheck()


                    ' Create Command bar on IDE
                    sSection = "Create commands object"
                    ' The commands object keeps the DTE and builds the toolbar and menu when
                    ' CreateMenu is called.
                    g_objCommands = New clsCommands(applicationObject)
                    If g_objCommands Is Nothing Then
                        g_Initialised = False
                    Else
                        If g_objCommands.CreateMenu(g_objAddIn) Then
                            sSection = "Load VBNET keywords"
                            ' Initialisation is complete only if the VB keywords load; that result
                            ' becomes g_Initialised.
                            g_Initialised = g_objKeywords.LoadLanguageKeywords(enSupportedLanguages.SUPPORTED_LANGUAGE_VB)
                            ' One options form is created here and reused by the toolbar's Options
                            ' button until OnDisconnection disposes it.
                            g_frmOptions = New frmOptions()
                        Else
                            g_Initialised = False
                        End If
                    End If
                End If
            End If
        Catch ex As NullReferenceException
            ShowError(ex, sSection)
            g_Initialised = False
        Catch ex As Exception
            ShowError(ex, sSection)
            g_Initialised = False
        End Try

    End Sub

    ''' <summary> handles occurrences where the user has opted to execute a command rather
    ''' than selecting a menu item, so that the application doesn't get confused.</summary>
    Public Sub Exec(ByVal cmdName As String, ByVal executeOption As vsCommandExecOption, ByRef varIn As Object, ByRef varOut As Object, ByRef handled As Boolean) Implements IDTCommandTarget.Exec
        ' Exec only claims the add-in's own command, and only for the default execution option; it
        ' does no other work itself. Under Option Compare Text the name comparison ignores case.
        handled = False
        If (executeOption = vsCommandExecOption.vsCommandExecOptionDoDefault) Then
            If (cmdName = "VSNETcodePrint.Connect.VSNETcodePrint") Then
                handled = True
            End If
        End If
    End Sub

    ''' <summary> Called from VS.net and asks for the availablity of this command. If
    ''' the commnd is enabled then return vsCommandStatusSupported+ vsCommandStatusEnabled.</summary>
    Public Sub QueryStatus(ByVal cmdName As String, ByVal neededText As vsCommandStatusTextWanted, ByRef statusOption As vsCommandStatus, ByRef commandText As Object) Implements IDTCommandTarget.QueryStatus
        ' The status is set only when no text is requested; in other cases statusOption is
        ' returned as the caller passed it.
        If neededText = vsCommandStatusTextWanted.vsCommandStatusTextWantedNone Then
            If cmdName = "VSNETcodePrint.Connect.VSNETcodePrint" Then
                statusOption = vsCommandStatus.vsCommandStatusSupported Or vsCommandStatus.vsCommandStatusEnabled
            Else
                statusOption = vsCommandStatus.vsCommandStatusUnsupported
            End If
        End If
    End Sub
#End Region

#Region "Chabi check stuff"
    Private Sub CheckRegistration_RegisteredKey(ByRef Key As String) Handles CheckRegistration.RegisteredKey
        g_RegistrationCode = Key
    End Sub

    ''' <summary>
    ''' The registered version is received but not stored by Connect.
    ''' </summary>
    Private Sub CheckRegistration_RegisteredVersion(ByRef Version As Short) Handles CheckRegistration.RegisteredVersion
    End Sub

    Private Sub CheckRegistration_RegisteredUser(ByRef User As String) Handles CheckRegistration.RegisteredUser
        g_UserName = User
    End Sub

    ''' <summary>Carries out the Chabi check.</summary>
    Private Sub ChabiCheck()
        ' While CheckRegistration holds the checker, its events reach the handlers above. Setting
        ' it back to Nothing unhooks them, so later events from that checker are ignored.
        Dim oLicenseKey As clsLicenseKey = New clsLicenseKey
        CheckRegistration = New clsCheckKey
        CheckRegistration.CheckKey()
        CheckRegistration = Nothing
    End Sub
#End Region

#Region "IDisposable"
    ''' <summary> Ensures that all the code is unloaded when VS.net is closed or
    ''' the Dispose method is called.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposing the commands object also disposes the global menu through clsCommands.Dispose.
        g_objCommands.Dispose()
        g_objCommands = Nothing
    End Sub
#End Region
End Class

#Region "clsCommands"
''' <summary>
''' Builds and owns the add-in's toolbar and menu, routes toolbar clicks to the code processor and
''' forms, and runs its own registration and DLL check.
''' </summary>
Friend Class clsCommands
    Implements IDisposable
    Private Const COMPONENT_NAME As String = "clsCommands"
    ''' <summary>
    ''' These three fields are filled only by the CheckRegistration event handlers during
    ''' InitialiseApplicationSecurity.
    ''' </summary>
    Private m_RegisteredKey As String
    Private m_RegisteredUser As String
    Private m_RegisteredVersion As String
    ''' <summary>
    ''' Once set to True by InitialiseApplicationSecurity, it stays True for the life of this
    ''' instance.
    ''' </summary>
    Private m_ApplicationTampered As Boolean
    Private applicationObject As EnvDTE.DTE


#Region "Command properties"
    ' Toolbar
    Public cbcPrintWhat As CommandBarControl
    Public cbcRegister As CommandBarControl

    Private m_objDTE As EnvDTE.DTE
    Private m_OutFile As System.IO.File
    Private m_Writer As System.IO.StreamWriter
    Private m_OutDir As System.IO.Directory

    'Toolbar
    Private WithEvents oButton As CommandBarButton
    Private WithEvents oPrintSelection As CommandBarButton
    Private WithEvents oCombo As CommandBarComboBox
    Private WithEvents oOptions As CommandBarButton
    Private WithEvents oPrintWhat As CommandBarComboBox
    Private WithEvents oPrintSolution As CommandBarButton
    Private WithEvents oPreview As CommandBarButton
    Private WithEvents oDrop As CommandBarComboBox
    Private WithEvents oPrint As CommandBarButton
    Private WithEvents oExport As CommandBarButton
    Private WithEvents CheckRegistration As clsCheckKey
    Private WithEvents oHelp As CommandBarButton
    Private WithEvents oRegister As CommandBarButton
    Private WithEvents oEdit As CommandBarComboBox

#End Region
#Region "IsHandled"
    ''' <summary> Determines whether the given command is the one handled by this add-in. </summary>
    Public Function IsHandled(ByVal cmdName As String) As Boolean
        ' Under Option Compare Text, a command name that differs only in case is also treated as
        ' handled.
        Select Case cmdName
            Case "VSNETcodePrint.Connect.VSNETcodePrint"
                Return True
            Case Else
                Return False
        End Select
    End Function
#End Region

#Region "Delete Menu"
    ''' <summary>Deletes menu from VS.NET</summary>
    Public Sub DeleteMenu()
        If (Not g_objMenu Is Nothing) Then
            g_objMenu.DeleteMenu()
        End If
    End Sub
#End Region

#Region "Application Security"
    ''' <summary>Fires after key has been selectively determined as being valid</summary>
    ''' <param name="Key">The key which has been determined as valid</param>
    Private Sub CheckRegistration_RegisteredKey(ByRef Key As String) Handles CheckRegistration.RegisteredKey
        m_RegisteredKey = Key
    End Sub

    ''' <summary>Fires after the version has been validated</summary>
    ''' <param name="Version">The version of the key entered</param>
    Private Sub CheckRegistration_RegisteredVersion(ByRef Version As Short) Handles CheckRegistration.RegisteredVersion
        ' The short version number is stored as text, for example 2 becomes "2".
        m_RegisteredVersion = CStr(Version)
    End Sub

    ''' <summary>Fires after the registered user has been determined</summary>
    ''' <param name="User">The user the key is registered to</param>
    Private Sub CheckRegistration_RegisteredUser(ByRef User As String) Handles CheckRegistration.RegisteredUser
        m_RegisteredUser = User
    End Sub
#End Region

#Region "InitialiseApplicationSecurity"
    ''' <summary>Check to see if this is a registered copy, and if the executable is unregistered
    ''' or hacked</summary>
    Private Sub InitialiseApplicationSecurity()
        Dim oLicenseKey As clsLicenseKey = New clsLicenseKey
        CheckRegistration = New clsCheckKey
        Dim sAppName As String
        ' The DLL path is built from the add-in folder and passed to ExeIsPatched.
        sAppName = getAddinPath() & "\VSNETcodePrint.dll"
        ' The patch check is skipped once the flag is already set; the key check below runs either
        ' way.
        If Not (m_ApplicationTampered) Then
            'Check to see if the dll has been patched
            If (oLicenseKey.ExeIsPatched(sAppName)) Then
                m_ApplicationTampered = True
            End If
        End If
        ' The handlers above store the key, version and user in this instance while the checker is
        ' assigned; clearing the field afterwards unhooks them.
        CheckRegistration.CheckKey()
        CheckRegistration = Nothing
    End Sub
#End Region

#Region "Create Menu"
    ''' <summary> Creates the menu for this application.</summary>
    ''' <param name="objAddin">Instance of the addin</param>
    ''' <returns>boolean</returns>
    ''' <modifies> none </modifies>
    Public Function CreateMenu(ByVal objAddin As EnvDTE.AddIn) As Boolean
        Dim ex As Exception
        Dim sSection As String
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "CreateMenu")
            ' Order here: registration check, then toolbar, then menu. Only the menu's result is
            ' returned, because CreateToolbar reports its own errors and does not signal failure.
            InitialiseApplicationSecurity()
            CreateToolbar()

            ' A new menu object replaces any previous global one.
            g_objMenu = New clsMenu
            CreateMenu = g_objMenu.CreateMenu()

        Catch ex
            ShowError(ex, sSection)
            CreateMenu = False
        End Try
    End Function
#End Region

#Region "Constructor"
    Public Sub New(ByVal objDTE As EnvDTE.DTE)
        MyBase.New()
        m_objDTE = objDTE
    End Sub
#End Region

#Region "toolbar"
    ''' <summary>Creates a toolbar for VS.NETcodePrint</summary>
    Private Sub CreateToolbar()
        Dim ex As System.Exception
        Dim sSection As String
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "CreateToolbar")
            ' The toolbar is shared and built only once. If it already exists, none of the button
            ' fields below are assigned, so this instance handles none of their events and only
            ' makes the bar visible.
            If (g_oToolbar Is Nothing) Then
                g_oToolbar = CType(m_objDTE.CommandBars, CommandBars).Add("VS.NetcodePrint")
                With g_oToolbar
                    ' The position comes from the options that OnDisconnection saved in the
                    ' previous session.
                    .Position = CType(g_objOptions.ToolbarPosition, MsoBarPosition)

                    ' Docked top or bottom restores row and left; docked left or right restores
                    ' row and top; any other position restores left and top. For example, a saved
                    ' position of msoBarLeft applies ToolbarIndex and ToolbarTop and ignores
                    ' ToolbarLeft.
                    Select Case g_objOptions.ToolbarPosition
                        Case MsoBarPosition.msoBarTop, MsoBarPosition.msoBarBottom
                            .RowIndex = g_objOptions.ToolbarIndex
                            .Left = g_objOptions.ToolbarLeft

                        Case MsoBarPosition.msoBarLeft, MsoBarPosition.msoBarRight
                            .RowIndex = g_objOptions.ToolbarIndex
                            .Top = g_objOptions.ToolbarTop
                        Case Else
                            .Left = g_objOptions.ToolbarLeft
                            .Top = g_objOptions.ToolbarTop
                    End Select
                End With

                ' The main printing buttons, including a dropdown to select what gets printed out.
                oOptions = CType(g_oToolbar.Controls.Add(MsoControlType.msoControlButton), CommandBarButton)
                With oOptions
                    .Caption = "Options"
                    .FaceId = 837
                End With


                ' The item texts must match the cases in oPrintWhat_Change exactly, apart from
                ' case, or the choice will not reach the options.
                oPrintWhat = CType(g_oToolbar.Controls.Add(MsoControlType.msoControlComboBox), CommandBarComboBox)
                With oPrintWhat
                    .Style = MsoComboStyle.msoComboNormal
                    .Caption = "Print What?"
                    .AddItem("Current Solution", System.Reflection.Missing.Value)
                    .AddItem("Current Project", System.Reflection.Missing.Value)
                    .AddItem("Current ProjectItem", System.Reflection.Missing.Value)
                    .AddItem("Current Namespace", System.Reflection.Missing.Value)
                    .AddItem("Current Class/Module", System.Reflection.Missing.Value)
                    .AddItem("Current Procedure", System.Reflection.Missing.Value)
                    .AddItem("Current Selection", System.Reflection.Missing.Value)
                    .AddItem("Selected Projects", System.Reflection.Missing.Value)
                    .AddItem("Selected Project Items", System.Reflection.Missing.Value)
                    .AddItem("Current Solution Details", System.Reflection.Missing.Value)
                    .AddItem("Current Project Details", System.Reflection.Missing.Value)
                    .TooltipText = "Print What?"
                    .DropDownWidth = 120
                    .Width = 130
                    ' Office combo box indexes start at 1, so the initial selection is "Current
                    ' Solution".
                    .ListIndex = 1

                End With

                ' Button to start the printing process
                oPrint = CType(g_oToolbar.Controls.Add(MsoControlType.msoControlButton), CommandBarButton)
                With oPrint
                    .Caption = "Print"
                    .FaceId = 4

                End With
                ' Button to preview the printing
                oPreview = CType(g_oToolbar.Controls.Add(MsoControlType.msoControlButton), CommandBarButton)
                With oPreview
                    .DescriptionText = "Show the currently selected item in a preview window"
                    .FaceId = 5
                    .TooltipText = "Preview"

                End With
                ' button to export the code to a HTML file.
                oExport = CType(g_oToolbar.Controls.Add(MsoControlType.msoControlButton), CommandBarButton)
                With oExport
                    .DescriptionText = " Export"
                    .FaceId = 2670
                    .TooltipText = "Export"
                End With
                ' button to show help
                oHelp = CType(g_oToolbar.Controls.Add(MsoControlType.msoControlButton), CommandBarButton)
                With oHelp
                    .DescriptionText = " Show Help"
                    .FaceId = 983
                    .TooltipText = "Help"
                End With
                ' button to register
                oRegister = CType(g_oToolbar.Controls.Add(MsoControlType.msoControlButton), CommandBarButton)
                With oRegister
                    .DescriptionText = "Register"
                    .Caption = "Register"
                    .FaceId = 277
                    .Visible = True

                End With
            End If
            g_oToolbar.Visible = True

        Catch ex
            ShowError(ex, sSection)
        End Try
    End Sub

    ''' <summary>Handles the change event when a print option is selected in the combo box
    ''' </summary>
    ''' <param name="Ctrl">The control that has been changed.</param>
    Private Sub oPrintWhat_Change(ByVal Ctrl As Microsoft.Office.Core.CommandBarComboBox) Handles oPrintWhat.Change
        ' Under Option Compare Text these matches ignore case. No added item has the text "Custom
        ' Selection", and any text that matches no case leaves PrintWhat unchanged.
        Select Case Ctrl.Text
            Case "Current Solution"
                g_objOptions.PrintWhat = enPrintWhat.pwCurrentSolution
            Case "Current Selection"
                g_objOptions.PrintWhat = enPrintWhat.pwCurrentSelection
            Case "Current Project"
                g_objOptions.PrintWhat = enPrintWhat.pwCurrentProject
            Case "Current ProjectItem"
                g_objOptions.PrintWhat = enPrintWhat.pwCurrentProjectItem
            Case "Current Namespace"
                g_objOptions.PrintWhat = enPrintWhat.pwCurrentNamespace

            Case "Current Class/Module"
                g_objOptions.PrintWhat = enPrintWhat.pwCurrentClass

            Case "Current Procedure"
                g_objOptions.PrintWhat = enPrintWhat.pwCurrentProcedure

            Case "Selected Projects"
                g_objOptions.PrintWhat = enPrintWhat.pwSelectedProjects

            Case "Selected Project Items"
                g_objOptions.PrintWhat = enPrintWhat.pwSelectedProjectItems

            Case "Current Solution Details"
                g_objOptions.PrintWhat = enPrintWhat.pwSolutionDetails

            Case "Current Project Details"
                g_objOptions.PrintWhat = enPrintWhat.pwProjectDetails

            Case "Custom Selection"
                g_objOptions.PrintWhat = enPrintWhat.pwCustomSelection

        End Select
    End Sub

#End Region

#Region "IDisposable"
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposes the shared menu that CreateMenu created and clears the global reference.
        g_objMenu.Dispose()
        g_objMenu = Nothing

    End Sub
#End Region

#Region "Register click handler"
    Private Sub oRegister_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles oRegister.Click
        ' A new registration form is created on each click and shown modally.
        Dim frm As New frmRegister
        frm.ShowDialog()
    End Sub

#End Region

#Region "Option Display"
    Private Sub oOptions_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles oOptions.Click
        ' Shows, modally, the single options form created in OnConnection.
        g_frmOptions.ShowDialog()
    End Sub
#End Region

#Region "Handle print button"
    Private Sub oPrint_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles oPrint.Click
        ' The combo's current text is copied into the options first, so PrintWhat matches what the
        ' toolbar shows before output starts.
        oPrintWhat_Change(oPrintWhat)
        g_objCodeProcessor.OutputSourceCode(enOutputType.otPrint, Nothing)
    End Sub
#End Region
#Region "Handle preview button"
    Private Sub oPreview_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles oPreview.Click
        ' The same sync as Print, with the preview output type.
        oPrintWhat_Change(oPrintWhat)
        g_objCodeProcessor.OutputSourceCode(enOutputType.otPreview, Nothing)
    End Sub
#End Region
#Region "Handle export button"
    Private Sub oExport_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles oExport.Click
        ' The same sync as Print, with the export output type.
        oPrintWhat_Change(oPrintWhat)
        g_objCodeProcessor.OutputSourceCode(enOutputType.otExport, Nothing)
    End Sub
#End Region
#Region "Handle help button"
#Region "oHelp_Click"
    Private Sub oHelp_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles oHelp.Click
        Dim frm As New frmHelp
        ' Opens help at its table of contents.
        frm.DisplayHelp(HelpNavigator.TableOfContents, 1)
    End Sub
#End Region

#End Region
End Class
#End Region

#Region "Settings class"
#Region "Class header comments"
''' <summary>This class contains all information concerned with handling configuration
''' settings saved between sessions.</summary>
#End Region
''' <summary>
''' All state is Shared, so every instance and every static call share one file name and one
''' dataset; a Settings instance must be constructed before GetSetting or SaveSetting can find a
''' table.
''' </summary>
Friend Class Settings
    Shared FileName As String
    Shared dsSettings As New Data.DataSet

    Public Sub New()

        'Determine the filename to store settings in
        FileName = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\settings.xml"

        'If the file already exists, then load it into the datset
        If System.IO.File.Exists(FileName) Then
            ' ReadXml rebuilds the table and its columns from the file that SaveSetting wrote
            ' earlier.
            dsSettings.ReadXml(FileName)
        Else
            'No existing file, so create the one table that will be used,
            '...Settings
            dsSettings.Tables.Add("Settings")

            'And add the default column to it
            dsSettings.Tables(0).Columns.Add("!!Default", GetType(String))

            ' A single row is added so that row 0 always exists; every setting is read from and
            ' written to that one row.
            Dim oRow(0) As Object
            oRow(0) = ""
            dsSettings.Tables(0).Rows.Add(oRow)
        End If
    End Sub

    'Gets the specified setting, if the setting does not exist,
    'then add it with the default value to the dataset
    Public Shared Function GetSetting(ByVal SettingName As String, ByVal DefaultValue As String) As String

        'Reference the table
        Dim oDT As Data.DataTable = dsSettings.Tables(0)

        'If the column exists then return the value
        If oDT.Columns.Contains(SettingName) Then
            ' An existing setting returns its stored value, and the default is ignored; for
            ' example, a stored "Courier" is returned even when "Arial" is passed.
            Return CStr(oDT.Rows(0)(SettingName))
        Else
            'Setting does not currently exist, so create it with the default value
            'Then return the default value
            SaveSetting(SettingName, DefaultValue)
            Return DefaultValue
        End If

    End Function

    'Saves the specified setting and its value, and writes them all to the settings file
    Public Shared Sub SaveSetting(ByVal SettingName As String, ByVal Value As String)

        'Reference the table
        Dim oDT As Data.DataTable = dsSettings.Tables(0)

        'Check if the column exists if not then add it
        If Not oDT.Columns.Contains(SettingName) Then
            ' Each new setting name becomes a new string column.
            oDT.Columns.Add(SettingName, GetType(String))
        End If

        'Set the value
        oDT.Rows(0)(SettingName) = Value
        ' Every save rewrites the whole file with all settings, including each first read of a new
        ' name.
        dsSettings.WriteXml(FileName)

    End Sub
End Class
#End Region
