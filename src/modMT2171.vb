Option Explicit On

''' <summary>
''' Globals of MT2171 顧客別売上一覧表. The shared objects are created here with As New, so that the
''' host form can set them to Nothing when it closes.
''' </summary>
Public Module modMT2171

    '-- プログラム情報 --'
    Public Const gstrPGMID As String = "MT2171"
    ''' <summary>
    ''' gstrPGMID and gstrName, joined by a space, form the title of the mFrmRptPrint window.
    ''' </summary>
    Public Const gstrName As String = "顧客別売上一覧表"
    Public gstrVER As String
    Public gstrAPL_PATH As String

    '-- 共通クラス・マスター --'
    Public mcnnMate As New Npgsql.NpgsqlConnection
    ''' <summary>
    ''' Each As New field is created when the module is first used. In VB.NET a field set to Nothing
    ''' is not created again, so later use, as in gcntFP or gFnc店舗名称取得, throws
    ''' NullReferenceException. mcnnMate above starts closed, with no connection string.
    ''' </summary>
    Public gobjCommDB As New ClsCommDB
    Public gobjTenpo As New ClsTenpo
    Public gobjBunri As New ClsBunri
    Public gobjBumon As New ClsBumon
    Public gobjSyohn As New ClsSyohn
    Public gobjTanto As New ClsTanto
    Public gobjSystm As New ClsSystm
    Public gobjKmf As New ClsKmf
    Public gobjZipmf As New ClsZipmf
    Public gobjEigyo As New ClsEigyo
    Public gobj日付管理 As New Cls日付管理
    Public gFrmMs_Get As New FrmMs_Get
    Public gFrm集計明細 As New Frm集計明細
    Public gFrm顧客範囲 As New Frm顧客範囲

    '-- 開始日時 --'
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer

    '-- 初期設定 --'
    Public gintIni会社 As Integer
    ''' <summary>
    ''' gintIni会社 above supplies the company for every lookup in gFnc店舗名称取得, so it has to be set
    ''' before that function is called.
    ''' </summary>
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintInt複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String
    Public gintIni週開始曜日 As Integer
    Public gintIniTotalPage As Integer

    '-- システム --'
    Public gint期首 As Integer
    Public gint締日 As Integer

    '-- 画面定義 --'
    Public gHeaderTitle As String
    ''' <summary>
    ''' Blank or all spaces keeps the default printer: mFrmRptPrint trims the value and only assigns
    ''' a name whose trimmed length is above zero.
    ''' </summary>
    Public gstrPrinterNm As String
    ''' <summary>
    ''' The numbers in brackets are upper bounds, not counts: (14) gives 15 elements, 0 to 14, and
    ''' the arrays below hold 3, 4, 5 and 6. The elements are structures, so reading one into a
    ''' local copies it, and changes to the copy do not reach the array.
    ''' </summary>
    Public gudt項目Data(14) As udt項目Data
    Public gudtチェックボックス項目Data(2) As udtボックス項目Data
    Public gudtラジオボックス項目Data(3) As udtボックス項目Data
    Public gudt帳票ヘッダー項目Data(4) As udt帳票ヘッダー項目Data
    Public gudtCommandData(5) As udtCommandData

    '-- 集計 --'
    Public gintRbnFlag1 As Integer
    Public gblnItemTenpo As Boolean
    Public gblnAllTenpo As Boolean
    ''' <summary>
    ''' gItemData is a structure, so assigning it to another variable copies all seven members.
    ''' </summary>
    Public gItemData As udtItemData
    ''' <summary>
    ''' Both tables start with no columns and no rows.
    ''' </summary>
    Public gdtbMain As New DataTable
    Public gdtbTenpoTotal As New DataTable

    ''' <summary>
    ''' 1 表示, 2 即印字, 3 ＰＤＦ (mFrmRptPrint).
    ''' </summary>
    Public gintPrintType As Integer

    '-- ファンクションキー色 --'
    Public gcolB表示 As Color = Color.LightSkyBlue
    Public gcolF表示 As Color = Color.Black
    Public gcolB即印字 As Color = Color.LightGreen
    Public gcolF即印字 As Color = Color.Black
    Public gcolBＰＤＦ As Color = Color.Khaki
    Public gcolFＰＤＦ As Color = Color.Black
    Public gcolBＣＳＶ As Color = Color.PaleTurquoise
    Public gcolFＣＳＶ As Color = Color.Black

    ''' <summary>
    ''' 項目定義 (one record of the definition file).
    ''' </summary>
    Public Structure udt項目Data
        Public mstrName As String
        Public mintFlag As Integer
        Public mintKey As Integer
        Public mintPosX As Integer
        Public mintPosY As Integer
        Public mintIndex As Integer
        Public mintTabStop As Integer
        Public mintHome As Integer
        Public mintOrder As Integer
        Public mintNoteFlag As Integer
        Public mstrNoteContents As String
        Public mintToTxtFlag As Integer
        Public mlngInitFrom As Long
        Public mlngInitTo As Long
        Public mintNnsMaxByte As Integer
        Public mintCopyFlag As Integer
        Public mstrMemo1 As String
        Public mstrMemo2 As String
    End Structure

    ''' <summary>
    ''' チェックボックス・ラジオボックスのグループ定義.
    ''' </summary>
    Public Structure udtボックス項目Data
        ''' <summary>
        ''' A group has six fixed slots, numbered 1 to 6, and each slot has its own Boolean flag, X
        ''' and Y position, caption and Boolean checked value.
        ''' </summary>
        Public mintFlag As Integer
        Public mstrGbxNm As String
        Public mintLocationX As Integer
        Public mintLocationY As Integer
        Public mintSizeWidth As Integer
        Public mintSizeHeight As Integer
        Public mblnchkNm1Flag As Boolean
        Public mintchkNm1_X As Integer
        Public mintchkNm1_Y As Integer
        Public mstrchkNm1 As String
        Public mblnchkNm1_Chk As Boolean
        Public mblnchkNm2Flag As Boolean
        Public mintchkNm2_X As Integer
        Public mintchkNm2_Y As Integer
        Public mstrchkNm2 As String
        Public mblnchkNm2_Chk As Boolean
        Public mblnchkNm3Flag As Boolean
        Public mintchkNm3_X As Integer
        Public mintchkNm3_Y As Integer
        Public mstrchkNm3 As String
        Public mblnchkNm3_Chk As Boolean
        Public mblnchkNm4Flag As Boolean
        Public mintchkNm4_X As Integer
        Public mintchkNm4_Y As Integer
        Public mstrchkNm4 As String
        Public mblnchkNm4_Chk As Boolean
        Public mblnchkNm5Flag As Boolean
        Public mintchkNm5_X As Integer
        Public mintchkNm5_Y As Integer
        Public mstrchkNm5 As String
        Public mblnchkNm5_Chk As Boolean
        Public mblnchkNm6Flag As Boolean
        Public mintchkNm6_X As Integer
        Public mintchkNm6_Y As Integer
        Public mstrchkNm6 As String
        Public mblnchkNm6_Chk As Boolean
    End Structure

    Public Structure udt帳票ヘッダー項目Data
        ''' <summary>
        ''' Each comma list declares all five names as String, so the structure holds 30 header
        ''' texts, mstrHeaderNm1 to mstrHeaderNm30.
        ''' </summary>
        Public mstrHeaderNm1, mstrHeaderNm2, mstrHeaderNm3, mstrHeaderNm4, mstrHeaderNm5 As String
        Public mstrHeaderNm6, mstrHeaderNm7, mstrHeaderNm8, mstrHeaderNm9, mstrHeaderNm10 As String
        Public mstrHeaderNm11, mstrHeaderNm12, mstrHeaderNm13, mstrHeaderNm14, mstrHeaderNm15 As String
        Public mstrHeaderNm16, mstrHeaderNm17, mstrHeaderNm18, mstrHeaderNm19, mstrHeaderNm20 As String
        Public mstrHeaderNm21, mstrHeaderNm22, mstrHeaderNm23, mstrHeaderNm24, mstrHeaderNm25 As String
        Public mstrHeaderNm26, mstrHeaderNm27, mstrHeaderNm28, mstrHeaderNm29, mstrHeaderNm30 As String
    End Structure

    Public Structure udtCommandData
        Public mstrConnand As String
    End Structure

    Public Structure FromToData
        Public strFrom As String
        Public strTo As String
    End Structure

    Public Structure udtItemData
        Public intTENPO As Integer
        Public lngKyaku As Long
        Public intChiku As Integer
        Public intZipcd As Integer
        Public intRank As Integer
        ''' <summary>
        ''' Decimal keeps the sums of decKosu and decUrkei exact, with no binary floating-point
        ''' rounding.
        ''' </summary>
        Public decKosu As Decimal
        Public decUrkei As Decimal
    End Structure

    ''' <summary>
    ''' The range dialog's function panel; the report moves its progress bar.
    ''' </summary>
    Public ReadOnly Property gcntFP As CntFP
        Get
            ' The panel is read through on each call, so it follows whatever gFrm顧客範囲 refers to at
            ' that moment, and it throws if that field has been set to Nothing.
            Return gFrm顧客範囲.CntFP
        End Get
    End Property

    ''' <summary>
    ''' Store name from the store master, or an empty string when the store is not found.
    ''' </summary>
    Public Function gFnc店舗名称取得(ByVal intTenpo As Integer) As String
        ' The company and code are written into the shared gobjTenpo before the check, so those
        ' members, and whatever fncTenpo_Check sets, stay changed for later users of gobjTenpo.
        With gobjTenpo
            .mintKaisya = gintIni会社
            .mintCd = intTenpo
            If .fncTenpo_Check() Then
                Return .mstrTenpo_Name
            End If
        End With
        ' This is reached when fncTenpo_Check returns False, so callers cannot tell an unknown
        ' store from one whose name is empty.
        Return ""
    End Function

End Module
