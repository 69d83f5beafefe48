Option Explicit On

''' <summary>
''' 印刷: runs RptMT2171_Out on gdtbMain. gintPrintType 1 shows it in the viewer, 2 prints it on
''' gstrPrinterNm (blank: the default printer), 3 writes the PDF file
''' gobjCommDB.mstrCSV_Write_File_Name.
''' </summary>
Public Class mFrmRptPrint
    Inherits Form

    Private Viewer1 As New DataDynamics.ActiveReports.Viewer.Viewer

    Public Sub New()
        Me.Text = gstrPGMID & " " & gstrName
        Me.ClientSize = New Size(1180, 820)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.KeyPreview = True
        Viewer1.Dock = DockStyle.Fill
        Me.Controls.Add(Viewer1)
    End Sub

    Private Sub mFrmRptPrint_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim rpt As New RptMT2171_Out

        Me.Cursor = Cursors.WaitCursor
        rpt.Run()
        Me.Cursor = Cursors.Default
        Select Case gintPrintType
            Case 1
                Viewer1.Document = rpt.Document
            Case 2
                If Len(Trim(gstrPrinterNm)) > 0 Then rpt.Document.Printer.PrinterName = gstrPrinterNm
                rpt.Document.Print()
                Me.Close()
            Case 3
                Dim pdf As New DataDynamics.ActiveReports.Export.Pdf.PdfExport
                pdf.Export(rpt.Document, gobjCommDB.mstrCSV_Write_File_Name)
                Me.Close()
        End Select
    End Sub

    ''' <summary>
    ''' Escape or F1 closes the preview.
    ''' </summary>
    Private Sub mFrmRptPrint_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Or e.KeyCode = Keys.F1 Then Me.Close()
    End Sub
End Class
