Imports System.IO

''' <summary>
''' The rules, branches and error paths that the jobs rest on.
''' </summary>
Public Class RuleTests

    ''' <summary>
    ''' Besides the reset shared with JobTests, globals are cleared and the company set, since these
    ''' tests call the program's classes directly instead of through its start.
    ''' </summary>
    Public Sub New()
        ResetData()
        WriteSettings()
        If File.Exists(DefinitionFile) Then File.Delete(DefinitionFile)
        ResetGlobals()
        gintIni会社 = C_KAISYA
    End Sub

    ''' <summary>
    ''' Start and end are the same day, so the four values are the week and closing-month ranges
    ''' around that one date: week start and end, then month start and end.
    ''' </summary>
    Private Shared Function Dates(ByVal intStart As Integer, ByVal int週開始 As Integer, ByVal int締日 As Integer) As Integer()
        Dim obj As New Cls日付管理 With {.mintStartDate = intStart, .mintEndDate = intStart, .mint週開始 = int週開始, .mint締日 = int締日}
        obj.Fnc日付範囲取得()
        obj.Fnc年月範囲取得()
        Return {obj.mintStart週日付, obj.mintEnd週日付, obj.mintStart月日付, obj.mintEnd月日付}
    End Function

    <Fact>
    Public Sub DateManager_WeekAndClosingMonth()
        ' Monday weeks: on the first day, after it, and across a month end.
        Assert.Equal({20261214, 20261214}, Dates(20261214, 2, 20).Take(2))
        ' 2026/12/16 falls in the week from Monday 12/14, and the week ends on the date itself,
        ' not on the Sunday.
        Assert.Equal({20261214, 20261216}, Dates(20261216, 2, 20).Take(2))
        ' 2026/05/01 is a Friday, so its week starts on 2026/04/27 in the month before.
        Assert.Equal({20260427, 20260501}, Dates(20260501, 2, 20).Take(2))
        ' Closing on the 20th: after it, on it, and across a year end.
        Assert.Equal({20261221, 20261225}, Dates(20261225, 2, 20).Skip(2))
        ' On the closing day itself the month is the one ending that day, from 11/21; 12/25, after
        ' the 20th, opened a month from 12/21.
        Assert.Equal({20261121, 20261220}, Dates(20261220, 2, 20).Skip(2))
        ' 2027/01/10 belongs to the month that began 2026/12/21, across the year end.
        Assert.Equal({20261221, 20270110}, Dates(20270110, 2, 20).Skip(2))
        ' Month end (0, or a day past the month's end).
        Assert.Equal({20270101, 20270110}, Dates(20270110, 2, 0).Skip(2))
        ' With a closing day of 30, February 2026 has only 28 days, so its end is the previous
        ' closing and the month starts 03/01.
        Assert.Equal({20260301, 20260315}, Dates(20260315, 2, 30).Skip(2))
        ' 03/31 is past the 30th, so it opens a new month that so far holds only that day.
        Assert.Equal({20260331, 20260331}, Dates(20260331, 2, 30).Skip(2))
    End Sub

    <Fact>
    Public Sub CommDB_SettingsMissingUnreadableAndWrittenBack()
        ' A settings folder that does not exist makes pfc共通開始 return False.
        Dim objCommDB As New ClsCommDB With {.mstrPATH = Path.Combine(Path.GetTempPath(), "mt2171_none")}
        Assert.False(objCommDB.pfc共通開始(Nothing))
        Directory.CreateDirectory(Path.Combine(objCommDB.mstrPATH, "INI"))
        File.WriteAllText(Path.Combine(objCommDB.mstrPATH, "INI", "初期設定.xml"), "<XmlData><Xml会社>")
        ' An XML that breaks off inside an element also gives False.
        Assert.False(objCommDB.pfc共通開始(Nothing))

        objCommDB = BaseSettings()
        objCommDB.Xml初期設定.Xml担当者 = "00042"
        ' The settings are written in Shift-JIS and read back by a fresh object to an equal
        ' structure.
        WriteSettings(objCommDB)
        Assert.Contains("<Xml担当者>00042</Xml担当者>", File.ReadAllText(SettingsFile, SJIS))
        Dim objRead As New ClsCommDB With {.mstrPATH = AppPath}
        Assert.True(objRead.pfc共通開始(Nothing))
        Assert.Equal(objCommDB.Xml初期設定, objRead.Xml初期設定)

        objRead.Xml初期設定.Xmlオラクル = "Host=localhost;Port=1;Database=none;Username=none;Password=none;Timeout=2"
        ' Port 1 with a 2-second timeout makes the open fail, and pfcDBOpen reports it as False.
        Assert.False(objRead.pfcDBOpen())
    End Sub

    <Fact>
    Public Sub CommDB_DateAndMessages()
        Dim objCommDB As ClsCommDB = BaseSettings()
        Assert.True(objCommDB.pfcDBOpen())
        objCommDB.pfcGetSysdate()
        ' mintSYSDATE is the date as yyyyMMdd and mintSYSDATE_Time the time as an hhmmss number,
        ' hence the range 0 to 235959.
        Assert.Equal(CInt(Format(Now, "yyyyMMdd")), objCommDB.mintSYSDATE)
        Assert.InRange(objCommDB.mintSYSDATE_Time, 0, 235959)
        ' Message 15 exists and fills mstrMsg_1; 16 does not, which returns False and leaves the
        ' text empty.
        Assert.True(objCommDB.FncGET_MSG(15, 15))
        Assert.Equal("データがありませんでした。", objCommDB.mstrMsg_1)
        Assert.False(objCommDB.FncGET_MSG(16, 16))
        Assert.Equal("", objCommDB.mstrMsg_1)
    End Sub

    <Fact>
    Public Sub CommDB_FileChoiceAndLineWriter()
        Dim objCommDB As New ClsCommDB With {.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV", .mstrCSV_Write_Filter_Chk = ".CSV", .mstrCSV_Write_Name = "x.csv"}
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "mt2171_rule")

        ' The answers are: a name without extension, a cancel, and a path under /proc where no
        ' file can be made.
        File.Delete(strFile & ".CSV")
        Answers.Enqueue(strFile)
        Answers.Enqueue(Nothing)
        Answers.Enqueue("/proc/mt2171.csv")
        WithDialogs(Sub() objCommDB.pfcCSV_Write_Main())
        Assert.Equal(0, objCommDB.mintCSV_Write_Status)
        ' The filter check's .CSV, in its case, is added to a name that lacks it, and the folder
        ' is kept without a trailing slash.
        Assert.Equal(strFile & ".CSV", objCommDB.mstrCSV_Write_File_Name)
        Assert.Equal(Path.GetTempPath().TrimEnd("/"c), objCommDB.mstrCSV_Write_Path)

        Assert.True(objCommDB.pfcCSV_Write_Item("MT2171", False, "一行目" & vbCrLf))
        Assert.True(objCommDB.pfcCSV_Write_Item("MT2171", True, "二行目"))
        Assert.Equal({"一行目", "二行目"}, File.ReadAllLines(objCommDB.mstrCSV_Write_File_Name, SJIS))
        ' A False call replaces what was there, leaving only 新規 followed by CRLF.
        Assert.True(objCommDB.pfcCSV_Write_Item("MT2171", False, "新規"))
        Assert.Equal(SJIS.GetBytes("新規" & vbCrLf), File.ReadAllBytes(objCommDB.mstrCSV_Write_File_Name))

        WithDialogs(Sub() objCommDB.pfcCSV_Write_Main())
        ' Nothing as the answer gives status 1; the /proc path then gives status 2, after which
        ' writing an item returns False.
        Assert.Equal(1, objCommDB.mintCSV_Write_Status)
        WithDialogs(Sub() objCommDB.pfcCSV_Write_Main())
        Assert.Equal(2, objCommDB.mintCSV_Write_Status)
        Assert.False(objCommDB.pfcCSV_Write_Item("MT2171", False, "x"))
    End Sub

    <Fact>
    Public Sub Masters_FoundAndNotFound()
        Dim cnn As Npgsql.NpgsqlConnection = OpenDB()
        ' The shared store object gets the connection before gFnc店舗名称取得 is called; store 3 has no
        ' row and gives an empty name.
        gobjTenpo.mcnnMate = cnn
        Exec("INSERT INTO ZIPMF VALUES (9990001, '東京都テスト区', '一丁目')")
        Exec("INSERT INTO EIGYO VALUES (@p0, 1, 20261216, '晴れ')", C_KAISYA)

        Assert.Equal("本店", gFnc店舗名称取得(1))
        Assert.Equal("", gFnc店舗名称取得(3))

        Dim objZip As New ClsZipmf With {.mcnnMate = cnn}
        objZip.mudtZIPMF(0).mintCD = 9990001
        Assert.True(objZip.fnc郵便番号_get())
        ' The address is the two name parts joined; 9990009 has no row and returns False.
        Assert.Equal("東京都テスト区一丁目", objZip.mudtZIPMF(0).mstrNM1 & objZip.mudtZIPMF(0).mstrNM2)
        objZip.mudtZIPMF(0).mintCD = 9990009
        Assert.False(objZip.fnc郵便番号_get())

        Dim objEigyo As New ClsEigyo With {.mcnnMate = cnn, .mintKAISYA = C_KAISYA, .mintTENPO = 1, .mintYMD = 20261216}
        ' The weather is found by company, store and date; store 2 has no EIGYO row for that day.
        Assert.True(objEigyo.Fnc日付_３天気名称())
        Assert.Equal("晴れ", objEigyo.mstrTENKINM1)
        objEigyo.mintTENPO = 2
        Assert.False(objEigyo.Fnc日付_３天気名称())
        cnn.Close()
    End Sub

    Private Shared Function MainTable(ByVal strGroup As String) As DataTable
        Dim dtb As New DataTable
        Dim cols As New List(Of DataColumn) From {dtb.Columns.Add("TENPO", GetType(Integer))}
        If strGroup <> "" Then cols.Add(dtb.Columns.Add(strGroup, GetType(Integer)))
        cols.Add(dtb.Columns.Add("KYAKU", GetType(Long)))
        dtb.Columns.Add("NAME", GetType(String))
        ' The key is store, then the optional group column, then customer, so a customer can
        ' appear once per store and group; NAME is outside the key.
        dtb.PrimaryKey = cols.ToArray()
        Return dtb
    End Function

    <Fact>
    Public Sub Kmf_TableRowsPerStoreAndAllStores()
        Dim objKmf As New ClsKmf With {.mcnnMate = OpenDB(), .mintKaisya = C_KAISYA}
        AddCustomer(1001, "青木一郎", 1, 10, 9990001, 1)
        AddCustomer(1002, "井上花子", 1, 20, 9990002, 2)
        AddCustomer(2001, "上田次郎", 2, 10, 9990001, 1)

        Dim dtb As DataTable = MainTable("")
        ' Store range 1 to 1 and every customer code keep only store 1's two customers.
        objKmf.FncKMF_DataTable_Get_A(dtb, 1, True, False, 1, 1, 0, 99999999999999)
        Assert.Equal({"1/1001/青木一郎", "1/1002/井上花子"}, dtb.Rows.Cast(Of DataRow).Select(Function(r) r("TENPO") & "/" & r("KYAKU") & "/" & r("NAME")))

        dtb = MainTable("CHIKU")
        ' Customers 1002 to 2001 leave out 1001; with the fourth argument True each kept customer
        ' also gets a row under store 99999, right after its own store row, and CHIKU carries its
        ' district (20 for 1002, 10 for 2001).
        objKmf.FncKMF_DataTable_Get_A(dtb, 2, True, True, 0, 99999, 1002, 2001)
        Assert.Equal({"1/20/1002", "99999/20/1002", "2/10/2001", "99999/10/2001"}, dtb.Rows.Cast(Of DataRow).Select(Function(r) r("TENPO") & "/" & r("CHIKU") & "/" & r("KYAKU")))
    End Sub

    ''' <summary>
    ''' Every case starts from the same Frm集計明細 setup and setup changes grouping and filters;
    ''' ShowDialog fills gudtOutTable_1, and each row comes back as its values rounded to whole
    ''' numbers and joined with "/", so every column must convert to Decimal.
    ''' </summary>
    Private Shared Function Summary(ByVal setup As Action(Of Frm集計明細)) As String()
        Dim frm As New Frm集計明細 With {.gcnnMate = OpenDB()}
        frm.subPara_new()
        frm.gPara基本(3).intGroup = 0
        frm.gPara取得(51).blnGetFlag = True
        frm.gPara明細(1).blnGetFlag = True
        frm.gPara明細(4).blnGetFlag = True
        frm.gParaヒント(4).strHinto = " /*+ INDEX(urtzm urtzm_idx_1) */ "
        setup(frm)
        frm.ShowDialog()
        Return frm.gudtOutTable_1.Rows.Cast(Of DataRow).Select(Function(r) String.Join("/", r.ItemArray.Select(Function(v) CDec(v).ToString("0")))).ToArray()
    End Function

    <Fact>
    Public Sub Engine_GroupsFiltersAndDetailKinds()
        AddCustomer(1001, "青木一郎", 1, 10, 9990001, 1, 19800401)
        AddCustomer(1002, "井上花子", 1, 20, 9990002, 2, 19900505)
        AddSale(20261216, 1, 1001, 2, 1500)
        AddSale(20261216, 1, 1001, 1, 500, intMeisai:=4)
        AddSale(20261216, 1, 1001, 9, 9999, intMeisai:=2)
        AddSale(20261216, 1, 1002, 3, 3000, lngSyohn:=4902)
        AddSale(20261215, 1, 1002, 1, 700)

        ' 1001 has 2 + 1 items for 1,500 + 500, with the intMeisai 2 sale left out, and 1002 has 3
        ' + 1 for 3,000 + 700.
        Assert.Equal({"1/1001/3/2000", "1/1002/4/3700"}, Summary(Sub(f) f.gPara基本(12).intGroup = 1))
        ' Group order 1 then 2 puts the district column between store and customer.
        Assert.Equal({"1/10/1001/3/2000", "1/20/1002/4/3700"}, Summary(Sub(f)
                                                                          f.gPara基本(22).intGroup = 1
                                                                          f.gPara基本(12).intGroup = 2
                                                                      End Sub))
        ' Item 10 from 4902 to 4902 keeps only the sale added with lngSyohn 4902, so 1002's 700
        ' sale drops out; the postal code comes before the customer.
        Assert.Equal({"1/9990002/1002/3/3000"}, Summary(Sub(f)
                                                           f.gPara基本(25).intGroup = 1
                                                           f.gPara基本(12).intGroup = 2
                                                           f.gPara基本(10).blnWhereFlag = True
                                                           f.gPara基本(10).lngFrom = 4902
                                                           f.gPara基本(10).lngTo = 4902
                                                       End Sub))
        ' Only 1001's 19800401 falls in 19800101 to 19851231, so 1002 drops out.
        Assert.Equal({"1/1/1001/3/2000"}, Summary(Sub(f)
                                                     f.gPara基本(24).intGroup = 1
                                                     f.gPara基本(12).intGroup = 2
                                                     f.gPara基本(23).blnWhereFlag = True
                                                     f.gPara基本(23).lngFrom = 19800101
                                                     f.gPara基本(23).lngTo = 19851231
                                                 End Sub))
        ' Only the 20261215 sale matches the one-day range on item 1, leaving 1002's 1 item for
        ' 700.
        Assert.Equal({"1/1002/1/700"}, Summary(Sub(f)
                                                  f.gPara基本(12).intGroup = 1
                                                  f.gPara基本(1).blnWhereFlag = True
                                                  f.gPara基本(1).lngFrom = 20261215
                                                  f.gPara基本(1).lngTo = 20261215
                                              End Sub))
        ' No sale here matches 2 to 2 on item 3, so the output table is empty.
        Assert.Empty(Summary(Sub(f)
                                 f.gPara基本(12).intGroup = 1
                                 f.gPara基本(3).blnWhereFlag = True
                                 f.gPara基本(3).lngFrom = 2
                                 f.gPara基本(3).lngTo = 2
                             End Sub))
    End Sub

    <Fact>
    Public Sub Dialog_EntryChecks()
        Dim blnErr As New List(Of Boolean)

        RunHost(Sub(dlg)
                    ' A fresh dialog has no error; store To 100000 sets it; To 5 below From 6 sets
                    ' it; From 1 with a postal code in 123-4567 form clears it; 2026/02/30 is not
                    ' a date and sets it, with the message checked below.
                    blnErr.Add(dlg.mblnERR_On)
                    dlg.txt店舗To.Text = "100000"
                    blnErr.Add(dlg.mblnERR_On)
                    dlg.txt店舗To.Text = "5"
                    dlg.txt店舗From.Text = "6"
                    blnErr.Add(dlg.mblnERR_On)
                    dlg.txt店舗From.Text = "1"
                    dlg.txt郵便From.Text = "123-4567"
                    blnErr.Add(dlg.mblnERR_On)
                    dlg.txt日付From.Text = "2026/02/30"
                    blnErr.Add(dlg.mblnERR_On)
                    Assert.Equal("日付を設定してください。", dlg.CntFP.mcntFPstrMsg)
                End Sub)
        Assert.Equal({False, True, True, False, True}, blnErr)
    End Sub

    <Fact>
    Public Sub Dialog_FixedStoreIsLockedAndAlone()
        Dim objCommDB As ClsCommDB = BaseSettings()
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "mt2171_fixed.csv")

        ' Xml処理店舗 2 ties the dialog to store 2: From is filled and locked, To hidden and chk1_2
        ' off, so the CSV holds only store 2's row; one answer is queued for the single F8.
        objCommDB.Xml初期設定.Xml処理店舗 = "2"
        WriteSettings(objCommDB)
        JobTests.AddSales()
        Answers.Enqueue(strFile)
        RunHost(Sub(dlg)
                    Assert.Equal("2", dlg.txt店舗From.Text)
                    Assert.False(dlg.txt店舗From.Enabled)
                    Assert.False(dlg.txt店舗To.Visible)
                    Assert.False(dlg.chk1_2.Checked)
                    dlg.txt日付From.Text = "2026/12/16"
                    Press(dlg, 8)
                End Sub)
        Assert.Equal({"2,駅前店,2001,上田次郎"}, File.ReadAllLines(strFile, SJIS).Skip(2).Select(Function(l) String.Join(",", l.Split(","c).Take(4))))
    End Sub

    <Fact>
    Public Sub Report_DistrictAndPostalCodeFooters()
        JobTests.AddSales()
        RunHost(Sub(dlg)
                    dlg.txt日付From.Text = "2026/12/16"
                    ' rbn1_2 groups by district and rbn1_3 by postal code, one preview each.
                    dlg.rbn1_2.Checked = True
                    Press(dlg, 5)
                    dlg.rbn1_3.Checked = True
                    Press(dlg, 5)
                End Sub)
        ' District 10 on store 1's page holds only 1001, so its footer repeats 1001's numbers.
        Assert.Equal({"10", "地区計", "3", "2,000", "40.00%", "200.00%", "4", "3,000", "50.00%", "200.00%", "5", "3,200", "51.61%", "213.33%"}, LineOf(Previews(0), 0, "地区計"))
        Assert.Contains("集計単位  地区別", String.Join("|", Previews(0).Pages(0).Items.Select(Function(i) i.Text)))
        ' The code 9990001 shows as 999-0001 with its ZIPMF address.
        Assert.Equal({"999-0001", "東京都テスト区一丁目", "計", "3", "2,000", "40.00%", "200.00%", "4", "3,000", "50.00%", "200.00%", "5", "3,200", "51.61%", "213.33%"}, LineOf(Previews(1), 0, "東京都テスト区一丁目"))
        ' 9990002 has no ZIPMF row, so the footer shows the not-registered text; with no
        ' prior-year sales the ratio is blank in the report, where the CSV shows 0.00.
        Assert.Equal({"999-0002", "郵便番号が登録されていません", "計", "3", "3,000", "60.00%", "", "3", "3,000", "50.00%", "", "3", "3,000", "48.39%", "375.00%"}, LineOf(Previews(1), 0, "郵便番号が登録されていません"))
    End Sub
End Class
