Imports System.IO
Imports System.Reflection
Imports System.Text
Imports Npgsql

''' <summary>
''' What the tests share: settings for the test company in the program's folder, database rows, a
''' fresh set of globals for each start of the host form, and a driver that answers the dialogs a
''' function key opens.
''' </summary>
Public Module TestHelper
    Public Const C_KAISYA As Integer = 901
    Public ReadOnly SJIS As Encoding = Encoding.GetEncoding("Shift_JIS")
    Public ReadOnly AppPath As String = Application.StartupPath
    Public ReadOnly IniPath As String = Path.Combine(AppPath, "INI")
    Public ReadOnly DefinitionFile As String = Path.Combine(IniPath, "MT2171_顧客売上一覧表.xml")
    Public ReadOnly SettingsFile As String = Path.Combine(IniPath, "初期設定.xml")

    ''' <summary>
    ''' Answers for the dialogs, taken in order: a file name (Nothing cancels), an InputBox text,
    ''' or a printer name for the settings form.
    ''' </summary>
    Public Answers As New Queue(Of String)
    Public Messages As New List(Of String)
    Public Previews As New List(Of DataDynamics.ActiveReports.Document)

    ''' <summary>
    ''' The shipped settings, for the test company and with all stores.
    ''' </summary>
    Public Function BaseSettings() As ClsCommDB
        Dim objCommDB As New ClsCommDB
        objCommDB.mstrPATH = AppDomain.CurrentDomain.BaseDirectory
        Assert.True(objCommDB.pfc共通開始(Nothing))
        objCommDB.Xml初期設定.Xml会社 = C_KAISYA.ToString
        objCommDB.Xml初期設定.Xml処理店舗 = "99999"
        objCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = ""
        objCommDB.mstrPATH = AppPath
        Return objCommDB
    End Function

    Public Sub WriteSettings(Optional ByVal objCommDB As ClsCommDB = Nothing)
        Directory.CreateDirectory(IniPath)
        If objCommDB Is Nothing Then objCommDB = BaseSettings()
        objCommDB.mstrPATH = AppPath
        objCommDB.psb共通終了()
    End Sub

    Public Function OpenDB() As NpgsqlConnection
        Dim cnn As New NpgsqlConnection(BaseSettings().Xml初期設定.Xmlオラクル)
        cnn.Open()
        Return cnn
    End Function

    ''' <summary>
    ''' Runs one statement; @p0, @p1 … take the values.
    ''' </summary>
    Public Sub Exec(ByVal strSQL As String, ParamArray objValues() As Object)
        Using cnn As NpgsqlConnection = OpenDB(), cmd As New NpgsqlCommand(strSQL, cnn)
            For intI As Integer = 0 To objValues.Length - 1
                cmd.Parameters.AddWithValue("p" & intI, objValues(intI))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Empties the test company and gives it a system record (期首 4, 締日 20) and two stores.
    ''' </summary>
    Public Sub ResetData()
        For Each strTable As String In {"URTZM", "KMF", "TENPO", "SYSTM", "EIGYO", "TANTO"}
            Exec("DELETE FROM " & strTable & " WHERE KAISYA = @p0", C_KAISYA)
        Next
        Exec("DELETE FROM ZIPMF WHERE ZIPCD >= 9990000")
        Exec("INSERT INTO SYSTM VALUES (@p0, 4, 20)", C_KAISYA)
        Exec("INSERT INTO TENPO VALUES (@p0, 1, '本店'), (@p0, 2, '駅前店')", C_KAISYA)
    End Sub

    Public Sub AddCustomer(ByVal lngKyaku As Long, ByVal strName As String, ByVal intTenpo As Integer, _
                           Optional ByVal intChiku As Integer = 0, Optional ByVal intZip As Integer = 0, _
                           Optional ByVal intRank As Integer = 0, Optional ByVal intBirth As Integer = 0)
        Exec("INSERT INTO KMF VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)", C_KAISYA, lngKyaku, strName, intTenpo, intChiku, intZip, intRank, intBirth)
    End Sub

    Public Sub AddSale(ByVal intYMD As Integer, ByVal intTenpo As Integer, ByVal lngKyaku As Long, ByVal decKosu As Decimal, _
                       ByVal decUrkei As Decimal, Optional ByVal intMeisai As Integer = 1, Optional ByVal lngSyohn As Long = 4901, _
                       Optional ByVal intBunri As Integer = 1, Optional ByVal intBumon As Integer = 10)
        Exec("INSERT INTO URTZM VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9)", C_KAISYA, intYMD, intTenpo, lngKyaku, lngSyohn, intBunri, intBumon, intMeisai, decKosu, decUrkei)
    End Sub

    ''' <summary>
    ''' The globals as a new start of the program has them (the host sets them to Nothing when it
    ''' closes).
    ''' </summary>
    Public Sub ResetGlobals()
        mcnnMate = New NpgsqlConnection
        gobjCommDB = New ClsCommDB
        gobjTenpo = New ClsTenpo
        gobjBunri = New ClsBunri
        gobjBumon = New ClsBumon
        gobjSyohn = New ClsSyohn
        gobjTanto = New ClsTanto
        gobjSystm = New ClsSystm
        gobjKmf = New ClsKmf
        gobjZipmf = New ClsZipmf
        gobjEigyo = New ClsEigyo
        gobj日付管理 = New Cls日付管理
        gFrmMs_Get = New FrmMs_Get
        gFrm集計明細 = New Frm集計明細
        gFrm顧客範囲 = New Frm顧客範囲
        gdtbMain = New DataTable
        gdtbTenpoTotal = New DataTable
    End Sub

    ''' <summary>
    ''' Starts the host form as the program does and runs the action on the range dialog once it
    ''' is shown; F1 ends the run when the action has not. Returns the settings file's values.
    ''' </summary>
    Public Function RunHost(ByVal action As Action(Of Frm顧客範囲), Optional ByVal afterLoad As Action = Nothing) As ClsCommDB.XmlData
        Dim host As mFrmMT2171
        Dim dlg As Frm顧客範囲
        Dim failure As Exception = Nothing

        ResetGlobals()
        Messages.Clear()
        Previews.Clear()
        host = New mFrmMT2171
        dlg = gFrm顧客範囲
        If afterLoad IsNot Nothing Then AddHandler host.Load, Sub() afterLoad()
        ' As the program's start does under Mono.
        host.Enabled = True
        AddHandler dlg.Frm顧客範囲_ShownGo, Sub() dlg.BeginInvoke(New MethodInvoker(
            Sub()
                Try
                    action(dlg)
                Catch ex As Exception
                    failure = ex
                End Try
                If dlg.Visible Then Press(dlg, 1)
            End Sub))
        Dim blnClosed As Boolean = False
        AddHandler host.FormClosed, Sub() blnClosed = True
        WithDialogs(Sub()
                        host.Show()
                        Dim sw As Stopwatch = Stopwatch.StartNew()
                        While Not blnClosed AndAlso sw.Elapsed.TotalSeconds < 120
                            Application.DoEvents()
                            Threading.Thread.Sleep(10)
                        End While
                    End Sub)
        Assert.True(blnClosed, "the host did not close")
        If failure IsNot Nothing Then Throw New Exception("action failed", failure)
        Dim objCommDB As New ClsCommDB With {.mstrPATH = AppPath}
        objCommDB.pfc共通開始(Nothing)
        Return objCommDB.Xml初期設定
    End Function

    ''' <summary>
    ''' Runs the action with the dialog driver on.
    ''' </summary>
    Public Sub WithDialogs(ByVal action As Action)
        Using tmr As New Timer With {.Interval = 200}
            AddHandler tmr.Tick, AddressOf AnswerDialogs
            tmr.Start()
            action()
        End Using
    End Sub

    ''' <summary>
    ''' The texts of one report line: the items at the height of the item whose text is strText.
    ''' </summary>
    Public Function LineOf(ByVal doc As DataDynamics.ActiveReports.Document, ByVal intPage As Integer, ByVal strText As String) As List(Of String)
        Dim items As List(Of DataDynamics.ActiveReports.PageItem) = doc.Pages(intPage).Items
        Dim sngY As Single = items.First(Function(i) i.Text = strText).Y
        Return items.Where(Function(i) Math.Abs(i.Y - sngY) < 0.05 AndAlso i.Kind = DataDynamics.ActiveReports.PageItemKind.Text) _
                    .OrderBy(Function(i) i.X).Select(Function(i) i.Text).ToList()
    End Function

    Public Function ReadDefinition() As mFrmMT2171.XmlData
        Dim serializer As New Xml.Serialization.XmlSerializer(GetType(mFrmMT2171.XmlData))
        Using sr As New StreamReader(DefinitionFile, SJIS)
            Return CType(serializer.Deserialize(sr), mFrmMT2171.XmlData)
        End Using
    End Function

    Public Sub WriteDefinition(ByVal udtXml As mFrmMT2171.XmlData)
        Dim serializer As New Xml.Serialization.XmlSerializer(GetType(mFrmMT2171.XmlData))
        Using sw As New StreamWriter(DefinitionFile, False, SJIS)
            serializer.Serialize(sw, udtXml)
        End Using
    End Sub

    ''' <summary>
    ''' Presses function key n (13–24: Shift+F1–F12) through the dialog's function panel.
    ''' </summary>
    Public Sub Press(ByVal dlg As Frm顧客範囲, ByVal intKey As Integer)
        For Each btn As Button In dlg.CntFP.Controls.OfType(Of Button)()
            If CInt(btn.Tag) = intKey Then btn.PerformClick()
        Next
    End Sub

    Private Function FieldOf(ByVal obj As Object, ByVal strName As String) As Object
        Dim typ As Type = obj.GetType()
        While typ IsNot Nothing
            Dim fld As FieldInfo = typ.GetField(strName, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            If fld IsNot Nothing Then Return fld.GetValue(obj)
            typ = typ.BaseType
        End While
        Return Nothing
    End Function

    Private Function AllControls(ByVal ctl As Control) As IEnumerable(Of Control)
        Return ctl.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    ''' <summary>
    ''' Message boxes are read and closed; the file, input, printer and preview dialogs take the
    ''' next answer.
    ''' </summary>
    Private Sub AnswerDialogs(ByVal sender As Object, ByVal e As EventArgs)
        For Each frm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not frm.Visible Then Continue For
            Dim strType As String = frm.GetType().Name
            If strType = "MessageBoxForm" Then
                Messages.Add(CStr(FieldOf(frm, "msgbox_text")))
                frm.Close()
            ElseIf TypeOf frm Is mFrmRptPrint Then
                Dim viewer As Object = FieldOf(frm, "Viewer1")
                If viewer.Document IsNot Nothing Then
                    Previews.Add(viewer.Document)
                    frm.Close()
                End If
            ElseIf TypeOf frm Is FrmMT2171_設定 Then
                Dim cmb As ComboBox = AllControls(frm).OfType(Of ComboBox)().First()
                cmb.SelectedItem = Answers.Dequeue()
                CType(frm.AcceptButton, Button).PerformClick()
            ElseIf strType = "DialogForm" Then
                Dim strFile As String = Answers.Dequeue()
                If strFile Is Nothing Then
                    frm.Close()
                Else
                    AllControls(frm).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = strFile
                    CType(frm.AcceptButton, Button).PerformClick()
                End If
            ElseIf frm IsNot gFrm顧客範囲 AndAlso TypeOf frm IsNot mFrmMT2171 AndAlso TypeOf frm IsNot Frm集計明細 Then
                AllControls(frm).OfType(Of TextBox)().First().Text = Answers.Dequeue()
                CType(frm.AcceptButton, Button).PerformClick()
            End If
        Next
    End Sub
End Module
