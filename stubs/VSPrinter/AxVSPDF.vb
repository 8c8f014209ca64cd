' Stand-in for the VSPDF ActiveX converter of the VSPrinter 7 suite as wrapped for Windows Forms (AxVSPDFLib), which no
' package registry serves. ConvertFile turns a document saved by AxVSPrinter.SaveDoc into a PDF of the same pages,
' written by the PDFsharp package with fonts read from the DejaVu TrueType files (PDFsharp's own font lookup calls
' Windows and fails under Mono).
Imports System.ComponentModel
Imports AxVSPrinter7Lib
Imports PdfSharp.Drawing

Namespace AxVSPDFLib

    Public Class AxVSPDF
        Inherits Control
        Implements ISupportInitialize

        Private Const COMPONENT_NAME As String = "AxVSPDF"

        ''' <summary>The designer's ActiveX state; nothing is kept in it here.</summary>
        Public Property OcxState As AxHost.State

        ''' <summary>Writes PdfFile from the document file DocFile: text runs, lines and pictures where they were
        ''' placed, pages at their own size.</summary>
        Public Sub ConvertFile(ByVal DocFile As String, ByVal PdfFile As String)
            Dim oDoc As clsDocument = clsDocument.Load(DocFile)
            Dim oPdf As New PdfSharp.Pdf.PdfDocument, oPdfPage As PdfSharp.Pdf.PdfPage, oState As XGraphicsState
            If PdfSharp.Fonts.GlobalFontSettings.FontResolver Is Nothing Then PdfSharp.Fonts.GlobalFontSettings.FontResolver = New clsFontResolver
            For Each oPage As clsPage In oDoc.Pages
                oPdfPage = oPdf.AddPage()
                oPdfPage.Width = XUnit.FromPoint(oPage.Width / 20) : oPdfPage.Height = XUnit.FromPoint(oPage.Height / 20)
                Using gfx As XGraphics = XGraphics.FromPdfPage(oPdfPage)
                    For Each oItem As clsPageItem In oPage.Items
                        Select Case oItem.Kind
                            Case enItemKind.ikText
                                If oItem.Text.Trim() = "" Then Continue For
                                oState = gfx.Save()
                                If oItem.Angle <> 0 Then gfx.RotateAtTransform(-oItem.Angle / 10, New XPoint(oItem.X / 20, oItem.Y / 20))
                                gfx.DrawString(oItem.Text, New XFont(oItem.FontName, oItem.FontSize, CType(oItem.FontStyle, XFontStyle), New XPdfFontOptions(PdfSharp.Pdf.PdfFontEncoding.Unicode)), _
                                               New XSolidBrush(XColor.FromArgb(oItem.Color)), oItem.X / 20, oItem.Y / 20, XStringFormats.TopLeft)
                                gfx.Restore(oState)
                            Case enItemKind.ikLine
                                gfx.DrawLine(New XPen(XColor.FromArgb(oItem.Color), Math.Max(oItem.PenWidth, 10) / 20), oItem.X / 20, oItem.Y / 20, oItem.X2 / 20, oItem.Y2 / 20)
                            Case enItemKind.ikPicture
                                gfx.DrawImage(XImage.FromStream(New MemoryStream(oItem.Picture)), oItem.X / 20, oItem.Y / 20, oItem.Width / 20, oItem.Height / 20)
                        End Select
                    Next
                End Using
            Next
            oPdf.Save(PdfFile)
        End Sub

        ''' <summary>Nothing is deferred during designer initialisation.</summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>Maps any family to DejaVu Sans Mono (Courier, Consolas, ...), DejaVu Serif (Times, ...) or DejaVu
    ''' Sans, in the bold/italic face when the file is there, simulated otherwise.</summary>
    Friend Class clsFontResolver
        Implements PdfSharp.Fonts.IFontResolver

        Private Const FONT_FOLDER As String = "/usr/share/fonts/truetype/dejavu"

        Public Function ResolveTypeface(ByVal familyName As String, ByVal isBold As Boolean, ByVal isItalic As Boolean) As PdfSharp.Fonts.FontResolverInfo Implements PdfSharp.Fonts.IFontResolver.ResolveTypeface
            Dim sFamily As String = familyName.ToLowerInvariant(), sBase As String, sItalic As String, sFace As String
            If sFamily.Contains("courier") Or sFamily.Contains("mono") Or sFamily.Contains("consol") Or sFamily.Contains("fixed") Then
                sBase = "DejaVuSansMono" : sItalic = "Oblique"
            ElseIf sFamily.Contains("times") Or sFamily.Contains("serif") Or sFamily.Contains("roman") Or sFamily.Contains("georgia") Then
                sBase = "DejaVuSerif" : sItalic = "Italic"
            Else
                sBase = "DejaVuSans" : sItalic = "Oblique"
            End If
            sFace = sBase & If(isBold Or isItalic, "-", "") & If(isBold, "Bold", "") & If(isItalic, sItalic, "")
            If File.Exists(Path.Combine(FONT_FOLDER, sFace & ".ttf")) Then Return New PdfSharp.Fonts.FontResolverInfo(sFace)
            Return New PdfSharp.Fonts.FontResolverInfo(sBase, isBold, isItalic)
        End Function

        Public Function GetFont(ByVal faceName As String) As Byte() Implements PdfSharp.Fonts.IFontResolver.GetFont
            Return File.ReadAllBytes(Path.Combine(FONT_FOLDER, faceName & ".ttf"))
        End Function
    End Class

End Namespace
