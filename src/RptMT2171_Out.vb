' Builds a per-customer count and amount report from the rows already loaded in gdtbMain, grouped
' by store and optionally by area, zip code or rank, through ActiveReports' unbound-data events.
' DataInitialize runs first. It fills the search-condition and column header labels from the range
' form and the global header data, chooses which inner group footer is visible from gintRbnFlag1,
' and declares every unbound field. FetchData then hands over one gdtbMain row per call,
' formatting counts, amounts and percentage ratios for the day, week and month columns, and
' records the previous row's store in mintTenpo. The group footers' Format handlers use that store
' to compute their own ratios against gdtbTenpoTotal and reset the stripe counter that
' Detail_Format uses to shade alternate rows. The store header's Format handler looks up a weather
' name for its store.
Imports DataDynamics
Imports DataDynamics.ActiveReports
Public Class RptMT2171_Out
    Inherits ActiveReport

    ''' <summary>
    ''' mintI is the FetchData cursor into gdtbMain, the index of the next row to hand over. i is
    ''' the stripe counter read by Detail_Format; DataInitialize and every group footer handler set
    ''' it to 0, so its starting value of 1 here is overwritten before any detail row prints.
    ''' </summary>
    Dim mintI As Integer = 0, i As Integer = 1
    Dim mintGyo As Integer
    Dim mintDataMax As Integer

    ''' <summary>
    ''' This is read when the report object is constructed, so gdtbMain must already hold every row
    ''' before New is called. Rows added afterwards are never fetched, and the same count seeds the
    ''' progress bar maximum.
    ''' </summary>
    Dim mintDitailMax As Integer = gdtbMain.Rows.Count
    Dim mintMaxPage As Integer
    Dim mintPage As Integer
    Dim mbln1LinePrint As Boolean '1行印字(商品範囲)
    ''' <summary>
    ''' This is the store of the row fetched before the current one. It is shared from FetchData to
    ''' the four group footer Format handlers as their lookup key into gdtbTenpoTotal.
    ''' </summary>
    Dim mintTenpo As Integer


#Region "ActiveReport デザイナで生成されたコード "

    ''' <summary>
    ''' Creating the report loads and binds the layout at once. The Format handlers below depend on
    ''' the WithEvents section fields that InitializeReport assigns.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        '
        ' ActiveReports デザイナ サポートに必要です。
        '
        InitializeReport()
        '
        ' デザイナの InitializeComponent 呼び出しの後に任意の初期化処理を追加してください。
        '
    End Sub

    ''' <summary>
    ''' Assigning these WithEvents fields in InitializeReport is what attaches the Handles clauses
    ''' below to the loaded sections. A section that stayed Nothing would never reach its handler in
    ''' this class.
    ''' </summary>
    Public WithEvents PageHeader As ActiveReports.PageHeader = Nothing
    Private WithEvents GrpHTENPO As ActiveReports.GroupHeader = Nothing
    Private WithEvents GrpHRANK As ActiveReports.GroupHeader = Nothing
    Private WithEvents GrpHCHIKU As ActiveReports.GroupHeader = Nothing
    Private WithEvents GrpHZIPCD As ActiveReports.GroupHeader = Nothing
    Private WithEvents Detail As ActiveReports.Detail = Nothing
    Private WithEvents GrpFZIPCD As ActiveReports.GroupFooter = Nothing
    Private WithEvents GrpFCHIKU As ActiveReports.GroupFooter = Nothing
    Private WithEvents GrpFRANK As ActiveReports.GroupFooter = Nothing
    Private WithEvents GrpFTENPO As ActiveReports.GroupFooter = Nothing
    Private WithEvents PageFooter As ActiveReports.PageFooter = Nothing
    ''' <summary>
    ''' The controls below are looked up by their position within each section, so each declared
    ''' type must match the control at that position in the layout.
    ''' </summary>
    Private txtHead As ActiveReports.TextBox
    Private Label1 As ActiveReports.Label
    Private Label3 As ActiveReports.Label
    Private Label4 As ActiveReports.Label
    Private txtPGMID As ActiveReports.TextBox
    Private txtVer As ActiveReports.TextBox
    Private txtSEQ As ActiveReports.TextBox
    Private lblDATE As ActiveReports.Label
    Private txtPage As ActiveReports.TextBox
    Private txtTotalPage As ActiveReports.TextBox
    Private Label5 As ActiveReports.Label
    Private Label6 As ActiveReports.Label
    ''' <summary>
    ''' These are the column header labels of the store group header. lblH4 to lblH6 carry the day,
    ''' week and month period text, and the rest come from entry 1 of the global header data.
    ''' </summary>
    Private lblH8 As ActiveReports.Label
    Private lblH7 As ActiveReports.Label
    Private lblH20 As ActiveReports.Label
    Private lblH19 As ActiveReports.Label
    Private lblH18 As ActiveReports.Label
    Private lblH17 As ActiveReports.Label
    Private lblH16 As ActiveReports.Label
    Private lblH3 As ActiveReports.Label
    Private lblH4 As ActiveReports.Label
    Private lblH5 As ActiveReports.Label
    Private lblH6 As ActiveReports.Label
    Private lblH9 As ActiveReports.Label
    Private lblH10 As ActiveReports.Label
    Private lblH11 As ActiveReports.Label
    Private lblH12 As ActiveReports.Label
    Private lblH13 As ActiveReports.Label
    Private lblH14 As ActiveReports.Label
    Private lblH15 As ActiveReports.Label
    Private lblH2 As ActiveReports.Label
    Private lblH1 As ActiveReports.Label
    Private Line1 As ActiveReports.Line
    Private Label19 As ActiveReports.Label
    Private lblH_TENPO_CD As ActiveReports.Label
    Private lblH_TENPO_NM As ActiveReports.Label
    ''' <summary>
    ''' lbl1 to lbl10, with their From, To and Kara companions, form ten search-condition rows: a
    ''' caption, a start value, a separator and an end value. sub検索条件設定処理 turns on only the rows
    ''' used by enabled items.
    ''' </summary>
    Private lbl1 As ActiveReports.Label
    Private lbl2 As ActiveReports.Label
    Private lbl3 As ActiveReports.Label
    Private lbl4 As ActiveReports.Label
    Private lbl5 As ActiveReports.Label
    Private lbl6 As ActiveReports.Label
    Private lbl1Kara As ActiveReports.Label
    Private lbl2Kara As ActiveReports.Label
    Private lbl4Kara As ActiveReports.Label
    Private lbl3Kara As ActiveReports.Label
    Private lbl1From As ActiveReports.Label
    Private lbl1To As ActiveReports.Label
    Private lbl2From As ActiveReports.Label
    Private lbl2To As ActiveReports.Label
    Private lbl3From As ActiveReports.Label
    Private lbl4From As ActiveReports.Label
    Private lbl3To As ActiveReports.Label
    Private lbl4To As ActiveReports.Label
    Private lbl5Kara As ActiveReports.Label
    Private lbl6Kara As ActiveReports.Label
    Private lbl5From As ActiveReports.Label
    Private lbl6From As ActiveReports.Label
    Private lbl5To As ActiveReports.Label
    Private lbl6To As ActiveReports.Label
    Private lbl7 As ActiveReports.Label
    Private lbl8 As ActiveReports.Label
    Private lbl7Kara As ActiveReports.Label
    Private lbl8Kara As ActiveReports.Label
    Private lbl7From As ActiveReports.Label
    Private lbl8From As ActiveReports.Label
    Private lbl7To As ActiveReports.Label
    Private lbl8To As ActiveReports.Label
    Private lbl9 As ActiveReports.Label
    Private lbl10 As ActiveReports.Label
    Private lbl9Kara As ActiveReports.Label
    Private lbl9From As ActiveReports.Label
    Private lbl10From As ActiveReports.Label
    Private lbl9To As ActiveReports.Label
    Private lbl10To As ActiveReports.Label
    Private lbl10Kara As ActiveReports.Label
    Private LineHead As ActiveReports.Line
    Private lbl12 As ActiveReports.Label
    Private lbl11 As ActiveReports.Label
    ''' <summary>
    ''' This label shows the weather name in the store header and is filled by GrpHTenpo_Format.
    ''' </summary>
    Private lblTENKI As ActiveReports.Label
    ''' <summary>
    ''' These are the detail row boxes. D_, W_ and M_ hold the day, week and month figures, KOUSEI
    ''' holds the share of the store total and ZENNEN the ratio to the prior-year amount.
    ''' </summary>
    Private txtD_KOSU As ActiveReports.TextBox
    Private txtD_KINGAKU As ActiveReports.TextBox
    Private txtD_KOUSEI As ActiveReports.TextBox
    Private txtD_ZENNEN As ActiveReports.TextBox
    Private txtW_KOSU As ActiveReports.TextBox
    Private txtW_KINGAKU As ActiveReports.TextBox
    Private txtW_KOUSEI As ActiveReports.TextBox
    Private txtW_ZENNEN As ActiveReports.TextBox
    Private txtM_KOSU As ActiveReports.TextBox
    Private txtM_KINGAKU As ActiveReports.TextBox
    Private txtM_KOUSEI As ActiveReports.TextBox
    Private txtM_ZENNEN As ActiveReports.TextBox
    Private txtBUMON_CD As ActiveReports.TextBox
    Private txtBUMON_NM As ActiveReports.TextBox
    Private txtZIPCD_KEY As ActiveReports.TextBox
    Private txtCHIKU_KEY As ActiveReports.TextBox
    Private txtRANK_KEY As ActiveReports.TextBox
    Private txtKMF_NM As ActiveReports.TextBox
    Private txtKMF_CD As ActiveReports.TextBox
    Private txtTENPO_KEY As ActiveReports.TextBox
    Private TextBox2 As ActiveReports.TextBox
    Private TextBox3 As ActiveReports.TextBox
    Private TextBox4 As ActiveReports.TextBox
    ''' <summary>
    ''' These are the zip code footer boxes. GrpFZIPCD_Format reads back the KINGAKU and Z*_KINGAKU
    ''' texts to fill the KOUSEI and ZENNEN ratio boxes.
    ''' </summary>
    Private txtZIPCD_M_ZENNEN As ActiveReports.TextBox
    Private txtZIPCD_M_KOUSEI As ActiveReports.TextBox
    Private txtZIPCD_M_KINGAKU As ActiveReports.TextBox
    Private txtZIPCD_M_KOSU As ActiveReports.TextBox
    Private txtZIPCD_W_ZENNEN As ActiveReports.TextBox
    Private txtZIPCD_W_KOUSEI As ActiveReports.TextBox
    Private txtZIPCD_W_KINGAKU As ActiveReports.TextBox
    Private txtZIPCD_W_KOSU As ActiveReports.TextBox
    Private txtZIPCD_D_ZENNEN As ActiveReports.TextBox
    Private txtZIPCD_D_KOUSEI As ActiveReports.TextBox
    Private txtZIPCD_D_KINGAKU As ActiveReports.TextBox
    Private txtZIPCD_D_KOSU As ActiveReports.TextBox
    Private txtZIPCD_CD As ActiveReports.TextBox
    Private txtZIPCD_NM As ActiveReports.TextBox
    Private TextBox16 As ActiveReports.TextBox
    Private txtZIPCD_ZD_KINGAKU As ActiveReports.TextBox
    Private txtZIPCD_ZW_KINGAKU As ActiveReports.TextBox
    Private txtZIPCD_ZM_KINGAKU As ActiveReports.TextBox
    ''' <summary>
    ''' These are the area footer boxes, laid out like the zip code footer and filled by
    ''' GrpFCHIKU_Format.
    ''' </summary>
    Private txtCHIKU_M_ZENNEN As ActiveReports.TextBox
    Private txtCHIKU_M_KOUSEI As ActiveReports.TextBox
    Private txtCHIKU_M_KINGAKU As ActiveReports.TextBox
    Private txtCHIKU_M_KOSU As ActiveReports.TextBox
    Private txtCHIKU_W_ZENNEN As ActiveReports.TextBox
    Private txtCHIKU_W_KOUSEI As ActiveReports.TextBox
    Private txtCHIKU_W_KINGAKU As ActiveReports.TextBox
    Private txtCHIKU_W_KOSU As ActiveReports.TextBox
    Private txtCHIKU_D_ZENNEN As ActiveReports.TextBox
    Private txtCHIKU_D_KOUSEI As ActiveReports.TextBox
    Private txtCHIKU_D_KINGAKU As ActiveReports.TextBox
    Private txtCHIKU_D_KOSU As ActiveReports.TextBox
    Private txtCHIKU_CD As ActiveReports.TextBox
    Private txt As ActiveReports.TextBox
    Private Line3 As ActiveReports.Line
    Private txtCHIKU_ZD_KINGAKU As ActiveReports.TextBox
    Private txtCHIKU_ZW_KINGAKU As ActiveReports.TextBox
    Private txtCHIKU_ZM_KINGAKU As ActiveReports.TextBox
    ''' <summary>
    ''' These are the rank footer boxes, laid out like the zip code footer and filled by
    ''' GrpFRANK_Format.
    ''' </summary>
    Private txtRANK_M_ZENNEN As ActiveReports.TextBox
    Private txtRANK_M_KOUSEI As ActiveReports.TextBox
    Private txtRANK_M_KINGAKU As ActiveReports.TextBox
    Private txtRANK_M_KOSU As ActiveReports.TextBox
    Private txtRANK_W_ZENNEN As ActiveReports.TextBox
    Private txtRANK_W_KOUSEI As ActiveReports.TextBox
    Private txtRANK_W_KINGAKU As ActiveReports.TextBox
    Private txtRANK_W_KOSU As ActiveReports.TextBox
    Private txtRANK_D_ZENNEN As ActiveReports.TextBox
    Private txtRANK_D_KOUSEI As ActiveReports.TextBox
    Private txtRANK_D_KINGAKU As ActiveReports.TextBox
    Private txtRANK_D_KOSU As ActiveReports.TextBox
    Private txtRANK_CD As ActiveReports.TextBox
    Private TextBox As ActiveReports.TextBox
    Private Line As ActiveReports.Line
    Private txtRANK_ZD_KINGAKU As ActiveReports.TextBox
    Private txtRANK_ZW_KINGAKU As ActiveReports.TextBox
    Private txtRANK_ZM_KINGAKU As ActiveReports.TextBox
    ''' <summary>
    ''' These are the store footer boxes. GrpFTENPO_Format fills their ratios for both a single
    ''' store and the all-store total group.
    ''' </summary>
    Private txtTENPO_M_ZENNEN As ActiveReports.TextBox
    Private txtTENPO_M_KOUSEI As ActiveReports.TextBox
    Private txtTENPO_M_KINGAKU As ActiveReports.TextBox
    Private txtTENPO_M_KOSU As ActiveReports.TextBox
    Private txtTENPO_W_ZENNEN As ActiveReports.TextBox
    Private txtTENPO_W_KOUSEI As ActiveReports.TextBox
    Private txtTENPO_W_KINGAKU As ActiveReports.TextBox
    Private txtTENPO_W_KOSU As ActiveReports.TextBox
    Private txtTENPO_D_ZENNEN As ActiveReports.TextBox
    Private txtTENPO_D_KOUSEI As ActiveReports.TextBox
    Private txtTENPO_D_KINGAKU As ActiveReports.TextBox
    Private txtTENPO_D_KOSU As ActiveReports.TextBox
    Private txtTENPO_CD As ActiveReports.TextBox
    Private txtTENPO_NM As ActiveReports.TextBox
    Private TextBox1 As ActiveReports.TextBox
    Private Line2 As ActiveReports.Line
    Private txtTENPO_ZD_KINGAKU As ActiveReports.TextBox
    Private txtTENPO_ZW_KINGAKU As ActiveReports.TextBox
    Private txtTENPO_ZM_KINGAKU As ActiveReports.TextBox
    'メモ: 以下のプロシージャは ActiveReports デザイナで必要です。
    'ActiveReports デザイナを使用して変更可能です。  
    Public Sub InitializeReport()
        ' The layout is loaded as an embedded resource named by namespace and file. Renaming
        ' either makes this load fail before any section lookup.
        Me.LoadLayout(Me.GetType, "MT2171.RptMT2171_Out.rpx")
        ' Sections are fetched by name, so these lookups survive section reordering in the
        ' designer, unlike the control lookups that follow.
        Me.PageHeader = CType(Me.Sections("PageHeader"), ActiveReports.PageHeader)
        Me.GrpHTENPO = CType(Me.Sections("GrpHTENPO"), ActiveReports.GroupHeader)
        Me.GrpHRANK = CType(Me.Sections("GrpHRANK"), ActiveReports.GroupHeader)
        Me.GrpHCHIKU = CType(Me.Sections("GrpHCHIKU"), ActiveReports.GroupHeader)
        Me.GrpHZIPCD = CType(Me.Sections("GrpHZIPCD"), ActiveReports.GroupHeader)
        Me.Detail = CType(Me.Sections("Detail"), ActiveReports.Detail)
        Me.GrpFZIPCD = CType(Me.Sections("GrpFZIPCD"), ActiveReports.GroupFooter)
        Me.GrpFCHIKU = CType(Me.Sections("GrpFCHIKU"), ActiveReports.GroupFooter)
        Me.GrpFRANK = CType(Me.Sections("GrpFRANK"), ActiveReports.GroupFooter)
        Me.GrpFTENPO = CType(Me.Sections("GrpFTENPO"), ActiveReports.GroupFooter)
        Me.PageFooter = CType(Me.Sections("PageFooter"), ActiveReports.PageFooter)
        ' Controls are taken by index within their section. Adding, deleting or reordering a
        ' control in the designer shifts these positions, so the CType casts then fail or bind the
        ' wrong control; this list must change together with the layout.
        Me.txtHead = CType(Me.PageHeader.Controls(0), ActiveReports.TextBox)
        Me.Label1 = CType(Me.PageHeader.Controls(1), ActiveReports.Label)
        Me.Label3 = CType(Me.PageHeader.Controls(2), ActiveReports.Label)
        Me.Label4 = CType(Me.PageHeader.Controls(3), ActiveReports.Label)
        Me.txtPGMID = CType(Me.PageHeader.Controls(4), ActiveReports.TextBox)
        Me.txtVer = CType(Me.PageHeader.Controls(5), ActiveReports.TextBox)
        Me.txtSEQ = CType(Me.PageHeader.Controls(6), ActiveReports.TextBox)
        Me.lblDATE = CType(Me.PageHeader.Controls(7), ActiveReports.Label)
        Me.txtPage = CType(Me.PageHeader.Controls(8), ActiveReports.TextBox)
        Me.txtTotalPage = CType(Me.PageHeader.Controls(9), ActiveReports.TextBox)
        Me.Label5 = CType(Me.PageHeader.Controls(10), ActiveReports.Label)
        Me.Label6 = CType(Me.PageHeader.Controls(11), ActiveReports.Label)
        ' These are the store header controls: the column headers, the store code and name labels,
        ' the ten search-condition rows, then lbl12, lbl11 and the weather label, in the fixed
        ' order the layout stores them.
        Me.lblH8 = CType(Me.GrpHTENPO.Controls(0), ActiveReports.Label)
        Me.lblH7 = CType(Me.GrpHTENPO.Controls(1), ActiveReports.Label)
        Me.lblH20 = CType(Me.GrpHTENPO.Controls(2), ActiveReports.Label)
        Me.lblH19 = CType(Me.GrpHTENPO.Controls(3), ActiveReports.Label)
        Me.lblH18 = CType(Me.GrpHTENPO.Controls(4), ActiveReports.Label)
        Me.lblH17 = CType(Me.GrpHTENPO.Controls(5), ActiveReports.Label)
        Me.lblH16 = CType(Me.GrpHTENPO.Controls(6), ActiveReports.Label)
        Me.lblH3 = CType(Me.GrpHTENPO.Controls(7), ActiveReports.Label)
        Me.lblH4 = CType(Me.GrpHTENPO.Controls(8), ActiveReports.Label)
        Me.lblH5 = CType(Me.GrpHTENPO.Controls(9), ActiveReports.Label)
        Me.lblH6 = CType(Me.GrpHTENPO.Controls(10), ActiveReports.Label)
        Me.lblH9 = CType(Me.GrpHTENPO.Controls(11), ActiveReports.Label)
        Me.lblH10 = CType(Me.GrpHTENPO.Controls(12), ActiveReports.Label)
        Me.lblH11 = CType(Me.GrpHTENPO.Controls(13), ActiveReports.Label)
        Me.lblH12 = CType(Me.GrpHTENPO.Controls(14), ActiveReports.Label)
        Me.lblH13 = CType(Me.GrpHTENPO.Controls(15), ActiveReports.Label)
        Me.lblH14 = CType(Me.GrpHTENPO.Controls(16), ActiveReports.Label)
        Me.lblH15 = CType(Me.GrpHTENPO.Controls(17), ActiveReports.Label)
        Me.lblH2 = CType(Me.GrpHTENPO.Controls(18), ActiveReports.Label)
        Me.lblH1 = CType(Me.GrpHTENPO.Controls(19), ActiveReports.Label)
        Me.Line1 = CType(Me.GrpHTENPO.Controls(20), ActiveReports.Line)
        Me.Label19 = CType(Me.GrpHTENPO.Controls(21), ActiveReports.Label)
        Me.lblH_TENPO_CD = CType(Me.GrpHTENPO.Controls(22), ActiveReports.Label)
        Me.lblH_TENPO_NM = CType(Me.GrpHTENPO.Controls(23), ActiveReports.Label)
        Me.lbl1 = CType(Me.GrpHTENPO.Controls(24), ActiveReports.Label)
        Me.lbl2 = CType(Me.GrpHTENPO.Controls(25), ActiveReports.Label)
        Me.lbl3 = CType(Me.GrpHTENPO.Controls(26), ActiveReports.Label)
        Me.lbl4 = CType(Me.GrpHTENPO.Controls(27), ActiveReports.Label)
        Me.lbl5 = CType(Me.GrpHTENPO.Controls(28), ActiveReports.Label)
        Me.lbl6 = CType(Me.GrpHTENPO.Controls(29), ActiveReports.Label)
        Me.lbl1Kara = CType(Me.GrpHTENPO.Controls(30), ActiveReports.Label)
        Me.lbl2Kara = CType(Me.GrpHTENPO.Controls(31), ActiveReports.Label)
        Me.lbl4Kara = CType(Me.GrpHTENPO.Controls(32), ActiveReports.Label)
        Me.lbl3Kara = CType(Me.GrpHTENPO.Controls(33), ActiveReports.Label)
        Me.lbl1From = CType(Me.GrpHTENPO.Controls(34), ActiveReports.Label)
        Me.lbl1To = CType(Me.GrpHTENPO.Controls(35), ActiveReports.Label)
        Me.lbl2From = CType(Me.GrpHTENPO.Controls(36), ActiveReports.Label)
        Me.lbl2To = CType(Me.GrpHTENPO.Controls(37), ActiveReports.Label)
        Me.lbl3From = CType(Me.GrpHTENPO.Controls(38), ActiveReports.Label)
        Me.lbl4From = CType(Me.GrpHTENPO.Controls(39), ActiveReports.Label)
        Me.lbl3To = CType(Me.GrpHTENPO.Controls(40), ActiveReports.Label)
        Me.lbl4To = CType(Me.GrpHTENPO.Controls(41), ActiveReports.Label)
        Me.lbl5Kara = CType(Me.GrpHTENPO.Controls(42), ActiveReports.Label)
        Me.lbl6Kara = CType(Me.GrpHTENPO.Controls(43), ActiveReports.Label)
        Me.lbl5From = CType(Me.GrpHTENPO.Controls(44), ActiveReports.Label)
        Me.lbl6From = CType(Me.GrpHTENPO.Controls(45), ActiveReports.Label)
        Me.lbl5To = CType(Me.GrpHTENPO.Controls(46), ActiveReports.Label)
        Me.lbl6To = CType(Me.GrpHTENPO.Controls(47), ActiveReports.Label)
        Me.lbl7 = CType(Me.GrpHTENPO.Controls(48), ActiveReports.Label)
        Me.lbl8 = CType(Me.GrpHTENPO.Controls(49), ActiveReports.Label)
        Me.lbl7Kara = CType(Me.GrpHTENPO.Controls(50), ActiveReports.Label)
        Me.lbl8Kara = CType(Me.GrpHTENPO.Controls(51), ActiveReports.Label)
        Me.lbl7From = CType(Me.GrpHTENPO.Controls(52), ActiveReports.Label)
        Me.lbl8From = CType(Me.GrpHTENPO.Controls(53), ActiveReports.Label)
        Me.lbl7To = CType(Me.GrpHTENPO.Controls(54), ActiveReports.Label)
        Me.lbl8To = CType(Me.GrpHTENPO.Controls(55), ActiveReports.Label)
        Me.lbl9 = CType(Me.GrpHTENPO.Controls(56), ActiveReports.Label)
        Me.lbl10 = CType(Me.GrpHTENPO.Controls(57), ActiveReports.Label)
        Me.lbl9Kara = CType(Me.GrpHTENPO.Controls(58), ActiveReports.Label)
        Me.lbl9From = CType(Me.GrpHTENPO.Controls(59), ActiveReports.Label)
        Me.lbl10From = CType(Me.GrpHTENPO.Controls(60), ActiveReports.Label)
        Me.lbl9To = CType(Me.GrpHTENPO.Controls(61), ActiveReports.Label)
        Me.lbl10To = CType(Me.GrpHTENPO.Controls(62), ActiveReports.Label)
        Me.lbl10Kara = CType(Me.GrpHTENPO.Controls(63), ActiveReports.Label)
        Me.LineHead = CType(Me.GrpHTENPO.Controls(64), ActiveReports.Line)
        Me.lbl12 = CType(Me.GrpHTENPO.Controls(65), ActiveReports.Label)
        Me.lbl11 = CType(Me.GrpHTENPO.Controls(66), ActiveReports.Label)
        Me.lblTENKI = CType(Me.GrpHTENPO.Controls(67), ActiveReports.Label)
        ' These are the detail controls: the day, week and month figures first, then the
        ' department code and name, the four group key boxes, the customer code and name, and
        ' three further boxes.
        Me.txtD_KOSU = CType(Me.Detail.Controls(0), ActiveReports.TextBox)
        Me.txtD_KINGAKU = CType(Me.Detail.Controls(1), ActiveReports.TextBox)
        Me.txtD_KOUSEI = CType(Me.Detail.Controls(2), ActiveReports.TextBox)
        Me.txtD_ZENNEN = CType(Me.Detail.Controls(3), ActiveReports.TextBox)
        Me.txtW_KOSU = CType(Me.Detail.Controls(4), ActiveReports.TextBox)
        Me.txtW_KINGAKU = CType(Me.Detail.Controls(5), ActiveReports.TextBox)
        Me.txtW_KOUSEI = CType(Me.Detail.Controls(6), ActiveReports.TextBox)
        Me.txtW_ZENNEN = CType(Me.Detail.Controls(7), ActiveReports.TextBox)
        Me.txtM_KOSU = CType(Me.Detail.Controls(8), ActiveReports.TextBox)
        Me.txtM_KINGAKU = CType(Me.Detail.Controls(9), ActiveReports.TextBox)
        Me.txtM_KOUSEI = CType(Me.Detail.Controls(10), ActiveReports.TextBox)
        Me.txtM_ZENNEN = CType(Me.Detail.Controls(11), ActiveReports.TextBox)
        Me.txtBUMON_CD = CType(Me.Detail.Controls(12), ActiveReports.TextBox)
        Me.txtBUMON_NM = CType(Me.Detail.Controls(13), ActiveReports.TextBox)
        Me.txtZIPCD_KEY = CType(Me.Detail.Controls(14), ActiveReports.TextBox)
        Me.txtCHIKU_KEY = CType(Me.Detail.Controls(15), ActiveReports.TextBox)
        Me.txtRANK_KEY = CType(Me.Detail.Controls(16), ActiveReports.TextBox)
        Me.txtKMF_NM = CType(Me.Detail.Controls(17), ActiveReports.TextBox)
        Me.txtKMF_CD = CType(Me.Detail.Controls(18), ActiveReports.TextBox)
        Me.txtTENPO_KEY = CType(Me.Detail.Controls(19), ActiveReports.TextBox)
        Me.TextBox2 = CType(Me.Detail.Controls(20), ActiveReports.TextBox)
        Me.TextBox3 = CType(Me.Detail.Controls(21), ActiveReports.TextBox)
        Me.TextBox4 = CType(Me.Detail.Controls(22), ActiveReports.TextBox)
        ' Each inner footer has the same twelve period boxes at positions 0 to 11, in month, week,
        ' day order, with ZENNEN, KOUSEI, KINGAKU and KOSU within each period. The code and name
        ' boxes follow, and the three prior-year amounts come last.
        Me.txtZIPCD_M_ZENNEN = CType(Me.GrpFZIPCD.Controls(0), ActiveReports.TextBox)
        Me.txtZIPCD_M_KOUSEI = CType(Me.GrpFZIPCD.Controls(1), ActiveReports.TextBox)
        Me.txtZIPCD_M_KINGAKU = CType(Me.GrpFZIPCD.Controls(2), ActiveReports.TextBox)
        Me.txtZIPCD_M_KOSU = CType(Me.GrpFZIPCD.Controls(3), ActiveReports.TextBox)
        Me.txtZIPCD_W_ZENNEN = CType(Me.GrpFZIPCD.Controls(4), ActiveReports.TextBox)
        Me.txtZIPCD_W_KOUSEI = CType(Me.GrpFZIPCD.Controls(5), ActiveReports.TextBox)
        Me.txtZIPCD_W_KINGAKU = CType(Me.GrpFZIPCD.Controls(6), ActiveReports.TextBox)
        Me.txtZIPCD_W_KOSU = CType(Me.GrpFZIPCD.Controls(7), ActiveReports.TextBox)
        Me.txtZIPCD_D_ZENNEN = CType(Me.GrpFZIPCD.Controls(8), ActiveReports.TextBox)
        Me.txtZIPCD_D_KOUSEI = CType(Me.GrpFZIPCD.Controls(9), ActiveReports.TextBox)
        Me.txtZIPCD_D_KINGAKU = CType(Me.GrpFZIPCD.Controls(10), ActiveReports.TextBox)
        Me.txtZIPCD_D_KOSU = CType(Me.GrpFZIPCD.Controls(11), ActiveReports.TextBox)
        Me.txtZIPCD_CD = CType(Me.GrpFZIPCD.Controls(12), ActiveReports.TextBox)
        Me.txtZIPCD_NM = CType(Me.GrpFZIPCD.Controls(13), ActiveReports.TextBox)
        Me.TextBox16 = CType(Me.GrpFZIPCD.Controls(14), ActiveReports.TextBox)
        Me.txtZIPCD_ZD_KINGAKU = CType(Me.GrpFZIPCD.Controls(15), ActiveReports.TextBox)
        Me.txtZIPCD_ZW_KINGAKU = CType(Me.GrpFZIPCD.Controls(16), ActiveReports.TextBox)
        Me.txtZIPCD_ZM_KINGAKU = CType(Me.GrpFZIPCD.Controls(17), ActiveReports.TextBox)
        Me.txtCHIKU_M_ZENNEN = CType(Me.GrpFCHIKU.Controls(0), ActiveReports.TextBox)
        Me.txtCHIKU_M_KOUSEI = CType(Me.GrpFCHIKU.Controls(1), ActiveReports.TextBox)
        Me.txtCHIKU_M_KINGAKU = CType(Me.GrpFCHIKU.Controls(2), ActiveReports.TextBox)
        Me.txtCHIKU_M_KOSU = CType(Me.GrpFCHIKU.Controls(3), ActiveReports.TextBox)
        Me.txtCHIKU_W_ZENNEN = CType(Me.GrpFCHIKU.Controls(4), ActiveReports.TextBox)
        Me.txtCHIKU_W_KOUSEI = CType(Me.GrpFCHIKU.Controls(5), ActiveReports.TextBox)
        Me.txtCHIKU_W_KINGAKU = CType(Me.GrpFCHIKU.Controls(6), ActiveReports.TextBox)
        Me.txtCHIKU_W_KOSU = CType(Me.GrpFCHIKU.Controls(7), ActiveReports.TextBox)
        Me.txtCHIKU_D_ZENNEN = CType(Me.GrpFCHIKU.Controls(8), ActiveReports.TextBox)
        Me.txtCHIKU_D_KOUSEI = CType(Me.GrpFCHIKU.Controls(9), ActiveReports.TextBox)
        Me.txtCHIKU_D_KINGAKU = CType(Me.GrpFCHIKU.Controls(10), ActiveReports.TextBox)
        Me.txtCHIKU_D_KOSU = CType(Me.GrpFCHIKU.Controls(11), ActiveReports.TextBox)
        Me.txtCHIKU_CD = CType(Me.GrpFCHIKU.Controls(12), ActiveReports.TextBox)
        Me.txt = CType(Me.GrpFCHIKU.Controls(13), ActiveReports.TextBox)
        Me.Line3 = CType(Me.GrpFCHIKU.Controls(14), ActiveReports.Line)
        Me.txtCHIKU_ZD_KINGAKU = CType(Me.GrpFCHIKU.Controls(15), ActiveReports.TextBox)
        Me.txtCHIKU_ZW_KINGAKU = CType(Me.GrpFCHIKU.Controls(16), ActiveReports.TextBox)
        Me.txtCHIKU_ZM_KINGAKU = CType(Me.GrpFCHIKU.Controls(17), ActiveReports.TextBox)
        Me.txtRANK_M_ZENNEN = CType(Me.GrpFRANK.Controls(0), ActiveReports.TextBox)
        Me.txtRANK_M_KOUSEI = CType(Me.GrpFRANK.Controls(1), ActiveReports.TextBox)
        Me.txtRANK_M_KINGAKU = CType(Me.GrpFRANK.Controls(2), ActiveReports.TextBox)
        Me.txtRANK_M_KOSU = CType(Me.GrpFRANK.Controls(3), ActiveReports.TextBox)
        Me.txtRANK_W_ZENNEN = CType(Me.GrpFRANK.Controls(4), ActiveReports.TextBox)
        Me.txtRANK_W_KOUSEI = CType(Me.GrpFRANK.Controls(5), ActiveReports.TextBox)
        Me.txtRANK_W_KINGAKU = CType(Me.GrpFRANK.Controls(6), ActiveReports.TextBox)
        Me.txtRANK_W_KOSU = CType(Me.GrpFRANK.Controls(7), ActiveReports.TextBox)
        Me.txtRANK_D_ZENNEN = CType(Me.GrpFRANK.Controls(8), ActiveReports.TextBox)
        Me.txtRANK_D_KOUSEI = CType(Me.GrpFRANK.Controls(9), ActiveReports.TextBox)
        Me.txtRANK_D_KINGAKU = CType(Me.GrpFRANK.Controls(10), ActiveReports.TextBox)
        Me.txtRANK_D_KOSU = CType(Me.GrpFRANK.Controls(11), ActiveReports.TextBox)
        Me.txtRANK_CD = CType(Me.GrpFRANK.Controls(12), ActiveReports.TextBox)
        Me.TextBox = CType(Me.GrpFRANK.Controls(13), ActiveReports.TextBox)
        Me.Line = CType(Me.GrpFRANK.Controls(14), ActiveReports.Line)
        Me.txtRANK_ZD_KINGAKU = CType(Me.GrpFRANK.Controls(15), ActiveReports.TextBox)
        Me.txtRANK_ZW_KINGAKU = CType(Me.GrpFRANK.Controls(16), ActiveReports.TextBox)
        Me.txtRANK_ZM_KINGAKU = CType(Me.GrpFRANK.Controls(17), ActiveReports.TextBox)
        ' The store footer has one more control than the other three footers, a box before its
        ' line, so its three prior-year amount boxes sit one position later at 16 to 18.
        Me.txtTENPO_M_ZENNEN = CType(Me.GrpFTENPO.Controls(0), ActiveReports.TextBox)
        Me.txtTENPO_M_KOUSEI = CType(Me.GrpFTENPO.Controls(1), ActiveReports.TextBox)
        Me.txtTENPO_M_KINGAKU = CType(Me.GrpFTENPO.Controls(2), ActiveReports.TextBox)
        Me.txtTENPO_M_KOSU = CType(Me.GrpFTENPO.Controls(3), ActiveReports.TextBox)
        Me.txtTENPO_W_ZENNEN = CType(Me.GrpFTENPO.Controls(4), ActiveReports.TextBox)
        Me.txtTENPO_W_KOUSEI = CType(Me.GrpFTENPO.Controls(5), ActiveReports.TextBox)
        Me.txtTENPO_W_KINGAKU = CType(Me.GrpFTENPO.Controls(6), ActiveReports.TextBox)
        Me.txtTENPO_W_KOSU = CType(Me.GrpFTENPO.Controls(7), ActiveReports.TextBox)
        Me.txtTENPO_D_ZENNEN = CType(Me.GrpFTENPO.Controls(8), ActiveReports.TextBox)
        Me.txtTENPO_D_KOUSEI = CType(Me.GrpFTENPO.Controls(9), ActiveReports.TextBox)
        Me.txtTENPO_D_KINGAKU = CType(Me.GrpFTENPO.Controls(10), ActiveReports.TextBox)
        Me.txtTENPO_D_KOSU = CType(Me.GrpFTENPO.Controls(11), ActiveReports.TextBox)
        Me.txtTENPO_CD = CType(Me.GrpFTENPO.Controls(12), ActiveReports.TextBox)
        Me.txtTENPO_NM = CType(Me.GrpFTENPO.Controls(13), ActiveReports.TextBox)
        Me.TextBox1 = CType(Me.GrpFTENPO.Controls(14), ActiveReports.TextBox)
        Me.Line2 = CType(Me.GrpFTENPO.Controls(15), ActiveReports.Line)
        Me.txtTENPO_ZD_KINGAKU = CType(Me.GrpFTENPO.Controls(16), ActiveReports.TextBox)
        Me.txtTENPO_ZW_KINGAKU = CType(Me.GrpFTENPO.Controls(17), ActiveReports.TextBox)
        Me.txtTENPO_ZM_KINGAKU = CType(Me.GrpFTENPO.Controls(18), ActiveReports.TextBox)
    End Sub

#End Region


    ''' <summary>
    ''' This runs once before the first FetchData. Everything FetchData and the Format handlers
    ''' depend on is set up here: the label texts, the footer visibility and the declared field
    ''' names.
    ''' </summary>
    Private Sub RptMT2171_Out_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DataInitialize


        ' When total-page mode is 1, the page number and its label are hidden, Label6 is moved,
        ' and the total-page box's running summary spans the whole report rather than each page.
        If gintIniTotalPage = 1 Then
            Me.Label6.Left = 9.66F
            Me.txtTotalPage.SummaryRunning = DataDynamics.ActiveReports.SummaryRunning.All
            Me.txtPage.Visible = False
            Me.Label5.Visible = False
        End If

        ' Both label setups must run here, before any group header formats, because
        ' GrpHTenpo_Format parses the date text that the header step writes into lblH4.
        Call sub検索条件設定処理()
        '帳票ヘッダー出力
        Call subヘッダー項目設定処理()

        ' gintRbnFlag1 chooses the sub-grouping: 1 for store only, 2 for area, 3 for zip code, 4
        ' for rank. Each case shows the store footer plus at most one inner footer. Any other
        ' value leaves footer visibility as the layout defines it, and FetchData then fills no key
        ' besides the store.
        Select Case gintRbnFlag1
            Case 1
                GrpFZIPCD.Visible = False
                GrpFRANK.Visible = False
                GrpFCHIKU.Visible = False
                GrpFTENPO.Visible = True

            Case 2
                GrpFZIPCD.Visible = False
                GrpFRANK.Visible = False
                GrpFCHIKU.Visible = True
                GrpFTENPO.Visible = True

            Case 3
                GrpFZIPCD.Visible = True
                GrpFRANK.Visible = False
                GrpFCHIKU.Visible = False
                GrpFTENPO.Visible = True

            Case 4
                GrpFZIPCD.Visible = False
                GrpFRANK.Visible = True
                GrpFCHIKU.Visible = False
                GrpFTENPO.Visible = True


        End Select

        ' Unbound fields must be declared before FetchData assigns them. A name missing from this
        ' list makes the matching Fields(name) lookup in FetchData fail.
        Fields.Add("PGMID")
        Fields.Add("VER")
        Fields.Add("SEQ")
        Fields.Add("DATE")
        Fields.Add("TITLE")
        Fields.Add("H_TENPO_CD")
        Fields.Add("H_TENPO_NM")
        Fields.Add("ZIPCD_KEY")
        Fields.Add("CHIKU_KEY")
        Fields.Add("RANK_KEY")
        Fields.Add("TENPO_KEY")
        Fields.Add("KMF_CD")
        Fields.Add("KMF_NM")
        Fields.Add("D_KOSU")
        Fields.Add("D_KINGAKU")
        Fields.Add("ZD_KINGAKU")
        Fields.Add("D_KOUSEI")
        Fields.Add("D_ZENNEN")
        Fields.Add("W_KOSU")
        Fields.Add("W_KINGAKU")
        Fields.Add("ZW_KINGAKU")
        Fields.Add("W_KOUSEI")
        Fields.Add("W_ZENNEN")
        Fields.Add("M_KOSU")
        Fields.Add("M_KINGAKU")
        Fields.Add("ZM_KINGAKU")
        Fields.Add("M_KOUSEI")
        Fields.Add("M_ZENNEN")
        Fields.Add("CHIKU_CD")
        Fields.Add("CHIKU_NM")
        Fields.Add("ZIPCD_CD")
        Fields.Add("ZIPCD_NM")
        Fields.Add("RANK_CD")
        Fields.Add("RANK_NM")
        Fields.Add("TENPO_CD")
        Fields.Add("TENPO_NM")


        ' Setting the stripe counter to 0 makes the first detail row of the report shaded, which
        ' matches what each group footer does for the rows after it.
        i = 0
        mintPage = 0
        mintGyo = 0
        mbln1LinePrint = True

        ' These header values are set once here. FetchData never overwrites them, so every page
        ' shows the same program id, version, sequence and print time.
        Fields("PGMID").Value = gstrPGMID
        Fields("VER").Value = gstrVER
        ' The '#######0' mask forces at least one digit, so a sequence of 0 prints as 0 rather
        ' than blank.
        Fields("SEQ").Value = Format(gobjCommDB.mintPrintSEQ_999, "#######0")
        ' The Japanese text in the pattern passes through as literal text, and only the year,
        ' month, day and time tokens are replaced. Now is read once, at initialisation.
        Fields("DATE").Value = Format(Now, "印字日時 : yyyy年MM月dd日 HH:mm:ss")

        ' The progress bar maximum is the detail row count. FetchData moves entry 1 of the same
        ' array toward it after every fetched row.
        gcntFP.mcntFPintPbar(0) = mintDitailMax
    End Sub


    ''' <summary>
    ''' ActiveReports calls this once per record until EOF is set True. Each call copies the
    ''' gdtbMain row at mintI into the unbound fields, computes its ratios and advances the cursor,
    ''' so rows print in gdtbMain order.
    ''' </summary>
    Private Sub RptMT2171_Out_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles MyBase.FetchData

        ' This is a one-element key array for Rows.Find, so gdtbTenpoTotal needs a primary key of
        ' one column holding the store code. Rows.Find throws on a table that has no primary key.
        Dim buf(0) As Object
        Dim drTAN As DataRow
        Dim drFind As DataRow

        ' The footers formatted after this fetch close the group of the row fetched before it, and
        ' at the end of the data the group of the last row. Their store-total lookup is keyed on
        ' that row's store, 99999 for the all-store rows.
        If mintI > 0 Then mintTenpo = CInt(gdtbMain.Rows(mintI - 1)("TENPO"))

        ' A cursor past the last row ends the data. With 5 rows, the calls with mintI 0 to 4 fetch
        ' rows and the call with mintI 5 sets EOF. An empty gdtbMain ends on the first call, with
        ' no detail rows.
        If mintI > mintDitailMax - 1 Then
            eArgs.EOF = True
            Exit Sub
        End If


        drTAN = gdtbMain.Rows(mintI)


        Fields("TITLE").Value = gHeaderTitle

        ' Only the key for the active sub-grouping is filled, and the other keys stay unset for
        ' the whole run. Case 1 adds nothing beyond the store key set below.
        Select Case gintRbnFlag1
            Case 1
            Case 2
                ' The '####0' mask drops leading zeros and keeps one digit, so area 7 becomes '7'
                ' and area 0 becomes '0'.
                Fields("CHIKU_KEY").Value = Format(drTAN("CHIKU"), "####0")
            Case 3
                ' '########' has no forced digit, so a zip value of 0 formats to an empty key,
                ' while 1234567 gives '1234567'.
                Fields("ZIPCD_KEY").Value = Format(drTAN("ZIPCD"), "########")
            Case 4
                Fields("RANK_KEY").Value = Format(drTAN("RANK"), "#0")
        End Select

        ' The store key is filled in every mode, unlike the sub-group keys above.
        Fields("TENPO_KEY").Value = Format(drTAN("TENPO"), "####0")

        ' 99999 marks the all-store total rows. They get a blank code and the store-total caption
        ' in both the header and the footer fields instead of a looked-up name.
        If CInt(drTAN("TENPO")) = 99999 Then
            Fields("H_TENPO_CD").Value = ""
            Fields("H_TENPO_NM").Value = "店舗合計"
            Fields("TENPO_CD").Value = ""
            Fields("TENPO_NM").Value = "店舗合計"
        Else
            Fields("H_TENPO_CD").Value = Format(drTAN("TENPO"), "####0")
            ' The store name is looked up twice per row, once for the header fields and once for
            ' the footer fields, with the same store code.
            Fields("H_TENPO_NM").Value = gFnc店舗名称取得(drTAN("TENPO"))

            Fields("TENPO_CD").Value = Format(drTAN("TENPO"), "####0")
            Fields("TENPO_NM").Value = gFnc店舗名称取得(drTAN("TENPO"))
        End If

        Select Case gintRbnFlag1
            Case 1

            Case 2
                Fields("CHIKU_CD").Value = Format(drTAN("CHIKU"), "####0")
            Case 3
                ' The code is split after its third character: a stored 1234567 prints as
                ' 123-4567. A value shorter than four characters leaves nothing after the hyphen,
                ' because Mid past the end returns an empty string.
                Fields("ZIPCD_CD").Value = Mid(drTAN("ZIPCD").ToString, 1, 3) & "-" & Mid(drTAN("ZIPCD").ToString, 4, 4)
                '郵便番号名を取得する
                ReDim gobjZipmf.mudtZIPMF(0)
                ' The zip master object is global and reused for every row. Its one-entry array,
                ' redimensioned just above, carries the code into the lookup and the two name
                ' parts back out.
                With gobjZipmf
                    '郵便番号をセット
                    .mudtZIPMF(0).mintCD = drTAN("ZIPCD")
                    ' On a successful lookup the two name parts are joined and trailing blanks
                    ' trimmed. On failure the name comes from the message lookup instead. If that
                    ' also fails, ZIPCD_NM is not assigned and keeps the value an earlier row
                    ' left.
                    If .fnc郵便番号_get = True Then
                        Fields("ZIPCD_NM").Value = RTrim(.mudtZIPMF(0).mstrNM1 & .mudtZIPMF(0).mstrNM2)
                    Else
                        With gobjCommDB
                            If .FncGET_MSG(87, 87) = True Then
                                Fields("ZIPCD_NM").Value = .mstrMsg_1
                            End If
                        End With
                    End If
                End With
            Case 4
                Fields("RANK_CD").Value = Format(drTAN("RANK"), "#0")

        End Select


        ' The customer code mask prints the whole number without separators and with at least one
        ' digit, so 0 shows as 0.
        Fields("KMF_CD").Value = Format(drTAN("KYAKU"), "############0")
        Fields("KMF_NM").Value = drTAN("NAME")

        ' Counts and amounts get thousands separators, so 1234567 becomes 1,234,567. From here on
        ' they are strings, which is why the footer handlers parse their text back with CDec.
        Fields("D_KOSU").Value = Format(drTAN("D_KOSU"), "###,###,##0")
        Fields("D_KINGAKU").Value = Format(drTAN("D_URKEI"), "###,###,##0")
        Fields("ZD_KINGAKU").Value = Format(drTAN("ZD_URKEI"), "###,###,##0")

        ' KOUSEI is this row's share of its store's total in gdtbTenpoTotal: a D_URKEI of 250
        ' against a store D_URKEI of 1000 shows 25.00%. A store missing from that table, or a zero
        ' on either side, gives a blank instead of a division by zero.
        buf(0) = drTAN("TENPO")
        drFind = gdtbTenpoTotal.Rows.Find(buf)
        If drFind Is Nothing Then
            Fields("D_KOUSEI").Value = ""
        Else
            ' Both amounts must be non-null, since CDec throws on DBNull. The zero test only
            ' protects against dividing by zero.
            If CDec(drTAN("D_URKEI")) = 0 Or CDec(drFind("D_URKEI")) = 0 Then
                Fields("D_KOUSEI").Value = ""
            Else
                Fields("D_KOUSEI").Value = Format(CDec(drTAN("D_URKEI")) / CDec(drFind("D_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        ' ZENNEN compares against the prior-year amount in the same row: 300 against 240 gives
        ' 125.00%. The '###0.00' mask forces two decimals, so 100 against 300 shows 33.33%.
        If CDec(drTAN("D_URKEI")) = 0 Or CDec(drTAN("ZD_URKEI")) = 0 Then
            Fields("D_ZENNEN").Value = ""
        Else
            Fields("D_ZENNEN").Value = Format(CDec(drTAN("D_URKEI")) / CDec(drTAN("ZD_URKEI")) * 100, "###0.00") & "%"
        End If


        Fields("W_KOSU").Value = Format(drTAN("W_KOSU"), "###,###,##0")
        Fields("W_KINGAKU").Value = Format(drTAN("W_URKEI"), "###,###,##0")
        Fields("ZW_KINGAKU").Value = Format(drTAN("ZW_URKEI"), "###,###,##0")

        ' The week block repeats the day logic on the W_ columns, using the same store lookup key.
        buf(0) = drTAN("TENPO")
        drFind = gdtbTenpoTotal.Rows.Find(buf)
        If drFind Is Nothing Then
            Fields("W_KOUSEI").Value = ""
        Else
            If CDec(drTAN("W_URKEI")) = 0 Or CDec(drFind("W_URKEI")) = 0 Then
                Fields("W_KOUSEI").Value = ""
            Else
                Fields("W_KOUSEI").Value = Format(CDec(drTAN("W_URKEI")) / CDec(drFind("W_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        If CDec(drTAN("W_URKEI")) = 0 Or CDec(drTAN("ZW_URKEI")) = 0 Then
            Fields("W_ZENNEN").Value = ""
        Else
            Fields("W_ZENNEN").Value = Format(CDec(drTAN("W_URKEI")) / CDec(drTAN("ZW_URKEI")) * 100, "###0.00") & "%"
        End If

        ' The month block repeats the same pattern on the M_ columns.
        Fields("M_KOSU").Value = Format(drTAN("M_KOSU"), "###,###,##0")
        Fields("M_KINGAKU").Value = Format(drTAN("M_URKEI"), "###,###,##0")
        Fields("ZM_KINGAKU").Value = Format(drTAN("ZM_URKEI"), "###,###,##0")

        buf(0) = drTAN("TENPO")
        drFind = gdtbTenpoTotal.Rows.Find(buf)
        If drFind Is Nothing Then
            Fields("M_KOUSEI").Value = ""
        Else
            If CDec(drTAN("M_URKEI")) = 0 Or CDec(drFind("M_URKEI")) = 0 Then
                Fields("M_KOUSEI").Value = ""
            Else
                Fields("M_KOUSEI").Value = Format(CDec(drTAN("M_URKEI")) / CDec(drFind("M_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        If CDec(drTAN("M_URKEI")) = 0 Or CDec(drTAN("ZM_URKEI")) = 0 Then
            Fields("M_ZENNEN").Value = ""
        Else
            Fields("M_ZENNEN").Value = Format(CDec(drTAN("M_URKEI")) / CDec(drTAN("ZM_URKEI")) * 100, "###0.00") & "%"
        End If

        ' The cursor advances only after every field is filled. The next call's mintTenpo update
        ' then reads the row just fetched through mintI - 1.
        mintI = mintI + 1
        ' The progress position is the count of rows fetched so far, which reaches the maximum set
        ' in DataInitialize on the last row.
        gcntFP.mcntFPintPbar(1) = mintI
        gcntFP.cntsubFP_Disp(6)

        ' EOF False tells ActiveReports a record was delivered, so it prints that record and calls
        ' again.
        eArgs.EOF = False
    End Sub


    ''' <summary>
    ''' This runs for each detail row. The bookmark text has a store part and a customer part, and
    ''' the backslash puts the customer entry under the store entry in the ActiveReports bookmark
    ''' tree.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        Call Detail.AddBookmark("(店舗：" & Me.txtTENPO_KEY.Text & ")" & Me.lblH_TENPO_NM.Text & "\" & "(顧客：" & Me.txtKMF_CD.Text & ")" & Me.txtKMF_NM.Text)
        ' Shading alternates on the stripe counter. Because DataInitialize and each group footer
        ' handler set i to 0, the first row after a break is shaded, the second plain, and so on.
        ' Assigning Nothing gives Color.Empty, which means no background.
        If i Mod 2 = 0 Then
            Me.Detail.BackColor = Color.Gainsboro
        Else
            Me.Detail.BackColor = Nothing
        End If

        i = i + 1

    End Sub

    ''' <summary>
    ''' Fills the column header labels from entry 1 of the global header data, except lblH4 to
    ''' lblH6, which get the day, week and month periods. The local i shadows the stripe counter
    ''' field and leaves it untouched.
    ''' </summary>
    Private Sub subヘッダー項目設定処理()

        'ヘッダー項目出力
        Dim i As Integer = 1

        lblH1.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm1
        lblH2.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm2
        lblH3.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm3

        ' lblH4 takes the raw start-date text from the range form. GrpHTenpo_Format strips its
        ' slashes to build the date for the weather lookup, so this text must reduce to digits
        ' once the slashes are removed.
        lblH4.Text = gFrm顧客範囲.txt日付From.Text
        ' The week and month bounds are integers. Each is shown through the '0000/00/00' mask,
        ' which splits eight digits into four, two and two, and the two bounds are joined with a
        ' hyphen into a start-end range.
        lblH5.Text = Format(gobj日付管理.mintStart週日付, "0000/00/00") & "-" & Format(gobj日付管理.mintEnd週日付, "0000/00/00")
        lblH6.Text = Format(gobj日付管理.mintStart月日付, "0000/00/00") & "-" & Format(gobj日付管理.mintEnd月日付, "0000/00/00")

        lblH7.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm7
        lblH8.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm8
        lblH9.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm9
        lblH10.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm10
        lblH11.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm11
        lblH12.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm12
        lblH13.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm13
        lblH14.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm14
        lblH15.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm15
        lblH16.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm16
        lblH17.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm17
        lblH18.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm18
        lblH19.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm19
        lblH20.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm20

    End Sub

    ''' <summary>
    ''' Shows the search ranges entered on gFrm顧客範囲 in up to ten label rows. The first pass copies
    ''' the from and to text of each enabled item into udtFromTo, in item order 1 to 14. The second
    ''' pass walks the items in that same order, so its slot counter stays in step, and places each
    ''' enabled item on the label row its mintIndex selects. Rows it never reaches keep the
    ''' visibility the layout gives them.
    ''' </summary>
    Private Sub sub検索条件設定処理()

        Dim intCnt As Integer = 0
        Dim intCntFrom As Integer = 0 '１次元目設定用
        ' Slot 0 is never filled. Slots start at 1 and grow by one per enabled item, so with only
        ' items 2 and 5 enabled their ranges land in slots 1 and 2.
        Dim udtFromTo(0) As FromToData
        '１次元目の設定
        For intCnt = 1 To 14
            With gFrm顧客範囲
                Select Case intCnt
                    Case 1
                        If .gudt項目Data(intCnt).mintFlag = 1 Then
                            intCntFrom = intCntFrom + 1
                            ReDim Preserve udtFromTo(intCntFrom)
                            udtFromTo(intCntFrom).strFrom = gFrm顧客範囲.txt店舗From.Text
                            udtFromTo(intCntFrom).strTo = gFrm顧客範囲.txt店舗To.Text
                        End If

                    Case 2
                        If .gudt項目Data(intCnt).mintFlag = 1 Then
                            intCntFrom = intCntFrom + 1
                            ReDim Preserve udtFromTo(intCntFrom)
                            udtFromTo(intCntFrom).strFrom = gFrm顧客範囲.txt年月From.Text
                            udtFromTo(intCntFrom).strTo = gFrm顧客範囲.txt年月To.Text
                        End If

                    Case 3
                        If .gudt項目Data(intCnt).mintFlag = 1 Then
                            intCntFrom = intCntFrom + 1
                            ReDim Preserve udtFromTo(intCntFrom)
                            udtFromTo(intCntFrom).strFrom = gFrm顧客範囲.txt日付From.Text
                            udtFromTo(intCntFrom).strTo = gFrm顧客範囲.txt日付To.Text
                        End If
                    Case 4
                        If .gudt項目Data(intCnt).mintFlag = 1 Then
                            intCntFrom = intCntFrom + 1
                            ReDim Preserve udtFromTo(intCntFrom)
                            udtFromTo(intCntFrom).strFrom = gFrm顧客範囲.txt分類From.Text
                            udtFromTo(intCntFrom).strTo = gFrm顧客範囲.txt分類To.Text
                        End If

                    Case 5  '部門
                        If .gudt項目Data(intCnt).mintFlag = 1 Then
                            intCntFrom = intCntFrom + 1
                            ReDim Preserve udtFromTo(intCntFrom)
                            udtFromTo(intCntFrom).strFrom = gFrm顧客範囲.txt部門From.Text
                            udtFromTo(intCntFrom).strTo = gFrm顧客範囲.txt部門To.Text
                        End If

                    Case 6 '商品
                        If .gudt項目Data(intCnt).mintFlag = 1 Then
                            intCntFrom = intCntFrom + 1
                            ReDim Preserve udtFromTo(intCntFrom)
                            udtFromTo(intCntFrom).strFrom = gFrm顧客範囲.txt商品From.Text
                            udtFromTo(intCntFrom).strTo = gFrm顧客範囲.txt商品To.Text
                        End If

                    Case 7 '顧客
                        If .gudt項目Data(intCnt).mintFlag = 1 Then
                            intCntFrom = intCntFrom + 1
                            ReDim Preserve udtFromTo(intCntFrom)
                            udtFromTo(intCntFrom).strFrom = gFrm顧客範囲.txt得意先From.Text
                            udtFromTo(intCntFrom).strTo = gFrm顧客範囲.txt得意先To.Text
                        End If

                    Case 8
                        If .gudt項目Data(intCnt).mintFlag = 1 Then
                            intCntFrom = intCntFrom + 1
                            ReDim Preserve udtFromTo(intCntFrom)
                            udtFromTo(intCntFrom).strFrom = gFrm顧客範囲.txt誕生基準日From.Text
                            udtFromTo(intCntFrom).strTo = gFrm顧客範囲.txt誕生基準日To.Text
                        End If

                    Case 9
                        If .gudt項目Data(intCnt).mintFlag = 1 Then
                            intCntFrom = intCntFrom + 1
                            ReDim Preserve udtFromTo(intCntFrom)
                            udtFromTo(intCntFrom).strFrom = gFrm顧客範囲.txt年齢From.Text
                            udtFromTo(intCntFrom).strTo = gFrm顧客範囲.txt年齢To.Text
                        End If

                    Case 10
                        If .gudt項目Data(intCnt).mintFlag = 1 Then
                            intCntFrom = intCntFrom + 1
                            ReDim Preserve udtFromTo(intCntFrom)
                            udtFromTo(intCntFrom).strFrom = gFrm顧客範囲.txt生年月日From.Text
                            udtFromTo(intCntFrom).strTo = gFrm顧客範囲.txt生年月日To.Text
                        End If
                    Case 11
                        If .gudt項目Data(intCnt).mintFlag = 1 Then
                            intCntFrom = intCntFrom + 1
                            ReDim Preserve udtFromTo(intCntFrom)
                            udtFromTo(intCntFrom).strFrom = gFrm顧客範囲.txt地区From.Text
                            udtFromTo(intCntFrom).strTo = gFrm顧客範囲.txt地区To.Text
                        End If

                    Case 12
                        If .gudt項目Data(intCnt).mintFlag = 1 Then
                            intCntFrom = intCntFrom + 1
                            ReDim Preserve udtFromTo(intCntFrom)
                            udtFromTo(intCntFrom).strFrom = gFrm顧客範囲.txtランクFrom.Text
                            udtFromTo(intCntFrom).strTo = gFrm顧客範囲.txtランクto.Text
                        End If

                    Case 13
                        If .gudt項目Data(intCnt).mintFlag = 1 Then
                            intCntFrom = intCntFrom + 1
                            ReDim Preserve udtFromTo(intCntFrom)
                            udtFromTo(intCntFrom).strFrom = gFrm顧客範囲.txt郵便From.Text
                            udtFromTo(intCntFrom).strTo = gFrm顧客範囲.txt郵便To.Text
                        End If

                    Case 14
                        If .gudt項目Data(intCnt).mintFlag = 1 Then
                            intCntFrom = intCntFrom + 1
                            ReDim Preserve udtFromTo(intCntFrom)
                            udtFromTo(intCntFrom).strFrom = gFrm顧客範囲.txt順位From.Text
                            udtFromTo(intCntFrom).strTo = gFrm顧客範囲.txt順位To.Text
                        End If

                End Select
            End With
        Next

        '値があれば表示。
        intCntFrom = 0
        ' The slot counter restarts at 0 before this loop, so it must count enabled items exactly
        ' as the first pass did. Otherwise every row would show another item's range.
        For intCnt = 1 To 14

            With gFrm顧客範囲
                ' The items are taken in the first pass's order, so an item that is on holds the
                ' next filled slot.
                If .gudt項目Data(intCnt).mintFlag = 1 Then intCntFrom = intCntFrom + 1
                ' mintIndex picks the label row: 1 goes to row 1, and 3 to 11 go to rows 2 to 10.
                ' An index of 2, or one above 11, is not shown. For example, an enabled item in
                ' slot 2 with mintIndex 4 fills lbl3 and lbl3From from slot 2.
                Select Case .gudt項目Data(intCnt).mintIndex

                    Case 1
                        If .gudt項目Data(intCnt).mintFlag = 1 Then
                            ' The separator and end value appear only for items flagged as having
                            ' a to-field. Other items show only the caption and the start value.
                            If .gudt項目Data(intCnt).mintToTxtFlag = 1 Then
                                Me.lbl1Kara.Visible = True
                                Me.lbl1To.Visible = True
                                Me.lbl1To.Text = udtFromTo(intCntFrom).strTo
                            End If
                            Me.lbl1.Visible = True
                            Me.lbl1From.Visible = True
                            ' Asterisks are removed from the item name before it is used as the
                            ' row caption.
                            Me.lbl1.Text = Replace(gFrm顧客範囲.gudt項目Data(intCnt).mstrName, "*", "")
                            Me.lbl1From.Text = udtFromTo(intCntFrom).strFrom

                        End If
                    Case 3
                        If .gudt項目Data(intCnt).mintFlag = 1 Then
                            If .gudt項目Data(intCnt).mintToTxtFlag = 1 Then
                                Me.lbl2Kara.Visible = True
                                Me.lbl2To.Visible = True
                                Me.lbl2To.Text = udtFromTo(intCntFrom).strTo
                            End If
                            Me.lbl2.Visible = True
                            Me.lbl2From.Visible = True
                            Me.lbl2.Text = Replace(gFrm顧客範囲.gudt項目Data(intCnt).mstrName, "*", "")
                            Me.lbl2From.Text = udtFromTo(intCntFrom).strFrom
                        End If
                    Case 4
                        If .gudt項目Data(intCnt).mintFlag = 1 Then
                            If .gudt項目Data(intCnt).mintToTxtFlag = 1 Then
                                Me.lbl3Kara.Visible = True
                                Me.lbl3To.Visible = True
                                Me.lbl3To.Text = udtFromTo(intCntFrom).strTo
                            End If
                            Me.lbl3.Visible = True
                            Me.lbl3From.Visible = True
                            Me.lbl3.Text = Replace(gFrm顧客範囲.gudt項目Data(intCnt).mstrName, "*", "")
                            Me.lbl3From.Text = udtFromTo(intCntFrom).strFrom
                        End If
                    Case 5
                        If .gudt項目Data(intCnt).mintFlag = 1 Then
                            If .gudt項目Data(intCnt).mintToTxtFlag = 1 Then
                                Me.lbl4Kara.Visible = True
                                Me.lbl4To.Visible = True
                                Me.lbl4To.Text = udtFromTo(intCntFrom).strTo
                            End If
                            Me.lbl4.Visible = True
                            Me.lbl4From.Visible = True
                            Me.lbl4.Text = Replace(gFrm顧客範囲.gudt項目Data(intCnt).mstrName, "*", "")
                            Me.lbl4From.Text = udtFromTo(intCntFrom).strFrom
                        End If
                    Case 6
                        If .gudt項目Data(intCnt).mintFlag = 1 Then
                            If .gudt項目Data(intCnt).mintToTxtFlag = 1 Then
                                Me.lbl5Kara.Visible = True
                                Me.lbl5To.Visible = True
                                Me.lbl5To.Text = udtFromTo(intCntFrom).strTo
                            End If
                            Me.lbl5.Visible = True
                            Me.lbl5From.Visible = True
                            Me.lbl5.Text = Replace(gFrm顧客範囲.gudt項目Data(intCnt).mstrName, "*", "")
                            Me.lbl5From.Text = udtFromTo(intCntFrom).strFrom
                        End If
                    Case 7
                        If .gudt項目Data(intCnt).mintFlag = 1 Then
                            If .gudt項目Data(intCnt).mintToTxtFlag = 1 Then
                                Me.lbl6Kara.Visible = True
                                Me.lbl6To.Visible = True
                                Me.lbl6To.Text = udtFromTo(intCntFrom).strTo
                            End If
                            Me.lbl6.Visible = True
                            Me.lbl6From.Visible = True
                            Me.lbl6.Text = Replace(gFrm顧客範囲.gudt項目Data(intCnt).mstrName, "*", "")
                            Me.lbl6From.Text = udtFromTo(intCntFrom).strFrom
                        End If

                    Case 8
                        If .gudt項目Data(intCnt).mintFlag = 1 Then
                            If .gudt項目Data(intCnt).mintToTxtFlag = 1 Then
                                Me.lbl7Kara.Visible = True
                                Me.lbl7To.Visible = True
                                Me.lbl7To.Text = udtFromTo(intCntFrom).strTo
                            End If
                            Me.lbl7.Visible = True
                            Me.lbl7From.Visible = True
                            Me.lbl7.Text = Replace(gFrm顧客範囲.gudt項目Data(intCnt).mstrName, "*", "")
                            Me.lbl7From.Text = udtFromTo(intCntFrom).strFrom
                        End If

                    Case 9
                        If .gudt項目Data(intCnt).mintFlag = 1 Then
                            If .gudt項目Data(intCnt).mintToTxtFlag = 1 Then
                                Me.lbl8Kara.Visible = True
                                Me.lbl8To.Visible = True
                                Me.lbl8To.Text = udtFromTo(intCntFrom).strTo
                            End If
                            Me.lbl8.Visible = True
                            Me.lbl8From.Visible = True
                            Me.lbl8.Text = Replace(gFrm顧客範囲.gudt項目Data(intCnt).mstrName, "*", "")
                            Me.lbl8From.Text = udtFromTo(intCntFrom).strFrom
                        End If
                    Case 10
                        If .gudt項目Data(intCnt).mintFlag = 1 Then
                            If .gudt項目Data(intCnt).mintToTxtFlag = 1 Then
                                Me.lbl9Kara.Visible = True
                                Me.lbl9To.Visible = True
                                Me.lbl9To.Text = udtFromTo(intCntFrom).strTo
                            End If
                            Me.lbl9.Visible = True
                            Me.lbl9From.Visible = True
                            Me.lbl9.Text = Replace(gFrm顧客範囲.gudt項目Data(intCnt).mstrName, "*", "")
                            Me.lbl9From.Text = udtFromTo(intCntFrom).strFrom
                        End If
                    Case 11
                        If .gudt項目Data(intCnt).mintFlag = 1 Then
                            If .gudt項目Data(intCnt).mintToTxtFlag = 1 Then
                                Me.lbl10Kara.Visible = True
                                Me.lbl10To.Visible = True
                                Me.lbl10To.Text = udtFromTo(intCntFrom).strTo
                            End If
                            Me.lbl10.Visible = True
                            Me.lbl10From.Visible = True
                            Me.lbl10.Text = Replace(gFrm顧客範囲.gudt項目Data(intCnt).mstrName, "*", "")
                            Me.lbl10From.Text = udtFromTo(intCntFrom).strFrom
                        End If
                End Select
            End With
        Next
        'ラジオボックス項目
        For intCnt = 1 To 2
            ' Only radio entry 1 is displayed. When it is flagged, lbl11 shows its group name, two
            ' spaces and the option label that matches gintRbnFlag1. Entry 2 changes nothing.
            Select Case intCnt
                Case 1
                    With gudtラジオボックス項目Data(intCnt)
                        '値があれば表示。
                        If .mintFlag = 1 Then
                            Me.lbl11.Visible = True

                            ' A gintRbnFlag1 outside 1 to 4 makes lbl11 visible but leaves its
                            ' text as the layout has it.
                            If gintRbnFlag1 = 1 Then
                                Me.lbl11.Text = .mstrGbxNm & Space(2) & .mstrchkNm1
                            ElseIf gintRbnFlag1 = 2 Then
                                Me.lbl11.Text = .mstrGbxNm & Space(2) & .mstrchkNm2
                            ElseIf gintRbnFlag1 = 3 Then
                                Me.lbl11.Text = .mstrGbxNm & Space(2) & .mstrchkNm3
                            ElseIf gintRbnFlag1 = 4 Then
                                Me.lbl11.Text = .mstrGbxNm & Space(2) & .mstrchkNm4
                            End If
                        End If
                    End With

                Case 2
            End Select

        Next
    End Sub

    ''' <summary>
    ''' Fills the store footer's ratio boxes from the amount texts the footer already holds.
    ''' mintTenpo, the store of the group's last fetched row, is the key into gdtbTenpoTotal. The
    ''' amounts are read back with CDec, so each box must hold numeric text; an empty box throws.
    ''' </summary>
    Private Sub GrpFTENPO_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrpFTENPO.Format
        Dim drFind As DataRow
        Dim buf(0) As Object
        buf(0) = mintTenpo
        drFind = gdtbTenpoTotal.Rows.Find(buf)
        If drFind Is Nothing Then
            txtTENPO_D_KOUSEI.Text = ""
        Else
            ' For the all-store group the key is 99999, so if gdtbTenpoTotal holds such a row the
            ' share is the footer amount over that row's amount. For a single store it is the
            ' store's own total over itself.
            If CDec(txtTENPO_D_KINGAKU.Text) = 0 Or CDec(drFind("D_URKEI")) = 0 Then
                txtTENPO_D_KOUSEI.Text = ""
            Else
                txtTENPO_D_KOUSEI.Text = Format(CDec(txtTENPO_D_KINGAKU.Text) / CDec(drFind("D_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        ' The prior-year ratio uses only the footer's own boxes: 500 against 400 gives 125.00%,
        ' and a zero on either side leaves the box blank.
        If CDec(txtTENPO_D_KINGAKU.Text) = 0 Or CDec(txtTENPO_ZD_KINGAKU.Text) = 0 Then
            txtTENPO_D_ZENNEN.Text = ""
        Else
            txtTENPO_D_ZENNEN.Text = Format(CDec(txtTENPO_D_KINGAKU.Text) / CDec(txtTENPO_ZD_KINGAKU.Text) * 100, "###0.00") & "%"
        End If

        ' The week and month blocks repeat the same lookup and logic on their W_ and M_ boxes.
        buf(0) = mintTenpo
        drFind = gdtbTenpoTotal.Rows.Find(buf)
        If drFind Is Nothing Then
            txtTENPO_W_KOUSEI.Text = ""
        Else
            If CDec(txtTENPO_W_KINGAKU.Text) = 0 Or CDec(drFind("W_URKEI")) = 0 Then
                txtTENPO_W_KOUSEI.Text = ""
            Else
                txtTENPO_W_KOUSEI.Text = Format(CDec(txtTENPO_W_KINGAKU.Text) / CDec(drFind("W_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        If CDec(txtTENPO_W_KINGAKU.Text) = 0 Or CDec(txtTENPO_ZW_KINGAKU.Text) = 0 Then
            txtTENPO_W_ZENNEN.Text = ""
        Else
            txtTENPO_W_ZENNEN.Text = Format(CDec(txtTENPO_W_KINGAKU.Text) / CDec(txtTENPO_ZW_KINGAKU.Text) * 100, "###0.00") & "%"
        End If

        buf(0) = mintTenpo
        drFind = gdtbTenpoTotal.Rows.Find(buf)
        If drFind Is Nothing Then
            txtTENPO_M_KOUSEI.Text = ""
        Else
            If CDec(txtTENPO_M_KINGAKU.Text) = 0 Or CDec(drFind("M_URKEI")) = 0 Then
                txtTENPO_M_KOUSEI.Text = ""
            Else
                txtTENPO_M_KOUSEI.Text = Format(CDec(txtTENPO_M_KINGAKU.Text) / CDec(drFind("M_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        If CDec(txtTENPO_M_KINGAKU.Text) = 0 Or CDec(txtTENPO_ZM_KINGAKU.Text) = 0 Then
            txtTENPO_M_ZENNEN.Text = ""
        Else
            txtTENPO_M_ZENNEN.Text = Format(CDec(txtTENPO_M_KINGAKU.Text) / CDec(txtTENPO_ZM_KINGAKU.Text) * 100, "###0.00") & "%"
        End If

        ' Restarts the row shading, so the first detail row of the next store is shaded.
        i = 0
    End Sub

    ''' <summary>
    ''' Applies the store footer's ratio logic to the zip code subtotal. The share is still taken
    ''' against the whole store's total in gdtbTenpoTotal, so it gives the zip code's portion of its
    ''' store.
    ''' </summary>
    Private Sub GrpFZIPCD_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrpFZIPCD.Format
        Dim drFind As DataRow
        Dim buf(0) As Object
        buf(0) = mintTenpo
        drFind = gdtbTenpoTotal.Rows.Find(buf)
        If drFind Is Nothing Then
            txtZIPCD_D_KOUSEI.Text = ""
        Else
            If CDec(txtZIPCD_D_KINGAKU.Text) = 0 Or CDec(drFind("D_URKEI")) = 0 Then
                txtZIPCD_D_KOUSEI.Text = ""
            Else
                txtZIPCD_D_KOUSEI.Text = Format(CDec(txtZIPCD_D_KINGAKU.Text) / CDec(drFind("D_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        If CDec(txtZIPCD_D_KINGAKU.Text) = 0 Or CDec(txtZIPCD_ZD_KINGAKU.Text) = 0 Then
            txtZIPCD_D_ZENNEN.Text = ""
        Else
            txtZIPCD_D_ZENNEN.Text = Format(CDec(txtZIPCD_D_KINGAKU.Text) / CDec(txtZIPCD_ZD_KINGAKU.Text) * 100, "###0.00") & "%"
        End If

        buf(0) = mintTenpo
        drFind = gdtbTenpoTotal.Rows.Find(buf)
        If drFind Is Nothing Then
            txtZIPCD_W_KOUSEI.Text = ""
        Else
            If CDec(txtZIPCD_W_KINGAKU.Text) = 0 Or CDec(drFind("W_URKEI")) = 0 Then
                txtZIPCD_W_KOUSEI.Text = ""
            Else
                txtZIPCD_W_KOUSEI.Text = Format(CDec(txtZIPCD_W_KINGAKU.Text) / CDec(drFind("W_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        If CDec(txtZIPCD_W_KINGAKU.Text) = 0 Or CDec(txtZIPCD_ZW_KINGAKU.Text) = 0 Then
            txtZIPCD_W_ZENNEN.Text = ""
        Else
            txtZIPCD_W_ZENNEN.Text = Format(CDec(txtZIPCD_W_KINGAKU.Text) / CDec(txtZIPCD_ZW_KINGAKU.Text) * 100, "###0.00") & "%"
        End If

        buf(0) = mintTenpo
        drFind = gdtbTenpoTotal.Rows.Find(buf)
        If drFind Is Nothing Then
            txtZIPCD_M_KOUSEI.Text = ""
        Else
            If CDec(txtZIPCD_M_KINGAKU.Text) = 0 Or CDec(drFind("M_URKEI")) = 0 Then
                txtZIPCD_M_KOUSEI.Text = ""
            Else
                txtZIPCD_M_KOUSEI.Text = Format(CDec(txtZIPCD_M_KINGAKU.Text) / CDec(drFind("M_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        If CDec(txtZIPCD_M_KINGAKU.Text) = 0 Or CDec(txtZIPCD_ZM_KINGAKU.Text) = 0 Then
            txtZIPCD_M_ZENNEN.Text = ""
        Else
            txtZIPCD_M_ZENNEN.Text = Format(CDec(txtZIPCD_M_KINGAKU.Text) / CDec(txtZIPCD_ZM_KINGAKU.Text) * 100, "###0.00") & "%"
        End If
        ' Restarts the shading after each zip code group.
        i = 0
    End Sub

    ''' <summary>
    ''' Applies the same calculation to the area subtotal. Its share is the area's portion of the
    ''' current store's total, keyed on mintTenpo.
    ''' </summary>
    Private Sub GrpFCHIKU_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrpFCHIKU.Format
        Dim drFind As DataRow
        Dim buf(0) As Object
        buf(0) = mintTenpo
        drFind = gdtbTenpoTotal.Rows.Find(buf)
        If drFind Is Nothing Then
            txtCHIKU_D_KOUSEI.Text = ""
        Else
            If CDec(txtCHIKU_D_KINGAKU.Text) = 0 Or CDec(drFind("D_URKEI")) = 0 Then
                txtCHIKU_D_KOUSEI.Text = ""
            Else
                txtCHIKU_D_KOUSEI.Text = Format(CDec(txtCHIKU_D_KINGAKU.Text) / CDec(drFind("D_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        If CDec(txtCHIKU_D_KINGAKU.Text) = 0 Or CDec(txtCHIKU_ZD_KINGAKU.Text) = 0 Then
            txtCHIKU_D_ZENNEN.Text = ""
        Else
            txtCHIKU_D_ZENNEN.Text = Format(CDec(txtCHIKU_D_KINGAKU.Text) / CDec(txtCHIKU_ZD_KINGAKU.Text) * 100, "###0.00") & "%"
        End If

        buf(0) = mintTenpo
        drFind = gdtbTenpoTotal.Rows.Find(buf)
        If drFind Is Nothing Then
            txtCHIKU_W_KOUSEI.Text = ""
        Else
            If CDec(txtCHIKU_W_KINGAKU.Text) = 0 Or CDec(drFind("W_URKEI")) = 0 Then
                txtCHIKU_W_KOUSEI.Text = ""
            Else
                txtCHIKU_W_KOUSEI.Text = Format(CDec(txtCHIKU_W_KINGAKU.Text) / CDec(drFind("W_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        If CDec(txtCHIKU_W_KINGAKU.Text) = 0 Or CDec(txtCHIKU_ZW_KINGAKU.Text) = 0 Then
            txtCHIKU_W_ZENNEN.Text = ""
        Else
            txtCHIKU_W_ZENNEN.Text = Format(CDec(txtCHIKU_W_KINGAKU.Text) / CDec(txtCHIKU_ZW_KINGAKU.Text) * 100, "###0.00") & "%"
        End If


        buf(0) = mintTenpo
        drFind = gdtbTenpoTotal.Rows.Find(buf)
        If drFind Is Nothing Then
            txtCHIKU_M_KOUSEI.Text = ""
        Else
            If CDec(txtCHIKU_M_KINGAKU.Text) = 0 Or CDec(drFind("M_URKEI")) = 0 Then
                txtCHIKU_M_KOUSEI.Text = ""
            Else
                txtCHIKU_M_KOUSEI.Text = Format(CDec(txtCHIKU_M_KINGAKU.Text) / CDec(drFind("M_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        If CDec(txtCHIKU_M_KINGAKU.Text) = 0 Or CDec(txtCHIKU_ZM_KINGAKU.Text) = 0 Then
            txtCHIKU_M_ZENNEN.Text = ""
        Else
            txtCHIKU_M_ZENNEN.Text = Format(CDec(txtCHIKU_M_KINGAKU.Text) / CDec(txtCHIKU_ZM_KINGAKU.Text) * 100, "###0.00") & "%"
        End If
        ' Restarts the shading after each area group.
        i = 0
    End Sub

    ''' <summary>
    ''' Applies the same calculation to the rank subtotal. Its share is the rank's portion of the
    ''' current store's total, and its prior-year ratio uses the footer's own boxes.
    ''' </summary>
    Private Sub GrpFRANK_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrpFRANK.Format
        Dim drFind As DataRow
        Dim buf(0) As Object
        buf(0) = mintTenpo
        drFind = gdtbTenpoTotal.Rows.Find(buf)
        If drFind Is Nothing Then
            txtRANK_D_KOUSEI.Text = ""
        Else
            If CDec(txtRANK_D_KINGAKU.Text) = 0 Or CDec(drFind("D_URKEI")) = 0 Then
                txtRANK_D_KOUSEI.Text = ""
            Else
                txtRANK_D_KOUSEI.Text = Format(CDec(txtRANK_D_KINGAKU.Text) / CDec(drFind("D_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        If CDec(txtRANK_D_KINGAKU.Text) = 0 Or CDec(txtRANK_ZD_KINGAKU.Text) = 0 Then
            txtRANK_D_ZENNEN.Text = ""
        Else
            txtRANK_D_ZENNEN.Text = Format(CDec(txtRANK_D_KINGAKU.Text) / CDec(txtRANK_ZD_KINGAKU.Text) * 100, "###0.00") & "%"
        End If

        buf(0) = mintTenpo
        drFind = gdtbTenpoTotal.Rows.Find(buf)
        If drFind Is Nothing Then
            txtRANK_W_KOUSEI.Text = ""
        Else
            If CDec(txtRANK_W_KINGAKU.Text) = 0 Or CDec(drFind("W_URKEI")) = 0 Then
                txtRANK_W_KOUSEI.Text = ""
            Else
                txtRANK_W_KOUSEI.Text = Format(CDec(txtRANK_W_KINGAKU.Text) / CDec(drFind("W_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        If CDec(txtRANK_W_KINGAKU.Text) = 0 Or CDec(txtRANK_ZW_KINGAKU.Text) = 0 Then
            txtRANK_W_ZENNEN.Text = ""
        Else
            txtRANK_W_ZENNEN.Text = Format(CDec(txtRANK_W_KINGAKU.Text) / CDec(txtRANK_ZW_KINGAKU.Text) * 100, "###0.00") & "%"
        End If


        buf(0) = mintTenpo
        drFind = gdtbTenpoTotal.Rows.Find(buf)
        If drFind Is Nothing Then
            txtRANK_M_KOUSEI.Text = ""
        Else
            If CDec(txtRANK_M_KINGAKU.Text) = 0 Or CDec(drFind("M_URKEI")) = 0 Then
                txtRANK_M_KOUSEI.Text = ""
            Else
                txtRANK_M_KOUSEI.Text = Format(CDec(txtRANK_M_KINGAKU.Text) / CDec(drFind("M_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        If CDec(txtRANK_M_KINGAKU.Text) = 0 Or CDec(txtRANK_ZM_KINGAKU.Text) = 0 Then
            txtRANK_M_ZENNEN.Text = ""
        Else
            txtRANK_M_ZENNEN.Text = Format(CDec(txtRANK_M_KINGAKU.Text) / CDec(txtRANK_ZM_KINGAKU.Text) * 100, "###0.00") & "%"
        End If

        ' Restarts the shading after each rank group.
        i = 0
    End Sub

    ''' <summary>
    ''' Shows the weather on the report date for the header's store. The label is cleared first, so
    ''' a header with a blank code, or one whose lookup fails, does not keep the previous store's
    ''' weather.
    ''' </summary>
    Private Sub GrpHTenpo_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrpHTENPO.Format

        Me.lblTENKI.Text = ""

        ' In VB, comparing a string with Nothing treats Nothing as an empty string, so this exits
        ' on a blank or all-space code. CInt below would otherwise throw on that text.
        If lblH_TENPO_CD.Text.Trim = Nothing Then Exit Sub


        With gobjEigyo
            ' The lookup takes a company, a store and a date. The store code must be numeric
            ' header text, and the date is lblH4's text with its slashes removed.
            .mintKAISYA = gintIni会社
            .mintTENPO = CInt(lblH_TENPO_CD.Text)
            .mintYMD = Replace(lblH4.Text, "/", "")

            ' The weather caption is set only when the lookup succeeds. Otherwise the label stays
            ' blank from the clear above.
            If .Fnc日付_３天気名称 Then '営業日を天候マスターから取得
                Me.lblTENKI.Text = "天候 : " & .mstrTENKINM1 '名称表示
            End If
        End With
    End Sub
End Class
