' Stand-in for DataDynamics ActiveReports: the viewer control, showing the document's pages one
' under another.
Option Explicit On

Namespace Viewer

    ''' <summary>
    ''' This stub stacks every page at a fixed 96 pixels per inch with no toolbar, unlike the
    ''' ActiveReports viewer, whose toolbar offers zoom, paging and printing.
    ''' </summary>
    Public Class Viewer
        Inherits System.Windows.Forms.UserControl

        Private Const C_DPI As Single = 96
        Private Const C_GAP As Integer = 12
        Private WithEvents mcanvas As New System.Windows.Forms.PictureBox
        Private mdoc As Document

        Public Sub New()
            Me.AutoScroll = True
            Me.BackColor = Color.Gray
            Me.Controls.Add(mcanvas)
        End Sub

        Public Property Document As Document
            Get
                Return mdoc
            End Get
            Set(ByVal value As Document)
                mdoc = value
                mcanvas.SetBounds(C_GAP, C_GAP, CInt(mdoc.PaperWidth * C_DPI), _
                    Math.Max(1, mdoc.Pages.Count * (CInt(mdoc.PaperHeight * C_DPI) + C_GAP)))
                mcanvas.Invalidate()
            End Set
        End Property

        Private Sub mcanvas_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles mcanvas.Paint
            Dim intH As Integer = CInt(mdoc.PaperHeight * C_DPI)
            Dim intP As Integer

            e.Graphics.Clear(Color.Gray)
            For intP = 0 To mdoc.Pages.Count - 1
                Dim intTop As Integer = intP * (intH + C_GAP)
                If intTop + intH >= e.ClipRectangle.Top And intTop <= e.ClipRectangle.Bottom Then
                    e.Graphics.FillRectangle(Brushes.White, 0, intTop, mcanvas.Width, intH)
                    mdoc.RenderPage(e.Graphics, intP, C_DPI, New PointF(0, intTop))
                End If
            Next
        End Sub
    End Class

End Namespace
