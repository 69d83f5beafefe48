Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One test a job, through mFrmMT2171 as the program starts it, on the test company's rows. The
''' base date is 2026/12/16 (a Wednesday); weeks start on Monday and the month closes on the 20th.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' Every test starts from reset rows, a freshly written settings file and no definition file,
    ''' so the first start in a test builds the definitions from the program's own defaults, which
    ''' the tests can then read back and edit.
    ''' </summary>
    Public Sub New()
        ResetData()
        WriteSettings()
        If File.Exists(DefinitionFile) Then File.Delete(DefinitionFile)
    End Sub

    ''' <summary>
    ''' Two stores, three customers, sales of the day, week and month and of the year before.
    ''' </summary>
    Public Shared Sub AddSales()
        ' The fourth argument is the district and the fifth the postal code; 9990002 has no ZIPMF
        ' row, which is what gives the "not registered" postal footer in the report tests.
        AddCustomer(1001, "青木一郎", 1, 10, 9990001, 1)
        AddCustomer(1002, "井上花子", 1, 20, 9990002, 2)
        AddCustomer(2001, "上田次郎", 2, 10, 9990001, 1)
        Exec("INSERT INTO ZIPMF VALUES (9990001, '東京都テスト区', '一丁目')")
        ' Of the three base-day sales of customer 1001, the one added with intMeisai 2 never
        ' reaches a total: the day shows 3 items and 2,000 (2 + 1 items, 1,500 + 500), not 12 and
        ' 11,999.
        AddSale(20261216, 1, 1001, 2, 1500)
        AddSale(20261216, 1, 1001, 1, 500, intMeisai:=4)
        AddSale(20261216, 1, 1001, 9, 9999, intMeisai:=2)
        ' Against the base date these fall in the week from Monday 2026/12/14 and in the closing
        ' month from 2026/11/21, and the 2025 rows are the year-before sales that the 前年比 columns
        ' divide by.
        AddSale(20261214, 1, 1001, 1, 1000)
        AddSale(20261125, 1, 1001, 1, 200)
        AddSale(20251216, 1, 1001, 1, 1000)
        AddSale(20251215, 1, 1001, 1, 500)
        AddSale(20261216, 1, 1002, 3, 3000)
        AddSale(20251201, 1, 1002, 1, 800)
        AddSale(20261216, 2, 2001, 1, 2000)
    End Sub

    ''' <summary>
    ''' Sets the base date the sales above are laid out around; without it the dialog keeps today's
    ''' date, as the first test checks.
    ''' </summary>
    Private Shared Function BaseDate(ByVal dlg As Frm顧客範囲) As Frm顧客範囲
        dlg.txt日付From.Text = "2026/12/16"
        Return dlg
    End Function

    <Fact>
    Public Sub Start_WritesDefinitions_AndAnEditedFileChangesTheScreen()
        Dim strTitle As String = "", strTo As String = ""
        Dim blnChiku As Boolean

        ' The lambda runs while the dialog is up; values it reads are copied into locals and
        ' checked after RunHost returns.
        RunHost(Sub(dlg)
                    strTitle = dlg.CntHP.mcntHP_NAME(0)
                    blnChiku = dlg.txt地区From.Visible
                    Assert.True(dlg.chk1_1.Checked And dlg.chk1_2.Checked And dlg.rbn1_1.Checked)
                    Assert.Equal(Format(Date.Today, "yyyy/MM/dd"), dlg.txt日付From.Text)
                End Sub)
        Assert.Equal("顧 客 別 売 上 一 覧 表", strTitle)
        Assert.True(blnChiku)

        ' The definition file exists only because the start above wrote it; the three edits below
        ' are seen on the next start, along with the sales added in between.
        Dim udtXml As mFrmMT2171.XmlData = ReadDefinition()
        udtXml.Xmlタイトル = udtXml.Xmlタイトル.Replace("顧 客 別 売 上 一 覧 表", "テスト一覧表")
        ' Changing this one field of the 地区 entry from 0001 to 0000 is what hides the 地区 range box
        ' on the next start.
        udtXml.Xml地区 = udtXml.Xml地区.Replace(",0001,022,", ",0000,022,")
        ' The 順位 upper bound is stored as a zero-padded 13-digit number and shows on screen
        ' without the padding: 0000000000050 becomes "50".
        udtXml.Xml順位 = udtXml.Xml順位.Replace("0000000009999", "0000000000050")
        WriteDefinition(udtXml)
        AddSales()
        RunHost(Sub(dlg)
                    strTitle = dlg.CntHP.mcntHP_NAME(0)
                    blnChiku = dlg.txt地区From.Visible
                    strTo = dlg.txt順位To.Text
                    Press(BaseDate(dlg), 5)
                End Sub)
        Assert.Equal("テスト一覧表", strTitle)
        Assert.False(blnChiku)
        Assert.Equal("50", strTo)
        ' The report's search conditions follow the items that are on.
        Dim doc As DataDynamics.ActiveReports.Document = Previews.Single()
        ' The 順位 label's own text, spaces included, is looked up first so that LineOf is given it
        ' exactly; the line it returns starts with the ランク range, which the edits left at 0 to 99.
        Dim strLine As List(Of String) = LineOf(doc, 0, doc.Pages(0).Items.First(Function(i) i.Text.Trim() = "順位 :").Text)
        Assert.Equal({"ランク :", "0", "～", "99", "順位 :", "0", "～", "50"}, strLine.Select(Function(t) t.Trim()).Take(8).ToArray())
    End Sub

    <Fact>
    Public Sub F5_PreviewShowsOnePagePerStoreWithTotals()
        AddSales()
        ' The first F5 runs with both store checks on and the second with chk1_2 off, giving
        ' Previews(0) and Previews(1).
        RunHost(Sub(dlg)
                    Press(BaseDate(dlg), 5)
                    dlg.chk1_2.Checked = False
                    Press(dlg, 5)
                End Sub)
        Dim doc As DataDynamics.ActiveReports.Document = Previews(0)
        ' Three pages: one each for stores 1 and 2, then the all-stores page that chk1_2 adds.
        Assert.Equal(3, doc.Pages.Count)
        ' Day 2,000 of the store's 5,000 is 40.00% and against last year's 1,000 is 200.00%; the
        ' week adds 1,000 (3,000 against 500 + 1,000); the month adds 200 (3,200 of 6,200 is
        ' 51.61%, against 1,500 is 213.33%).
        Assert.Equal({"1001", "青木一郎", "3", "2,000", "40.00%", "200.00%", "4", "3,000", "50.00%", "200.00%", "5", "3,200", "51.61%", "213.33%"}, LineOf(doc, 0, "青木一郎"))
        ' Month 6,200 against last year's 1,000 + 500 + 800 = 2,300 gives 269.57%; the day ratio
        ' 500.00% is 5,000 against 1,000, as 1002 had no sale on 2025/12/16.
        Assert.Equal({"1", "本店", "計", "6", "5,000", "100.00%", "500.00%", "7", "6,000", "100.00%", "400.00%", "8", "6,200", "100.00%", "269.57%"}, LineOf(doc, 0, "計"))
        ' The all-stores footer adds store 2's 2,000 to each period: 7,000 against 1,000 is
        ' 700.00%, 8,000 against 1,500 is 533.33% and 8,200 against 2,300 is 356.52%.
        Assert.Equal({"", "店舗合計", "計", "7", "7,000", "100.00%", "700.00%", "8", "8,000", "100.00%", "533.33%", "9", "8,200", "100.00%", "356.52%"}, LineOf(doc, 2, "計"))
        ' Page numbering restarts for each store, so the second page, store 2's only one, reads 1
        ' 頁中 1 頁.
        Assert.Equal({"1", "頁中", "1", "頁"}, LineOf(doc, 1, "頁中").Skip(3).ToArray())
        ' Without the all-store rows the last store's footer is the report's last section.
        Assert.Equal({"2", "駅前店", "計", "1", "2,000", "100.00%"}, LineOf(Previews(1), 1, "計").Take(6).ToArray())
    End Sub

    <Fact>
    Public Sub F6_PrintsOnTheDefaultPrinter()
        ' CUPS-PDF writes each job into a PDF folder under the home directory; counting its files
        ' first means only a file added by this run passes.
        Dim strPDF As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "PDF")
        Dim intBefore As Integer = If(Directory.Exists(strPDF), Directory.GetFiles(strPDF).Length, 0)
        Dim strMsg As String = ""

        AddSales()
        RunHost(Sub(dlg)
                    Press(BaseDate(dlg), 6)
                    strMsg = dlg.CntFP.mcntFPstrMsg
                End Sub)
        Assert.Equal("印刷処理を終了しました。", strMsg)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        ' The job can reach the folder after Print returns, so the loop polls every half second
        ' for up to a minute.
        While sw.Elapsed.TotalSeconds < 60 AndAlso (Not Directory.Exists(strPDF) OrElse Directory.GetFiles(strPDF).Length = intBefore)
            Threading.Thread.Sleep(500)
        End While
        Assert.True(Directory.GetFiles(strPDF).Length > intBefore, "no job reached the CUPS-PDF printer")
    End Sub

    <Fact>
    Public Sub F7_WritesThePdf_AndCancelSaysSo()
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "mt2171_f7.pdf")
        Dim strMsg As String = ""

        AddSales()
        File.Delete(strFile)
        ' Two answers for two F7 presses: the first press saves to strFile, the second gets
        ' Nothing, the cancel whose message is checked; the file from the first press is what is
        ' read below.
        Answers.Enqueue(strFile)
        Answers.Enqueue(Nothing)
        RunHost(Sub(dlg)
                    Press(BaseDate(dlg), 7)
                    Press(dlg, 7)
                    strMsg = dlg.CntFP.mcntFPstrMsg
                End Sub)
        Assert.Equal("キャンセルされました。", strMsg)
        ' pdftotext -layout keeps each report line on one text line with runs of spaces between
        ' fields, which is why the patterns below use " +".
        Dim proc As Process = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & strFile & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = Text.Encoding.UTF8})
        Dim strText As String = proc.StandardOutput.ReadToEnd()
        proc.WaitForExit()
        Assert.Contains("顧 客 別 売 上 一 覧 表", strText)
        Assert.Matches("1001 +青木一郎 +3 +2,000 +40.00%", strText)
        Assert.Matches("本店 +計 +6 +5,000 +100.00%", strText)
    End Sub

    <Fact>
    Public Sub F8_WritesTheCsv_CancelSaysSo_AndTheFolderIsSavedAtExit()
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "mt2171_f8")
        Dim strFile As String = Path.Combine(strDir, "out.csv")
        Dim strMsg As String = ""

        AddSales()
        Directory.CreateDirectory(strDir)
        File.Delete(strFile)
        Answers.Enqueue(strFile)
        Answers.Enqueue(Nothing)
        ' RunHost gives back the settings as they stand after the program exits, so the saved CSV
        ' folder can be checked.
        Dim udtIni As ClsCommDB.XmlData = RunHost(Sub(dlg)
                                                      Press(BaseDate(dlg), 8)
                                                      Press(dlg, 8)
                                                      strMsg = dlg.CntFP.mcntFPstrMsg
                                                  End Sub)
        Assert.Equal("キャンセルされました。", strMsg)
        Assert.Equal(strDir, udtIni.XmlCSV_WRITE_PATHLast)
        Dim strLines() As String = File.ReadAllLines(strFile, SJIS)
        Assert.Equal("顧客別売上一覧表(MT2171)", strLines(0))
        ' Each period's header carries its dates: day 20261216, week from Monday 20261214, month
        ' from 20261121, the day after the 20th closing.
        Assert.Equal("店舗,店舗名称,顧客,顧客名称,日売上＿20261216＿売上点数,日売上＿20261216＿売上金額,日売上＿20261216＿構成比,日売上＿20261216＿前年比," &
                     "週売上＿20261214-20261216＿売上点数,週売上＿20261214-20261216＿売上金額,週売上＿20261214-20261216＿構成比,週売上＿20261214-20261216＿前年比," &
                     "月売上＿20261121-20261216＿売上点数,月売上＿20261121-20261216＿売上金額,月売上＿20261121-20261216＿構成比,月売上＿20261121-20261216＿前年比", strLines(1))
        ' Each store's rows come first, then every customer again under 店舗合計 with an empty store
        ' code, where shares are of the all-store totals (2,000 of 7,000 is 28.57); a prior-year
        ' ratio with no prior-year sales is 0.00 here, and every line ends with a comma.
        Assert.Equal({"1,本店,1001,青木一郎,3.00,2000,40.00,200.00,4.00,3000,50.00,200.00,5.00,3200,51.61,213.33,",
                      "1,本店,1002,井上花子,3.00,3000,60.00,0.00,3.00,3000,50.00,0.00,3.00,3000,48.39,375.00,",
                      "2,駅前店,2001,上田次郎,1.00,2000,100.00,0.00,1.00,2000,100.00,0.00,1.00,2000,100.00,0.00,",
                      ",店舗合計,1001,青木一郎,3.00,2000,28.57,200.00,4.00,3000,37.50,200.00,5.00,3200,39.02,213.33,",
                      ",店舗合計,1002,井上花子,3.00,3000,42.86,0.00,3.00,3000,37.50,0.00,3.00,3000,36.59,375.00,",
                      ",店舗合計,2001,上田次郎,1.00,2000,28.57,0.00,1.00,2000,25.00,0.00,1.00,2000,24.39,0.00,"}, strLines.Skip(2).ToArray())
    End Sub

    <Fact>
    Public Sub InputChecks_InvalidEntryOrNoStoreCheckGiveMessage17_NoDataGives15()
        Dim strMsg(1) As String

        ' No sales are added, so the third press, with valid entries and one store check on, finds
        ' no rows.
        RunHost(Sub(dlg)
                    dlg.txt店舗To.Text = "abc"
                    Press(dlg, 5)
                    strMsg(0) = dlg.CntFP.mcntFPstrMsg
                    dlg.txt店舗To.Text = "99999"
                    dlg.chk1_1.Checked = False
                    dlg.chk1_2.Checked = False
                    Press(dlg, 8)
                    strMsg(1) = dlg.CntFP.mcntFPstrMsg
                    dlg.chk1_1.Checked = True
                    Press(BaseDate(dlg), 5)
                End Sub)
        Assert.Equal({"入力状態に誤りが有ります。", "入力状態に誤りが有ります。"}, strMsg)
        ' Only the no-data case reaches Messages; the two input errors appear only in CntFP's
        ' message.
        Assert.Equal({"データがありませんでした。"}, Messages)
        Assert.Empty(Previews)
    End Sub

    <Fact>
    Public Sub ShiftF5_SavesThePrinterInTheDefinitions()
        Dim udtBefore As mFrmMT2171.XmlData

        ' A start that does nothing writes the default definitions to compare against.
        RunHost(Sub(dlg) Exit Sub)
        udtBefore = ReadDefinition()
        Answers.Enqueue("PDF")
        ' Key 17 is Shift+F5, as 13 is Shift+F1 in the next test; the queued "PDF" is the printer
        ' chosen.
        RunHost(Sub(dlg) Press(dlg, 17))
        Assert.Equal("PDF", gstrPrinterNm)
        Dim udtAfter As mFrmMT2171.XmlData = ReadDefinition()
        Assert.Equal("PDF", udtAfter.Xmlプリンター)
        ' Copying the old printer back lets the whole structure be compared, so a change to any
        ' other entry fails the test.
        udtAfter.Xmlプリンター = udtBefore.Xmlプリンター
        Assert.Equal(udtBefore, udtAfter)
    End Sub

    <Fact>
    Public Sub ShiftF1_ChangesTheStaff_AndF1SavesIt()
        Dim strHeader(1), strMsg(1) As String

        ' Staff 25 exists for the test company and 77 does not, so the first Shift+F1 is refused
        ' and the header keeps 00001, while the second shows 00025 and the name 佐藤.
        Exec("INSERT INTO TANTO VALUES (@p0, 25, '佐藤')", C_KAISYA)
        Answers.Enqueue("77")
        Answers.Enqueue("25")
        Dim udtIni As ClsCommDB.XmlData = RunHost(Sub(dlg)
                                                      Press(dlg, 13)
                                                      strHeader(0) = dlg.CntHP.mcntHP_NAME(8)
                                                      strMsg(0) = dlg.CntFP.mcntFPstrMsg
                                                      Press(dlg, 13)
                                                      strHeader(1) = dlg.CntHP.mcntHP_NAME(8)
                                                      strMsg(1) = dlg.CntFP.mcntFPstrMsg
                                                  End Sub)
        Assert.Equal({"00001", "00025"}, strHeader)
        Assert.Equal({"入力状態に誤りが有ります。", "佐藤"}, strMsg)
        ' The chosen staff is in the settings returned after exit, zero-padded as on screen, with
        ' level 0.
        Assert.Equal("00025", udtIni.Xml担当者)
        Assert.Equal("0", udtIni.Xml担当Level)
    End Sub

    <Fact>
    Public Sub CommandLine_PicksThePeriodOption()
        Dim rbnChecked As String = ""

        RunHost(Sub(dlg) Exit Sub)
        Dim udtXml As mFrmMT2171.XmlData = ReadDefinition()
        ' Changes the ラジオ2 entry from 使用禁止,0 to 使用,1 before the start below, which passes 3 as the
        ' command-line value.
        udtXml.Xmlラジオ2 = udtXml.Xmlラジオ2.Replace("使用禁止,0,", "使用,1,")
        WriteDefinition(udtXml)
        ' The test host's own command line is not the program's: the value is put where Load
        ' leaves the command line.
        RunHost(Sub(dlg)
                    ' The period options are found by the group box caption, and the checked one
                    ' by its text.
                    Dim gbx As GroupBox = dlg.Controls.OfType(Of GroupBox)().First(Function(g) g.Text = "期間指定")
                    rbnChecked = gbx.Controls.OfType(Of RadioButton)().Single(Function(r) r.Checked).Text
                End Sub,
                Sub() gudtCommandData(1).mstrConnand = "3")
        Assert.Equal("月　次", rbnChecked)
    End Sub
End Class
