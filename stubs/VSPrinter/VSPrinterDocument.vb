' Part of the stand-in for the VSPrinter 7 control (see AxVSPrinter.vb): the document it builds, a list of pages
' holding drawn items in twips (1/1440 inch), how a page is painted with GDI+, and the RTF/HTML export writers.
Imports System.Linq
Imports System.Text

Namespace AxVSPrinter7Lib

    ''' <summary>
    ''' Unlike the VSPrinter ActiveX control, which builds and paints its document natively, this
    ''' stub keeps pages as a .NET list of items, draws them with GDI+ using fonts sized in twips as
    ''' pixels, and writes its own RTF and HTML. Text widths, line breaks and export output
    ''' therefore need not match what the control produces for the same calls.
    ''' </summary>
    Friend Enum enItemKind
        ikText = 0
        ikLine = 1
        ikPicture = 2
        ikRaw = 3
        ikTag = 4
    End Enum

    ''' <summary>One drawn item. Text: X,Y top-left of the run, Width its measured width, Angle in tenths of a
    ''' degree counter-clockwise about X,Y. Line: X,Y to X2,Y2. Picture: box X,Y,Width,Height. Raw: an export
    ''' fragment. Decoration marks header, footer, border and text-box items, which exports of the text flow and
    ''' FindText leave out.</summary>
    <Serializable()> Friend Class clsPageItem
        Friend Kind As enItemKind
        Friend X, Y, X2, Y2, Width, Height, Angle, PenWidth As Double
        Friend Text, FontName As String
        Friend FontSize As Single
        Friend FontStyle As FontStyle
        Friend Color As Integer
        Friend Picture As Byte()
        Friend Decoration As Boolean
        Friend LineId As Long
        <NonSerialized()> Private m_oImage As Image

        Friend ReadOnly Property Image() As Image
            Get
                If m_oImage Is Nothing Then m_oImage = Image.FromStream(New MemoryStream(Picture))
                Return m_oImage
            End Get
        End Property
    End Class

    <Serializable()> Friend Class clsPage
        Friend Width, Height As Double
        Friend Items As New List(Of clsPageItem)
    End Class

    <Serializable()> Friend Class clsDocument
        Friend Pages As New List(Of clsPage)

        ''' <summary>
        ''' The file is a .NET BinaryFormatter dump of this object graph, readable only by Load
        ''' below. It is not the control's own saved-document format, so files written by the
        ''' control cannot be opened here, and files written here cannot be opened by the control.
        ''' </summary>
        Friend Sub Save(ByVal sFile As String)
            Using oStream As New FileStream(sFile, FileMode.Create)
                Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(oStream, Me)
            End Using
        End Sub

        Friend Shared Function Load(ByVal sFile As String) As clsDocument
            Using oStream As New FileStream(sFile, FileMode.Open, FileAccess.Read)
                Return CType(New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Deserialize(oStream), clsDocument)
            End Using
        End Function
    End Class

    ''' <summary>GDI+ fonts in twips (pixel unit, 20 per point), measuring and page painting.</summary>
    Friend Module modRender
        Private m_colFonts As New Dictionary(Of String, Font)
        Private m_colInstalled As New HashSet(Of String)(New Drawing.Text.InstalledFontCollection().Families.Select(Function(oFamily) oFamily.Name), StringComparer.OrdinalIgnoreCase)
        ' Mono's Graphics holds no reference to its image, so the bitmap is kept here for as long as the Graphics.
        Private m_oMeasureBitmap As New Bitmap(1, 1)
        Private m_oMeasure As Graphics = Graphics.FromImage(m_oMeasureBitmap)
        Friend m_oFormat As StringFormat = MakeFormat()

        Private Function MakeFormat() As StringFormat
            Dim oFormat As StringFormat = CType(StringFormat.GenericTypographic.Clone(), StringFormat)
            oFormat.FormatFlags = oFormat.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap
            Return oFormat
        End Function

        Friend Function GetFont(ByVal sName As String, ByVal sngSize As Single, ByVal iStyle As FontStyle) As Font
            Dim sKey As String = sName & "|" & sngSize & "|" & CInt(iStyle)
            Dim oFont As Font = Nothing
            If Not m_colFonts.TryGetValue(sKey, oFont) Then
                Try
                    oFont = New Font(FamilyFor(sName), Math.Max(sngSize, 1) * 20, iStyle, GraphicsUnit.Pixel)
                Catch ex As ArgumentException
                    oFont = New Font(FontFamily.GenericSansSerif, Math.Max(sngSize, 1) * 20, iStyle, GraphicsUnit.Pixel)
                End Try
                m_colFonts(sKey) = oFont
            End If
            Return oFont
        End Function

        ''' <summary>The installed family of that name, else the machine's monospace (Courier, Consolas, ...), serif
        ''' (Times, ...) or sans-serif family, as the PDF converter maps names too.</summary>
        Private Function FamilyFor(ByVal sName As String) As FontFamily
            Dim sLower As String = sName.ToLowerInvariant()
            If m_colInstalled.Contains(sName) Then Return New FontFamily(sName)
            If sLower.Contains("courier") Or sLower.Contains("mono") Or sLower.Contains("consol") Or sLower.Contains("fixed") Then Return FontFamily.GenericMonospace
            If sLower.Contains("times") Or sLower.Contains("serif") Or sLower.Contains("roman") Or sLower.Contains("georgia") Then Return FontFamily.GenericSerif
            Return FontFamily.GenericSansSerif
        End Function

        Friend Function MeasureWidth(ByVal sText As String, ByVal oFont As Font) As Double
            If String.IsNullOrEmpty(sText) Then Return 0
            SyncLock m_oMeasure
                Return m_oMeasure.MeasureString(sText, oFont, New PointF(0, 0), m_oFormat).Width
            End SyncLock
        End Function

        Friend Function LineHeight(ByVal oFont As Font) As Double
            Return oFont.Size * oFont.FontFamily.GetLineSpacing(oFont.Style) / oFont.FontFamily.GetEmHeight(oFont.Style)
        End Function

        ''' <summary>Paints a page with its top-left corner at dblLeft,dblTop pixels, dblScale pixels per twip.</summary>
        Friend Sub RenderPage(ByVal g As Graphics, ByVal oPage As clsPage, ByVal dblLeft As Double, ByVal dblTop As Double, ByVal dblScale As Double, ByVal fFrame As Boolean)
            Dim oItem As clsPageItem
            Dim oState As Drawing2D.GraphicsState
            g.FillRectangle(Brushes.White, CSng(dblLeft), CSng(dblTop), CSng(oPage.Width * dblScale), CSng(oPage.Height * dblScale))
            If fFrame Then g.DrawRectangle(Pens.DimGray, CSng(dblLeft), CSng(dblTop), CSng(oPage.Width * dblScale), CSng(oPage.Height * dblScale))
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            For Each oItem In oPage.Items
                Select Case oItem.Kind
                    Case enItemKind.ikText
                        oState = g.Save()
                        g.TranslateTransform(CSng(dblLeft + oItem.X * dblScale), CSng(dblTop + oItem.Y * dblScale))
                        If oItem.Angle <> 0 Then g.RotateTransform(CSng(-oItem.Angle / 10))
                        g.ScaleTransform(CSng(dblScale), CSng(dblScale))
                        Using oBrush As New SolidBrush(Color.FromArgb(oItem.Color))
                            g.DrawString(oItem.Text, GetFont(oItem.FontName, oItem.FontSize, oItem.FontStyle), oBrush, 0, 0, m_oFormat)
                        End Using
                        g.Restore(oState)
                    Case enItemKind.ikLine
                        Using oPen As New Pen(Color.FromArgb(oItem.Color), CSng(Math.Max(1, oItem.PenWidth * dblScale)))
                            g.DrawLine(oPen, CSng(dblLeft + oItem.X * dblScale), CSng(dblTop + oItem.Y * dblScale), CSng(dblLeft + oItem.X2 * dblScale), CSng(dblTop + oItem.Y2 * dblScale))
                        End Using
                    Case enItemKind.ikPicture
                        g.DrawImage(oItem.Image, CSng(dblLeft + oItem.X * dblScale), CSng(dblTop + oItem.Y * dblScale), CSng(oItem.Width * dblScale), CSng(oItem.Height * dblScale))
                End Select
            Next
        End Sub
    End Module

    ''' <summary>Writes the document as RTF or HTML. HTML and paged HTML flow the text line by line; DHTML and
    ''' paged DHTML place every item where it is on its page. Paged formats write one file per page, named
    ''' after the export file with the page number before the extension (code1.html, code2.html, ...), each
    ''' between the navigation bars. ExportRaw fragments go out verbatim where they were written.</summary>
    Friend Module modExport
        Private Const TWIPS_PER_POINT As Double = 20

        Friend Sub ExportDocument(ByVal oDoc As clsDocument, ByVal sFile As String, ByVal iFormat As Integer, ByVal sNavTop As String, ByVal sNavBottom As String)
            Dim sBase As String, sExt As String, lngPage As Integer
            Dim fPositioned As Boolean = (iFormat = VSPrinter7Lib.ExportFormatSettings.vpxDHTML Or iFormat = VSPrinter7Lib.ExportFormatSettings.vpxPagedDHTML)
            If iFormat = VSPrinter7Lib.ExportFormatSettings.vpxRTF Then
                File.WriteAllText(sFile, ExportRtf(oDoc), Encoding.ASCII)
            ElseIf iFormat = VSPrinter7Lib.ExportFormatSettings.vpxPagedHTML Or iFormat = VSPrinter7Lib.ExportFormatSettings.vpxPagedDHTML Then
                sExt = Path.GetExtension(sFile) : sBase = sFile.Substring(0, sFile.Length - sExt.Length)
                For lngPage = 1 To oDoc.Pages.Count
                    Dim colLinks As List(Of String) = (New List(Of Integer) From {1, Math.Max(1, lngPage - 1), Math.Min(oDoc.Pages.Count, lngPage + 1), oDoc.Pages.Count}).ConvertAll(Function(n) " href=""" & sBase.Substring(sBase.LastIndexOfAny({"/"c, "\"c}) + 1) & n & sExt & """")
                    File.WriteAllText(sBase & lngPage & sExt, HtmlHead(sFile) & NavBar(sNavTop, colLinks, lngPage, oDoc.Pages.Count) & _
                        HtmlPage(oDoc.Pages(lngPage - 1), fPositioned) & NavBar(sNavBottom, colLinks, lngPage, oDoc.Pages.Count) & "</body></html>", Encoding.UTF8)
                Next
            Else
                Dim oHtml As New StringBuilder(HtmlHead(sFile))
                For lngPage = 0 To oDoc.Pages.Count - 1
                    If lngPage > 0 And Not fPositioned Then oHtml.Append("<hr>" & vbCrLf)
                    oHtml.Append(HtmlPage(oDoc.Pages(lngPage), fPositioned))
                Next
                File.WriteAllText(sFile, oHtml.Append("</body></html>").ToString(), Encoding.UTF8)
            End If
        End Sub

        ''' <summary>Fills the bar's %s links (first, previous, next, last) and %d numbers (page, count) in order.</summary>
        Private Function NavBar(ByVal sBar As String, ByVal colLinks As List(Of String), ByVal lngPage As Integer, ByVal lngCount As Integer) As String
            Dim oResult As New StringBuilder, intLink As Integer, intNumber As Integer, intPos As Integer
            If String.IsNullOrEmpty(sBar) Then Return ""
            Do While intPos < sBar.Length
                If sBar(intPos) = "%"c And intPos + 1 < sBar.Length AndAlso (sBar(intPos + 1) = "s"c Or sBar(intPos + 1) = "d"c) Then
                    If sBar(intPos + 1) = "s"c Then
                        oResult.Append(If(intLink < colLinks.Count, colLinks(intLink), "")) : intLink += 1
                    Else
                        oResult.Append(If(intNumber = 0, lngPage, lngCount)) : intNumber += 1
                    End If
                    intPos += 2
                Else
                    oResult.Append(sBar(intPos)) : intPos += 1
                End If
            Loop
            Return oResult.Append(vbCrLf).ToString()
        End Function

        Private Function HtmlHead(ByVal sFile As String) As String
            Return "<!DOCTYPE html>" & vbCrLf & "<html><head><meta charset=""utf-8""><title>" & HtmlText(Path.GetFileNameWithoutExtension(sFile)) & "</title></head><body>" & vbCrLf
        End Function

        Private Function HtmlText(ByVal sText As String) As String
            Return Net.WebUtility.HtmlEncode(sText)
        End Function

        Private Function HtmlColor(ByVal intColor As Integer) As String
            Return "#" & (intColor And &HFFFFFF).ToString("x6")
        End Function

        Private Function Pt(ByVal dblTwips As Double) As String
            Return (dblTwips / TWIPS_PER_POINT).ToString("0.##", Globalization.CultureInfo.InvariantCulture) & "pt"
        End Function

        Private Function HtmlFont(ByVal oItem As clsPageItem) As String
            Return "font-family:'" & oItem.FontName & "';font-size:" & Pt(oItem.FontSize * TWIPS_PER_POINT) & ";color:" & HtmlColor(oItem.Color) & _
                If((oItem.FontStyle And FontStyle.Bold) <> 0, ";font-weight:bold", "") & If((oItem.FontStyle And FontStyle.Italic) <> 0, ";font-style:italic", "") & _
                If((oItem.FontStyle And FontStyle.Underline) <> 0, ";text-decoration:underline", "")
        End Function

        Private Function HtmlPage(ByVal oPage As clsPage, ByVal fPositioned As Boolean) As String
            Dim oHtml As New StringBuilder, oItem As clsPageItem, lngLine As Long = -1
            If Not fPositioned Then
                For Each oItem In FlowItems(oPage)
                    If oItem.Kind = enItemKind.ikRaw Then
                        oHtml.Append(oItem.Text)
                    ElseIf oItem.Kind = enItemKind.ikTag Then
                        oHtml.Append("<a name=""" & HtmlText(oItem.Text) & """></a>")
                    Else
                        If oItem.LineId <> lngLine Then
                            If lngLine <> -1 Then oHtml.Append("</div>" & vbCrLf)
                            oHtml.Append("<div style=""white-space:pre"">") : lngLine = oItem.LineId
                        End If
                        oHtml.Append("<span style=""" & HtmlFont(oItem) & """>" & HtmlText(oItem.Text) & "</span>")
                    End If
                Next
                If lngLine <> -1 Then oHtml.Append("</div>" & vbCrLf)
                Return oHtml.ToString()
            End If
            oHtml.Append("<div style=""position:relative;width:" & Pt(oPage.Width) & ";height:" & Pt(oPage.Height) & ";margin:8pt auto;border:1px solid #888;background:#fff;overflow:hidden"">" & vbCrLf)
            oHtml.Append("<svg viewBox=""0 0 " & CLng(oPage.Width) & " " & CLng(oPage.Height) & """ style=""position:absolute;left:0;top:0;width:" & Pt(oPage.Width) & ";height:" & Pt(oPage.Height) & """>")
            For Each oItem In oPage.Items
                If oItem.Kind = enItemKind.ikLine Then
                    oHtml.Append(String.Format(Globalization.CultureInfo.InvariantCulture, "<line x1=""{0:0}"" y1=""{1:0}"" x2=""{2:0}"" y2=""{3:0}"" stroke=""{4}"" stroke-width=""{5:0}""/>", _
                        oItem.X, oItem.Y, oItem.X2, oItem.Y2, HtmlColor(oItem.Color), Math.Max(oItem.PenWidth, 15)))
                End If
            Next
            oHtml.Append("</svg>" & vbCrLf)
            For Each oItem In oPage.Items
                Select Case oItem.Kind
                    Case enItemKind.ikText
                        oHtml.Append("<span style=""position:absolute;left:" & Pt(oItem.X) & ";top:" & Pt(oItem.Y) & ";white-space:pre;" & HtmlFont(oItem) & _
                            If(oItem.Angle <> 0, ";transform-origin:0 0;transform:rotate(" & (-oItem.Angle / 10).ToString(Globalization.CultureInfo.InvariantCulture) & "deg)", "") & _
                            """>" & HtmlText(oItem.Text) & "</span>" & vbCrLf)
                    Case enItemKind.ikPicture
                        oHtml.Append("<img style=""position:absolute;left:" & Pt(oItem.X) & ";top:" & Pt(oItem.Y) & ";width:" & Pt(oItem.Width) & ";height:" & Pt(oItem.Height) & _
                            """ src=""data:image/png;base64," & Convert.ToBase64String(oItem.Picture) & """>" & vbCrLf)
                    Case enItemKind.ikRaw
                        oHtml.Append(oItem.Text)
                    Case enItemKind.ikTag
                        oHtml.Append("<a name=""" & HtmlText(oItem.Text) & """></a>")
                End Select
            Next
            Return oHtml.Append("</div>" & vbCrLf).ToString()
        End Function

        ''' <summary>The page's text runs (no decorations), fragments and tags in line order, written order within
        ''' a line, so table cells that wrap come out row by row.</summary>
        Friend Function FlowItems(ByVal oPage As clsPage) As List(Of clsPageItem)
            Dim colItems As List(Of clsPageItem) = oPage.Items.FindAll(Function(o) (o.Kind = enItemKind.ikText And Not o.Decoration) Or o.Kind = enItemKind.ikRaw Or o.Kind = enItemKind.ikTag)
            Return colItems.Select(Function(o, i) New With {o, i}).OrderBy(Function(a) a.o.LineId).ThenBy(Function(a) a.i).Select(Function(a) a.o).ToList()
        End Function

        Private Function RtfText(ByVal sText As String) As String
            Dim oRtf As New StringBuilder, chText As Char
            For Each chText In sText
                Select Case AscW(chText)
                    Case 92, 123, 125 : oRtf.Append("\" & chText)
                    Case 32 To 126 : oRtf.Append(chText)
                    Case Is > 126 : oRtf.Append("\u" & CShort(If(AscW(chText) > 32767, AscW(chText) - 65536, AscW(chText))) & "?")
                End Select
            Next
            Return oRtf.ToString()
        End Function

        Private Function ExportRtf(ByVal oDoc As clsDocument) As String
            Dim colFonts As New List(Of String), colColors As New List(Of Integer), oBody As New StringBuilder
            Dim oItem As clsPageItem, oPrevious As clsPageItem, lngPage As Integer
            For lngPage = 0 To oDoc.Pages.Count - 1
                If lngPage > 0 Then oBody.Append("\page" & vbCrLf)
                oPrevious = Nothing
                For Each oItem In FlowItems(oDoc.Pages(lngPage))
                    If oItem.Kind = enItemKind.ikRaw Then
                        oBody.Append(oItem.Text)
                    ElseIf oItem.Kind = enItemKind.ikText Then
                        If oPrevious IsNot Nothing AndAlso oPrevious.LineId <> oItem.LineId Then
                            oBody.Append("\par" & vbCrLf)
                        ElseIf oPrevious IsNot Nothing AndAlso oItem.X > oPrevious.X + oPrevious.Width + 60 Then
                            oBody.Append("\tab ")
                        End If
                        If Not colFonts.Contains(oItem.FontName) Then colFonts.Add(oItem.FontName)
                        If Not colColors.Contains(oItem.Color And &HFFFFFF) Then colColors.Add(oItem.Color And &HFFFFFF)
                        oBody.Append("{\f" & colFonts.IndexOf(oItem.FontName) & "\fs" & CInt(oItem.FontSize * 2) & "\cf" & (colColors.IndexOf(oItem.Color And &HFFFFFF) + 1) & _
                            If((oItem.FontStyle And FontStyle.Bold) <> 0, "\b", "") & If((oItem.FontStyle And FontStyle.Italic) <> 0, "\i", "") & _
                            If((oItem.FontStyle And FontStyle.Underline) <> 0, "\ul", "") & " " & RtfText(oItem.Text) & "}")
                        oPrevious = oItem
                    End If
                Next
                If oPrevious IsNot Nothing Then oBody.Append("\par" & vbCrLf)
            Next
            Dim oRtf As New StringBuilder("{\rtf1\ansi\deff0{\fonttbl")
            For lngPage = 0 To colFonts.Count - 1
                oRtf.Append("{\f" & lngPage & " " & RtfText(colFonts(lngPage)) & ";}")
            Next
            oRtf.Append("}{\colortbl;")
            For Each intColor As Integer In colColors
                oRtf.Append("\red" & (intColor >> 16 And 255) & "\green" & (intColor >> 8 And 255) & "\blue" & (intColor And 255) & ";")
            Next
            If oDoc.Pages.Count > 0 Then oRtf.Append("}\paperw" & CLng(oDoc.Pages(0).Width) & "\paperh" & CLng(oDoc.Pages(0).Height) & vbCrLf) Else oRtf.Append("}" & vbCrLf)
            Return oRtf.Append(oBody).Append("}").ToString()
        End Function
    End Module

End Namespace
