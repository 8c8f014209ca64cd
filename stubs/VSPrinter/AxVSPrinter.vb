' Stand-in for the VSPrinter 7 ActiveX print/preview control as wrapped for Windows Forms (AxVSPrinter7Lib), which
' no package registry serves. A plain Windows Forms control with the members the add-in calls: it builds a document
' of pages (VSPrinterDocument.vb) from text, lines and pictures placed in twips (1/1440 inch), breaks pages and
' columns by itself, draws headers and footers, paints the pages as a preview, exports RTF/HTML on EndDoc, saves the
' document for AxVSPDF and "prints" each page as a PNG file into the folder named by Device (the temp folder when
' blank), since the printer is a device that is not here.
Imports System.ComponentModel

Namespace AxVSPrinter7Lib

    Public Class _IVSPrinterEvents_BeforeTableCellEvent
        Public row As Integer
        ''' <summary>Set False by a handler to stop the event for the rest of the table.</summary>
        Public keepFiring As Boolean

        Public Sub New(ByVal row As Integer, ByVal keepFiring As Boolean)
            Me.row = row
            Me.keepFiring = keepFiring
        End Sub
    End Class

    ''' <summary>Named styles: Add keeps the control's current font and text colour, Apply puts them back.</summary>
    Public Class clsStyles
        Private m_oPrinter As AxVSPrinter
        Private m_colStyles As New Dictionary(Of String, Object())(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal oPrinter As AxVSPrinter)
            m_oPrinter = oPrinter
        End Sub

        ''' <summary>
        ''' Flags is ignored here: every call stores the font name, size, bold, italic, underline
        ''' and text colour, where the real collection keeps only the attributes that Flags selects.
        ''' </summary>
        Public Sub Add(ByVal Name As String, ByVal Flags As VSPrinter7Lib.StyleFlagsSettings)
            With m_oPrinter
                m_colStyles(Name) = New Object() {.FontName, .FontSize, .FontBold, .FontItalic, .FontUnderline, .TextColor}
            End With
        End Sub

        ''' <summary>An unknown name changes nothing.</summary>
        Public Sub Apply(ByVal Name As String)
            Dim aStyle As Object() = Nothing
            If m_colStyles.TryGetValue(Name, aStyle) Then
                With m_oPrinter
                    .FontName = CStr(aStyle(0)) : .FontSize = CSng(aStyle(1)) : .FontBold = CBool(aStyle(2))
                    .FontItalic = CBool(aStyle(3)) : .FontUnderline = CBool(aStyle(4)) : .TextColor = CType(aStyle(5), Color)
                End With
            End If
        End Sub

        Public Sub Clear()
            m_colStyles.Clear()
        End Sub
    End Class

    Public Class AxVSPrinter
        Inherits ScrollableControl
        Implements ISupportInitialize

        Private Const COMPONENT_NAME As String = "AxVSPrinter"
        Private Const PREVIEW_GAP As Integer = 10
        Private Const PRINT_DPI As Double = 150
        Private Const SCREEN_DPI As Double = 96
        Private Const ERROR_DOC_OPEN As Integer = 6
        Private Const ERROR_PRINTER As Integer = 3
        Private Const ERROR_EXPORT As Integer = 10

        Public Event StartDocEvent As EventHandler
        Public Event EndDocEvent As EventHandler
        Public Event NewPageEvent As EventHandler
        Public Event NewColumnEvent As EventHandler
        Public Event BeforeFooter As EventHandler
        Public Event AfterUserPage As EventHandler
        Public Event AfterUserZoom As EventHandler
        Public Event ErrorEvent As EventHandler
        Public Event BeforeTableCell(ByVal sender As Object, ByVal e As _IVSPrinterEvents_BeforeTableCellEvent)

        Private m_oDoc As New clsDocument
        Private m_oPage As clsPage
        Private m_fDocOpen As Boolean
        Private m_intError As Integer
        Private m_sExported As String = ""
        ' Layout state: position, column, line on the page, height of the line being written, line id for exports
        Private m_dblCurrentX, m_dblCurrentY, m_dblLineHeight, m_dblTextHei As Double
        Private m_intColumn As Integer = 1
        Private m_intLine As Integer = 1
        Private m_lngLineId As Long
        Private m_dblX1, m_dblX2, m_dblY1, m_dblY2 As Double
        Private m_dblMarginLeft, m_dblMarginRight, m_dblMarginTop, m_dblMarginBottom As Double
        Private m_shtColumns As Short = 1
        Private m_intPreviewPage As Integer = 1
        Private m_dblZoom As Double = 100
        Private m_iZoomMode As VSPrinter7Lib.ZoomModeSettings = VSPrinter7Lib.ZoomModeSettings.zmWholePage
        Private m_sDevice As String = ""
        Private m_asNavBar(1) As String
        Private m_oStyles As clsStyles

        Public Sub New()
            m_oStyles = New clsStyles(Me)
            m_dblMarginLeft = 1440 : m_dblMarginRight = 1440 : m_dblMarginTop = 1440 : m_dblMarginBottom = 1440
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint Or ControlStyles.Selectable, True)
            BackColor = Color.Gray
        End Sub

#Region "Settings kept as set"
        ''' <summary>The designer's ActiveX state; nothing is kept in it here.</summary>
        Public Property OcxState As AxHost.State
        Public Property AbortWindow As Boolean
        Public Property AbortTextPage As String = ""
        Public Property Preview As Boolean = True
        Public Property AutoRTF As Boolean
        Public Property ScaleOutput As Boolean
        Public Property Duplex As VSPrinter7Lib.DuplexSettings = VSPrinter7Lib.DuplexSettings.dupSimplex
        Public Property PrintQuality As VSPrinter7Lib.PrintQualitySettings = VSPrinter7Lib.PrintQualitySettings.pqHigh
        Public Property PaperSize As VSPrinter7Lib.PaperSizeSettings = VSPrinter7Lib.PaperSizeSettings.pprLetter
        Public Property Orientation As VSPrinter7Lib.OrientationSettings = VSPrinter7Lib.OrientationSettings.orPortrait
        Public Property PageBorder As VSPrinter7Lib.PageBorderSettings = VSPrinter7Lib.PageBorderSettings.pbNone
        Public Property Navigation As VSPrinter7Lib.NavigationSettings = VSPrinter7Lib.NavigationSettings.navMouse Or VSPrinter7Lib.NavigationSettings.navKeys Or VSPrinter7Lib.NavigationSettings.navWheel
        Public Property NavBar As VSPrinter7Lib.NavBarSettings
        Public Property ExportFile As String = ""
        Public Property ExportFormat As VSPrinter7Lib.ExportFormatSettings
        Public Property Copies As Short = 1
        Public Property TableSep As String = vbTab & vbCr
        Public Property TableBorder As VSPrinter7Lib.TableBorderSettings
        Public Property ColumnSpacing As Double = 360
        Public Property ZoomMin As Double = 10
        Public Property ZoomMax As Double = 400
        Public Property Header As String = ""
        Public Property Footer As String = ""
        Public Property FontName As String = "Arial"
        Public Property FontSize As Single = 10
        Public Property FontBold As Boolean
        Public Property FontItalic As Boolean
        Public Property FontUnderline As Boolean
        Public Property TextColor As Color = Color.Black
        ''' <summary>Tenths of a degree, counter-clockwise.</summary>
        Public Property TextAngle As Short
        Public Property TextAlign As VSPrinter7Lib.TextAlignSettings
        Public Property HdrFontName As String = "Arial"
        Public Property HdrFontSize As Single = 10
        Public Property HdrFontBold As Boolean
        Public Property HdrFontItalic As Boolean
        Public Property HdrFontUnderline As Boolean
        Public Property HdrColor As Color = Color.Black
        Public Property IndentLeft As Double
        Public Property IndentFirst As Double
        Public Property SpaceAfter As Double
        ''' <summary>0 or 1 single; up to 9 a multiple of the font's line; 10 and above a percentage.</summary>
        Public Property LineSpacing As Integer
        Public Property PenWidth As Double = 15
        Public Property PenColor As Color = Color.Black
        Public Property CurrentX As Double
            Get
                Return m_dblCurrentX
            End Get
            Set(ByVal Value As Double)
                m_dblCurrentX = Value
            End Set
        End Property
        Public Property CurrentY As Double
            Get
                Return m_dblCurrentY
            End Get
            Set(ByVal Value As Double)
                m_dblCurrentY = Value
            End Set
        End Property
        Public Property CurrentLine As Integer
            Get
                Return m_intLine
            End Get
            Set(ByVal Value As Integer)
                m_intLine = Value
            End Set
        End Property
        Public Property ExportNavBar(ByVal Index As Integer) As String
            Get
                Return m_asNavBar(Index)
            End Get
            Set(ByVal Value As String)
                m_asNavBar(Index) = Value
            End Set
        End Property
        Public ReadOnly Property Styles As clsStyles
            Get
                Return m_oStyles
            End Get
        End Property
#End Region

#Region "Page geometry"
        ''' <summary>A folder for the page images; blank means the temp folder. Anything else is an unknown device.</summary>
        Public Property Device As String
            Get
                Return m_sDevice
            End Get
            Set(ByVal Value As String)
                If Trim(Value) <> "" AndAlso Not Directory.Exists(Value) Then Throw New ArgumentException("Unknown device '" & Value & "'")
                m_sDevice = Trim(Value)
            End Set
        End Property

        ''' <summary>Margins are set as text with a unit ("0.5in", "1cm", "10mm", "12pt") or a number of twips;
        ''' read back in twips.</summary>
        Public Property MarginLeft As Object
            Get
                Return m_dblMarginLeft
            End Get
            Set(ByVal Value As Object)
                m_dblMarginLeft = ToTwips(Value)
            End Set
        End Property
        Public Property MarginRight As Object
            Get
                Return m_dblMarginRight
            End Get
            Set(ByVal Value As Object)
                m_dblMarginRight = ToTwips(Value)
            End Set
        End Property
        Public Property MarginTop As Object
            Get
                Return m_dblMarginTop
            End Get
            Set(ByVal Value As Object)
                m_dblMarginTop = ToTwips(Value)
            End Set
        End Property
        Public Property MarginBottom As Object
            Get
                Return m_dblMarginBottom
            End Get
            Set(ByVal Value As Object)
                m_dblMarginBottom = ToTwips(Value)
            End Set
        End Property

        Private Function ToTwips(ByVal Value As Object) As Double
            Dim sValue As String = CStr(Value).Trim().ToLowerInvariant()
            Dim aUnits() As String = {"in", "cm", "mm", "pt", "tw"}
            Dim aFactors() As Double = {1440, 1440 / 2.54, 144 / 2.54, 20, 1}
            For intIndex As Integer = 0 To aUnits.Length - 1
                If sValue.EndsWith(aUnits(intIndex)) Then Return CDbl(sValue.Substring(0, sValue.Length - 2).Trim()) * aFactors(intIndex)
            Next
            Return CDbl(sValue)
        End Function

        ''' <summary>Size in twips of a new page from PaperSize and Orientation.</summary>
        Private Function PaperTwips() As SizeF
            Dim oSize As SizeF
            Select Case PaperSize
                Case VSPrinter7Lib.PaperSizeSettings.pprLegal : oSize = New SizeF(12240, 20160)
                Case VSPrinter7Lib.PaperSizeSettings.pprTabloid : oSize = New SizeF(15840, 24480)
                Case VSPrinter7Lib.PaperSizeSettings.pprLedger : oSize = New SizeF(24480, 15840)
                Case VSPrinter7Lib.PaperSizeSettings.pprStatement : oSize = New SizeF(7920, 12240)
                Case VSPrinter7Lib.PaperSizeSettings.pprExecutive : oSize = New SizeF(10440, 15120)
                Case VSPrinter7Lib.PaperSizeSettings.pprA3 : oSize = New SizeF(16838, 23811)
                Case VSPrinter7Lib.PaperSizeSettings.pprA4 : oSize = New SizeF(11906, 16838)
                Case VSPrinter7Lib.PaperSizeSettings.pprA5 : oSize = New SizeF(8391, 11906)
                Case VSPrinter7Lib.PaperSizeSettings.pprB4 : oSize = New SizeF(14173, 20069)
                Case VSPrinter7Lib.PaperSizeSettings.pprB5 : oSize = New SizeF(10318, 14570)
                Case Else : oSize = New SizeF(12240, 15840)
            End Select
            If (Orientation = VSPrinter7Lib.OrientationSettings.orLandscape) = (oSize.Width < oSize.Height) Then oSize = New SizeF(oSize.Height, oSize.Width)
            Return oSize
        End Function

        ''' <summary>The page being written while a document is open, otherwise the page settings.</summary>
        Public ReadOnly Property PageWidth As Double
            Get
                Return If(m_fDocOpen, m_oPage.Width, PaperTwips().Width)
            End Get
        End Property
        Public ReadOnly Property PageHeight As Double
            Get
                Return If(m_fDocOpen, m_oPage.Height, PaperTwips().Height)
            End Get
        End Property

        Public Property Columns As Short
            Get
                Return m_shtColumns
            End Get
            Set(ByVal Value As Short)
                m_shtColumns = Math.Max(CShort(1), Value)
                m_intColumn = Math.Min(m_intColumn, m_shtColumns)
            End Set
        End Property
        Public ReadOnly Property CurrentColumn As Integer
            Get
                Return m_intColumn
            End Get
        End Property

        Private Function ColumnLeft() As Double
            Return m_dblMarginLeft + (m_intColumn - 1) * (ColumnWidth() + ColumnSpacing)
        End Function
        Private Function ColumnWidth() As Double
            Return (PageWidth - m_dblMarginLeft - m_dblMarginRight - (m_shtColumns - 1) * ColumnSpacing) / m_shtColumns
        End Function
        Private Function BottomY() As Double
            Return PageHeight - m_dblMarginBottom
        End Function

        ''' <summary>Fills X1, X2 (current column) and Y1, Y2 (top and bottom margins) in twips.</summary>
        Public Sub GetMargins()
            m_dblX1 = ColumnLeft() : m_dblX2 = m_dblX1 + ColumnWidth()
            m_dblY1 = m_dblMarginTop : m_dblY2 = BottomY()
        End Sub
        Public ReadOnly Property X1 As Double
            Get
                Return m_dblX1
            End Get
        End Property
        Public ReadOnly Property X2 As Double
            Get
                Return m_dblX2
            End Get
        End Property
        Public ReadOnly Property Y1 As Double
            Get
                Return m_dblY1
            End Get
        End Property
        Public ReadOnly Property Y2 As Double
            Get
                Return m_dblY2
            End Get
        End Property
#End Region

#Region "Document and pages"
        Public ReadOnly Property PageCount As Integer
            Get
                Return m_oDoc.Pages.Count
            End Get
        End Property
        Public ReadOnly Property CurrentPage As Integer
            Get
                Return m_oDoc.Pages.IndexOf(m_oPage) + 1
            End Get
        End Property
        ''' <summary>3 while a document is being produced (StartDoc to EndDoc), otherwise 0.</summary>
        Public ReadOnly Property ReadyState As Integer
            Get
                Return If(m_fDocOpen, 3, 0)
            End Get
        End Property
        Public ReadOnly Property [Error] As Integer
            Get
                Return m_intError
            End Get
        End Property

        Private Sub RaiseError(ByVal intError As Integer)
            m_intError = intError
            RaiseEvent ErrorEvent(Me, EventArgs.Empty)
        End Sub

        Public Sub StartDoc()
            If m_fDocOpen Then RaiseError(ERROR_DOC_OPEN) : Exit Sub
            m_oDoc = New clsDocument : m_sExported = "" : m_intPreviewPage = 1 : m_intError = 0
            m_fDocOpen = True
            RaiseEvent StartDocEvent(Me, EventArgs.Empty)
            AddPage()
        End Sub

        Private Sub AddPage()
            Dim oSize As SizeF = PaperTwips()
            m_oPage = New clsPage With {.Width = oSize.Width, .Height = oSize.Height}
            m_oDoc.Pages.Add(m_oPage)
            m_intColumn = 1
            StartColumn()
            RefreshPreview()
            RaiseEvent NewPageEvent(Me, EventArgs.Empty)
        End Sub

        Private Sub StartColumn()
            GetMargins()
            m_dblCurrentX = m_dblX1 : m_dblCurrentY = m_dblY1
            m_intLine = 1 : m_dblLineHeight = 0 : m_lngLineId += 1
        End Sub

        ''' <summary>BeforeFooter, header/footer/border on the page being closed, then a new page and NewPageEvent.</summary>
        Public Sub NewPage()
            If Not m_fDocOpen Then Exit Sub
            ClosePage()
            AddPage()
        End Sub

        Public Sub NewColumn()
            If Not m_fDocOpen Then Exit Sub
            If m_intColumn < m_shtColumns Then
                m_intColumn += 1
                StartColumn()
                RaiseEvent NewColumnEvent(Me, EventArgs.Empty)
            Else
                NewPage()
            End If
        End Sub

        ''' <summary>Closes the document and writes ExportFile when one is set.</summary>
        Public Sub EndDoc()
            If Not m_fDocOpen Then Exit Sub
            ClosePage()
            m_fDocOpen = False
            If ExportFile <> "" Then ExportNow(ExportFile)
            RaiseEvent EndDocEvent(Me, EventArgs.Empty)
            RefreshPreview()
        End Sub

        Public Sub KillDoc()
            m_oDoc = New clsDocument : m_oPage = Nothing : m_fDocOpen = False
            RefreshPreview()
        End Sub

        Private Sub ExportNow(ByVal sFile As String)
            Try
                ExportDocument(m_oDoc, sFile, ExportFormat, If(NavBar <> VSPrinter7Lib.NavBarSettings.nbNone, m_asNavBar(0), ""), If(NavBar <> VSPrinter7Lib.NavBarSettings.nbNone, m_asNavBar(1), ""))
                m_sExported = sFile
            Catch ex As Exception
                RaiseError(ERROR_EXPORT)
            End Try
        End Sub

        Private Sub ClosePage()
            Dim oFont As Font, dblHeight As Double
            RaiseEvent BeforeFooter(Me, EventArgs.Empty)
            oFont = GetFont(HdrFontName, HdrFontSize, StyleOf(HdrFontBold, HdrFontItalic, HdrFontUnderline))
            dblHeight = LineHeight(oFont)
            DrawHeaderParts(Header, (m_dblMarginTop - dblHeight) / 2, oFont)
            DrawHeaderParts(Footer, BottomY() + (m_dblMarginBottom - dblHeight) / 2, oFont)
            Select Case PageBorder
                Case VSPrinter7Lib.PageBorderSettings.pbAll
                    AddLine(m_dblMarginLeft - 60, m_dblMarginTop - 60, PageWidth - m_dblMarginRight + 60, m_dblMarginTop - 60, 15, Color.Black)
                    AddLine(m_dblMarginLeft - 60, BottomY() + 60, PageWidth - m_dblMarginRight + 60, BottomY() + 60, 15, Color.Black)
                    AddLine(m_dblMarginLeft - 60, m_dblMarginTop - 60, m_dblMarginLeft - 60, BottomY() + 60, 15, Color.Black)
                    AddLine(PageWidth - m_dblMarginRight + 60, m_dblMarginTop - 60, PageWidth - m_dblMarginRight + 60, BottomY() + 60, 15, Color.Black)
                Case VSPrinter7Lib.PageBorderSettings.pbTop, VSPrinter7Lib.PageBorderSettings.pbTopBottom
                    AddLine(m_dblMarginLeft, m_dblMarginTop - 60, PageWidth - m_dblMarginRight, m_dblMarginTop - 60, 15, Color.Black)
            End Select
            If PageBorder = VSPrinter7Lib.PageBorderSettings.pbBottom Or PageBorder = VSPrinter7Lib.PageBorderSettings.pbTopBottom Then
                AddLine(m_dblMarginLeft, BottomY() + 60, PageWidth - m_dblMarginRight, BottomY() + 60, 15, Color.Black)
            End If
        End Sub

        ''' <summary>"left|centre|right", %d being the page number.</summary>
        Private Sub DrawHeaderParts(ByVal sText As String, ByVal dblY As Double, ByVal oFont As Font)
            Dim asParts() As String, dblWidth As Double, dblX As Double
            If String.IsNullOrEmpty(sText) Then Exit Sub
            asParts = sText.Replace("%d", CStr(CurrentPage)).Split("|"c)
            For intPart As Integer = 0 To Math.Min(2, asParts.Length - 1)
                dblWidth = MeasureWidth(asParts(intPart), oFont)
                Select Case intPart
                    Case 0 : dblX = m_dblMarginLeft
                    Case 1 : dblX = (m_dblMarginLeft + PageWidth - m_dblMarginRight - dblWidth) / 2
                    Case Else : dblX = PageWidth - m_dblMarginRight - dblWidth
                End Select
                If asParts(intPart) <> "" Then AddText(asParts(intPart), dblX, dblY, dblWidth, HdrFontName, HdrFontSize, oFont.Style, HdrColor, 0, True, m_lngLineId)
            Next
        End Sub

        ''' <summary>Moves pages First..Last (1-based) to the front or to the end; a written export is written again.</summary>
        Public Sub MovePages(ByVal First As Integer, ByVal Last As Integer, ByVal ToFront As Boolean)
            Dim colPages As List(Of clsPage)
            If First < 1 Or Last < First Or Last > m_oDoc.Pages.Count Then Exit Sub
            colPages = m_oDoc.Pages.GetRange(First - 1, Last - First + 1)
            m_oDoc.Pages.RemoveRange(First - 1, Last - First + 1)
            If ToFront Then m_oDoc.Pages.InsertRange(0, colPages) Else m_oDoc.Pages.AddRange(colPages)
            If m_sExported <> "" Then ExportNow(m_sExported)
            RefreshPreview()
        End Sub

        ''' <summary>First page from FromPage to ToPage (0: last) holding Text in a written run; Pos gets its top.
        ''' 0 when not found.</summary>
        Public Function FindText(ByVal Text As String, ByVal MatchCase As Boolean, ByVal FromPage As Integer, ByVal ToPage As Integer, ByRef Pos As Double) As Integer
            If String.IsNullOrEmpty(Text) Then Return 0
            If ToPage <= 0 Or ToPage > m_oDoc.Pages.Count Then ToPage = m_oDoc.Pages.Count
            For intPage As Integer = Math.Max(1, FromPage) To ToPage
                For Each oItem As clsPageItem In m_oDoc.Pages(intPage - 1).Items
                    If oItem.Kind = enItemKind.ikText AndAlso Not oItem.Decoration AndAlso oItem.Text.IndexOf(Text, If(MatchCase, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)) >= 0 Then
                        Pos = oItem.Y
                        Return intPage
                    End If
                Next
            Next
            Return 0
        End Function

        ''' <summary>Saves the document for AxVSPDF.ConvertFile.</summary>
        Public Sub SaveDoc(ByVal FileName As String)
            m_oDoc.Save(FileName)
        End Sub
#End Region

#Region "Text"
        Private Function StyleOf(ByVal fBold As Boolean, ByVal fItalic As Boolean, ByVal fUnderline As Boolean) As FontStyle
            Return If(fBold, FontStyle.Bold, FontStyle.Regular) Or If(fItalic, FontStyle.Italic, FontStyle.Regular) Or If(fUnderline, FontStyle.Underline, FontStyle.Regular)
        End Function
        Private Function CurrentFont() As Font
            Return GetFont(FontName, FontSize, StyleOf(FontBold, FontItalic, FontUnderline))
        End Function
        Private Function LineHeightNow(ByVal oFont As Font) As Double
            Return LineHeight(oFont) * If(LineSpacing <= 1, 1, If(LineSpacing < 10, LineSpacing, LineSpacing / 100))
        End Function

        ''' <summary>Width in twips of the text in the current font.</summary>
        Public Function TextWidth(ByVal Text As String) As Double
            Return MeasureWidth(Text, CurrentFont())
        End Function
        ''' <summary>Height in twips of the text's lines in the current font.</summary>
        Public Function TextHeight(ByVal Text As String) As Double
            Return (Split(Replace(Text & "", vbCrLf, vbLf), vbLf).Length) * LineHeight(CurrentFont())
        End Function
        ''' <summary>Height of the last CalcText or CalcParagraph.</summary>
        Public ReadOnly Property TextHei As Double
            Get
                Return m_dblTextHei
            End Get
        End Property
        Public WriteOnly Property CalcText As String
            Set(ByVal Value As String)
                m_dblTextHei = LayoutFlow(Value & "", False)
            End Set
        End Property
        Public WriteOnly Property CalcParagraph As String
            Set(ByVal Value As String)
                m_dblTextHei = LayoutFlow(Value & "", False)
            End Set
        End Property

        ''' <summary>Writes at CurrentX/CurrentY and moves CurrentX on, wrapping at the column's right edge.</summary>
        Public WriteOnly Property CtlText As String
            Set(ByVal Value As String)
                If m_fDocOpen Then LayoutFlow(Value & "", True)
            End Set
        End Property

        ''' <summary>Writes the text, then ends the line: down by the line height plus SpaceAfter, back to the left
        ''' margin plus IndentLeft and IndentFirst. "" only ends the line (a blank line when it was empty).</summary>
        Public WriteOnly Property Paragraph As String
            Set(ByVal Value As String)
                If Not m_fDocOpen Then Exit Property
                For Each sLine As String In Split(Replace(Replace(Value & "", vbCrLf, vbLf), vbCr, vbLf), vbLf)
                    LayoutFlow(sLine, True)
                    EndLine(True)
                Next
            End Set
        End Property

        ''' <summary>Writes RTF text (font, size, style and colour of each run kept) as paragraphs.</summary>
        Public WriteOnly Property TextRTF As String
            Set(ByVal Value As String)
                Dim aSaved() As Object = {FontName, FontSize, FontBold, FontItalic, FontUnderline, TextColor}
                Dim sText As String, intStart As Integer, oFont As Font = Nothing, oColor As Color, intIndex As Integer
                If Not m_fDocOpen Then Exit Property
                Using oBox As New RichTextBox
                    oBox.Rtf = Value
                    sText = oBox.Text
                    For intIndex = 0 To sText.Length
                        oBox.Select(Math.Min(intIndex, Math.Max(0, sText.Length - 1)), 1)
                        If intIndex = sText.Length OrElse sText(intIndex) = vbLf OrElse oFont Is Nothing OrElse Not oBox.SelectionFont.Equals(oFont) OrElse oBox.SelectionColor <> oColor Then
                            If intIndex > intStart And oFont IsNot Nothing Then
                                FontName = oFont.Name : FontSize = oFont.SizeInPoints : FontBold = oFont.Bold : FontItalic = oFont.Italic : FontUnderline = oFont.Underline : TextColor = oColor
                                LayoutFlow(sText.Substring(intStart, intIndex - intStart), True)
                            End If
                            If intIndex < sText.Length AndAlso sText(intIndex) = vbLf Then EndLine(True) : intStart = intIndex + 1 Else intStart = intIndex
                            oFont = oBox.SelectionFont : oColor = oBox.SelectionColor
                        End If
                    Next
                End Using
                If sText <> "" Then EndLine(True)
                FontName = CStr(aSaved(0)) : FontSize = CSng(aSaved(1)) : FontBold = CBool(aSaved(2)) : FontItalic = CBool(aSaved(3)) : FontUnderline = CBool(aSaved(4)) : TextColor = CType(aSaved(5), Color)
            End Set
        End Property

        ''' <summary>Lays the text out from CurrentX in the current font, wrapping at the column edge and aligned by
        ''' TextAlign (value Mod 3: left, centre, right). Draws and moves on when fDraw, breaking to a new column or
        ''' page when a line would cross the bottom margin; otherwise only measures. Returns the height used.</summary>
        Private Function LayoutFlow(ByVal sText As String, ByVal fDraw As Boolean) As Double
            Dim oFont As Font = CurrentFont(), dblHeight As Double = LineHeightNow(oFont)
            Dim dblX As Double = m_dblCurrentX, intLines As Integer = 1, intFit As Integer, sPiece As String, dblWidth As Double, dblLeft As Double
            Do While sText.Length > 0
                If fDraw Then BreakIfFull(dblHeight) : dblX = m_dblCurrentX
                GetMargins()
                intFit = FitChars(sText, oFont, m_dblX2 - dblX)
                If intFit = 0 AndAlso dblX > m_dblX1 + IndentLeft + 1 Then
                    intFit = -1
                Else
                    intFit = Math.Max(intFit, 1)
                    sPiece = sText.Substring(0, intFit) : sText = sText.Substring(intFit)
                    If fDraw Then
                        dblWidth = MeasureWidth(sPiece, oFont)
                        Select Case CInt(TextAlign) Mod 3
                            Case 1 : dblLeft = dblX + (m_dblX2 - dblX - dblWidth) / 2
                            Case 2 : dblLeft = Math.Max(dblX, m_dblX2 - MeasureWidth(sPiece.TrimEnd(), oFont))
                            Case Else : dblLeft = dblX
                        End Select
                        AddText(sPiece, dblLeft, m_dblCurrentY, dblWidth, FontName, FontSize, oFont.Style, TextColor, TextAngle, False, m_lngLineId)
                        m_dblCurrentX = dblLeft + dblWidth : m_dblLineHeight = Math.Max(m_dblLineHeight, dblHeight)
                    End If
                End If
                If sText.Length > 0 Then
                    If fDraw Then EndLine(False)
                    intLines += 1 : dblX = m_dblX1 + IndentLeft
                    If intFit <> -1 Then sText = sText.TrimStart(" "c)
                End If
            Loop
            Return intLines * dblHeight
        End Function

        ''' <summary>How many leading characters fit in the width, broken after a space when the text does not fit.</summary>
        Private Function FitChars(ByVal sText As String, ByVal oFont As Font, ByVal dblAvailable As Double) As Integer
            Dim intLow As Integer = 0, intHigh As Integer = sText.Length, intMiddle As Integer, intSpace As Integer
            If MeasureWidth(sText, oFont) <= dblAvailable + 0.5 Then Return sText.Length
            Do While intLow < intHigh
                intMiddle = (intLow + intHigh + 1) \ 2
                If MeasureWidth(sText.Substring(0, intMiddle), oFont) <= dblAvailable + 0.5 Then intLow = intMiddle Else intHigh = intMiddle - 1
            Loop
            intSpace = sText.LastIndexOf(" "c, Math.Max(0, intLow - 1))
            Return If(intLow > 0 AndAlso intSpace > 0, intSpace + 1, intLow)
        End Function

        Private Sub EndLine(ByVal fParagraph As Boolean)
            GetMargins()
            m_dblCurrentY += If(m_dblLineHeight > 0, m_dblLineHeight, LineHeightNow(CurrentFont())) + If(fParagraph, SpaceAfter, 0)
            m_dblCurrentX = m_dblX1 + IndentLeft + If(fParagraph, IndentFirst, 0)
            m_dblLineHeight = 0 : m_intLine += 1 : m_lngLineId += 1
        End Sub

        Private Sub BreakIfFull(ByVal dblHeight As Double)
            If m_dblCurrentY + dblHeight > BottomY() + 0.5 AndAlso m_dblCurrentY > m_dblMarginTop + 0.5 Then
                If m_intColumn < m_shtColumns Then NewColumn() Else NewPage()
            End If
        End Sub

        Private Sub AddText(ByVal sText As String, ByVal dblX As Double, ByVal dblY As Double, ByVal dblWidth As Double, ByVal sFontName As String, ByVal sngSize As Single, _
                            ByVal iStyle As FontStyle, ByVal oColor As Color, ByVal dblAngle As Double, ByVal fDecoration As Boolean, ByVal lngLineId As Long)
            m_oPage.Items.Add(New clsPageItem With {.Kind = enItemKind.ikText, .Text = sText, .X = dblX, .Y = dblY, .Width = dblWidth, .FontName = sFontName, .FontSize = sngSize, _
                .FontStyle = iStyle, .Color = oColor.ToArgb(), .Angle = dblAngle, .Decoration = fDecoration, .LineId = lngLineId})
        End Sub

        Private Sub AddLine(ByVal dblX1 As Double, ByVal dblY1 As Double, ByVal dblX2 As Double, ByVal dblY2 As Double, ByVal dblPenWidth As Double, ByVal oColor As Color)
            m_oPage.Items.Add(New clsPageItem With {.Kind = enItemKind.ikLine, .X = dblX1, .Y = dblY1, .X2 = dblX2, .Y2 = dblY2, .PenWidth = dblPenWidth, .Color = oColor.ToArgb(), .Decoration = True})
        End Sub

        ''' <summary>Text in a box at Left/Top, Width wide, turned by TextAngle about its corner; Height 0 means as
        ''' high as the text. The position does not move.</summary>
        Public Sub TextBox(ByVal Text As String, ByVal Left As Double, ByVal Top As Double, ByVal Width As Double, ByVal Height As Double, Optional ByVal Wrap As Boolean = True)
            Dim oFont As Font = CurrentFont(), dblHeight As Double = LineHeightNow(oFont), dblAngle As Double = TextAngle * Math.PI / 1800
            Dim intLine As Integer, intFit As Integer
            If Not m_fDocOpen Then Exit Sub
            Text = Text & ""
            Do While Text.Length > 0 AndAlso (intLine = 0 OrElse Height <= 0 OrElse (intLine + 1) * dblHeight <= Height + 0.5)
                intFit = If(Wrap, Math.Max(1, FitChars(Text, oFont, Width)), Text.Length)
                AddText(Text.Substring(0, intFit), Left + intLine * dblHeight * Math.Sin(dblAngle), Top + intLine * dblHeight * Math.Cos(dblAngle), _
                        MeasureWidth(Text.Substring(0, intFit), oFont), FontName, FontSize, oFont.Style, TextColor, TextAngle, True, m_lngLineId)
                Text = Text.Substring(intFit).TrimStart(" "c) : intLine += 1
            Loop
        End Sub

        Public Sub DrawLine(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double)
            If m_fDocOpen Then AddLine(X1, Y1, X2, Y2, PenWidth, PenColor)
        End Sub

        ''' <summary>Picture is a PictureBox or an Image. Without a box it keeps its own size; in a box it is scaled to
        ''' fit, aspect kept, and placed left, centre or right by Align.</summary>
        Public Sub DrawPicture(ByVal Picture As Object, ByVal Left As Double, ByVal Top As Double, Optional ByVal Width As Double = 0, Optional ByVal Height As Double = 0, Optional ByVal Align As VSPrinter7Lib.PictureAlignSettings = VSPrinter7Lib.PictureAlignSettings.paLeft)
            Dim oImage As Image = If(TypeOf Picture Is PictureBox, CType(Picture, PictureBox).Image, TryCast(Picture, Image))
            Dim dblWidth As Double, dblHeight As Double, dblScale As Double
            If oImage Is Nothing OrElse Not m_fDocOpen Then Exit Sub
            dblWidth = oImage.Width * 1440 / If(oImage.HorizontalResolution > 0, oImage.HorizontalResolution, 96) : dblHeight = oImage.Height * 1440 / If(oImage.VerticalResolution > 0, oImage.VerticalResolution, 96)
            If Width > 0 And Height > 0 Then
                dblScale = Math.Min(Width / dblWidth, Height / dblHeight)
                Left += (Width - dblWidth * dblScale) * Math.Min(2, CInt(Align)) / 2
                dblWidth *= dblScale : dblHeight *= dblScale
            End If
            Using oStream As New MemoryStream
                oImage.Save(oStream, Imaging.ImageFormat.Png)
                m_oPage.Items.Add(New clsPageItem With {.Kind = enItemKind.ikPicture, .X = Left, .Y = Top, .Width = dblWidth, .Height = dblHeight, .Picture = oStream.ToArray()})
            End Using
        End Sub

        ''' <summary>A fragment written into the export file where it stands in the document.</summary>
        Public WriteOnly Property ExportRaw As String
            Set(ByVal Value As String)
                If m_fDocOpen Then m_oPage.Items.Add(New clsPageItem With {.Kind = enItemKind.ikRaw, .Text = Value, .LineId = m_lngLineId})
            End Set
        End Property

        ''' <summary>Marks the place; HTML exports get an anchor of that name.</summary>
        Public Sub StartTag(ByVal Tag As String)
            If m_fDocOpen Then m_oPage.Items.Add(New clsPageItem With {.Kind = enItemKind.ikTag, .Text = Tag, .LineId = m_lngLineId})
        End Sub

        ''' <summary>Table: Format holds each column's alignment (&lt; left, ^ centre, &gt; right) and width in twips;
        ''' cells are split by TableSep's first character and rows by its second. The header is row 0, body rows
        ''' count from 1; BeforeTableCell comes before each cell while keepFiring stays True. Rows wrap their
        ''' cells and go to a new page (header again when asked) when they do not fit.</summary>
        Public Sub AddTable(ByVal Format As String, ByVal Header As String, ByVal Body As String, Optional ByVal HeaderShade As Object = Nothing, Optional ByVal BodyShade As Object = Nothing, Optional ByVal HeaderOnEveryPage As Boolean = False)
            Dim chCell As Char = If(TableSep.Length > 0, TableSep(0), vbTab(0)), chRow As Char = If(TableSep.Length > 1, TableSep(1), vbCr(0))
            Dim asFormat() As String = (Format & "").TrimEnd(chRow, vbLf(0)).Split(chCell), adblWidths(asFormat.Length - 1) As Double, aintAligns(asFormat.Length - 1) As Integer
            Dim oArgs As New _IVSPrinterEvents_BeforeTableCellEvent(0, True), asRows As New List(Of String)((Body & "").Split(chRow))
            If Not m_fDocOpen Then Exit Sub
            For intIndex As Integer = 0 To asFormat.Length - 1
                Dim sFormat As String = asFormat(intIndex).Trim()
                aintAligns(intIndex) = If(sFormat.StartsWith(">"), 2, If(sFormat.StartsWith("^"), 1, 0))
                adblWidths(intIndex) = CDbl(sFormat.TrimStart("<"c, ">"c, "^"c, "="c, " "c))
            Next
            If asRows.Count > 0 AndAlso asRows(asRows.Count - 1).Trim(vbLf(0)) = "" Then asRows.RemoveAt(asRows.Count - 1)
            Header = (Header & "").Trim(chRow, vbLf(0))
            If m_dblLineHeight > 0 Then EndLine(True)
            If Header <> "" Then DrawTableRow(Header.Split(chCell), 0, adblWidths, aintAligns, oArgs, "")
            For intIndex As Integer = 0 To asRows.Count - 1
                DrawTableRow(asRows(intIndex).Trim(vbLf(0)).Split(chCell), intIndex + 1, adblWidths, aintAligns, oArgs, If(HeaderOnEveryPage, Header, ""))
            Next
            m_dblCurrentY += SpaceAfter
            GetMargins() : m_dblCurrentX = m_dblX1
        End Sub

        Private Sub DrawTableRow(ByVal asCells() As String, ByVal intRow As Integer, ByVal adblWidths() As Double, ByVal aintAligns() As Integer, ByVal oArgs As _IVSPrinterEvents_BeforeTableCellEvent, ByVal sRepeatHeader As String)
            Const CELL_PAD As Double = 60
            Dim colCells As New List(Of Object()), dblRowHeight As Double, intMaxLines As Integer, dblLeft As Double, oFont As Font
            For intCell As Integer = 0 To Math.Min(asCells.Length, adblWidths.Length) - 1
                If oArgs.keepFiring Then oArgs.row = intRow : RaiseEvent BeforeTableCell(Me, oArgs)
                Dim colLines As New List(Of String), sText As String = asCells(intCell), intFit As Integer
                oFont = CurrentFont()
                Do
                    intFit = Math.Max(1, FitChars(sText, oFont, adblWidths(intCell) - 2 * CELL_PAD))
                    colLines.Add(sText.Substring(0, Math.Min(intFit, sText.Length))) : sText = sText.Substring(Math.Min(intFit, sText.Length)).TrimStart(" "c)
                Loop While sText.Length > 0
                colCells.Add(New Object() {colLines, oFont, TextColor, FontName, FontSize})
                dblRowHeight = Math.Max(dblRowHeight, colLines.Count * LineHeightNow(oFont)) : intMaxLines = Math.Max(intMaxLines, colLines.Count)
            Next
            If m_dblCurrentY + dblRowHeight > BottomY() + 0.5 AndAlso m_dblCurrentY > m_dblMarginTop + 0.5 Then
                If m_intColumn < m_shtColumns Then NewColumn() Else NewPage()
                If sRepeatHeader <> "" Then DrawTableRow(sRepeatHeader.Split(If(TableSep.Length > 0, TableSep(0), vbTab(0))), 0, adblWidths, aintAligns, oArgs, "")
            End If
            GetMargins()
            dblLeft = m_dblX1 + IndentLeft
            For intCell As Integer = 0 To colCells.Count - 1
                Dim colLines As List(Of String) = CType(colCells(intCell)(0), List(Of String))
                oFont = CType(colCells(intCell)(1), Font)
                For intLine As Integer = 0 To colLines.Count - 1
                    Dim dblWidth As Double = MeasureWidth(colLines(intLine), oFont)
                    AddText(colLines(intLine), dblLeft + CELL_PAD + (adblWidths(intCell) - 2 * CELL_PAD - dblWidth) * aintAligns(intCell) / 2, m_dblCurrentY + intLine * LineHeightNow(oFont), _
                            dblWidth, CStr(colCells(intCell)(3)), CSng(colCells(intCell)(4)), oFont.Style, CType(colCells(intCell)(2), Color), 0, False, m_lngLineId + intLine)
                Next
                dblLeft += adblWidths(intCell)
            Next
            m_dblCurrentY += dblRowHeight : m_lngLineId += intMaxLines + 1 : m_intLine += 1
        End Sub
#End Region

#Region "Printing"
        ''' <summary>Asks the user whether to print (OK/Cancel); True on OK.</summary>
        Public Function PrintDialog(ByVal DialogType As Integer) As Boolean
            ' DialogType is ignored: each call shows the same OK/Cancel box naming the output
            ' folder, not the system print or page-setup dialog that the real control opens for
            ' that type.
            Using oForm As New Form With {.Text = "Print", .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterScreen, _
                                          .MinimizeBox = False, .MaximizeBox = False, .ShowInTaskbar = False, .ClientSize = New Size(360, 96)}
                Dim oOk As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(184, 60)}
                Dim oCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(272, 60)}
                oForm.Controls.Add(New Label With {.Text = "Printer: " & DeviceFolder(), .AutoSize = False, .Bounds = New Rectangle(12, 12, 336, 40)})
                oForm.Controls.Add(oOk) : oForm.Controls.Add(oCancel)
                oForm.AcceptButton = oOk : oForm.CancelButton = oCancel
                Return oForm.ShowDialog() = DialogResult.OK
            End Using
        End Function

        Private Function DeviceFolder() As String
            Return If(m_sDevice = "", Path.GetTempPath(), m_sDevice)
        End Function

        ''' <summary>Prints pages FromPage to ToPage (0: all), Copies times: each page is drawn into a PNG file
        ''' "Print&lt;time&gt;_Page&lt;n&gt;_Copy&lt;c&gt;.png" in the Device folder.</summary>
        Public Sub PrintDoc(ByVal ToFile As Boolean, Optional ByVal FromPage As Integer = 0, Optional ByVal ToPage As Integer = 0)
            Dim sPrefix As String = Path.Combine(DeviceFolder(), "Print" & Now.ToString("yyyyMMdd_HHmmss_fff"))
            Dim oPage As clsPage, dblScale As Double = PRINT_DPI / 1440
            If ToPage <= 0 Or ToPage > m_oDoc.Pages.Count Then ToPage = m_oDoc.Pages.Count
            Try
                For intCopy As Integer = 1 To Math.Max(1, CInt(Copies))
                    For intPage As Integer = Math.Max(1, FromPage) To ToPage
                        oPage = m_oDoc.Pages(intPage - 1)
                        Using oBitmap As New Bitmap(CInt(Math.Ceiling(oPage.Width * dblScale)), CInt(Math.Ceiling(oPage.Height * dblScale)))
                            oBitmap.SetResolution(CSng(PRINT_DPI), CSng(PRINT_DPI))
                            Using g As Graphics = Graphics.FromImage(oBitmap)
                                RenderPage(g, oPage, 0, 0, dblScale, False)
                            End Using
                            oBitmap.Save(sPrefix & "_Page" & intPage.ToString("000") & "_Copy" & intCopy & ".png", Imaging.ImageFormat.Png)
                        End Using
                    Next
                Next
            Catch ex As Exception
                RaiseError(ERROR_PRINTER)
            End Try
        End Sub
#End Region

#Region "Preview"
        Public Property PreviewPage As Integer
            Get
                Return m_intPreviewPage
            End Get
            Set(ByVal Value As Integer)
                m_intPreviewPage = Math.Max(1, Math.Min(Value, m_oDoc.Pages.Count))
                RefreshPreview()
            End Set
        End Property
        Public Property Zoom As Double
            Get
                Return m_dblZoom
            End Get
            Set(ByVal Value As Double)
                m_dblZoom = Math.Max(ZoomMin, Math.Min(ZoomMax, Value))
                RefreshPreview()
            End Set
        End Property
        ''' <summary>0 percentage (Zoom), 1 thumbnails, 2 two pages, 3 whole page, 4 page width, 5 stretch.</summary>
        Public Property ZoomMode As VSPrinter7Lib.ZoomModeSettings
            Get
                Return m_iZoomMode
            End Get
            Set(ByVal Value As VSPrinter7Lib.ZoomModeSettings)
                m_iZoomMode = Value
                RefreshPreview()
            End Set
        End Property

        ''' <summary>Where each shown page goes: page index, left, top (pixels), horizontal and vertical scale.</summary>
        Private Function PreviewLayout() As List(Of Double())
            Dim colLayout As New List(Of Double()), intCount As Integer = m_oDoc.Pages.Count, intFirst As Integer = Math.Max(1, Math.Min(m_intPreviewPage, intCount)) - 1
            Dim dblWidth As Double = ClientSize.Width - 2 * PREVIEW_GAP, dblHeight As Double = ClientSize.Height - 2 * PREVIEW_GAP, dblScale As Double
            Dim intColumns As Integer, intRows As Integer, dblCellWidth As Double, dblCellHeight As Double, oPage As clsPage
            If intCount = 0 OrElse dblWidth < 1 OrElse dblHeight < 1 Then Return colLayout
            oPage = m_oDoc.Pages(intFirst)
            Select Case m_iZoomMode
                Case VSPrinter7Lib.ZoomModeSettings.zmPercentage, VSPrinter7Lib.ZoomModeSettings.zmPageWidth
                    dblScale = If(m_iZoomMode = VSPrinter7Lib.ZoomModeSettings.zmPercentage, m_dblZoom / 100 * SCREEN_DPI / 1440, dblWidth / oPage.Width)
                    colLayout.Add(New Double() {intFirst, Math.Max(PREVIEW_GAP, (ClientSize.Width - oPage.Width * dblScale) / 2) + AutoScrollPosition.X, PREVIEW_GAP + AutoScrollPosition.Y, dblScale, dblScale})
                Case VSPrinter7Lib.ZoomModeSettings.zmStretch
                    colLayout.Add(New Double() {intFirst, PREVIEW_GAP, PREVIEW_GAP, dblWidth / oPage.Width, dblHeight / oPage.Height})
                Case VSPrinter7Lib.ZoomModeSettings.zmThumbnail, VSPrinter7Lib.ZoomModeSettings.zmTwoPages
                    If m_iZoomMode = VSPrinter7Lib.ZoomModeSettings.zmTwoPages Then
                        intColumns = 2 : intRows = 1 : intCount = Math.Min(intCount - intFirst, 2)
                    Else
                        intColumns = CInt(Math.Ceiling(Math.Sqrt(intCount))) : intRows = CInt(Math.Ceiling(intCount / intColumns)) : intFirst = 0
                    End If
                    dblCellWidth = (dblWidth + PREVIEW_GAP) / intColumns : dblCellHeight = (dblHeight + PREVIEW_GAP) / intRows
                    For intIndex As Integer = 0 To intCount - 1
                        oPage = m_oDoc.Pages(intFirst + intIndex)
                        dblScale = Math.Min((dblCellWidth - PREVIEW_GAP) / oPage.Width, (dblCellHeight - PREVIEW_GAP) / oPage.Height)
                        colLayout.Add(New Double() {intFirst + intIndex, PREVIEW_GAP + (intIndex Mod intColumns) * dblCellWidth + (dblCellWidth - PREVIEW_GAP - oPage.Width * dblScale) / 2, _
                                                    PREVIEW_GAP + (intIndex \ intColumns) * dblCellHeight, dblScale, dblScale})
                    Next
                Case Else
                    dblScale = Math.Min(dblWidth / oPage.Width, dblHeight / oPage.Height)
                    colLayout.Add(New Double() {intFirst, (ClientSize.Width - oPage.Width * dblScale) / 2, (ClientSize.Height - oPage.Height * dblScale) / 2, dblScale, dblScale})
            End Select
            Return colLayout
        End Function

        Private Sub RefreshPreview()
            Dim oPage As clsPage, dblScale As Double
            If m_oDoc.Pages.Count > 0 And (m_iZoomMode = VSPrinter7Lib.ZoomModeSettings.zmPercentage Or m_iZoomMode = VSPrinter7Lib.ZoomModeSettings.zmPageWidth) Then
                oPage = m_oDoc.Pages(Math.Max(1, Math.Min(m_intPreviewPage, m_oDoc.Pages.Count)) - 1)
                dblScale = If(m_iZoomMode = VSPrinter7Lib.ZoomModeSettings.zmPercentage, m_dblZoom / 100 * SCREEN_DPI / 1440, (ClientSize.Width - 2 * PREVIEW_GAP) / oPage.Width)
                AutoScrollMinSize = New Size(If(m_iZoomMode = VSPrinter7Lib.ZoomModeSettings.zmPercentage, CInt(oPage.Width * dblScale) + 2 * PREVIEW_GAP, 0), CInt(oPage.Height * dblScale) + 2 * PREVIEW_GAP)
            Else
                AutoScrollMinSize = Size.Empty
            End If
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim oState As Drawing2D.GraphicsState
            e.Graphics.Clear(BackColor)
            For Each aPlace As Double() In PreviewLayout()
                oState = e.Graphics.Save()
                e.Graphics.TranslateTransform(CSng(aPlace(1)), CSng(aPlace(2)))
                e.Graphics.ScaleTransform(1, CSng(aPlace(4) / aPlace(3)))
                RenderPage(e.Graphics, m_oDoc.Pages(CInt(aPlace(0))), 0, 0, aPlace(3), True)
                e.Graphics.Restore(oState)
                If m_iZoomMode = VSPrinter7Lib.ZoomModeSettings.zmThumbnail And CInt(aPlace(0)) = m_intPreviewPage - 1 Then
                    Dim oPage As clsPage = m_oDoc.Pages(CInt(aPlace(0)))
                    e.Graphics.DrawRectangle(New Pen(Color.Blue, 3), CSng(aPlace(1)), CSng(aPlace(2)), CSng(oPage.Width * aPlace(3)), CSng(oPage.Height * aPlace(4)))
                End If
            Next
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            RefreshPreview()
        End Sub

        ''' <summary>With mouse navigation: a click on a thumbnail shows that page; otherwise left click zooms in and
        ''' right click zooms out.</summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Focus()
            If (Navigation And VSPrinter7Lib.NavigationSettings.navMouse) = 0 Or m_oDoc.Pages.Count = 0 Then Exit Sub
            If m_iZoomMode = VSPrinter7Lib.ZoomModeSettings.zmThumbnail Then
                For Each aPlace As Double() In PreviewLayout()
                    Dim oPage As clsPage = m_oDoc.Pages(CInt(aPlace(0)))
                    If New RectangleF(CSng(aPlace(1)), CSng(aPlace(2)), CSng(oPage.Width * aPlace(3)), CSng(oPage.Height * aPlace(4))).Contains(e.Location) Then
                        PreviewPage = CInt(aPlace(0)) + 1
                        RaiseEvent AfterUserPage(Me, EventArgs.Empty)
                    End If
                Next
            ElseIf e.Button = MouseButtons.Left Or e.Button = MouseButtons.Right Then
                m_iZoomMode = VSPrinter7Lib.ZoomModeSettings.zmPercentage
                Zoom = If(e.Button = MouseButtons.Left, m_dblZoom * 1.25, m_dblZoom / 1.25)
                RaiseEvent AfterUserZoom(Me, EventArgs.Empty)
            End If
        End Sub

        ''' <summary>With key navigation: Page Up/Down, Home and End change the page shown.</summary>
        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If (Navigation And VSPrinter7Lib.NavigationSettings.navKeys) = 0 Then Exit Sub
            Select Case e.KeyCode
                Case Keys.PageDown : UserPage(m_intPreviewPage + 1)
                Case Keys.PageUp : UserPage(m_intPreviewPage - 1)
                Case Keys.Home : UserPage(1)
                Case Keys.End : UserPage(m_oDoc.Pages.Count)
            End Select
        End Sub

        ''' <summary>With wheel navigation the wheel turns pages unless the page scrolls.</summary>
        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            If (Navigation And VSPrinter7Lib.NavigationSettings.navWheel) <> 0 And AutoScrollMinSize.IsEmpty Then
                UserPage(m_intPreviewPage - Math.Sign(e.Delta))
            Else
                MyBase.OnMouseWheel(e)
            End If
        End Sub

        Private Sub UserPage(ByVal intPage As Integer)
            If m_oDoc.Pages.Count = 0 Then Exit Sub
            PreviewPage = intPage
            RaiseEvent AfterUserPage(Me, EventArgs.Empty)
        End Sub
#End Region

        ''' <summary>Nothing is deferred during designer initialisation.</summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

    End Class

End Namespace
