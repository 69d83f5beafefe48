' Stand-in for DataDynamics ActiveReports: the document that a report run produces, drawn on a
' Graphics for the viewer and printed through System.Drawing.Printing.
Option Explicit On

Imports System.Drawing.Printing

Public Enum PageItemKind
    Text = 0
    Line = 1
    Fill = 2
End Enum

''' <summary>
''' One thing drawn on a page, in inches from the paper's corner.
''' </summary>
Public Class PageItem
    Public Kind As PageItemKind
    Public X, Y, Width, Height As Single
    Public Text As String
    Public FontSize As Single
    Public Bold As Boolean
    Public Alignment As StringAlignment
    Public Color As Color
    Friend PageCount As TextBox
End Class

Public Class Page
    Public ReadOnly Items As New List(Of PageItem)
    Friend HasBody As Boolean
    Friend GroupNo As Dictionary(Of String, Integer)
End Class

Public Class Document
    Public ReadOnly Property Pages As New List(Of Page)
    ''' <summary>
    ''' Bookmark text and its page number (1-based).
    ''' </summary>
    Public ReadOnly Property Bookmarks As New List(Of KeyValuePair(Of String, Integer))
    Public Property Printer As New PrinterSettings
    Public Property PaperWidth As Single
    Public Property PaperHeight As Single
    Public Property FontName As String

    ''' <summary>
    ''' Draws one page on a Graphics in pixels; sngScale is the number of pixels per inch.
    ''' </summary>
    Public Sub RenderPage(ByVal g As Graphics, ByVal intPage As Integer, ByVal sngScale As Single, ByVal ptOrigin As PointF)
        For Each item As PageItem In Pages(intPage).Items
            Dim rect As New RectangleF(ptOrigin.X + item.X * sngScale, ptOrigin.Y + item.Y * sngScale, item.Width * sngScale, item.Height * sngScale)
            Select Case item.Kind
                Case PageItemKind.Fill
                    Using br As New SolidBrush(item.Color)
                        g.FillRectangle(br, rect)
                    End Using
                Case PageItemKind.Line
                    Using pn As New Pen(Color.Black, sngScale / 100)
                        g.DrawLine(pn, rect.Left, rect.Top, rect.Right, rect.Bottom)
                    End Using
                Case Else
                    Using fnt As New Font(FontName, item.FontSize * sngScale / 72, IIf(item.Bold, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.Pixel)
                        Using sf As New StringFormat(StringFormatFlags.NoWrap)
                            sf.Alignment = item.Alignment
                            sf.LineAlignment = StringAlignment.Center
                            g.DrawString(item.Text, fnt, Brushes.Black, rect, sf)
                        End Using
                    End Using
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Prints every page on Printer.PrinterName (blank: the default printer).
    ''' </summary>
    Public Sub Print()
        Dim intPage As Integer = 0

        Using pd As New PrintDocument
            pd.PrinterSettings = Printer
            pd.DocumentName = "ActiveReports Document"
            pd.DefaultPageSettings.Landscape = PaperWidth > PaperHeight
            pd.PrintController = New StandardPrintController
            AddHandler pd.PrintPage, Sub(sender As Object, e As PrintPageEventArgs)
                                         ' Each page goes to the printer as a 200 dpi image of the page.
                                         Using bmp As New Bitmap(CInt(PaperWidth * 200), CInt(PaperHeight * 200))
                                             bmp.SetResolution(200, 200)
                                             Using g As Graphics = Graphics.FromImage(bmp)
                                                 g.Clear(Color.White)
                                                 RenderPage(g, intPage, 200, PointF.Empty)
                                             End Using
                                             e.Graphics.PageUnit = GraphicsUnit.Inch
                                             e.Graphics.DrawImage(bmp, 0.0F, 0.0F, PaperWidth, PaperHeight)
                                         End Using
                                         intPage += 1
                                         e.HasMorePages = intPage < Pages.Count
                                     End Sub
            pd.Print()
        End Using
    End Sub
End Class
