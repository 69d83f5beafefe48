Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Xml.Serialization

''' <summary>
''' 設定 (Shift+F5): the report printer. The choice is saved as Xmlプリンター in the definition
''' file and used from then on.
''' </summary>
Public Class FrmMT2171_設定
    Inherits Form

    Private cmbPrinter As New ComboBox
    Private WithEvents btnOK As New Button
    Private btnCancel As New Button
    Private Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")

    Public Sub New()
        Dim lblPrinter As New Label

        Me.Text = gstrPGMID & " 設定"
        Me.ClientSize = New Size(420, 110)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        lblPrinter.Text = "プリンター:"
        lblPrinter.SetBounds(12, 22, 80, 20)
        cmbPrinter.DropDownStyle = ComboBoxStyle.DropDownList
        cmbPrinter.SetBounds(96, 18, 310, 22)
        ' The blank first entry is the fallback: a saved printer that is not in the installed list
        ' leaves SelectedIndex at -1, and the next lines then pick the blank.
        cmbPrinter.Items.Add("")
        For Each strPrinter As String In Drawing.Printing.PrinterSettings.InstalledPrinters
            cmbPrinter.Items.Add(strPrinter)
        Next
        cmbPrinter.SelectedItem = gstrPrinterNm
        If cmbPrinter.SelectedIndex < 0 Then cmbPrinter.SelectedIndex = 0
        btnOK.Text = "OK"
        btnOK.SetBounds(236, 68, 80, 28)
        btnCancel.Text = "キャンセル"
        ' Cancel closes the dialog through its DialogResult alone; OK has none, so its click
        ' handler decides when the dialog ends.
        btnCancel.DialogResult = DialogResult.Cancel
        btnCancel.SetBounds(326, 68, 80, 28)
        Me.Controls.AddRange(New Control() {lblPrinter, cmbPrinter, btnOK, btnCancel})
        ' Enter runs btnOK_Click and Esc acts as Cancel.
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
    End Sub

    ''' <summary>
    ''' Writes the chosen printer into the definition file, the other values as they were.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' The screen definition type mFrmMT2171.XmlData is used, not ClsCommDB.XmlData, so the
        ' printer is stored in the screen definition file rather than in 初期設定.xml.
        Dim serializer As New XmlSerializer(GetType(mFrmMT2171.XmlData))
        Dim strFile As String = gstrAPL_PATH & gFrm顧客範囲.mstr画面定義_File
        Dim udtXml As mFrmMT2171.XmlData

        ' The file is read whole before writing, so every other setting is written back unchanged;
        ' the file must already exist.
        Using sr As New StreamReader(strFile, Shift_JIS)
            udtXml = CType(serializer.Deserialize(sr), mFrmMT2171.XmlData)
        End Using
        udtXml.Xmlプリンター = cmbPrinter.SelectedItem.ToString
        Using sw As New StreamWriter(strFile, False, Shift_JIS)
            serializer.Serialize(sw, udtXml)
        End Using
        ' The global changes only after the file has been written.
        gstrPrinterNm = udtXml.Xmlプリンター
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
