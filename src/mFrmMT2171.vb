' Produces the customer sales list: it opens or shares a database connection, loads a
' screen-definition XML (writing a default one when absent) and converts its comma-separated rows
' into the item, check box, radio and report-header arrays that the range-entry dialog gFrm顧客範囲
' uses. The form stays hidden: its Shown handler passes those arrays to the dialog, registers
' callbacks and blocks on the dialog, and each function key pressed there returns through
' gFrm顧客範囲_Out. For display, print, PDF and CSV, sub顧客実行処理 seeds gdtbMain with customers and runs
' the aggregate form gFrm集計明細 six times (previous-year day, week and month, then current-year day,
' week and month). Each result set is folded into gdtbMain per customer and into per-store totals
' in gdtbTenpoTotal. The rows are then sorted, numbered and cut to the requested rank range. State
' is shared through globals (gdtbMain, gItemData, gintRbnFlag1, gblnItemTenpo, gblnAllTenpo), so
' the order of these calls matters.
Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
''' <summary>
''' The form itself is never shown with controls of its own; Load prepares globals and the XML
''' definition, Shown runs the dialog modally, and the dialog's callback drives every report action.
''' </summary>
Public Class mFrmMT2171
    '-- パラメタ取得用 --'
    Private mstr画面定義_File As String = "\INI\MT2171_顧客売上一覧表.xml"

    ''' <summary>
    ''' True only when Load opened the connection itself; FormClosed closes the connection only in
    ''' that case, so a connection that was already open is left to whoever opened it.
    ''' </summary>
    Private mblnDBOpen As Boolean
    ''' <summary>
    ''' The same encoding is used to read and to write the definition file, so a default file
    ''' written by subXML_NoFile reads back unchanged.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding = Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' Each field holds one whole comma-separated row of the definition; the converters split it on
    ''' commas and read from index 1 upward, so entry 0 of every row is ignored.
    ''' </summary>
    Public Structure XmlData
        Public Xml名称 As String
        Public Xmlタイトル As String
        Public Xml店舗 As String
        Public Xml年月 As String
        Public Xml日付 As String
        Public Xml分類 As String
        Public Xml部門 As String
        Public Xml商品 As String
        Public Xml得意先 As String
        Public Xml誕生基準日 As String
        Public Xml年齢 As String
        Public Xml生年月日 As String
        Public Xml地区 As String
        Public Xmlランク As String
        Public Xml順位 As String
        Public Xml郵便 As String
        Public Xmlチェック1 As String
        Public Xmlチェック2 As String
        Public Xmlラジオ1 As String
        Public Xmlラジオ2 As String
        Public Xmlラジオ3 As String
        Public Xml帳票ヘッダーA As String
        Public Xml帳票ヘッダーB As String
        Public Xml帳票ヘッダーC As String
        Public Xml帳票ヘッダーD As String
        Public Xmlプリンター As String
    End Structure
    ''' <summary>
    ''' Filled either by deserialising the file or by subXML_NoFile, then converted to the global
    ''' arrays by subXml_to_項目Data.
    ''' </summary>
    Public mXml画面定義 As New XmlData
    Private mstrXml画面定義_File As String
    ''' <summary>
    ''' One serializer instance serves both Deserialize in subXml_画面定義_Read and Serialize in
    ''' subXML_NoFile.
    ''' </summary>
    Private serializer As New XmlSerializer(GetType(XmlData))
    ' //DB処理用
    Private mdecRec_Cnt As Decimal = Nothing
    Private mdecRec_Cnt_M As Decimal = Nothing
    Private mdecRec_Cnt_T As Decimal = Nothing


    Private mTxtBox As NnsTextBox.NnsTextBox
    Private mintTag As Integer
    ''' <summary>
    ''' Holds the raw command-line text read in Load; subXml_to_項目Data splits it on commas into
    ''' gudtCommandData slots 1 to 5.
    ''' </summary>
    Private mstrCommand As String

    ''' <summary>
    ''' Function-key numbers; they index the CntFP panel arrays and the dialog's Fkey array, and are
    ''' the values gFrm顧客範囲_Out receives to decide what to do.
    ''' </summary>
    Const C_F終了 As Integer = 1
    Const C_F中止 As Integer = 3
    Const C_F印刷 As Integer = 5
    Const C_F即印刷 As Integer = 6
    Const C_FＰＤＦ As Integer = 7
    Const C_FＣＳＶ As Integer = 8
    Const C_F実行 As Integer = 12
    Const C_F担当 As Integer = 13
    Const C_F設定 As Integer = 17

    ''' <summary>
    ''' Indices into gudt項目Data for each input item; index 0 is reserved for the title row, so items
    ''' start at 1.
    ''' </summary>
    Const C_店舗 As Integer = 1
    Const C_年月 As Integer = 2
    Const C_日付 As Integer = 3
    Const C_分類 As Integer = 4
    Const C_部門 As Integer = 5
    Const C_商品 As Integer = 6
    Const C_得意先 As Integer = 7
    Const C_誕生基準日 As Integer = 8
    Const C_年齢 As Integer = 9
    Const C_生年月日 As Integer = 10
    Const C_地区 As Integer = 11
    Const C_ランク As Integer = 12
    Const C_郵便 As Integer = 13
    Const C_順位 As Integer = 14

    Const C_担当者変更 As Integer = 91

    ''' <summary>
    ''' Indices into gudtチェックボックス項目Data; check group 1 holds the individual-store and store-total
    ''' boxes read as chk1_1 and chk1_2.
    ''' </summary>
    Const C_チェック1 As Integer = 1
    Const C_チェック2 As Integer = 2

    ''' <summary>
    ''' Indices into gudtラジオボックス項目Data; group 1 selects the grouping (rbn1_1 to rbn1_4) and group 2
    ''' can be preset from the first command-line argument.
    ''' </summary>
    Const C_ラジオ1 As Integer = 1
    Const C_ラジオ2 As Integer = 2
    Const C_ラジオ3 As Integer = 3

    ''' <summary>
    ''' Indices into gudt帳票ヘッダー項目Data, one per report header row A to D.
    ''' </summary>
    Const C_ヘッダー1 As Integer = 1
    Const C_ヘッダー2 As Integer = 2
    Const C_ヘッダー3 As Integer = 3
    Const C_ヘッダー4 As Integer = 4

    ''' <summary>
    ''' Values for the aggregate form's gintBaraType; sub集計明細_共通項目作成 sets C_基本 before every run.
    ''' </summary>
    Const C_基本 As Integer = 0
    Const C_バラ As Integer = 1


    ''' <summary>
    ''' Writes the current staff number and level back into the shared settings, saves the last CSV
    ''' folder, runs the common shutdown, closes the connection if this form opened it, and releases
    ''' the global helper objects.
    ''' </summary>
    Private Sub mFrmMT2171_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Formats with five zero-padded digits, so staff 42 is stored as "00042"; the level is
        ' stored as a plain single digit.
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")


        '-- Last Save  --'
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast
        ' Must run before gobjCommDB is set to Nothing below, since the shutdown is a method of
        ' that object and uses the settings written just above.
        gobjCommDB.psb共通終了()
        ' Skipped when Load found an already-open connection, leaving it open for its owner.
        If mblnDBOpen Then
            gobjCommDB.mcnnMate.Close()
        End If
        gobjCommDB = Nothing
        gobjTenpo = Nothing
        gobjBunri = Nothing
        gobjBumon = Nothing
        gobjTanto = Nothing
        gobjSystm = Nothing
        gobjZipmf = Nothing
        gobjEigyo = Nothing
        gFrmMs_Get = Nothing
        gFrm集計明細 = Nothing '//20170201
        gFrm顧客範囲 = Nothing
    End Sub

    ''' <summary>
    ''' Startup order matters: common start, then the database, then the connection and common
    ''' object are handed to the helpers, then settings are copied into globals, the command line
    ''' and XML definition are read, the system record supplies period start and closing day, and
    ''' the store-total table is built.
    ''' </summary>
    Private Sub mFrmMT2171_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The version text is shown later in the dialog's header panel.
        gstrVER = "Ver " & Me.ProductVersion

        gstrAPL_PATH = Application.StartupPath

        ' Set before pfc共通開始 so that the common object knows where to write its log.
        gobjCommDB.mstrPATH = gstrAPL_PATH '//ログ出力用
        '       共通処理開始
        If gobjCommDB.pfc共通開始(Nothing) = False Then
            ' On failure the message is shown and End stops the whole process at once, skipping
            ' FormClosed.
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If

        '       MDBファイルオープン
        If mcnnMate.State = ConnectionState.Closed Then
            ' Only reached when no connection is open yet; a failed open ends the process, a
            ' successful one is copied back into mcnnMate and recorded as owned here.
            If gobjCommDB.pfcDBOpen = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            Else
                ' Keeps mcnnMate and the common object on the same connection instance.
                mcnnMate = gobjCommDB.mcnnMate
                mblnDBOpen = True
            End If
        Else
            ' The connection was already open, so the common object takes it over but mblnDBOpen
            ' stays False and FormClosed will not close it.
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False
        End If

        '       シャドウコピー
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        ' Every helper listed here receives the same connection, so all master lookups and the
        ' aggregate form run on one database session.
        gobjBunri.mcnnMate = gobjCommDB.mcnnMate
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjKmf.mcnnMate = gobjCommDB.mcnnMate
        gobjZipmf.mcnnMate = gobjCommDB.mcnnMate
        gobjEigyo.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate
        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrm集計明細.gcnnMate = gobjCommDB.mcnnMate
        gFrm顧客範囲.mcnnMate = gobjCommDB.mcnnMate


        ' The helpers also receive the same common object, which they use for messages and shared
        ' settings.
        gobjTenpo.mobjcommDB = gobjCommDB
        gobjBunri.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB
        gobjSystm.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjKmf.mobjcommDB = gobjCommDB
        gobjZipmf.mobjcommDB = gobjCommDB
        gobjEigyo.mobjcommDB = gobjCommDB
        gFrm顧客範囲.gobjCommDB = gobjCommDB


        ' The system date and time are fetched first; the two lines below copy them as the start
        ' date and time of this run.
        gobjCommDB.pfcGetSysdate()  '//システム日付取得

        ' Kept as the start stamp of this program run.
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        ' From here on the code reads these globals rather than Xml初期設定; FormClosed writes only
        ' the staff, level and last CSV path back.
        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = gobjCommDB.Xml初期設定.Xml端末
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者
        gintInt複数起動 = gobjCommDB.Xml初期設定.Xml複数起動
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        gintIni端末Level = gobjCommDB.Xml初期設定.Xml端末Level
        gintIni担当Level = gobjCommDB.Xml初期設定.Xml担当Level
        gintIniメンテMode = gobjCommDB.Xml初期設定.XmlメンテMode
        gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック
        gintIniSuperPassWord = gobjCommDB.Xml初期設定.XmlSuperPassWord
        gintIniPrintNo = gobjCommDB.Xml初期設定.XmlPrintNo
        gintIni検索 = gobjCommDB.Xml初期設定.Xml検索
        gintIni処理店舗 = gobjCommDB.Xml初期設定.Xml処理店舗
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = gobjCommDB.Xml初期設定.Xml週開始曜日
        gintIniTotalPage = gobjCommDB.Xml初期設定.XmlTotalPage


        ''' プロパティよりコマンドを取得する。
        mstrCommand = Command()

        '画面項目定義Xmlを読み込む
        Call subXml_画面定義_Read()

        ' Clears the system record, keys it by company and fetches it; row 0 then supplies the
        ' period start and closing day that sub顧客実行処理 hands to gobj日付管理 for week and month ranges.
        gobjSystm.subシステム_Clear_All()
        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        gobjSystm.fncシステム_get()
        '期首取得
        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
        '締日取得
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME

        ' Builds the store-total schema once at startup; later runs only clear its rows and keep
        ' the columns and key.
        Call subTenpoTotalDataTable_Set()

    End Sub

    ''' <summary>
    ''' Raised by the dialog through Frm顧客範囲_ShownGo; when a specific store is configured (anything
    ''' other than 99999), the store item's To box is turned off and the date From box is selected
    ''' for typing, since the store cannot be changed.
    ''' </summary>
    Private Sub gFrm顧客範囲_ShownGo()

        '-- 店舗コードが指定されている場合、店舗Fromの値を無効にする --'
        If gintIni処理店舗 <> 99999 Then
            gFrm顧客範囲.gudt項目Data(C_店舗).mintToTxtFlag = 0
            gFrm顧客範囲.txt日付From.SelectAll()
        End If

    End Sub
    ''' <summary>
    ''' Hands the definition arrays and the definition file path to the dialog, builds its header
    ''' and function-key panels, sets default check and radio states, applies the command-line
    ''' preset, then shows the dialog modally and closes this form once the dialog returns.
    ''' </summary>
    Private Sub FrmMT2171_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown

        Dim intCnt As Integer
        With gFrm顧客範囲

            '会社、処理区分等は呼び出し側にて設定している
            AddHandler .Frm顧客範囲_Out, AddressOf gFrm顧客範囲_Out  '顧客抽出画面処理後の呼び出し関数をdeleg
            ' Both handlers must be attached before ShowDialog below, because the dialog raises
            ' them while it is open.
            AddHandler .Frm顧客範囲_ShownGo, AddressOf gFrm顧客範囲_ShownGo
            .mstr画面定義_File = mstr画面定義_File
            '顧客抽出画面のパラメタを準備
            ReDim .gudtCommandData(gudtCommandData.Length)
            .gudtCommandData = gudtCommandData
            ReDim .gudtチェックボックス項目Data(gudtチェックボックス項目Data.Length)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data
            ReDim .gudtラジオボックス項目Data(gudtラジオボックス項目Data.Length)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data
            ReDim .gudt項目Data(gudt項目Data.Length)
            .gudt項目Data = gudt項目Data
            ' The title comes from Memo1 of definition row 0 with trailing spaces removed; the
            ' window text then strips full-width and half-width spaces, so "顧 客 別 売 上 一 覧 表"
            ' becomes "顧客別売上一覧表" after the program ID.
            gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd
            .Text = gstrPGMID & Replace(Replace(gHeaderTitle, "　", ""), " ", "")
            .CntHP.mcntHP_Init()
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_NAME(1) = gstrName
            .CntHP.mcntHP_NAME(2) = gstrVER
            .CntHP.mcntHP_NAME(3) = "店舗番号:"
            ' "####0" prints without leading zeros, so store 7 shows as "7"; the staff number is
            ' shown the same way here and redisplayed zero-padded further down.
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
            .CntHP.mcntHP_NAME(5) = "端末番号:"
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
            .CntHP.mcntHP_NAME(7) = "担当者:"
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")
            ' A printer name is put in slot 11 only when the definition file sets a non-blank one;
            ' the default definition leaves it empty.
            If Len(mXml画面定義.Xmlプリンター.Trim) > 0 Then
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
            End If
            .CntHP.mcntHP_Disp()


            .CntFP.mcntFP_Init()
            ' Slot 0 is switched on alongside the keys; the loop below copies slots 1 to 24 into
            ' Fkey.
            .CntFP.mcntFPintF_FUNC(0) = True
            .CntFP.mcntFPintF_FUNC(C_F終了) = True
            .CntFP.mcntFPstrL_NAME(C_F終了) = "F1"
            .CntFP.mcntFPstrB_NAME(C_F終了) = "終了"
            .CntFP.mcntFPcolBColor(C_F終了) = Color.LightCoral
            .CntFP.mcntFPcolFColor(C_F終了) = Color.Black

            ' F3 is drawn as disabled here; Fkey is forced on for it further down after the panel
            ' has been displayed.
            .CntFP.mcntFPintF_FUNC(C_F中止) = False
            .CntFP.mcntFPstrL_NAME(C_F中止) = "F3"
            .CntFP.mcntFPstrB_NAME(C_F中止) = "中止"
            .CntFP.mcntFPcolBColor(C_F中止) = Color.LightPink
            .CntFP.mcntFPcolFColor(C_F中止) = Color.Red


            .CntFP.mcntFPintF_FUNC(C_F印刷) = True
            .CntFP.mcntFPstrL_NAME(C_F印刷) = "F5"
            .CntFP.mcntFPstrB_NAME(C_F印刷) = "表示"
            .CntFP.mcntFPcolBColor(C_F印刷) = gcolB表示
            .CntFP.mcntFPcolFColor(C_F印刷) = gcolF表示
            '

            .CntFP.mcntFPintF_FUNC(C_F即印刷) = True
            .CntFP.mcntFPstrL_NAME(C_F即印刷) = "F6"
            .CntFP.mcntFPstrB_NAME(C_F即印刷) = "即印字"
            .CntFP.mcntFPcolBColor(C_F即印刷) = gcolB即印字
            .CntFP.mcntFPcolFColor(C_F即印刷) = gcolF即印字

            .CntFP.mcntFPintF_FUNC(C_FＰＤＦ) = True
            .CntFP.mcntFPstrL_NAME(C_FＰＤＦ) = "F7"
            .CntFP.mcntFPstrB_NAME(C_FＰＤＦ) = "ＰＤＦ"
            .CntFP.mcntFPcolBColor(C_FＰＤＦ) = gcolBＰＤＦ
            .CntFP.mcntFPcolFColor(C_FＰＤＦ) = gcolFＰＤＦ

            .CntFP.mcntFPintF_FUNC(C_FＣＳＶ) = True
            .CntFP.mcntFPstrL_NAME(C_FＣＳＶ) = "F8"
            .CntFP.mcntFPstrB_NAME(C_FＣＳＶ) = "ＣＳＶ"
            .CntFP.mcntFPcolBColor(C_FＣＳＶ) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(C_FＣＳＶ) = gcolFＣＳＶ

            .CntFP.mcntFPintF_FUNC(C_F担当) = False
            ' The staff and settings keys reuse the "F1" and "F5" labels with a trailing space,
            ' and start disabled in the panel.
            .CntFP.mcntFPstrL_NAME(C_F担当) = "F1" & " "
            .CntFP.mcntFPstrB_NAME(C_F担当) = "担当者"
            .CntFP.mcntFPcolBColor(C_F担当) = Color.LightGray
            .CntFP.mcntFPcolFColor(C_F担当) = Color.Black

            .CntFP.mcntFPintF_FUNC(C_F設定) = False
            .CntFP.mcntFPstrL_NAME(C_F設定) = "F5" & " "
            .CntFP.mcntFPstrB_NAME(C_F設定) = "設定"
            .CntFP.mcntFPcolBColor(C_F設定) = Color.LightGray
            .CntFP.mcntFPcolFColor(C_F設定) = Color.Black

            'Function有効/無効情報コピー処理
            For intCnt = 1 To 24
                ' Copies the enabled flags for keys 1 to 24 into the dialog's Fkey array before
                ' the panel is drawn.
                .Fkey(intCnt) = .CntFP.mcntFPintF_FUNC(intCnt)
            Next

            .CntFP.cntsubFP_Disp(1)

            '----Frmコントロールセット---

            .mblnChk_Cancel = False
            ' Redisplayed zero-padded to five digits; slot 8 was first shown with "####0".
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000") 'Optionで担当者を変更する可能性のある画面の場合、再表示必要
            .CntHP.mcntHP_Disp()


            ' These assignments run after the panel was drawn, so F3, F13 and F17 become true in
            ' Fkey even though the panel was set up with them disabled; subFkey_Function then
            ' applies the Fkey settings.
            .Fkey(C_F終了) = True
            .Fkey(C_F中止) = True
            .Fkey(C_F印刷) = True
            .Fkey(C_F即印刷) = True
            .Fkey(C_FＰＤＦ) = True
            .Fkey(C_FＣＳＶ) = True
            .Fkey(C_F担当) = True
            .Fkey(C_F設定) = True
            .subFkey_Function()

            ' When no specific store is configured (99999), both the individual-store and
            ' store-total boxes start checked; with a fixed store only the individual-store box is
            ' checked. These boxes become gblnItemTenpo and gblnAllTenpo when a report runs.
            If gintIni処理店舗 = 99999 Then
                .gudtチェックボックス項目Data(C_チェック1).mblnchkNm1_Chk = True
                .gudtチェックボックス項目Data(C_チェック1).mblnchkNm2_Chk = True
            Else
                .gudtチェックボックス項目Data(C_チェック1).mblnchkNm1_Chk = True
                .gudtチェックボックス項目Data(C_チェック1).mblnchkNm2_Chk = False
            End If

            ' The first option of radio groups 1 and 3 is the default; group 1 decides the
            ' grouping used throughout the aggregation.
            .gudtラジオボックス項目Data(C_ラジオ1).mblnchkNm1_Chk = True
            .gudtラジオボックス項目Data(C_ラジオ3).mblnchkNm1_Chk = True
            ' Runs after the defaults so that a command-line value can select an option in radio
            ' group 2.
            Call subCommand_処理()


            ' Blocks until the dialog closes; all report work happens inside the callbacks while
            ' it is open.
            .ShowDialog()

            ' Closing here triggers FormClosed, which saves settings and releases the globals.
            Me.Close()

        End With

    End Sub

    ''' <summary>
    ''' Presets radio group 2 from the first command-line argument, but only when that group is
    ''' enabled (mintFlag 1); the default definition leaves it disabled, so with the default file
    ''' nothing happens.
    ''' </summary>
    Private Sub subCommand_処理()
        With gFrm顧客範囲

            If .gudtラジオボックス項目Data(C_ラジオ2).mintFlag = 1 Then

                ' Blank, non-numeric and zero values are checked before the Select, so CInt is
                ' only reached with a numeric value; each of these cases selects option 6.
                If gudtCommandData(1).mstrConnand = vbNullString Then
                    .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm6_Chk = True
                ElseIf Not IsNumeric(gudtCommandData(1).mstrConnand) Then
                    .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm6_Chk = True
                ElseIf CInt(gudtCommandData(1).mstrConnand) = 0 Then
                    .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm6_Chk = True
                Else
                    ' A value of 1 to 6 selects that option, so "3" selects option 3; numbers
                    ' outside that range such as "7" or "-1" fall to Case Else and also select
                    ' option 6.
                    Select Case CInt(gudtCommandData(1).mstrConnand)

                        Case 1
                            .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm1_Chk = True
                        Case 2
                            .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm2_Chk = True
                        Case 3
                            .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm3_Chk = True
                        Case 4
                            .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm4_Chk = True
                        Case 5
                            .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm5_Chk = True
                        Case 6
                            .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm6_Chk = True
                        Case Else
                            .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm6_Chk = True
                    End Select
                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' Builds the full path under the startup folder; an existing file is deserialised with
    ''' Shift_JIS and converted, and a missing file is first written with defaults and then
    ''' converted.
    ''' </summary>
    Private Sub subXml_画面定義_Read()

        mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File

        If System.IO.File.Exists(mstrXml画面定義_File) Then

            ' The reader is closed on both the success and the failure path below.
            Dim sr As StreamReader = New StreamReader(mstrXml画面定義_File, Shift_JIS)

            Try
                Me.mXml画面定義 = CType(serializer.Deserialize(sr), XmlData)

                ' The reader is closed before conversion so the file is not held open while the
                ' arrays are filled.
                sr.Close()

                ' Any exception from the conversion, such as a row with too few comma-separated
                ' entries, is also caught by the handler below.
                Call subXml_to_項目Data()

            Catch ex As Exception

                ' Message 90 is looked up and shown only if FncGET_MSG finds it; the form is then
                ' closed.
                With gobjCommDB
                    If .FncGET_MSG(90, 90) = True Then MsgBox(.mstrMsg_1)
                End With

                sr.Close()

                Me.Close()
            End Try

        Else

            ' Writes the default definition to disk first, so the next start reads the file
            ' instead of rebuilding it.
            Call subXML_NoFile()
            Call subXml_to_項目Data()

        End If

    End Sub
    ''' <summary>
    ''' Fills every field of mXml画面定義 with a built-in row and serialises it to mstrXml画面定義_File,
    ''' which subXml_画面定義_Read must already have set. Each row keeps the field order the converters
    ''' expect, with an unused entry at index 0.
    ''' </summary>
    Private Sub subXML_NoFile()


        ' This row only names the columns used by sub各項目定義変換処理 (Name, Flag, Key, position, tab and
        ' note settings, ToTxtFlag, InitFrom, InitTo, NnsMaxByte, CopyFlag, Memo1, Memo2); it is
        ' never converted into an array.
        mXml画面定義.Xml名称 = "Dummy,Name               ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"
        ' Memo1 of this row becomes gHeaderTitle, which feeds the window text, the header panel
        ' and the CSV and PDF file names.
        mXml画面定義.Xmlタイトル = "Dummy,               ,0000,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,顧 客 別 売 上 一 覧 表                                    ,                  ,"
        mXml画面定義.Xml店舗 = "Dummy,店舗コード*:       ,0001,003,0220,0124,0001,0001,0003,00000,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
        mXml画面定義.Xml年月 = "Dummy,基準年月*:         ,0000,000,0220,0176,0002,0001,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
        mXml画面定義.Xml日付 = "Dummy,基準日付*:         ,0001,001,0220,0202,0003,0001,0900,00000,0002,日付                  ,000000000,0000000000000,0000099999999,0000000008,00000000,日付を設定してください。                                   ,                  ,"
        mXml画面定義.Xml分類 = "Dummy,分類*:             ,0000,005,0220,0232,0000,0001,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml部門 = "Dummy,部門*:             ,0000,006,0220,0432,0000,0001,0005,00000,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml商品 = "Dummy,商品*:             ,0000,010,0220,0482,0000,0001,0101,00000,0000,商品　　              ,000000001,0000000000000,9999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
        mXml画面定義.Xml得意先 = "Dummy,得意先*:         ,0001,012,0220,0382,0010,0001,0022,00000,0000,得意先　              ,000000001,0000000000000,9999999999999,0000000013,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xml誕生基準日 = "Dummy,誕生基準日*: ,0001,000,0220,0232,0004,0001,0900,00000,0002,誕生基準日            ,000000000,0000000000000,0000099999999,0000000008,00000000,誕生基準日を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xml年齢 = "Dummy,年齢 : 　　　  　　,0001,007,0220,0257,0005,0001,0999,00000,0000,年齢　　　            ,000000001,0000000000000,0000000000999,0000000003,00000001,年齢を設定してください。　０－９９９         ,                  ,"
        mXml画面定義.Xml生年月日 = "Dummy,生年月日*: 　　,0001,023,0220,0282,0006,0001,0900,00000,0000,生年月日　            ,000000001,0000000000000,0000099999999,0000000008,00000000,生年月日を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xml地区 = "Dummy,地区 :         　　,0001,022,0220,0307,0007,0001,0999,00000,0000,地区　                ,000000001,0000000000000,0000000099999,0000000005,00000001,地区を設定してください。　０－９９９９９         ,                  ,"
        mXml画面定義.Xmlランク = "Dummy,ランク :         ,0001,024,0220,0332,0008,0001,0999,00000,0000,ランク　              ,000000001,0000000000000,0000000000099,0000000002,00000001,ランクを設定してください。　０－９９         ,                  ,"
        mXml画面定義.Xml郵便 = "Dummy,郵便番号*:         ,0001,025,0220,0432,0011,0001,0241,00000,0000,郵便　                ,000000001,0000000000000,0000009999999,0000000008,00000000,郵便番号を設定してください。0-9999999 郵便局（上３桁)で検索できます。         ,                  ,"
        mXml画面定義.Xml順位 = "Dummy,順位 :             ,0001,008,0220,0357,0009,0001,0999,00000,0000,順位　　              ,000000001,0000000000000,0000000009999,0000000004,00000000,順位を設定してください。　０－９９９９         ,                  ,"

        ' Check and radio rows hold flag, group caption, X, Y, width and height, then six blocks
        ' of flag, X, Y and label; the converters read entries 1 to 30, so a row needs at least 31
        ' comma-separated parts.
        mXml画面定義.Xmlチェック1 = "Use     ,1,顧客店舗,220,530,590,052,1,152,020,個別店舗  ,1,388,022,店舗合計  ,0,588,024,NotUse    ,0,788,024,NotUse    ,0,588,024,NotUse    ,0,588,024,box6    ,,,"
        mXml画面定義.Xmlチェック2 = "使用禁止,0,顧客店舗,222,400,590,062,1,152,024,個別店舗  ,1,388,024,店舗合計  ,0,588,024,NotUse    ,0,788,024,NotUse    ,0,588,024,NotUse    ,0,588,024,box6    ,,,"

        mXml画面定義.Xmlラジオ1 = "　Use     ,1,集計単位,820,114,190,200,1,040,030,顧客順    ,1,040,070,地区別    ,1,040,110,郵便番号別,1,040,150,ランク別  ,0,588,024,NotUse    ,0,588,024,NotUse  ,,,"
        mXml画面定義.Xmlラジオ2 = "　使用禁止,0,期間指定,020,114,190,300,1,040,040,日 次     ,1,040,080,週        ,1,040,120,月　次    ,1,040,160,４半期    ,1,040,200,年　次    ,1,040,240,期間指定,,,"
        mXml画面定義.Xmlラジオ3 = "　仕様禁止,0,集計順位,820,340,190,240,1,040,030,商品番号  ,1,040,070,日次数量  ,1,040,110,日次金額  ,1,040,150,月次数量  ,1,040,190,月次金額  ,0,060,240,NotUse  ,,,"

        ' Header rows must also split into at least 31 parts, since entries 1 to 30 are copied
        ' into HeaderNm1 to HeaderNm30.
        mXml画面定義.Xml帳票ヘッダーA = "Dummy,日売上,週売上,月売上,9999/99/99,9999/99/99-9999/99/99,9999/99/99-9999/99/99,顧客,顧客名称,売上点数,売上金額,構成比,前年比,売上点数,売上金額,構成比,前年比,売上点数,売上金額,構成比,前年比,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーB = "Dummy,    ,        ,         ,        ,        ,      ,      ,        ,        ,      ,      ,        ,        ,      ,      ,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーC = "Dummy,商品,商品名称,売上数量,売上金額,構成比,前年比,売上数量,売上金額,構成比,前年比,売上数量,売上金額,構成比,前年比,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーD = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xmlプリンター = ""


        ' Append is False, so an existing file at this path is overwritten.
        Dim sw As StreamWriter = New StreamWriter(mstrXml画面定義_File, False, Shift_JIS)

        serializer.Serialize(sw, Me.mXml画面定義)

        sw.Close()

    End Sub
    ''' <summary>
    ''' Splits each definition row on commas and converts it into the global item, check box, radio
    ''' and header arrays, then copies the printer name and splits the command line; the arrays must
    ''' be filled before Shown hands them to the dialog.
    ''' </summary>
    Private Sub subXml_to_項目Data()
        Dim strData() As String

        gudt項目Data(0).mintHome = C_順位

        ' The title row goes into item index 0; its Memo1 becomes the report title used on screen
        ' and in output file names.
        strData = Split(mXml画面定義.Xmlタイトル, ",")
        Call sub各項目定義変換処理(strData, 0)

        strData = Split(mXml画面定義.Xml店舗, ",")
        Call sub各項目定義変換処理(strData, C_店舗)

        strData = Split(mXml画面定義.Xml年月, ",")
        Call sub各項目定義変換処理(strData, C_年月)

        strData = Split(mXml画面定義.Xml日付, ",")
        Call sub各項目定義変換処理(strData, C_日付)

        strData = Split(mXml画面定義.Xml分類, ",")
        Call sub各項目定義変換処理(strData, C_分類)

        strData = Split(mXml画面定義.Xml部門, ",")
        Call sub各項目定義変換処理(strData, C_部門)

        strData = Split(mXml画面定義.Xml商品, ",")
        Call sub各項目定義変換処理(strData, C_商品)

        strData = Split(mXml画面定義.Xml得意先, ",")
        Call sub各項目定義変換処理(strData, C_得意先)

        strData = Split(mXml画面定義.Xml誕生基準日, ",")
        Call sub各項目定義変換処理(strData, C_誕生基準日)

        strData = Split(mXml画面定義.Xml年齢, ",")
        Call sub各項目定義変換処理(strData, C_年齢)

        strData = Split(mXml画面定義.Xml生年月日, ",")
        Call sub各項目定義変換処理(strData, C_生年月日)

        strData = Split(mXml画面定義.Xml地区, ",")
        Call sub各項目定義変換処理(strData, C_地区)

        strData = Split(mXml画面定義.Xmlランク, ",")
        Call sub各項目定義変換処理(strData, C_ランク)
        strData = Split(mXml画面定義.Xml郵便, ",")
        Call sub各項目定義変換処理(strData, C_郵便)


        strData = Split(mXml画面定義.Xml順位, ",")
        Call sub各項目定義変換処理(strData, C_順位)

        ' Check groups 1 and 2, then radio groups 1 to 3, go into their own arrays at the indices
        ' matching their constants.
        strData = Split(mXml画面定義.Xmlチェック1, ",")
        Call subチェックボックス定義変換処理(strData, C_チェック1)

        strData = Split(mXml画面定義.Xmlチェック2, ",")
        Call subチェックボックス定義変換処理(strData, C_チェック2)

        strData = Split(mXml画面定義.Xmlラジオ1, ",")
        Call subラジオボックス定義変換処理(strData, C_ラジオ1)

        strData = Split(mXml画面定義.Xmlラジオ2, ",")
        Call subラジオボックス定義変換処理(strData, C_ラジオ2)

        strData = Split(mXml画面定義.Xmlラジオ3, ",")
        Call subラジオボックス定義変換処理(strData, C_ラジオ3)


        ' Four header rows A to D are converted into header slots 1 to 4.
        strData = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, C_ヘッダー1)

        strData = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, C_ヘッダー2)

        strData = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, C_ヘッダー3)

        strData = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, C_ヘッダー4)

        ' Copies the printer name from the definition into a global.
        gstrPrinterNm = mXml画面定義.Xmlプリンター

        ' mstrCommand was read in Load just before the XML was read, so it is already filled here.
        strData = Split(mstrCommand, ",")
        Call subＣｏｍｍａｎｄ項目定義変換処理(strData)

    End Sub

    ''' <summary>
    ''' Copies at most the first five comma-separated arguments into gudtCommandData slots 1 to 5;
    ''' extra arguments are ignored and missing ones leave the later slots as they were. For example
    ''' "2,A" puts "2" in slot 1 and "A" in slot 2.
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)
        Dim intI As Integer
        '
        For intI = 0 To strData.GetUpperBound(0)
            Select Case intI
                Case 0
                    gudtCommandData(1).mstrConnand = strData(0)
                Case 1
                    gudtCommandData(2).mstrConnand = strData(1)
                Case 2
                    gudtCommandData(3).mstrConnand = strData(2)
                Case 3
                    gudtCommandData(4).mstrConnand = strData(3)
                Case 4
                    gudtCommandData(5).mstrConnand = strData(4)
            End Select

        Next
    End Sub

    ''' <summary>
    ''' Copies entries 1 to 30 of a header row into HeaderNm1 to HeaderNm30 of the given slot; entry
    ''' 0 is skipped, and a row with fewer than 31 parts raises an index error.
    ''' </summary>
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudt帳票ヘッダー項目Data(intI)
            .mstrHeaderNm1 = strData(1)
            .mstrHeaderNm2 = strData(2)
            .mstrHeaderNm3 = strData(3)
            .mstrHeaderNm4 = strData(4)
            .mstrHeaderNm5 = strData(5)
            .mstrHeaderNm6 = strData(6)
            .mstrHeaderNm7 = strData(7)
            .mstrHeaderNm8 = strData(8)
            .mstrHeaderNm9 = strData(9)
            .mstrHeaderNm10 = strData(10)
            .mstrHeaderNm11 = strData(11)
            .mstrHeaderNm12 = strData(12)
            .mstrHeaderNm13 = strData(13)
            .mstrHeaderNm14 = strData(14)
            .mstrHeaderNm15 = strData(15)
            .mstrHeaderNm16 = strData(16)
            .mstrHeaderNm17 = strData(17)
            .mstrHeaderNm18 = strData(18)
            .mstrHeaderNm19 = strData(19)
            .mstrHeaderNm20 = strData(20)
            .mstrHeaderNm21 = strData(21)
            .mstrHeaderNm22 = strData(22)
            .mstrHeaderNm23 = strData(23)
            .mstrHeaderNm24 = strData(24)
            .mstrHeaderNm25 = strData(25)
            .mstrHeaderNm26 = strData(26)
            .mstrHeaderNm27 = strData(27)
            .mstrHeaderNm28 = strData(28)
            .mstrHeaderNm29 = strData(29)
            .mstrHeaderNm30 = strData(30)
        End With

    End Sub

    ''' <summary>
    ''' Copies entries 1 to 30 of a check row into the given check-box slot. The string entries are
    ''' converted implicitly to the Integer and Boolean fields, so "052" becomes 52 and "1" becomes
    ''' True; text that does not convert raises a cast error.
    ''' </summary>
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtチェックボックス項目Data(intI)
            .mintFlag = strData(1)
            .mstrGbxNm = strData(2)
            .mintLocationX = strData(3)
            .mintLocationY = strData(4)
            .mintSizeWidth = strData(5)
            .mintSizeHeight = strData(6)
            .mblnchkNm1Flag = strData(7)
            .mintchkNm1_X = strData(8)
            .mintchkNm1_Y = strData(9)
            .mstrchkNm1 = strData(10)
            .mblnchkNm2Flag = strData(11)
            .mintchkNm2_X = strData(12)
            .mintchkNm2_Y = strData(13)
            .mstrchkNm2 = strData(14)
            .mblnchkNm3Flag = strData(15)
            .mintchkNm3_X = strData(16)
            .mintchkNm3_Y = strData(17)
            .mstrchkNm3 = strData(18)
            .mblnchkNm4Flag = strData(19)
            .mintchkNm4_X = strData(20)
            .mintchkNm4_Y = strData(21)
            .mstrchkNm4 = strData(22)
            .mblnchkNm5Flag = strData(23)
            .mintchkNm5_X = strData(24)
            .mintchkNm5_Y = strData(25)
            .mstrchkNm5 = strData(26)
            .mblnchkNm6Flag = strData(27)
            .mintchkNm6_X = strData(28)
            .mintchkNm6_Y = strData(29)
            .mstrchkNm6 = strData(30)

        End With

    End Sub

    ''' <summary>
    ''' Same field layout and implicit conversions as the check-box converter, written into the
    ''' radio slot instead; mintFlag here is what subCommand_処理 tests.
    ''' </summary>
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtラジオボックス項目Data(intI)
            .mintFlag = strData(1)
            .mstrGbxNm = strData(2)
            .mintLocationX = strData(3)
            .mintLocationY = strData(4)
            .mintSizeWidth = strData(5)
            .mintSizeHeight = strData(6)
            .mblnchkNm1Flag = strData(7)
            .mintchkNm1_X = strData(8)
            .mintchkNm1_Y = strData(9)
            .mstrchkNm1 = strData(10)
            .mblnchkNm2Flag = strData(11)
            .mintchkNm2_X = strData(12)
            .mintchkNm2_Y = strData(13)
            .mstrchkNm2 = strData(14)
            .mblnchkNm3Flag = strData(15)
            .mintchkNm3_X = strData(16)
            .mintchkNm3_Y = strData(17)
            .mstrchkNm3 = strData(18)
            .mblnchkNm4Flag = strData(19)
            .mintchkNm4_X = strData(20)
            .mintchkNm4_Y = strData(21)
            .mstrchkNm4 = strData(22)
            .mblnchkNm5Flag = strData(23)
            .mintchkNm5_X = strData(24)
            .mintchkNm5_Y = strData(25)
            .mstrchkNm5 = strData(26)
            .mblnchkNm6Flag = strData(27)
            .mintchkNm6_X = strData(28)
            .mintchkNm6_Y = strData(29)
            .mstrchkNm6 = strData(30)

        End With

    End Sub

    ''' <summary>
    ''' Copies the 18 entries of an item row into the given item slot with implicit conversion, so a
    ''' flag of "0001" becomes 1 and an InitTo of "0000000099999" becomes 99999. Memo1 keeps its
    ''' trailing spaces; Shown trims the title itself.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudt項目Data(intI)

            .mstrName = strData(1)
            .mintFlag = strData(2)
            .mintKey = strData(3)
            .mintPosX = strData(4)
            .mintPosY = strData(5)
            .mintIndex = strData(6)
            .mintTabStop = strData(7)
            .mintHome = strData(8)
            .mintOrder = strData(9)
            .mintNoteFlag = strData(10)
            .mstrNoteContents = strData(11)
            .mintToTxtFlag = strData(12)
            .mlngInitFrom = strData(13)
            .mlngInitTo = strData(14)
            .mintNnsMaxByte = strData(15)
            .mintCopyFlag = strData(16)
            .mstrMemo1 = strData(17)
            .mstrMemo2 = strData(18)

        End With

    End Sub
    ''' <summary>
    ''' Only the designer initialisation runs here; all setup is done in Load and Shown.
    ''' </summary>
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    ''' <summary>
    ''' Shows a progress message, prepares the save-dialog title, folder, file name and filter on
    ''' the common object, and lets pfcCSV_Write_Main return a status. On status 0 it writes the
    ''' heading lines and then the data rows, and only when both succeed does it show message 27 and
    ''' remember the folder, which FormClosed later saves.
    ''' </summary>
    Private Sub subＣＳＶ書出処理()
        Dim intCSV_Write_Status As Integer

        With gobjCommDB
            If .FncGET_MSG(26, 26) = True Then gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
        End With

        gFrm顧客範囲.CntFP.cntsubFP_Disp(5)

        ' Spaces are stripped from the title, so the dialog title and file name read like
        ' "顧客別売上一覧表ＣＳＶ書出し" and "顧客別売上一覧表_" followed by the program ID and ".csv".
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"

        ' With the setting equal to 1 the dialog opens in the last folder used; otherwise it opens
        ' in the configured fixed folder.
        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If

        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"

        'CSVファイル書込処理
        gobjCommDB.pfcCSV_Write_Main()

        '戻り値取得
        intCSV_Write_Status = gobjCommDB.mintCSV_Write_Status

        '戻り値による処理
        Select Case intCSV_Write_Status
            ' Status 0 means a file was chosen; if the heading or a data row fails, the writers
            ' have already shown message 20, so nothing more is shown here.
            Case 0                  'CSV書込みＯＫ
                If fncCSV_Write_Head() Then
                    If fncCSV_Write_Item() Then
                        'CSVファイルを書き込みました。
                        With gobjCommDB
                            If .FncGET_MSG(27, 27) = True Then gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1 'CSVファイルを書き込みました。"
                        End With
                        gFrm顧客範囲.CntFP.cntsubFP_Disp(5)
                        ' Remembered only after a full successful write, so a failed or cancelled
                        ' write keeps the previous folder.
                        gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path
                    End If
                End If
            Case 1            'OCX共通ダイアログでキャンセル
                With gobjCommDB
                    If .FncGET_MSG(21, 21) = True Then gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1 'キャンセルされました
                End With
                gFrm顧客範囲.CntFP.cntsubFP_Disp(5)
            Case 2      'ファイルオープンエラー
                With gobjCommDB
                    If .FncGET_MSG(22, 22) = True Then gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End With
                gFrm顧客範囲.CntFP.cntsubFP_Disp(5)
            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1 'エラーが発生しました
                End With
                gFrm顧客範囲.CntFP.cntsubFP_Disp(5)
        End Select
        '
    End Sub

    ''' <summary>
    ''' Writes the first line, the space-stripped title followed by the program ID in brackets and a
    ''' line break, then calls fncCSV_Write_Title; it returns True only if both writes succeed.
    ''' </summary>
    Private Function fncCSV_Write_Head() As Boolean
        '
        Dim strString As String
        '
        strString = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(" & gstrPGMID & ")" & vbCrLf
        ' This first write passes False where the title and data rows pass True.
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strString) Then
            If fncCSV_Write_Title() Then
                fncCSV_Write_Head = True
            Else
                fncCSV_Write_Head = False
            End If
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then MsgBox(.mstrMsg_1) 'エラーが発生しました
            End With
            fncCSV_Write_Head = False
        End If
    End Function

    ''' <summary>
    ''' Builds the column-heading line: store, store name, customer and customer name, then
    ''' quantity, amount, share and year-on-year columns for day, week and month. The day label uses
    ''' the date From text with slashes removed; the week and month labels use the ranges left in
    ''' gobj日付管理 by the last, current-year range calculation in sub顧客実行処理.
    ''' </summary>
    Private Function fncCSV_Write_Title() As Boolean
        '
        Dim strString As String

        strString = "店舗,店舗名称,顧客,顧客名称,"

        strString = strString & "日売上＿" & Replace(gFrm顧客範囲.txt日付From.Text, "/", "") & "＿売上点数,"
        strString = strString & "日売上＿" & Replace(gFrm顧客範囲.txt日付From.Text, "/", "") & "＿売上金額,"
        strString = strString & "日売上＿" & Replace(gFrm顧客範囲.txt日付From.Text, "/", "") & "＿構成比,"
        strString = strString & "日売上＿" & Replace(gFrm顧客範囲.txt日付From.Text, "/", "") & "＿前年比,"

        strString = strString & "週売上＿" & gobj日付管理.mintStart週日付 & "-" & gobj日付管理.mintEnd週日付 & "＿売上点数,"
        strString = strString & "週売上＿" & gobj日付管理.mintStart週日付 & "-" & gobj日付管理.mintEnd週日付 & "＿売上金額,"
        strString = strString & "週売上＿" & gobj日付管理.mintStart週日付 & "-" & gobj日付管理.mintEnd週日付 & "＿構成比,"
        strString = strString & "週売上＿" & gobj日付管理.mintStart週日付 & "-" & gobj日付管理.mintEnd週日付 & "＿前年比,"

        strString = strString & "月売上＿" & gobj日付管理.mintStart月日付 & "-" & gobj日付管理.mintEnd月日付 & "＿売上点数,"
        strString = strString & "月売上＿" & gobj日付管理.mintStart月日付 & "-" & gobj日付管理.mintEnd月日付 & "＿売上金額,"
        strString = strString & "月売上＿" & gobj日付管理.mintStart月日付 & "-" & gobj日付管理.mintEnd月日付 & "＿構成比,"
        ' The last heading has no trailing comma, while the data rows written by fncCSV_Write_Item
        ' end with one.
        strString = strString & "月売上＿" & gobj日付管理.mintStart月日付 & "-" & gobj日付管理.mintEnd月日付 & "＿前年比"


        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strString) Then
            fncCSV_Write_Title = True
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then MsgBox(.mstrMsg_1) 'エラーが発生しました
            End With
            fncCSV_Write_Title = False
        End If

        '
    End Function

    ''' <summary>
    ''' Writes one CSV line per row of gdtbMain while advancing the progress bar. For day, week and
    ''' month in turn it writes the quantity, the amount, the amount as a percentage of the matching
    ''' store total in gdtbTenpoTotal, and the amount as a percentage of the previous-year amount.
    ''' It stops at the first failed write and returns False.
    ''' </summary>
    Private Function fncCSV_Write_Item() As Boolean
        '
        Dim strString As String
        Dim i As Integer = 0
        Dim objKeys(0) As Object
        Dim rowFind As DataRow

        ' Progress maximum is the row count; the current value is moved up by one per row.
        gFrm顧客範囲.CntFP.mcntFPintPbar(0) = gdtbMain.Rows.Count
        gFrm顧客範囲.CntFP.mcntFPintPbar(1) = i

        Dim rowData As DataRow
        fncCSV_Write_Item = True
        For Each rowData In gdtbMain.Rows
            i = i + 1
            gFrm顧客範囲.CntFP.mcntFPintPbar(1) = i
            gFrm顧客範囲.CntFP.cntsubFP_Disp(6)

            strString = ""
            ' Rows keyed to store 99999 are the all-store rows built when the store-total box is
            ' checked; they get an empty store code and the label "店舗合計" in place of a store name.
            If (CInt(rowData("TENPO")) = 99999) Then
                strString = strString & ","
                strString = strString & "店舗合計,"
            Else
                strString = strString & rowData("TENPO").ToString & ","
                strString = strString & gFnc店舗名称取得(CInt(rowData("TENPO"))) & ","
            End If

            strString = strString & rowData("KYAKU").ToString & ","
            strString = strString & rowData("NAME").ToString & ","

            strString = strString & rowData("D_KOSU").ToString & ","

            strString = strString & rowData("D_URKEI").ToString & ","
            ' The store-total table is keyed by store code alone, so a 99999 row finds the
            ' all-store total and an ordinary row finds its own store's total.
            objKeys(0) = rowData("TENPO")
            rowFind = gdtbTenpoTotal.Rows.Find(objKeys)

            ' A missing total row, or a zero on either side, prints "0.00" instead of dividing;
            ' otherwise, for example, a day amount of 250 against a store day total of 1000 prints
            ' "25.00".
            If rowFind Is Nothing Then
                strString = strString & Format(0, "###0.00") & ","
            ElseIf (CDec(rowData("D_URKEI")) = 0) Or (CDec(rowFind("D_URKEI")) = 0) Then
                strString = strString & Format(0, "###0.00") & ","
            Else
                strString = strString & Format((CDec(rowData("D_URKEI")) / CDec(rowFind("D_URKEI"))) * 100, "###0.00") & ","
            End If


            ' Year-on-year compares with the Z column of the same row: 250 now against 200 a year
            ' earlier prints "125.00", and a zero on either side prints "0.00".
            If (CDec(rowData("D_URKEI")) = 0) Or CDec(rowData("ZD_URKEI")) = 0 Then
                strString = strString & Format(0, "###0.00") & ","
            Else
                strString = strString & Format((CDec(rowData("D_URKEI")) / CDec(rowData("ZD_URKEI"))) * 100, "###0.00") & ","
            End If


            strString = strString & rowData("W_KOSU").ToString & ","

            strString = strString & rowData("W_URKEI").ToString & ","
            ' The same store lookup is repeated for the week figures.
            objKeys(0) = rowData("TENPO")
            rowFind = gdtbTenpoTotal.Rows.Find(objKeys)

            If rowFind Is Nothing Then
                strString = strString & Format(0, "###0.00") & ","
            ElseIf (CDec(rowData("W_URKEI")) = 0) Or (CDec(rowFind("W_URKEI")) = 0) Then
                strString = strString & Format(0, "###0.00") & ","
            Else
                strString = strString & Format((CDec(rowData("W_URKEI")) / CDec(rowFind("W_URKEI"))) * 100, "###0.00") & ","
            End If


            If (CDec(rowData("W_URKEI")) = 0) Or CDec(rowData("ZW_URKEI")) = 0 Then
                strString = strString & Format(0, "###0.00") & ","
            Else
                strString = strString & Format((CDec(rowData("W_URKEI")) / CDec(rowData("ZW_URKEI"))) * 100, "###0.00") & ","
            End If

            strString = strString & rowData("M_KOSU").ToString & ","

            strString = strString & rowData("M_URKEI").ToString & ","
            ' And again for the month figures.
            objKeys(0) = rowData("TENPO")
            rowFind = gdtbTenpoTotal.Rows.Find(objKeys)

            If rowFind Is Nothing Then
                strString = strString & Format(0, "###0.00") & ","
            ElseIf (CDec(rowData("M_URKEI")) = 0) Or (CDec(rowFind("M_URKEI")) = 0) Then
                strString = strString & Format(0, "###0.00") & ","
            Else
                strString = strString & Format((CDec(rowData("M_URKEI")) / CDec(rowFind("M_URKEI"))) * 100, "###0.00") & ","
            End If


            If (CDec(rowData("M_URKEI")) = 0) Or CDec(rowData("ZM_URKEI")) = 0 Then
                strString = strString & Format(0, "###0.00") & ","
            Else
                strString = strString & Format((CDec(rowData("M_URKEI")) / CDec(rowData("ZM_URKEI"))) * 100, "###0.00") & ","
            End If

            ' An empty Then branch means the loop just goes on to the next row after a successful
            ' write.
            If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strString) Then


            Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then MsgBox(.mstrMsg_1) 'エラーが発生しました
                End With
                fncCSV_Write_Item = False
                Exit For
            End If


        Next

        '
    End Function

    ''' <summary>
    ''' Rebuilds the gdtbMain schema for the chosen grouping: Reset removes the old columns and key
    ''' so the key can change between runs. Grouping 1 keys on store and customer; groupings 2, 3
    ''' and 4 add area, postal code or rank between them. The same columns then follow for every
    ''' grouping, and all numbers default to 0 so the accumulation code can add to new rows
    ''' directly.
    ''' </summary>
    Private Sub subMainDataTable_Set()
        Dim colPrimary(1) As DataColumn, colPrimary2(2) As DataColumn
        gdtbMain.Reset()
        gdtbMain.Clear()

        ' If gintRbnFlag1 is 0 no case matches and no key columns are added.
        Select Case gintRbnFlag1
            Case 1
                colPrimary(0) = gdtbMain.Columns.Add("TENPO", GetType(System.Int32))
                colPrimary(1) = gdtbMain.Columns.Add("KYAKU", GetType(System.Int64))

                gdtbMain.Columns("TENPO").DefaultValue = 0
                gdtbMain.Columns("KYAKU").DefaultValue = 0

                ' Primary keys let subRowData_Syori find the row for a key with Rows.Find; the key
                ' values must be given in this column order.
                gdtbMain.PrimaryKey = colPrimary

            Case 2
                colPrimary2(0) = gdtbMain.Columns.Add("TENPO", GetType(System.Int32))
                colPrimary2(1) = gdtbMain.Columns.Add("CHIKU", GetType(System.Int32))
                colPrimary2(2) = gdtbMain.Columns.Add("KYAKU", GetType(System.Int64))

                gdtbMain.Columns("TENPO").DefaultValue = 0
                gdtbMain.Columns("CHIKU").DefaultValue = 0
                gdtbMain.Columns("KYAKU").DefaultValue = 0
                gdtbMain.PrimaryKey = colPrimary2

            Case 3
                colPrimary2(0) = gdtbMain.Columns.Add("TENPO", GetType(System.Int32))
                colPrimary2(1) = gdtbMain.Columns.Add("ZIPCD", GetType(System.Int32))
                colPrimary2(2) = gdtbMain.Columns.Add("KYAKU", GetType(System.Int64))

                gdtbMain.Columns("TENPO").DefaultValue = 0
                gdtbMain.Columns("ZIPCD").DefaultValue = 0
                gdtbMain.Columns("KYAKU").DefaultValue = 0
                gdtbMain.PrimaryKey = colPrimary2
            Case 4
                colPrimary2(0) = gdtbMain.Columns.Add("TENPO", GetType(System.Int32))
                colPrimary2(1) = gdtbMain.Columns.Add("RANK", GetType(System.Int32))
                colPrimary2(2) = gdtbMain.Columns.Add("KYAKU", GetType(System.Int64))

                gdtbMain.Columns("TENPO").DefaultValue = 0
                gdtbMain.Columns("RANK").DefaultValue = 0
                gdtbMain.Columns("KYAKU").DefaultValue = 0
                gdtbMain.PrimaryKey = colPrimary2
        End Select


        ' Customer name is filled from the customer master when a row is inserted by
        ' subMain_Insert.
        gdtbMain.Columns.Add("NAME", GetType(System.String))
        gdtbMain.Columns("NAME").DefaultValue = ""

        ' RANKING is filled by sub順位作成 after sorting.
        gdtbMain.Columns.Add("RANKING", GetType(System.Int32))
        gdtbMain.Columns("RANKING").DefaultValue = 0


        ' D, W and M hold current-year day, week and month quantity (KOSU) and amount (URKEI); the
        ' Z-prefixed columns below hold the same figures for the previous year.
        gdtbMain.Columns.Add("D_KOSU", GetType(System.Decimal))
        gdtbMain.Columns("D_KOSU").DefaultValue = 0

        gdtbMain.Columns.Add("D_URKEI", GetType(System.Decimal))
        gdtbMain.Columns("D_URKEI").DefaultValue = 0

        gdtbMain.Columns.Add("W_KOSU", GetType(System.Decimal))
        gdtbMain.Columns("W_KOSU").DefaultValue = 0

        gdtbMain.Columns.Add("W_URKEI", GetType(System.Decimal))
        gdtbMain.Columns("W_URKEI").DefaultValue = 0

        gdtbMain.Columns.Add("M_KOSU", GetType(System.Decimal))
        gdtbMain.Columns("M_KOSU").DefaultValue = 0

        gdtbMain.Columns.Add("M_URKEI", GetType(System.Decimal))
        gdtbMain.Columns("M_URKEI").DefaultValue = 0

        '//前年実績用
        gdtbMain.Columns.Add("ZD_KOSU", GetType(System.Decimal))
        gdtbMain.Columns("ZD_KOSU").DefaultValue = 0

        gdtbMain.Columns.Add("ZD_URKEI", GetType(System.Decimal))
        gdtbMain.Columns("ZD_URKEI").DefaultValue = 0

        gdtbMain.Columns.Add("ZW_KOSU", GetType(System.Decimal))
        gdtbMain.Columns("ZW_KOSU").DefaultValue = 0

        gdtbMain.Columns.Add("ZW_URKEI", GetType(System.Decimal))
        gdtbMain.Columns("ZW_URKEI").DefaultValue = 0

        gdtbMain.Columns.Add("ZM_KOSU", GetType(System.Decimal))
        gdtbMain.Columns("ZM_KOSU").DefaultValue = 0

        gdtbMain.Columns.Add("ZM_URKEI", GetType(System.Decimal))
        gdtbMain.Columns("ZM_URKEI").DefaultValue = 0

    End Sub

    ''' <summary>
    ''' Defines the per-store total table keyed by store code, holding current-year day, week and
    ''' month amounts that serve as the denominators for the share columns in the CSV.
    ''' </summary>
    Private Sub subTenpoTotalDataTable_Set()
        Dim colPrimary(0) As DataColumn

        ' Called once from Load; sub顧客実行処理 later clears only the rows, so the columns and key stay
        ' in place between runs.
        gdtbTenpoTotal.Clear()


        colPrimary(0) = gdtbTenpoTotal.Columns.Add("TENPO", GetType(System.Int32))

        gdtbTenpoTotal.Columns("TENPO").DefaultValue = 0

        gdtbTenpoTotal.PrimaryKey = colPrimary

        gdtbTenpoTotal.Columns.Add("D_URKEI", GetType(System.Decimal))
        gdtbTenpoTotal.Columns("D_URKEI").DefaultValue = 0


        gdtbTenpoTotal.Columns.Add("W_URKEI", GetType(System.Decimal))
        gdtbTenpoTotal.Columns("W_URKEI").DefaultValue = 0


        gdtbTenpoTotal.Columns.Add("M_URKEI", GetType(System.Decimal))
        gdtbTenpoTotal.Columns("M_URKEI").DefaultValue = 0

    End Sub

    ''' <summary>
    ''' Feeds every row of the aggregate form's output table into subRowData_Syori with the given
    ''' type; types 1 to 3 are current-year day, week and month and 4 to 6 the previous-year ones.
    ''' Any other value does nothing.
    ''' </summary>
    Private Sub subdtbData_To_dtbMain_Syori(ByVal Type As Integer)

        Dim intI, intCnt As Integer

        With gFrm集計明細
            Select Case Type
                Case 1
                    intCnt = .gudtOutTable_1.Rows.Count
                    For intI = 0 To intCnt - 1
                        Call subRowData_Syori(1, .gudtOutTable_1.Rows(intI))
                    Next
                    '
                Case 2
                    intCnt = .gudtOutTable_1.Rows.Count
                    For intI = 0 To intCnt - 1
                        Call subRowData_Syori(2, .gudtOutTable_1.Rows(intI))
                    Next
                    '
                Case 3
                    intCnt = .gudtOutTable_1.Rows.Count
                    For intI = 0 To intCnt - 1
                        Call subRowData_Syori(3, .gudtOutTable_1.Rows(intI))
                    Next
                    '
                Case 4
                    intCnt = .gudtOutTable_1.Rows.Count
                    For intI = 0 To intCnt - 1
                        Call subRowData_Syori(4, .gudtOutTable_1.Rows(intI))
                    Next
                    '
                Case 5
                    intCnt = .gudtOutTable_1.Rows.Count
                    For intI = 0 To intCnt - 1
                        Call subRowData_Syori(5, .gudtOutTable_1.Rows(intI))
                    Next
                    '
                Case 6
                    intCnt = .gudtOutTable_1.Rows.Count
                    For intI = 0 To intCnt - 1
                        Call subRowData_Syori(6, .gudtOutTable_1.Rows(intI))
                    Next
                    '
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Copies one aggregate row into gItemData and adds its figures into gdtbMain and, for
    ''' current-year types, into gdtbTenpoTotal. It does this once under the row's own store when
    ''' the individual-store box is checked and again under store 99999 when the store-total box is
    ''' checked. For example, customer 5 at store 3 selling 100 with both boxes checked adds 100 to
    ''' rows (3, 5) and (99999, 5) and to store totals 3 and 99999.
    ''' </summary>
    Private Sub subRowData_Syori(ByVal intTYpe As Integer, ByVal dROW As DataRow)
        Dim objKeys(2) As Object, objKeys2(1) As Object
        Dim rowFind As DataRow
        Dim objKeys_T(0) As Object

        ' Read first because both passes below use it; the all-store pass then overwrites it with
        ' 99999, so that pass must stay second.
        gItemData.intTENPO = CInt(dROW("GTENPO"))

        ' The caller passes only types 1 to 6, so this block runs for every row it sends.
        If intTYpe >= 1 And intTYpe <= 6 Then
            Select Case gintRbnFlag1
                Case 1
                    ' The grouping column read from the row must match the key columns that
                    ' subMainDataTable_Set created for the same gintRbnFlag1.
                    gItemData.lngKyaku = CLng(dROW("GKAYKU"))
                Case 2
                    gItemData.intChiku = CInt(dROW("GCHIKU"))
                    gItemData.lngKyaku = CLng(dROW("GKAYKU"))
                Case 3
                    gItemData.intZipcd = CInt(dROW("GZIP"))
                    gItemData.lngKyaku = CLng(dROW("GKAYKU"))
                Case 4
                    gItemData.intRank = CInt(dROW("GRANK"))
                    gItemData.lngKyaku = CLng(dROW("GKAYKU"))
            End Select
            gItemData.decKosu = CDec(dROW("URIALL_KOSU"))


        End If

        ' Amounts are read for all types; the quantity above is read inside the type check.
        gItemData.decUrkei = CDec(dROW("URIALL_URKEI"))

        ' Per-store pass, only when the individual-store box was checked at the start of the run.
        If gblnItemTenpo = True Then
            Select Case gintRbnFlag1
                Case 1
                    objKeys2(0) = gItemData.intTENPO
                    objKeys2(1) = gItemData.lngKyaku
                    ' Grouping 1 has a two-column key, so it uses the two-element key array; the
                    ' other groupings use the three-element one in store, grouping column,
                    ' customer order.
                    rowFind = gdtbMain.Rows.Find(objKeys2)

                    ' A missing key inserts a new row already carrying these figures; an existing
                    ' row has the figures added to it.
                    If rowFind Is Nothing Then

                        Call subMain_Insert(intTYpe)

                    Else
                        Call subMain_Update(intTYpe, rowFind)
                    End If
                Case 2

                    objKeys(0) = gItemData.intTENPO
                    objKeys(1) = gItemData.intChiku
                    objKeys(2) = gItemData.lngKyaku

                    rowFind = gdtbMain.Rows.Find(objKeys)

                    If rowFind Is Nothing Then

                        Call subMain_Insert(intTYpe)

                    Else
                        Call subMain_Update(intTYpe, rowFind)
                    End If
                Case 3
                    objKeys(0) = gItemData.intTENPO
                    objKeys(1) = gItemData.intZipcd
                    objKeys(2) = gItemData.lngKyaku

                    rowFind = gdtbMain.Rows.Find(objKeys)

                    If rowFind Is Nothing Then
                        Call subMain_Insert(intTYpe)
                    Else
                        Call subMain_Update(intTYpe, rowFind)
                    End If
                Case 4
                    objKeys(0) = gItemData.intTENPO
                    objKeys(1) = gItemData.intRank
                    objKeys(2) = gItemData.lngKyaku

                    rowFind = gdtbMain.Rows.Find(objKeys)

                    If rowFind Is Nothing Then
                        Call subMain_Insert(intTYpe)
                    Else
                        Call subMain_Update(intTYpe, rowFind)
                    End If
            End Select

            ' Only current-year types update the store totals, so the share columns compare
            ' current-year amounts with current-year totals.
            Select Case intTYpe
                Case 1, 2, 3
                    objKeys_T(0) = gItemData.intTENPO
                    rowFind = gdtbTenpoTotal.Rows.Find(objKeys_T)

                    If rowFind Is Nothing Then
                        Call subTenpoTotal_Insert(intTYpe)
                    Else
                        Call subTenpoTotal_Update(intTYpe, rowFind)
                    End If
            End Select
        End If


        ' All-store pass, only when the store-total box was checked; with neither box checked this
        ' row adds nothing.
        If gblnAllTenpo = True Then

            ' Store 99999 is the code the CSV writer labels as the store total; gItemData is
            ' global and is overwritten by the next row.
            gItemData.intTENPO = 99999

            Select Case gintRbnFlag1
                Case 1
                    objKeys2(0) = gItemData.intTENPO
                    objKeys2(1) = gItemData.lngKyaku
                    rowFind = gdtbMain.Rows.Find(objKeys2)

                    If rowFind Is Nothing Then

                        Call subMain_Insert(intTYpe)

                    Else
                        Call subMain_Update(intTYpe, rowFind)
                    End If
                Case 2

                    objKeys(0) = gItemData.intTENPO
                    objKeys(1) = gItemData.intChiku
                    objKeys(2) = gItemData.lngKyaku

                    rowFind = gdtbMain.Rows.Find(objKeys)

                    If rowFind Is Nothing Then

                        Call subMain_Insert(intTYpe)

                    Else
                        Call subMain_Update(intTYpe, rowFind)
                    End If
                Case 3
                    objKeys(0) = gItemData.intTENPO
                    objKeys(1) = gItemData.intZipcd
                    objKeys(2) = gItemData.lngKyaku

                    rowFind = gdtbMain.Rows.Find(objKeys)

                    If rowFind Is Nothing Then
                        Call subMain_Insert(intTYpe)
                    Else
                        Call subMain_Update(intTYpe, rowFind)
                    End If
                Case 4
                    objKeys(0) = gItemData.intTENPO
                    objKeys(1) = gItemData.intRank
                    objKeys(2) = gItemData.lngKyaku

                    rowFind = gdtbMain.Rows.Find(objKeys)

                    If rowFind Is Nothing Then
                        Call subMain_Insert(intTYpe)
                    Else
                        Call subMain_Update(intTYpe, rowFind)
                    End If
            End Select

            Select Case intTYpe
                Case 1, 2, 3
                    objKeys_T(0) = gItemData.intTENPO
                    rowFind = gdtbTenpoTotal.Rows.Find(objKeys_T)

                    If rowFind Is Nothing Then
                        Call subTenpoTotal_Insert(intTYpe)
                    Else
                        Call subTenpoTotal_Update(intTYpe, rowFind)
                    End If
            End Select
        End If


    End Sub

    ''' <summary>
    ''' Creates a gdtbMain row for the key held in gItemData, fills the customer name from the
    ''' customer master, sets the grouping column, accumulates the figures through subMain_Update
    ''' and only then adds the row, so the primary key is complete when the row enters the table.
    ''' </summary>
    Private Sub subMain_Insert(ByVal intType As Integer)
        Dim rowNew As DataRow

        ' The customer master lookup is keyed by company and customer code held in gItemData.
        With gobjKmf
            .sub顧客_Clear_All()
            .mintKaisya = gintIni会社

            .mlngCd = gItemData.lngKyaku
        End With

        rowNew = gdtbMain.NewRow()
        rowNew("TENPO") = gItemData.intTENPO

        rowNew("KYAKU") = gItemData.lngKyaku

        ' When the lookup fails the name stays at its default empty string.
        If gobjKmf.fncKmf_Check = True Then
            rowNew("NAME") = gobjKmf.mstrKmf_Name
        End If

        ' The grouping column is set only for groupings 2 to 4, which are the ones that have it;
        ' grouping 1 has no extra column.
        Select Case gintRbnFlag1
            Case 1

            Case 2
                rowNew("CHIKU") = gItemData.intChiku

            Case 3
                rowNew("ZIPCD") = gItemData.intZipcd
            Case 4
                rowNew("RANK") = gItemData.intRank


        End Select

        ' Works on the detached row, so the figures are in place before Rows.Add.
        Call subMain_Update(intType, rowNew)

        gdtbMain.Rows.Add(rowNew)

    End Sub

    ''' <summary>
    ''' Adds gItemData's quantity and amount to the column pair chosen by type; it works the same on
    ''' a row already in the table and on a new row not yet added, and any other type leaves the row
    ''' unchanged.
    ''' </summary>
    Private Sub subMain_Update(ByVal intType As Integer, ByVal rowFind As DataRow)

        Select Case intType

            Case 1      '//日売上集計

                rowFind("D_KOSU") = CDec(rowFind("D_KOSU")) + gItemData.decKosu
                rowFind("D_URKEI") = CDec(rowFind("D_URKEI")) + gItemData.decUrkei

            Case 2      '//週売上集計

                rowFind("W_KOSU") = CDec(rowFind("W_KOSU")) + gItemData.decKosu
                rowFind("W_URKEI") = CDec(rowFind("W_URKEI")) + gItemData.decUrkei

            Case 3      '//月売上集計

                rowFind("M_KOSU") = CDec(rowFind("M_KOSU")) + gItemData.decKosu
                rowFind("M_URKEI") = CDec(rowFind("M_URKEI")) + gItemData.decUrkei
            Case 4      '//日売上集計(前年)

                rowFind("ZD_KOSU") = CDec(rowFind("ZD_KOSU")) + gItemData.decKosu
                rowFind("ZD_URKEI") = CDec(rowFind("ZD_URKEI")) + gItemData.decUrkei

            Case 5      '//週売上集計(前年)

                rowFind("ZW_KOSU") = CDec(rowFind("ZW_KOSU")) + gItemData.decKosu
                rowFind("ZW_URKEI") = CDec(rowFind("ZW_URKEI")) + gItemData.decUrkei

            Case 6      '//月売上集計(前年)

                rowFind("ZM_KOSU") = CDec(rowFind("ZM_KOSU")) + gItemData.decKosu
                rowFind("ZM_URKEI") = CDec(rowFind("ZM_URKEI")) + gItemData.decUrkei

        End Select

    End Sub

    ''' <summary>
    ''' Creates a store-total row for gItemData.intTENPO, adds the current amount through
    ''' subTenpoTotal_Update and then adds it to the table.
    ''' </summary>
    Private Sub subTenpoTotal_Insert(ByVal intType As Integer)
        Dim rowNew As DataRow

        rowNew = gdtbTenpoTotal.NewRow()
        rowNew("TENPO") = gItemData.intTENPO

        Call subTenpoTotal_Update(intType, rowNew)

        gdtbTenpoTotal.Rows.Add(rowNew)

    End Sub

    ''' <summary>
    ''' Adds the amount to the day, week or month total for types 1 to 3; the previous-year types
    ''' are ignored.
    ''' </summary>
    Private Sub subTenpoTotal_Update(ByVal intType As Integer, ByVal rowFind As DataRow)

        Select Case intType


            Case 1      '//日売上集計

                rowFind("D_URKEI") = CDec(rowFind("D_URKEI")) + gItemData.decUrkei

            Case 2      '//週売上集計

                rowFind("W_URKEI") = CDec(rowFind("W_URKEI")) + gItemData.decUrkei

            Case 3      '//月売上集計

                rowFind("M_URKEI") = CDec(rowFind("M_URKEI")) + gItemData.decUrkei
        End Select

    End Sub

    ''' <summary>
    ''' Receives the number of the function key pressed in the dialog. It resets the progress bar
    ''' and message, reads the grouping radio into gintRbnFlag1 and rebuilds the gdtbMain schema,
    ''' then opens settings, closes, or runs the report and shows, prints, writes a PDF or writes a
    ''' CSV.
    ''' </summary>
    Private Sub gFrm顧客範囲_Out(ByVal e As Integer)
        '---定数----
        Dim objPrintFrm As New mFrmRptPrint

        Dim objMatFrm As FrmMT2171_設定
        Dim intRet As Integer

        '------------------
        With gFrm顧客範囲

            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)

            ' Stays 0 when no grouping radio is checked.
            gintRbnFlag1 = 0 '店舗名称用フラグ

            If gFrm顧客範囲.rbn1_1.Checked Then
                gintRbnFlag1 = 1
            ElseIf gFrm顧客範囲.rbn1_2.Checked Then
                gintRbnFlag1 = 2
            ElseIf gFrm顧客範囲.rbn1_3.Checked Then
                gintRbnFlag1 = 3
            ElseIf gFrm顧客範囲.rbn1_4.Checked Then
                gintRbnFlag1 = 4
            End If
            '-----画面データをデータテーブルに移す処理---


            Call subMainDataTable_Set()


            ' The schema was rebuilt just above with the current grouping, before any action that
            ' fills gdtbMain.
            Select Case e
                Case C_F設定     '設定

                    objMatFrm = New FrmMT2171_設定()
                    ' The settings form is shown modally and disposed before the function panel is
                    ' redrawn.
                    objMatFrm.ShowDialog()
                    objMatFrm.Dispose()
                    objMatFrm = Nothing

                    .CntFP.cntsubFP_Disp(1)

                Case C_F終了    '終了
                    ' The staff number may have been changed in the dialog; copying it back first
                    ' lets FormClosed save it.
                    glngIni担当者 = .glngIni担当者
                    .Close()
                    Me.Close()

                Case C_F印刷  '表示

                    ' The report runs only when the input checks pass, and output is shown only
                    ' when the run left rows.
                    If fnc実行条件チェック() Then

                        Call sub顧客実行処理()

                        If mdecRec_Cnt > 0 Then
                            gintPrintType = 1
                            objPrintFrm.ShowDialog()
                            objPrintFrm.Dispose()
                            objPrintFrm = Nothing
                        End If
                    End If


                Case C_F即印刷
                    If fnc実行条件チェック() Then

                        Call sub顧客実行処理()

                        If mdecRec_Cnt > 0 Then
                            With gobjCommDB
                                ' Message 24 is shown and the panel refreshed before printing,
                                ' message 25 after, so the user sees progress while the modal
                                ' print form runs.
                                If .FncGET_MSG(24, 24) = True Then

                                    gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrm顧客範囲.CntFP.cntsubFP_Disp(5)
                            gFrm顧客範囲.CntFP.Refresh()


                            gintPrintType = 2

                            objPrintFrm.ShowDialog()
                            objPrintFrm.Dispose()
                            objPrintFrm = Nothing
                            '印刷処理を終了しました。
                            With gobjCommDB
                                If .FncGET_MSG(25, 25) = True Then

                                    gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrm顧客範囲.CntFP.cntsubFP_Disp(5)
                            gFrm顧客範囲.CntFP.Refresh()

                        End If
                    End If

                Case C_FＰＤＦ
                    If fnc実行条件チェック() Then

                        Call sub顧客実行処理()

                        If mdecRec_Cnt > 0 Then
                            With gobjCommDB
                                If .FncGET_MSG(28, 28) = True Then

                                    gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrm顧客範囲.CntFP.cntsubFP_Disp(5)

                            ' The PDF save dialog runs first; the print form is opened in PDF mode
                            ' only when the returned status is 0.
                            intRet = fncPDFFile_Out()
                            If intRet = 0 Then
                                gintPrintType = 3
                                objPrintFrm.ShowDialog()
                                objPrintFrm.Dispose()
                                objPrintFrm = Nothing
                            End If
                        Else

                            'データがありませんでした。
                            With gobjCommDB

                                ' With no rows sub顧客実行処理 has already shown message 15, so the
                                ' footer message is cleared here.
                                gFrm顧客範囲.CntFP.mcntFPstrMsg = ""
                            End With
                            .CntFP.cntsubFP_Disp(5)

                        End If
                    End If

                Case C_FＣＳＶ
                    If fnc実行条件チェック() Then

                        Call sub顧客実行処理()

                        If mdecRec_Cnt > 0 Then

                            ' CSV output is written only when the run produced rows; otherwise the
                            ' footer message is cleared below.
                            Call subＣＳＶ書出処理()


                        Else

                            .CntFP.mcntFPstrMsg = ""

                            .CntFP.cntsubFP_Disp(5)

                        End If
                    End If

            End Select
        End With
        e = 0

    End Sub

    ''' <summary>
    ''' Returns False with message 17 when the dialog reports an input error or when neither store
    ''' box is checked; without either box, subRowData_Syori would add no figures at all.
    ''' </summary>
    Private Function fnc実行条件チェック() As Boolean

        fnc実行条件チェック = True

        With gFrm顧客範囲

            If .mblnERR_On = True Then

                '入力状態に誤りが有ります。
                With gobjCommDB
                    If .FncGET_MSG(17, 17) = True Then

                        gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                fnc実行条件チェック = False
                Exit Function
            End If

            ' The two boxes are chk1_1 (individual store) and chk1_2 (store total).
            If Not (.chk1_1.Checked = True Or .chk1_2.Checked = True) Then


                With gobjCommDB
                    If .FncGET_MSG(17, 17) = True Then
                        gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                fnc実行条件チェック = False
                Exit Function
            End If

        End With

    End Function
    ''' <summary>
    ''' Resets the aggregate form's parameters and sets grouping, fetch flags, an index hint and the
    ''' filter ranges from the dialog's text boxes. subPara_new clears everything, so this must run
    ''' before each of the six aggregate runs, and the caller sets the date range afterwards. A
    ''' range left at its full span (From 0 and To at or above the maximum) adds no filter.
    ''' </summary>
    Private Sub sub集計明細_共通項目作成()
        Dim intFromWk As Integer
        Dim intToWk As Integer

        With gFrm集計明細

            .subPara_new()                          'すべてクリアにする必要がある
            .gintDataTableNo = 1 'サイズクリア
            .gintBaraType = C_基本
            .gblnFrmDisp = True
            .gintTanaDate = 0

            ' Minimised so the aggregate form does not take over the screen while it runs modally.
            .WindowState = System.Windows.Forms.FormWindowState.Minimized


            '初期の通常条件

            .gPara基本(3).intGroup = 0

            ' Grouping 1 groups by customer only (parameter 12); groupings 2, 3 and 4 group first
            ' by area (22), postal code (25) or rank (24) and then by customer.
            Select Case gintRbnFlag1

                Case 1
                    .gPara基本(12).intGroup = 1
                Case 2
                    .gPara基本(22).intGroup = 1
                    .gPara基本(12).intGroup = 2
                Case 3
                    .gPara基本(25).intGroup = 1
                    .gPara基本(12).intGroup = 2
                Case 4
                    .gPara基本(24).intGroup = 1
                    .gPara基本(12).intGroup = 2
            End Select


            ' Turns on the fetch flag for parameter 51 and detail items 1 and 4.
            .gPara取得(51).blnGetFlag = True

            .gPara明細(1).blnGetFlag = True
            .gPara明細(4).blnGetFlag = True


            ' Passed unchanged as hint text for slot 4.
            .gParaヒント(4).strHinto = " /*+ INDEX(urtzm urtzm_idx_1) */ "

            ' With a configured store, the filter is fixed to that single store; otherwise the
            ' text box range is used unless it is the full 0 to 99999 span.
            If gudt項目Data(C_店舗).mintFlag = 1 Then
                If gintIni処理店舗 = 99999 Then
                    If CLng(gFrm顧客範囲.txt店舗From.Text) = 0 And _
                       CLng(gFrm顧客範囲.txt店舗To.Text) >= 99999 Then
                        .gPara基本(3).blnWhereFlag = False
                    Else
                        .gPara基本(3).blnWhereFlag = True
                        .gPara基本(3).lngFrom = CLng(gFrm顧客範囲.txt店舗From.Text)

                        .gPara基本(3).lngTo = CLng(gFrm顧客範囲.txt店舗To.Text)
                    End If
                Else
                    .gPara基本(3).blnWhereFlag = True
                    .gPara基本(3).lngFrom = gintIni処理店舗
                    .gPara基本(3).lngTo = gintIni処理店舗
                End If
            End If

            ' The date filter is always on; the caller supplies its From and To for each run.
            .gPara基本(1).blnWhereFlag = True

            ' For example classification 0 to 9999 adds no filter, while 10 to 20 filters to
            ' 10..20.
            If gudt項目Data(C_分類).mintFlag = 1 Then
                If CLng(gFrm顧客範囲.txt分類From.Text) = 0 And _
                CLng(gFrm顧客範囲.txt分類To.Text) >= 9999 Then
                Else

                    .gPara基本(5).blnWhereFlag = True
                    .gPara基本(5).lngFrom = CLng(gFrm顧客範囲.txt分類From.Text)
                    .gPara基本(5).lngTo = CLng(gFrm顧客範囲.txt分類To.Text)
                End If
            End If

            If gudt項目Data(C_部門).mintFlag = 1 Then
                If CLng(gFrm顧客範囲.txt部門From.Text) = 0 And _
                        CLng(gFrm顧客範囲.txt部門To.Text) >= 9999 Then
                Else

                    .gPara基本(6).blnWhereFlag = True
                    .gPara基本(6).lngFrom = CLng(gFrm顧客範囲.txt部門From.Text)
                    .gPara基本(6).lngTo = CLng(gFrm顧客範囲.txt部門To.Text)
                End If
            End If
            ' Product and customer limits are 13 digits, which still fit in a Long.
            If gudt項目Data(C_商品).mintFlag = 1 Then
                If CLng(gFrm顧客範囲.txt商品From.Text) = 0 And _
                        CLng(gFrm顧客範囲.txt商品To.Text) >= 9999999999999 Then
                Else

                    .gPara基本(10).blnWhereFlag = True
                    .gPara基本(10).lngFrom = CLng(gFrm顧客範囲.txt商品From.Text)
                    .gPara基本(10).lngTo = CLng(gFrm顧客範囲.txt商品To.Text)
                End If
            End If


            If gudt項目Data(C_得意先).mintFlag = 1 Then
                If CLng(gFrm顧客範囲.txt得意先From.Text) = 0 And _
                        CLng(gFrm顧客範囲.txt得意先To.Text) >= 9999999999999 Then
                Else

                    .gPara基本(12).blnWhereFlag = True
                    .gPara基本(12).lngFrom = CLng(gFrm顧客範囲.txt得意先From.Text)
                    .gPara基本(12).lngTo = CLng(gFrm顧客範囲.txt得意先To.Text)
                End If
            End If

            ' The age item filters on the birth-date From and To boxes with slashes removed, as
            ' 8-digit numbers.
            If gudt項目Data(C_年齢).mintFlag = 1 Then
                If CLng(Replace(gFrm顧客範囲.txt生年月日From.Text, "/", "")) = 0 And _
                        CLng(Replace(gFrm顧客範囲.txt生年月日To.Text, "/", "")) >= 99999999 Then
                Else
                    .gPara基本(23).blnWhereFlag = True
                    .gPara基本(23).lngFrom = CLng(Replace(gFrm顧客範囲.txt生年月日From.Text, "/", ""))

                    .gPara基本(23).lngTo = CLng(Replace(gFrm顧客範囲.txt生年月日To.Text, "/", ""))
                End If
            End If

            If gudt項目Data(C_地区).mintFlag = 1 Then
                If CLng(gFrm顧客範囲.txt地区From.Text) = 0 And _
                        CLng(gFrm顧客範囲.txt地区To.Text) >= 99999 Then
                Else
                    .gPara基本(22).blnWhereFlag = True
                    .gPara基本(22).lngFrom = CLng(gFrm顧客範囲.txt地区From.Text)

                    .gPara基本(22).lngTo = CLng(gFrm顧客範囲.txt地区To.Text)
                End If
            End If

            If gudt項目Data(C_ランク).mintFlag = 1 Then
                If CLng(gFrm顧客範囲.txtランクFrom.Text) = 0 And _
                        CLng(gFrm顧客範囲.txtランクto.Text) >= 99 Then
                Else
                    .gPara基本(24).blnWhereFlag = True
                    .gPara基本(24).lngFrom = CLng(gFrm顧客範囲.txtランクFrom.Text)
                    .gPara基本(24).lngTo = CLng(gFrm顧客範囲.txtランクto.Text)
                End If
            End If

            If gudt項目Data(C_郵便).mintFlag = 1 Then
                ' Hyphens are removed before conversion, so "123-4567" becomes 1234567; 0 to
                ' 9999999 or more adds no filter.
                intFromWk = CInt(Replace(gFrm顧客範囲.txt郵便From.Text, "-", ""))
                intToWk = CInt(Replace(gFrm顧客範囲.txt郵便To.Text, "-", ""))
                If intFromWk = 0 And intToWk >= 9999999 Then
                Else

                    .gPara基本(25).blnWhereFlag = True
                    .gPara基本(25).lngFrom = intFromWk
                    .gPara基本(25).lngTo = intToWk
                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' Prepares the save dialog for a PDF using the PDF folder and a name built from the
    ''' space-stripped title and program ID, runs it through the same common routine as the CSV
    ''' writer, shows a message for the status and returns the status; the caller opens the print
    ''' form only on 0.
    ''' </summary>
    Private Function fncPDFFile_Out() As Integer
        Dim intCSV_Write_Status As Integer

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH

        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF"
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"

        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"


        'PDFファイル書込処理
        gobjCommDB.pfcCSV_Write_Main()

        '戻り値取得
        intCSV_Write_Status = gobjCommDB.mintCSV_Write_Status

        '戻り値による処理
        Select Case intCSV_Write_Status


            ' Messages follow the status: 29 on success, 21 on cancel, 23 on file-open error and
            ' 20 otherwise.
            Case 0                  '書込みＯＫ
                With gobjCommDB
                    If .FncGET_MSG(29, 29) = True Then gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End With
                gFrm顧客範囲.CntFP.cntsubFP_Disp(5)

            Case 1            'OCX共通ダイアログでキャンセル
                With gobjCommDB
                    If .FncGET_MSG(21, 21) = True Then gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1 'キャンセルされました
                End With
                gFrm顧客範囲.CntFP.cntsubFP_Disp(5)

            Case 2      'ファイルオープンエラー
                With gobjCommDB
                    If .FncGET_MSG(23, 23) = True Then gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End With
                gFrm顧客範囲.CntFP.cntsubFP_Disp(5)

            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1 'エラーが発生しました
                End With
                gFrm顧客範囲.CntFP.cntsubFP_Disp(5)
        End Select
        fncPDFFile_Out = intCSV_Write_Status
        '
    End Function

    ''' <summary>
    ''' Runs the whole aggregation. It seeds gdtbMain with customers from the master, then runs the
    ''' aggregate form for the previous-year day, week and month and the current-year day, week and
    ''' month, folding each output into the tables as types 4, 5, 6, 1, 2 and 3. It then sorts,
    ''' numbers and cuts the rows to the rank range and stores the final count in mdecRec_Cnt;
    ''' progress runs from 1 to 10.
    ''' </summary>
    Private Sub sub顧客実行処理()
        ''前年データーテーブル取得
        Dim strOrder As String
        Dim dtbWork As DataTable
        Dim dtePrevStartdate, dtePrevEnddate As DateTime
        Dim vi As DataView
        Dim vr As DataRowView

        strOrder = ""
        ' The sort order matches the primary key of the chosen grouping: store, then grouping
        ' column, then customer.
        Select Case gintRbnFlag1
            Case 1
                strOrder = "TENPO , KYAKU "
            Case 2

                strOrder = "TENPO , CHIKU , KYAKU "
            Case 3
                strOrder = "TENPO , ZIPCD , KYAKU "
            Case 4
                strOrder = "TENPO , RANK  , KYAKU "

        End Select


        With gFrm顧客範囲

            .CntFP.mcntFPintPbar(0) = 10
            .CntFP.mcntFPintPbar(1) = 1
            .CntFP.cntsubFP_Disp(6)

            'データ取得中です。.
            With gobjCommDB
                If .FncGET_MSG(37, 37) = True Then gFrm顧客範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End With
            'ＴＥＸＴにアクセスしディスプレイに表示
            gFrm顧客範囲.CntFP.cntsubFP_Disp(5)

            ' The box states are captured once here and used for every row added in this run.
            gblnItemTenpo = .chk1_1.Checked
            gblnAllTenpo = .chk1_2.Checked


            ' Only rows are cleared; the schema built by gFrm顧客範囲_Out is kept.
            gdtbMain.Clear()
            gdtbTenpoTotal.Clear()

            ' Item flag 1 loads customers across the full customer code range; flag 2 limits them
            ' to the customer range typed in the dialog. With a configured store, the From box is
            ' passed as both store bounds.
            If gudt項目Data(C_店舗).mintFlag = 1 Then


                gobjKmf.mintKaisya = gintIni会社

                If gintIni処理店舗 = 99999 Then
                    gobjKmf.FncKMF_DataTable_Get_A(gdtbMain, gintRbnFlag1, gblnItemTenpo, gblnAllTenpo, _
                                               CInt(.txt店舗From.Text), CInt(.txt店舗To.Text), 0, 99999999999999)
                Else
                    gobjKmf.FncKMF_DataTable_Get_A(gdtbMain, gintRbnFlag1, gblnItemTenpo, gblnAllTenpo, _
                                               CInt(.txt店舗From.Text), CInt(.txt店舗From.Text), 0, 99999999999999)
                End If
            End If

            If gudt項目Data(C_店舗).mintFlag = 2 Then
                gobjKmf.mintKaisya = gintIni会社
                If gintIni処理店舗 = 99999 Then
                    gobjKmf.FncKMF_DataTable_Get_A(gdtbMain, gintRbnFlag1, gblnItemTenpo, gblnAllTenpo, _
                                               CInt(.txt店舗From.Text), CInt(.txt店舗To.Text), _
                                               CLng(.txt得意先From.Text), CLng(.txt得意先To.Text))
                Else
                    gobjKmf.FncKMF_DataTable_Get_A(gdtbMain, gintRbnFlag1, gblnItemTenpo, gblnAllTenpo, _
                                               CInt(.txt店舗From.Text), CInt(.txt店舗From.Text), _
                                               CLng(.txt得意先From.Text), CLng(.txt得意先To.Text))
                End If
            End If
            ' Week start, period start and closing day must be set before the range calculations
            ' below.
            gobj日付管理.mint週開始 = gintIni週開始曜日
            gobj日付管理.mint期首 = gint期首
            gobj日付管理.mint締日 = gint締日


            ' Both the previous-year start and end come from the base date minus one year;
            ' DateTime.AddYears moves 29 February to 28 February.
            dtePrevStartdate = .txt日付From.Text
            dtePrevStartdate = dtePrevStartdate.AddYears(-1)

            dtePrevEnddate = .txt日付From.Text
            dtePrevEnddate = dtePrevEnddate.AddYears(-1)

            ' The DateTime is turned into text and slashes are removed before the value is stored
            ' as the day range.
            gobj日付管理.mintStartDate = Replace(dtePrevStartdate, "/", "")
            gobj日付管理.mintEndDate = Replace(dtePrevEnddate, "/", "")

            '集計期間取得
            gobj日付管理.Fnc日付範囲取得()
            ' The week and month bounds read below are the ones left in gobj日付管理 after these two
            ' calls.
            gobj日付管理.Fnc年月範囲取得()

            ' Reset before summing the output row counts of the six runs; the value is replaced by
            ' the final row count at the end.
            mdecRec_Cnt = 0

            Call sub集計明細_共通項目作成()

            .CntFP.mcntFPintPbar(1) = 2
            .CntFP.cntsubFP_Disp(6)

            ' The previous-year day run covers the single day one year before the base date.
            With gFrm集計明細
                .gPara基本(1).lngFrom = gobj日付管理.mintStartDate
                .gPara基本(1).lngTo = gobj日付管理.mintEndDate
                ' ShowDialog runs the aggregate; its rows are then read from gudtOutTable_1.
                .ShowDialog()
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count
            End With

            ' Type 4 sends this output into the previous-year day columns.
            Call subdtbData_To_dtbMain_Syori(4)

            .CntFP.mcntFPintPbar(1) = 3
            .CntFP.cntsubFP_Disp(6)


            ' Parameters are rebuilt before each run, since subPara_new inside clears the date
            ' range set for the previous run.
            Call sub集計明細_共通項目作成()

            With gFrm集計明細
                .gPara基本(1).lngFrom = gobj日付管理.mintStart週日付
                .gPara基本(1).lngTo = gobj日付管理.mintEnd週日付
                .ShowDialog()
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count
            End With
            Call subdtbData_To_dtbMain_Syori(5)

            .CntFP.mcntFPintPbar(1) = 4
            .CntFP.cntsubFP_Disp(6)

            Call sub集計明細_共通項目作成()


            With gFrm集計明細
                .gPara基本(1).lngFrom = gobj日付管理.mintStart月日付
                .gPara基本(1).lngTo = gobj日付管理.mintEnd月日付
                .ShowDialog()
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count
            End With

            Call subdtbData_To_dtbMain_Syori(6)

            ' The date manager is set up again with the current base date, so the week and month
            ' bounds below are current-year ones.
            gobj日付管理.mint週開始 = gintIni週開始曜日
            gobj日付管理.mint期首 = gint期首
            gobj日付管理.mint締日 = gint締日

            gobj日付管理.mintStartDate = Replace(.txt日付From.Text, "/", "")
            gobj日付管理.mintEndDate = Replace(.txt日付From.Text, "/", "")

            '集計期間取得
            gobj日付管理.Fnc日付範囲取得()
            gobj日付管理.Fnc年月範囲取得()



            .CntFP.mcntFPintPbar(1) = 5
            .CntFP.cntsubFP_Disp(6)
            Call sub集計明細_共通項目作成()

            With gFrm集計明細
                ' The current-year day range is the base date itself, taken straight from the text
                ' box with slashes removed.
                .gPara基本(1).lngFrom = CLng(Replace(gFrm顧客範囲.txt日付From.Text, "/", ""))
                .gPara基本(1).lngTo = CLng(Replace(gFrm顧客範囲.txt日付From.Text, "/", ""))
                .ShowDialog()
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count
            End With
            ' Types 1, 2 and 3 fill the current-year columns and also the store totals.
            Call subdtbData_To_dtbMain_Syori(1)

            .CntFP.mcntFPintPbar(1) = 6
            .CntFP.cntsubFP_Disp(6)
            Call sub集計明細_共通項目作成()

            With gFrm集計明細
                .gPara基本(1).lngFrom = gobj日付管理.mintStart週日付
                .gPara基本(1).lngTo = gobj日付管理.mintEnd週日付
                .ShowDialog()
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count
            End With

            Call subdtbData_To_dtbMain_Syori(2)

            .CntFP.mcntFPintPbar(1) = 7
            .CntFP.cntsubFP_Disp(6)
            Call sub集計明細_共通項目作成()

            With gFrm集計明細
                .gPara基本(1).lngFrom = gobj日付管理.mintStart月日付
                .gPara基本(1).lngTo = gobj日付管理.mintEnd月日付
                .ShowDialog()
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count
            End With

            Call subdtbData_To_dtbMain_Syori(3)


            .CntFP.mcntFPintPbar(1) = 8
            .CntFP.cntsubFP_Disp(6)

            '-----(ソート必要)
            vi = gdtbMain.DefaultView     '----ビュー作成
            ' Clone copies the columns and primary key without rows; the view's rows are imported
            ' in sorted order into the copy, which then replaces gdtbMain.
            dtbWork = gdtbMain.Clone()
            vi.Sort = strOrder

            For Each vr In vi
                dtbWork.ImportRow(vr.Row)
            Next

            gdtbMain.Clear()
            ' gdtbMain now refers to the sorted table, which is the one sub順位作成 numbers.
            gdtbMain = dtbWork

            .CntFP.mcntFPintPbar(1) = 9
            .CntFP.cntsubFP_Disp(6)

            ' Ranking follows row position in the sorted table.
            Call sub順位作成()

            ' Keeps only the rows whose position falls in the rank range typed in the dialog.
            Call sub印刷対象ﾃﾞｰﾀ抽出(CInt(gFrm顧客範囲.txt順位From.Text), CInt(gFrm顧客範囲.txt順位To.Text))

            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)

            .CntFP.mcntFPintPbar(1) = 10
            .CntFP.cntsubFP_Disp(6)

            ' The final row count replaces the running total of output rows; callers act only when
            ' it is above zero.
            mdecRec_Cnt = gdtbMain.Rows.Count
            If mdecRec_Cnt = 0 Then

                'データがありませんでした
                With gobjCommDB
                    If .FncGET_MSG(15, 15) = True Then MsgBox(.mstrMsg_1)
                End With
                ' With no rows, focus goes to the store From box if it is enabled, otherwise to
                ' the date From box, and the progress bar is reset.
                If .txt店舗From.Enabled = True Then
                    .txt店舗From.Focus()
                Else
                    .txt日付From.Focus()
                End If
                .CntFP.mcntFPintPbar(1) = 0
                .CntFP.cntsubFP_Disp(6)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Writes each row's 1-based position into RANKING in the current order (store, grouping
    ''' column, customer), so the third row gets 3.
    ''' </summary>
    Private Sub sub順位作成()
        Dim rowData As DataRow
        Dim intI, intCnt As Integer

        intCnt = gdtbMain.Rows.Count - 1
        For intI = 0 To intCnt
            rowData = gdtbMain.Rows(intI)
            rowData("RANKING") = intI + 1
        Next

    End Sub

    ''' <summary>
    ''' Keeps the rows whose 1-based rank lies between the two bounds, then sorts them again by the
    ''' grouping order. For example, with 5 rows and a range of 2 to 10 the bounds become indices 1
    ''' to 4, keeping ranks 2 to 5; if From ends up past To the loop does not run and the table
    ''' comes out empty.
    ''' </summary>
    Private Sub sub印刷対象ﾃﾞｰﾀ抽出(ByVal intFromRank As Integer, ByVal intToRank As Integer)
        Dim rowData As DataRow
        Dim gdtbMainOut As DataTable

        Dim dtbWork As DataTable
        Dim vi As DataView
        Dim vr As DataRowView
        Dim strOrder As String
        Dim intI As Integer

        strOrder = ""
        Select Case gintRbnFlag1
            Case 1
                strOrder = "TENPO , KYAKU "
            Case 2

                strOrder = "TENPO , CHIKU , KYAKU "
            Case 3
                strOrder = "TENPO , ZIPCD , KYAKU "
            Case 4
                strOrder = "TENPO , RANK  , KYAKU "

        End Select


        gdtbMainOut = gdtbMain.Clone()

        ' Converts the 1-based From rank to a 0-based index, with no lower than 0.
        intFromRank = intFromRank - 1
        If intFromRank < 0 Then
            intFromRank = 0
        End If

        ' Converts the To rank to a 0-based index and caps it at the last row.
        intToRank = intToRank - 1
        If intToRank > gdtbMain.Rows.Count - 1 Then
            intToRank = gdtbMain.Rows.Count - 1
        End If

        For intI = intFromRank To intToRank
            rowData = gdtbMain.Rows(intI)

            gdtbMainOut.ImportRow(rowData)

        Next

        gdtbMain.Clear()
        ' The trimmed table replaces gdtbMain before it is sorted again below.
        gdtbMain = gdtbMainOut


        '-----(ソート必要)
        vi = gdtbMain.DefaultView     '----ビュー作成
        ' The same clone-and-import pattern as in sub顧客実行処理 leaves gdtbMain as a fresh table in
        ' store, grouping column, customer order.
        dtbWork = gdtbMain.Clone()
        vi.Sort = strOrder

        For Each vr In vi
            dtbWork.ImportRow(vr.Row)
        Next

        gdtbMain.Clear()
        gdtbMain = dtbWork


    End Sub
End Class
