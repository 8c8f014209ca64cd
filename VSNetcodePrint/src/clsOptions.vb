' Holds the add-in's print, preview, font, header and toolbar settings in fields, and moves them
' to and from an XML options document held in g_xmlOptions. LoadOptions must run first: it loads
' the file into g_xmlOptions, fills every field through ReadOption with a built-in default,
' rebuilds the two header/footer entries and fills the Fonts table through ReadFont. SaveOptions
' later writes the fields back as attributes through SaveOption and SaveFont, then writes the
' document to config/options.xml under the add-in path. SaveOption only sets attributes on
' elements that already exist, so the loaded file's element layout decides what can be stored.
' Each method catches its own exceptions and passes them to ShowError together with a detail
' string.
Option Compare Text
Option Strict Off
Option Explicit On

Friend Class clsOptions

    ''' <summary>
    ''' Passed with the method name to g_objTrace.SetContext at the start of each method, so trace
    ''' and error output names this class.
    ''' </summary>
    Private Const COMPONENT_NAME As String = "clsOptions"

    ' properties
    Friend AlwaysShowCustomWindow As Integer        ' 0 = unchecked; 1 = checked; 2 = grayed
    ''' <summary>
    ''' The bm fields hold the form bitmap settings that are read and written under the
    ''' Options/FormBitmaps element.
    ''' </summary>
    Friend bmAlignment As enFormBitmapsAlignments
    Friend bmDirectory As String
    Friend bmFileExtension As String
    Friend bmIncludeFormBitmaps As Boolean
    Friend bmNewPageAfter As Boolean
    Friend bmNewPageBefore As Boolean
    Friend bmPrintLocation As enFormBitmapsPrintLocations
    Friend ColorPrinting As Boolean
    Friend Columns As Integer                       ' either 1 or 2 columns
    Friend AlignEOLComments As Boolean              ' align end-of-line comments
    Friend EOLCommentsColumn As Integer             ' position of end-of-line comments
    Friend IndentComments As Boolean                ' indent comments
    ' String containing project components defining the order that the components are processed
    ' by PrintProject, PrintOpenComponents and the treeview collapse functions
    ' The values are the same as the treeview scope entity types
    Friend ComponentProcessingOrder As String
    Friend ComponentSortOrder As enComponentSortOrder
    Friend CoverSheetFileName As String             ' optional cover sheet
    Friend Device As String                         ' currently selected printer to print to
    Friend Duplex As VSPrinter7Lib.DuplexSettings   ' duplexing setting (DuplexSettings enumeration)
    Friend ExportFormat As ExportFormatSettings     ' exported file format
    Friend ExportPath As String                     ' exported file format path
    ''' <summary>
    ''' Maps a font role name such as "Keyword" or "Comment" to its clsFont; ReadFont fills it
    ''' during LoadOptions and SaveFont reads it back by the same role names.
    ''' </summary>
    Friend Fonts As New Collections.Hashtable
    ''' <summary>
    ''' After LoadOptions it always holds exactly the two keys "HeaderCodes" and "FooterCodes", each
    ''' a clsHeaderCode with Left, Centre and Right codes.
    ''' </summary>
    Friend HeaderCodes As New Collections.Hashtable ' optional headers/footers
    Friend IndentSize As Integer                    ' number of spaces to indent code
    Friend IndentSourceCode As Boolean
    Friend KeepProcLinesTogether As Boolean         ' keep lines of procedures together
    ''' <summary>
    ''' Read from the LineNumberStep attribute with a default of 1.
    ''' </summary>
    Friend LineNumberStep As Short                  ' Linenumber increment
    Friend LineSpacing As Integer                   ' line spacing (multiple of NormalLineSpacing)
    ''' <summary>
    ''' The colour is stored as a "R,G,B" string and the thickness as a string, both under
    ''' Options/Lines.
    ''' </summary>
    Friend Lines As stLines                         ' Lines to draw
    Friend ManualRefresh As Boolean                 ' print preview NOT in real time
    ''' <summary>
    ''' The four margins default to 0.5 and are expressed in the unit named by MeasuringSystem.
    ''' </summary>
    Friend MarginBottom As Double
    Friend MarginLeft As Double
    Friend MarginRight As Double
    Friend MarginTop As Double
    Friend MeasuringSystem As String                ' in or mm or cm
    Friend PageBorder As VSPrinter7Lib.PageBorderSettings
    Friend PageOrientation As VSPrinter7Lib.OrientationSettings
    Friend PaperBin As VSPrinter7Lib.PaperBinSettings
    Friend PaperSize As VSPrinter7Lib.PaperSizeSettings
    Friend PreviewWindowCoordinates As String       ' position of preview window
    Friend PrintConnections As Boolean              ' print object connections
    Friend PrintLineNumbers As Boolean              ' show line numbers
    Friend PrintProcedureIndex As enPrintProcedureIndex
    Friend PrintQuality As VSPrinter7Lib.PrintQualitySettings
    Friend PrintToc As Boolean
    Friend PrintWhat As enPrintWhat
    Friend ProcedureDivider As enDivider
    Friend ClassModuleDivider As enDivider
    Friend NamespaceDivider As enDivider
    Friend ResetLineNumber As enResetLineNumber     ' how often is the linenumber reset
    ''' <summary>
    ''' Defaults to 100 when the attribute is missing or empty.
    ''' </summary>
    Friend ScaleOutput As Integer                   ' percentage scaling
    Friend SortProceduresByName As Boolean          ' should procedure names be listed alphabetically
    Friend TabSize As Integer                       ' number of spaces for a tab
    ''' <summary>
    ''' The toolbar position, index and coordinates are stored under Options/Toolbar; ToolbarVisible
    ''' lives under Options/General instead.
    ''' </summary>
    Friend ToolbarIndex As Integer
    Friend ToolbarLeft As Integer
    Friend ToolbarPosition As Integer
    Friend ToolbarTop As Integer
    Friend ToolbarVisible As Boolean                ' show or hide the toolbar
    Friend UseVBIndentSize As Boolean               ' whether to use the IDE's VB indent size
    Friend UseVBTabSize As Boolean                  ' does Connect need to get the tab size
    ' registration
    Friend UserCode As String
    ''' <summary>
    ''' UserCode and UserName are only refreshed from the file when LoadOptions is called with
    ''' RestoreRegistration set to True; otherwise they keep whatever they held.
    ''' </summary>
    Friend UserName As String
    ' view exported file
    Friend ViewExportedFile As Boolean
    ' watermark
    Friend WatermarkBitmapFile As String            ' bitmap file as background
    ''' <summary>
    ''' Zoom defaults to 100 and ZoomMode to whole page when the attributes are absent.
    ''' </summary>
    Friend Zoom As Double
    Friend ZoomMode As VSPrinter7Lib.ZoomModeSettings

    ''' <summary>
    ''' Holds the drawn line settings; Thickness is kept as text exactly as read from the file,
    ''' defaulting to "0".
    ''' </summary>
    Friend Structure stLines
        Friend color As System.Drawing.Color
        Friend Thickness As String
    End Structure

    ''' <summary>
    ''' Builds a clsFont from the given values and stores it under Key. Hashtable.Add throws when
    ''' Key is already present; that exception is caught and reported, and the existing entry is
    ''' left unchanged.
    ''' </summary>
    Private Sub AddFont(ByVal Key As String, ByRef Name As String, ByRef Sise As Integer, ByRef Color As System.Drawing.Color, ByRef Bold As Boolean, ByRef Italic As Boolean, ByRef Underline As Boolean)
        Dim szDetail As String
        Dim obj As clsFont

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "AddFont")

            obj = New clsFont
            szDetail = "Populate Font object for " & Key
            With obj
                .Name = Name
                .Size = Sise
                .Color = Color
                .Bold = Bold
                .Italic = Italic
                .Underline = Underline
            End With
            Fonts.Add(Key, obj)

        Catch ex As Exception
            ShowError(ex, szDetail)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a clsHeaderCode and stores it under Key. A duplicate Key makes Hashtable.Add throw
    ''' into the catch, which is why LoadOptions clears HeaderCodes before adding its two entries.
    ''' </summary>
    Private Sub AddHeader(ByRef Key As String, ByRef Left As String, ByRef Centre As String, ByRef Right As String)
        Dim szDetail As String
        Dim obj As clsHeaderCode

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "AddHeader")

            obj = New clsHeaderCode
            szDetail = "Populate Header Code object for " & Key
            With obj
                .Left = Left
                .Centre = Centre
                .Right = Right
            End With
            HeaderCodes.Add(Key, obj)

        Catch ex As Exception
            ShowError(ex, szDetail)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every setting into the in-memory XML document section by section, then writes the
    ''' document to disk. A value whose element is missing from the loaded document is silently
    ''' skipped by SaveOption.
    ''' </summary>
    Friend Sub SaveOptions()
        Dim szDetail As String
        Dim oFont As clsFont
        Dim oHeader As clsHeaderCode
        Dim szKey As String
        Dim szValue As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "SaveOptions")

            ' The attribute names below must match the ones LoadOptions reads, including those
            ' that differ from the field names, such as ColorMode for ColorPrinting and
            ' UseEditorIndentSize for UseVBIndentSize.
            szKey = "Options/General"

            SaveOption(szKey, "IndentComments", IndentComments)
            SaveOption(szKey, "AlignEOLComments", AlignEOLComments)
            SaveOption(szKey, "AlwaysShowCustomWindow", AlwaysShowCustomWindow)
            SaveOption(szKey, "ColorMode", ColorPrinting)
            SaveOption(szKey, "Columns", Columns)
            SaveOption(szKey, "ComponentProcessingOrder", ComponentProcessingOrder)
            SaveOption(szKey, "ComponentSortOrder", ComponentSortOrder)
            SaveOption(szKey, "CoverSheetFileName", CoverSheetFileName)
            SaveOption(szKey, "Device", Device)
            SaveOption(szKey, "Duplex", Duplex)
            SaveOption(szKey, "EOLCommentsColumn", EOLCommentsColumn)
            SaveOption(szKey, "ExportPath", ExportPath)
            SaveOption(szKey, "ExportFormat", ExportFormat)
            SaveOption(szKey, "IndentSize", IndentSize)
            SaveOption(szKey, "IndentSourceCode", IndentSourceCode)
            SaveOption(szKey, "KeepProcLinesTogether", KeepProcLinesTogether)
            SaveOption(szKey, "LineNumberStep", LineNumberStep)
            SaveOption(szKey, "LineSpacing", LineSpacing)
            SaveOption(szKey, "ManualRefresh", ManualRefresh)
            SaveOption(szKey, "PageBorder", PageBorder)
            SaveOption(szKey, "PageOrientation", PageOrientation)
            SaveOption(szKey, "PaperBin", PaperBin)
            SaveOption(szKey, "PaperSize", PaperSize)
            SaveOption(szKey, "PreviewWindowCoordinates", PreviewWindowCoordinates)
            SaveOption(szKey, "PrintConnections", PrintConnections)
            SaveOption(szKey, "PrintLineNumbers", PrintLineNumbers)
            SaveOption(szKey, "PrintProcedureIndex", PrintProcedureIndex)
            SaveOption(szKey, "PrintQuality", PrintQuality)
            SaveOption(szKey, "PrintTOC", PrintToc)
            SaveOption(szKey, "PrintWhat", PrintWhat)
            SaveOption(szKey, "ProcedureDivider", ProcedureDivider)
            SaveOption(szKey, "ClassModuleDivider", ClassModuleDivider)
            SaveOption(szKey, "NamespaceDivider", NamespaceDivider)
            SaveOption(szKey, "ResetLineNumber", ResetLineNumber)
            SaveOption(szKey, "ScaleOutput", ScaleOutput)
            SaveOption(szKey, "SortProceduresByName", SortProceduresByName)
            SaveOption(szKey, "TabSize", TabSize)
            SaveOption(szKey, "ToolbarVisible", ToolbarVisible)
            SaveOption(szKey, "UseEditorIndentSize", UseVBIndentSize)
            SaveOption(szKey, "UseEditorTabSize", UseVBTabSize)
            SaveOption(szKey, "ViewExportedFile", ViewExportedFile)
            SaveOption(szKey, "WatermarkBitmapFile", WatermarkBitmapFile)
            SaveOption(szKey, "Zoom", Zoom)
            SaveOption(szKey, "ZoomMode", ZoomMode)

            ' margins
            szKey = "Options/Margins"
            SaveOption(szKey, "Top", MarginTop)
            SaveOption(szKey, "Bottom", MarginBottom)
            SaveOption(szKey, "Left", MarginLeft)
            SaveOption(szKey, "Right", MarginRight)
            SaveOption(szKey, "MeasuringSystem", MeasuringSystem)

            ' lines
            szKey = "Options/Lines"
            ' Only the red, green and blue parts are written and alpha is dropped;
            ' Color.FromArgb(128,0,0) becomes "128,0,0", which LoadOptions splits back into the
            ' same three numbers.
            SaveOption(szKey, "Color", Lines.color.R.ToString & "," & Lines.color.G.ToString & "," & Lines.color.B.ToString)
            SaveOption(szKey, "Thickness", Lines.Thickness)

            ' HeaderCodes is empty until LoadOptions has filled it; once it is filled both keys
            ' are present, so the two lookups below find their entries. The centre code is written
            ' under the attribute name "Center".
            If HeaderCodes.Count > 0 Then
                ' Save the (TOC) header/footer codes
                oHeader = HeaderCodes.Item("HeaderCodes")
                szKey = "Options/HeaderCodes"
                SaveOption(szKey, "Left", oHeader.Left)
                SaveOption(szKey, "Center", oHeader.Centre)
                SaveOption(szKey, "Right", oHeader.Right)
                oHeader = HeaderCodes.Item("FooterCodes")
                szKey = "Options/FooterCodes"
                SaveOption(szKey, "Left", oHeader.Left)
                SaveOption(szKey, "Center", oHeader.Centre)
                SaveOption(szKey, "Right", oHeader.Right)
            End If

            ' fonts
            szKey = "Options/Fonts"
            ' One call per font role, using the same role names as the ReadFont calls in
            ' LoadOptions so each entry round-trips.
            SaveFont(szKey, "Identifier")
            SaveFont(szKey, "Comment")
            SaveFont(szKey, "Attributes")
            SaveFont(szKey, "LineNumber")
            SaveFont(szKey, "PageHeaderFooter")
            SaveFont(szKey, "Keyword")
            SaveFont(szKey, "ProcedureHeader")
            SaveFont(szKey, "String")
            SaveFont(szKey, "NamespaceHeader")
            SaveFont(szKey, "ClassModuleHeader")
            SaveFont(szKey, "Constant")
            SaveFont(szKey, "ProjectInformation")
            SaveFont(szKey, "Default")
            SaveFont(szKey, "TOC")

            ' Form Bitmaps
            szKey = "Options/FormBitmaps"
            SaveOption(szKey, "IncludeBitmaps", bmIncludeFormBitmaps)
            SaveOption(szKey, "Directory", bmDirectory)
            SaveOption(szKey, "FileExtension", bmFileExtension)
            SaveOption(szKey, "NewPageAfter", bmNewPageAfter)
            SaveOption(szKey, "Alignment", bmAlignment)

            ' Attached toolbar
            szKey = "Options/Toolbar"
            SaveOption(szKey, "Position", ToolbarPosition)
            SaveOption(szKey, "Index", ToolbarIndex)
            SaveOption(szKey, "Left", ToolbarLeft)
            SaveOption(szKey, "Top", ToolbarTop)

            ' registration
            szKey = "Options/Registration"
            SaveOption(szKey, "UserCode", UserCode)
            SaveOption(szKey, "UserName", UserName)

            ' The file is written only when a document exists and has content, so an unloaded or
            ' empty document never replaces the options file on disk.
            If Not g_xmlOptions Is Nothing Then
                If g_xmlOptions.HasChildNodes Then
                    g_xmlOptions.Save(getAddinPath() & "/config/options.xml")
                End If
            End If

        Catch ex As Exception
            ShowError(ex, szDetail)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one font's six properties under szMainKey/Keyword, for example Options/Fonts/Keyword,
    ''' taking the clsFont from the Fonts table.
    ''' </summary>
    Private Sub SaveFont(ByRef szMainKey As String, ByRef Keyword As String)
        Dim szDetail As String
        Dim oFont As clsFont
        Dim szKey As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "SaveFont")

            ' Nothing is written while the Fonts table is still empty, which is its state before
            ' LoadOptions has run.
            If Fonts.Count > 0 Then
                szDetail = "Get Fonts object for " & Keyword
                oFont = Fonts.Item(Keyword)
                szKey = szMainKey & "/" & Keyword

                With oFont
                    SaveOption(szKey, "Name", .Name)
                    SaveOption(szKey, "Size", .Size)
                    ' Colour is saved as "R,G,B" so ReadFont can split it on commas; Color.Green,
                    ' for example, is written as "0,128,0".
                    SaveOption(szKey, "Color", (.Color.R.ToString & "," & .Color.G.ToString & "," & .Color.B.ToString))
                    SaveOption(szKey, "Bold", .Bold)
                    SaveOption(szKey, "Italic", .Italic)
                    SaveOption(szKey, "Underline", .Underline)
                End With
            End If

        Catch ex As Exception
            ShowError(ex, szDetail)
        End Try
    End Sub

    ''' <summary>
    ''' With Option Compare Text the match ignores case, so "true" and "TRUE" also give True; "0",
    ''' an empty string or any other text gives False.
    ''' </summary>
    Friend Function StringToBoolean(ByVal szValue As String) As Boolean
        If szValue = "-1" Or szValue = "1" Or szValue = "True" Then
            StringToBoolean = True
        Else
            StringToBoolean = False
        End If

    End Function

    ''' <summary>
    ''' Booleans are stored as "1" and "0"; the IIf result is an Object that is converted to String
    ''' on return.
    ''' </summary>
    Friend Function BooleanToString(ByVal bValue As Boolean) As String
        Return IIf(bValue, "1", "0")
    End Function

    ''' <summary>
    ''' Returns the named attribute of the element at Key, or DefaultValue when the element or the
    ''' attribute is missing. The result is an Object and the caller's assignment does the type
    ''' conversion.
    ''' </summary>
    Friend Function ReadOption(ByRef Key As String, ByRef Keyword As String, ByRef DefaultValue As Object) As Object
        Dim szDetail As String
        Dim oRegOptions As System.Xml.XmlElement
        Dim vValue As Object

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "ReadOption")

            ' Spaces are removed from the path because XML element names cannot contain them.
            oRegOptions = g_xmlOptions.SelectSingleNode(Key.Replace(" ", ""))

            ' get value
            If oRegOptions Is Nothing Then
                ReadOption = DefaultValue
                Exit Function
            End If

            vValue = oRegOptions.GetAttribute(Keyword)

            ' An empty attribute is treated the same as a missing one, so a stored empty string
            ' cannot be read back; Device saved as "" is returned as its default " ".
            If vValue = "" Then
                ReadOption = DefaultValue
                Exit Function
            Else
                ReadOption = vValue
            End If

        Catch ex As Exception
            ShowError(ex, szDetail)
        End Try
    End Function

    ''' <summary>
    ''' Sets one attribute on the element at Key. No element is ever created, so a key path absent
    ''' from the loaded document writes nothing and raises no error.
    ''' </summary>
    Friend Sub SaveOption(ByRef Key As String, ByRef Keyword As String, ByRef Value As Object)
        Dim szDetail As String
        Dim oRegOptions As System.Xml.XmlElement
        Dim szValue As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "SaveOption")

            szValue = "SaveOption('" & Key & "', '" & Keyword & "', '" & Value & "')"

            ' save value
            Select Case VarType(Value)
                ' Booleans go through BooleanToString so they are stored as "1" or "0" instead of
                ' "True" or "False"; any other value is converted to the attribute string as it
                ' is.
                Case VariantType.Boolean
                    oRegOptions = g_xmlOptions.SelectSingleNode(Key.Replace(" ", ""))
                    If Not oRegOptions Is Nothing Then
                        oRegOptions.SetAttribute(Keyword, BooleanToString(Value))
                    End If
                Case Else
                    oRegOptions = g_xmlOptions.SelectSingleNode(Key.Replace(" ", ""))
                    If Not oRegOptions Is Nothing Then
                        oRegOptions.SetAttribute(Keyword, Value)
                    End If
            End Select

        Catch ex As Exception
            ShowError(ex, szDetail)
        End Try
    End Sub

    ''' <summary>
    ''' Loads Filename into g_xmlOptions and fills every field from it. It returns True on success
    ''' and False when the file is missing or an exception occurs. RestoreRegistration controls
    ''' whether the registration fields are overwritten.
    ''' </summary>
    Friend Function LoadOptions(ByVal Filename As String, ByVal RestoreRegistration As Boolean) As Boolean
        Dim szDetail As String
        Dim oFont As clsFont
        Dim oHeader As clsHeaderCode
        Dim szKey As String
        Dim szValue As String
        Dim lpArray() As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "LoadOptions")

            If System.IO.File.Exists(Filename) Then
                ' Each ReadOption call below looks in this freshly loaded document, so the file
                ' has to be loaded before any field is read.
                g_xmlOptions.Load(Filename)

                szKey = "Options/General"
                ' CheckState.Unchecked is 0, matching the 0/1/2 meaning given in the field
                ' comment.
                AlwaysShowCustomWindow = ReadOption(szKey, "AlwaysShowCustomWindow", System.Windows.Forms.CheckState.Unchecked)
                ColorPrinting = ReadOption(szKey, "ColorMode", True)
                Columns = ReadOption(szKey, "Columns", 1)
                AlignEOLComments = ReadOption(szKey, "AlignEOLComments", False)
                EOLCommentsColumn = ReadOption(szKey, "EOLCommentsColumn", 55)
                IndentComments = ReadOption(szKey, "IndentComments", True)
                ' The default processing order is a semicolon-separated list of component groups;
                ' names containing spaces are kept as they are because this is an attribute value,
                ' not a path.
                ComponentProcessingOrder = ReadOption(szKey, "ComponentProcessingOrder", "Documents;Forms;Modules;Class Modules;Designers;Property Page;User Controls;User Documents;Related Documents")
                ComponentSortOrder = ReadOption(szKey, "ComponentSortOrder", enComponentSortOrder.SORT_COMPONENTS_BY_NAME)
                ' The default printer is a single space rather than an empty string.
                Device = ReadOption(szKey, "Device", " ")
                Duplex = ReadOption(szKey, "Duplex", VSPrinter7Lib.DuplexSettings.dupSimplex)
                ExportFormat = ReadOption(szKey, "ExportFormat", ExportFormatSettings.vpxRTF)
                ExportPath = ReadOption(szKey, "ExportPath", "")
                IndentSize = ReadOption(szKey, "IndentSize", 3)
                IndentSourceCode = ReadOption(szKey, "IndentSourceCode", True)
                KeepProcLinesTogether = ReadOption(szKey, "KeepProcLinesTogether", False)
                LineSpacing = ReadOption(szKey, "LineSpacing", 1)
                ManualRefresh = ReadOption(szKey, "ManualRefresh", True)
                PageBorder = ReadOption(szKey, "PageBorder", VSPrinter7Lib.PageBorderSettings.pbTopBottom)
                PageOrientation = ReadOption(szKey, "PageOrientation", VSPrinter7Lib.OrientationSettings.orPortrait)
                PaperBin = ReadOption(szKey, "PaperBin", VSPrinter7Lib.PaperBinSettings.binAuto)
                PaperSize = ReadOption(szKey, "PaperSize", VSPrinter7Lib.PaperSizeSettings.pprLetter)
                PreviewWindowCoordinates = ReadOption(szKey, "PreviewWindowCoordinates", "0,0,400,500")
                PrintConnections = ReadOption(szKey, "PrintConnections", True)
                PrintLineNumbers = ReadOption(szKey, "PrintLineNumbers", True)
                PrintProcedureIndex = ReadOption(szKey, "PrintProcedureIndex", enPrintProcedureIndex.pxa_END_OF_PROJECT)
                PrintQuality = ReadOption(szKey, "PrintQuality", VSPrinter7Lib.PrintQualitySettings.pqHigh)
                PrintToc = ReadOption(szKey, "PrintTOC", True)
                PrintWhat = ReadOption(szKey, "PrintWhat", enPrintWhat.pwCurrentNamespace)
                ProcedureDivider = ReadOption(szKey, "ProcedureDivider", enDivider.DIVIDER_LINE)
                ClassModuleDivider = ReadOption(szKey, "ClassModuleDivider", enDivider.DIVIDER_LINE)
                NamespaceDivider = ReadOption(szKey, "NamespaceDivider", enDivider.DIVIDER_NEW_PAGE)
                ScaleOutput = ReadOption(szKey, "ScaleOutput", 100)
                SortProceduresByName = ReadOption(szKey, "SortProceduresByName", False)
                TabSize = ReadOption(szKey, "TabSize", 3)
                UseVBIndentSize = ReadOption(szKey, "UseEditorIndentSize", True)
                UseVBTabSize = ReadOption(szKey, "UseEditorTabSize", True)
                ToolbarVisible = ReadOption(szKey, "ToolbarVisible", False)
                ViewExportedFile = ReadOption(szKey, "ViewExportedFile", True)
                Zoom = ReadOption(szKey, "Zoom", 100)
                ZoomMode = ReadOption(szKey, "ZoomMode", VSPrinter7Lib.ZoomModeSettings.zmWholePage)

                ' Turning on printed connections forces source indenting on, overriding any stored
                ' IndentSourceCode value, so this line must come after both of those reads.
                If PrintConnections = True Then IndentSourceCode = True

                ResetLineNumber = ReadOption(szKey, "ResetLineNumber", enResetLineNumber.RESET_LINE_NUMBER__NEVER)
                LineNumberStep = ReadOption(szKey, "LineNumberStep", 1)

                WatermarkBitmapFile = ReadOption(szKey, "WatermarkBitmapFile", "")
                CoverSheetFileName = ReadOption(szKey, "CoverSheetFileName", "")

                ' margins
                szKey = "Options/Margins"
                MarginTop = ReadOption(szKey, "Top", 0.5)
                MarginBottom = ReadOption(szKey, "Bottom", 0.5)
                MarginLeft = ReadOption(szKey, "Left", 0.5)
                MarginRight = ReadOption(szKey, "Right", 0.5)
                MeasuringSystem = ReadOption(szKey, "MeasuringSystem", "in")

                ' header/footer codes
                ' if they are not in the XML document then add them
                HeaderCodes.Clear()

                ' The two entries are added with their defaults first so that both keys always
                ' exist, even when the file has no header or footer elements, which SaveOptions
                ' depends on.
                AddHeader("HeaderCodes", "{Project Name}", "{Blank}", "{ProjectItem Name}")
                AddHeader("FooterCodes", "{Solution Name}", "{Page Number}", "{Datetime}")

                szDetail = "Get Header codes object"

                oHeader = HeaderCodes.Item("HeaderCodes")
                szKey = "Options/HeaderCodes"
                With oHeader
                    .Left = ReadOption(szKey, "Left", "{Project Name}")
                    .Centre = ReadOption(szKey, "Center", "{Blank}")
                    .Right = ReadOption(szKey, "Right", "{ProjectItem Name}")
                End With

                oHeader = HeaderCodes.Item("FooterCodes")
                szKey = "Options/FooterCodes"
                With oHeader
                    .Left = ReadOption(szKey, "Left", "{Solution Name}")
                    .Centre = ReadOption(szKey, "Center", "{Page Number}")
                    .Right = ReadOption(szKey, "Right", "{Datetime}")
                End With

                ' lines
                szKey = "Options/Lines"
                With Lines
                    .Thickness = ReadOption(szKey, "Thickness", "0")
                    ' The colour text is split on commas into red, green and blue; the default
                    ' "128,0,0" gives Color.FromArgb(128,0,0). A value with fewer than three parts
                    ' fails on the indexing, and the catch then makes LoadOptions return False
                    ' with later settings not yet read.
                    szValue = ReadOption(szKey, "Color", "128,0,0")
                    lpArray = Split(szValue, ",")
                    .color = System.Drawing.Color.FromArgb(CInt(lpArray(0)), CInt(lpArray(1)), CInt(lpArray(2)))
                End With

                ' fonts
                ReadFont("/Options/Fonts", "Identifier", "Courier New", 8, System.Drawing.Color.Black, False, False, False)
                ' Each role passes its own defaults for name, size, colour and style, and these
                ' are used for any attribute the file lacks.
                ReadFont("/Options/Fonts", "LineNumber", "Courier New", 8, System.Drawing.Color.Gray, False, False, False)
                ReadFont("/Options/Fonts", "Comment", "Courier New", 8, System.Drawing.Color.Green, False, True, False)
                ReadFont("/Options/Fonts", "Attributes", "Courier New", 8, System.Drawing.Color.Blue, False, True, False)
                ReadFont("/Options/Fonts", "PageHeaderFooter", "Times New Roman", 8, System.Drawing.Color.Blue, True, False, False)
                ReadFont("/Options/Fonts", "Keyword", "Courier New", 8, System.Drawing.Color.Red, False, False, False)
                ReadFont("/Options/Fonts", "String", "Courier New", 8, System.Drawing.Color.Coral, False, False, False)
                ReadFont("/Options/Fonts", "NamespaceHeader", "Times New Roman", 10, System.Drawing.Color.DarkBlue, True, False, False)
                ReadFont("/Options/Fonts", "ClassModuleHeader", "Times New Roman", 10, System.Drawing.Color.DarkBlue, True, False, False)
                ReadFont("/Options/Fonts", "Constant", "Courier New", 8, System.Drawing.Color.BlueViolet, False, False, False)
                ReadFont("/Options/Fonts", "ProjectInformation", "Courier New", 8, System.Drawing.Color.Blue, False, False, False)
                ReadFont("/Options/Fonts", "ProcedureHeader", "Times New Roman", 8, System.Drawing.Color.DarkBlue, True, False, False)
                ReadFont("/Options/Fonts", "Default", "Courier New", 8, System.Drawing.Color.Black, False, False, False)
                ReadFont("/Options/Fonts", "TOC", "Courier New", 8, System.Drawing.Color.Black, False, False, False)

                ' Form Bitmaps
                szKey = "Options/FormBitmaps"
                bmIncludeFormBitmaps = ReadOption(szKey, "IncludeBitmaps", False)
                bmDirectory = ReadOption(szKey, "Directory", "")
                ' The bitmap file extension defaults to "GIF" and the directory to an empty
                ' string.
                bmFileExtension = ReadOption(szKey, "FileExtension", "GIF")
                bmNewPageAfter = ReadOption(szKey, "NewPageAfter", False)
                bmAlignment = ReadOption(szKey, "Alignment", enFormBitmapsAlignments.ALIGN_CENTER)

                ' Attached toolbar
                szKey = "Options/Toolbar"
                ' The default toolbar position is the top dock position from the Office command
                ' bar enumeration.
                ToolbarPosition = ReadOption(szKey, "Position", Microsoft.Office.Core.MsoBarPosition.msoBarTop)
                ToolbarIndex = ReadOption(szKey, "Index", 2)
                ToolbarLeft = ReadOption(szKey, "Left", 0)
                ToolbarTop = ReadOption(szKey, "Top", 25)

                ' registration
                If RestoreRegistration = True Then
                    ' Only reached when RestoreRegistration is True; otherwise the current
                    ' registration values are kept.
                    szKey = "Options/Registration"
                    UserCode = ReadOption(szKey, "UserCode", "")
                    UserName = ReadOption(szKey, "UserName", "Evaluation Copy")
                End If

                Return True
            Else
                ' When the file is missing, g_xmlOptions is not loaded and no field is changed
                ' before False is returned.
                MsgBox("Options file '" & Filename & " ' does not exist. Re-install VSNETcodePrint to restore the file")
                Return False
            End If

        Catch ex As Exception
            ' Fields read before the failure keep their new values and fields after it keep their
            ' old ones, so a False result can leave a mix of old and new settings.
            ShowError(ex, szDetail)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills one font role from MainKey/Keyword. It updates the existing clsFont in place when the
    ''' role is already in Fonts and adds a new one otherwise, so calling LoadOptions again never
    ''' hits a duplicate key.
    ''' </summary>
    Private Sub ReadFont(ByVal MainKey As String, ByRef Keyword As String, ByRef FontName As String, ByRef FontSize As Integer, ByRef FontColor As System.Drawing.Color, ByRef FontBold As Boolean, ByRef FontItalic As Boolean, ByRef FontUnderline As Boolean)
        Dim szDetail As String
        Dim szKey As String
        Dim oFont As clsFont
        Dim szValue As String
        Dim lpArray() As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "ReadFont")

            szDetail = "Get fonts object for " & Keyword
            If Fonts.ContainsKey(Keyword) Then
                oFont = Fonts.Item(Keyword)
            Else
                szDetail = "Add font to the fonts collection for " & Keyword
                oFont = New clsFont
                Fonts.Add(Keyword, oFont)
            End If
            szKey = MainKey & "/" & Keyword

            With oFont

                szDetail = "Read font Name option for " & Keyword
                .Name = ReadOption(szKey, "Name", FontName)

                szDetail = "Read font Size option for " & Keyword
                .Size = ReadOption(szKey, "Size", FontSize)
                ' Sizes outside 1 to 71 are replaced by 8; a stored 0 or 80 both become 8, while
                ' 71 is kept.
                If .Size <= 0 Or .Size >= 72 Then .Size = 8

                szDetail = "Read font Color option for " & Keyword
                ' The default colour is turned into the same "R,G,B" text that the file uses, so
                ' both cases go through one parse; Color.Green gives "0,128,0".
                szValue = ReadOption(szKey, "Color", FontColor.R & "," & FontColor.G & "," & FontColor.B)
                lpArray = Split(szValue, ",")
                ' FromArgb with three arguments sets alpha to 255, so a font colour read back is
                ' always fully opaque.
                .Color = System.Drawing.Color.FromArgb(CInt(lpArray(0)), CInt(lpArray(1)), CInt(lpArray(2)))

                szDetail = "Read font Bold option for " & Keyword
                .Bold = ReadOption(szKey, "Bold", FontBold)

                szDetail = "Read font Italic option for " & Keyword
                .Italic = ReadOption(szKey, "Italic", FontItalic)

                szDetail = "Read font Underline option for " & Keyword
                .Underline = ReadOption(szKey, "Underline", FontUnderline)

            End With

            Err.Clear()

        Catch ex As Exception
            ShowError(ex, szDetail)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the tab size from the IDE's Basic text editor settings through g_objDTE each time it
    ''' is called, independently of the TabSize field stored in the options file.
    ''' </summary>
    Friend ReadOnly Property GetVBTAbSize() As Integer
        Get
            GetVBTAbSize = g_objDTE.Properties("TextEditor", "Basic").Item("TabSize").Value
        End Get
    End Property

    ''' <summary>
    ''' Reads the indent size the same way from the IDE's Basic text editor settings, independently
    ''' of the IndentSize field.
    ''' </summary>
    Friend ReadOnly Property GetVBIndentSize() As Integer
        Get
            GetVBIndentSize = g_objDTE.Properties("TextEditor", "Basic").Item("Indentsize").Value
        End Get
    End Property
End Class
