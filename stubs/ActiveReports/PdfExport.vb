' Stand-in for DataDynamics ActiveReports: the PDF export, handing the drawing on to PDFsharp with
' the IPA Gothic font.
Option Explicit On

Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

Namespace Export.Pdf

    Public Class PdfExport

        Private Const C_FONT_FILE As String = "/usr/share/fonts/opentype/ipafont-gothic/ipag.ttf"

        ''' <summary>
        ''' Every family resolves to the IPA Gothic file; bold is simulated.
        ''' </summary>
        Private Class IpaFontResolver
            Implements IFontResolver

            ''' <summary>
            ''' familyName is not used, so text in every font the report names comes out in the one
            ''' IPA Gothic face, while the ActiveReports export works with the fonts the report
            ''' itself uses.
            ''' </summary>
            Public Function ResolveTypeface(ByVal familyName As String, ByVal isBold As Boolean, ByVal isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
                Return New FontResolverInfo("IPAGothic", isBold, isItalic)
            End Function

            Public Function GetFont(ByVal faceName As String) As Byte() Implements IFontResolver.GetFont
                Return System.IO.File.ReadAllBytes(C_FONT_FILE)
            End Function
        End Class

        Shared Sub New()
            If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New IpaFontResolver
        End Sub

        ''' <summary>
        ''' Writes every page of the document to filePath.
        ''' </summary>
        Public Sub Export(ByVal document As Document, ByVal filePath As String)
            Using pdf As New PdfDocument
                For Each pg As Page In document.Pages
                    Dim pdfPage As PdfPage = pdf.AddPage()
                    pdfPage.Width = XUnit.FromInch(document.PaperWidth)
                    pdfPage.Height = XUnit.FromInch(document.PaperHeight)
                    Using gfx As XGraphics = XGraphics.FromPdfPage(pdfPage)
                        For Each item As PageItem In pg.Items
                            Dim rect As New XRect(item.X * 72, item.Y * 72, item.Width * 72, item.Height * 72)
                            Select Case item.Kind
                                Case PageItemKind.Fill
                                    gfx.DrawRectangle(New XSolidBrush(XColor.FromArgb(item.Color.ToArgb)), rect)
                                Case PageItemKind.Line
                                    gfx.DrawLine(XPens.Black, rect.Left, rect.Top, rect.Right, rect.Bottom)
                                Case Else
                                    Dim fnt As New XFont(document.FontName, item.FontSize, IIf(item.Bold, XFontStyleEx.Bold, XFontStyleEx.Regular))
                                    Dim fmt As New XStringFormat With {.LineAlignment = XLineAlignment.Center}
                                    fmt.Alignment = If(item.Alignment = StringAlignment.Far, XStringAlignment.Far, _
                                        If(item.Alignment = StringAlignment.Center, XStringAlignment.Center, XStringAlignment.Near))
                                    gfx.DrawString(item.Text, fnt, XBrushes.Black, rect, fmt)
                            End Select
                        Next
                    End Using
                Next
                pdf.Save(filePath)
            End Using
        End Sub
    End Class

End Namespace
