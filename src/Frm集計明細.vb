Option Explicit On

Imports Npgsql

''' <summary>
''' 集計明細: sums the sales lines URTZM (joined to the customer master KMF) by the parameters the
''' caller sets, leaves the rows in gudtOutTable_1 and closes itself once shown.
''' </summary>
Public Class Frm集計明細
    Inherits Form

    ''' <summary>
    ''' One slot per selectable column, indexed like mstr基本列.
    ''' </summary>
    Public Structure udtPara基本
        ''' <summary>
        ''' Group level 0, 1, 2 … in GROUP BY and ORDER BY order; C_グループ無し when not grouped.
        ''' </summary>
        Public intGroup As Integer
        ''' <summary>
        ''' When True, the slot's column is limited to lngFrom..lngTo, both ends included.
        ''' </summary>
        Public blnWhereFlag As Boolean
        Public lngFrom As Long
        Public lngTo As Long
    End Structure

    Public Structure udtParaFlag
        Public blnGetFlag As Boolean
    End Structure

    Public Structure udtParaヒント
        Public strHinto As String
    End Structure

    Private Const C_グループ無し As Integer = -1

    Public gcnnMate As NpgsqlConnection
    Public gPara基本(30) As udtPara基本
    ''' <summary>
    ''' Only slot 51 is read here; it adds the quantity and amount sums.
    ''' </summary>
    Public gPara取得(60) As udtParaFlag
    ''' <summary>
    ''' Slots 1 to 10 name the MEISAI kinds to keep; slot 0 is never read.
    ''' </summary>
    Public gPara明細(10) As udtParaFlag
    ''' <summary>
    ''' Only slot 4 is used. Its text goes straight after SELECT, so an empty hint gives a plain
    ''' SELECT.
    ''' </summary>
    Public gParaヒント(10) As udtParaヒント
    Public gintDataTableNo As Integer
    Public gintBaraType As Integer
    Public gblnFrmDisp As Boolean
    Public gintTanaDate As Integer
    Public gudtOutTable_1 As New DataTable

    ''' <summary>
    ''' Column and output name of each gPara基本 slot.
    ''' </summary>
    Private Shared ReadOnly mstr基本列() As String = {"", "urtzm.YMD", "", "urtzm.TENPO", "", "urtzm.BUNRI", "urtzm.BUMON", "", "", "", _
        "urtzm.SYOHN", "", "urtzm.KYAKU", "", "", "", "", "", "", "", "", "", "kmf.CHIKU", "kmf.BIRTH", "kmf.RANK", "kmf.ZIPCD"}
    ''' <summary>
    ''' Parallel to mstr基本列. An empty entry means the slot has no column, and it is skipped in both
    ''' WHERE and grouping.
    ''' </summary>
    Private Shared ReadOnly mstr基本名() As String = {"", "GYMD", "", "GTENPO", "", "GBUNRI", "GBUMON", "", "", "", _
        "GSYOHN", "", "GKAYKU", "", "", "", "", "", "", "", "", "", "GCHIKU", "GBIRTH", "GRANK", "GZIP"}

    Public Sub New()
        Me.ShowInTaskbar = False
        Me.Text = "集計明細"
        Call subPara_new()
    End Sub

    ''' <summary>
    ''' Clears every parameter.
    ''' </summary>
    Public Sub subPara_new()
        Dim intI As Integer

        ReDim gPara基本(30)
        ReDim gPara取得(60)
        ReDim gPara明細(10)
        ReDim gParaヒント(10)
        For intI = 0 To gPara基本.GetUpperBound(0)
            ' Without this, every slot would default to level 0 and be grouped.
            gPara基本(intI).intGroup = C_グループ無し
        Next
        gintDataTableNo = 0
        gintBaraType = 0
        gblnFrmDisp = False
        gintTanaDate = 0
    End Sub

    ''' <summary>
    ''' Each time it is shown, the summary runs once the dialog is up, and the form closes.
    ''' </summary>
    Private Sub Frm集計明細_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' BeginInvoke defers the query until the show has finished, so the form appears before the
        ' wait begins.
        If Me.Visible Then Me.BeginInvoke(New MethodInvoker(AddressOf sub集計表示))
    End Sub

    Private Sub sub集計表示()
        Try
            Call sub集計実行()
        Finally
            ' Finally closes the form even when the query throws.
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Builds one SELECT from the parameters and runs it on gcnnMate.
    ''' </summary>
    Public Sub sub集計実行()
        Dim strSelect As String = ""
        Dim strWhere As String = " WHERE urtzm.KAISYA = @KAISYA"
        Dim strGroup As String = ""
        Dim strKinds As String = ""
        Dim intLevel, intI As Integer
        Dim intMaxLevel As Integer = -1

        Using cmd As New NpgsqlCommand()
            cmd.Connection = gcnnMate
            ' Every query is limited to the company in gintIni会社.
            cmd.Parameters.AddWithValue("KAISYA", gintIni会社)

            For intI = 1 To mstr基本列.GetUpperBound(0)
                If mstr基本列(intI) <> "" Then
                    With gPara基本(intI)
                        If .blnWhereFlag Then
                            ' Parameter names carry the slot number: slot 3 adds urtzm.TENPO
                            ' BETWEEN @F3 AND @T3.
                            strWhere = strWhere & " AND " & mstr基本列(intI) & " BETWEEN @F" & intI & " AND @T" & intI
                            cmd.Parameters.AddWithValue("F" & intI, .lngFrom)
                            cmd.Parameters.AddWithValue("T" & intI, .lngTo)
                        End If
                        ' C_グループ無し is -1, so ungrouped slots never raise the level; with no
                        ' grouped slot, the level loop below does not run.
                        If .intGroup > intMaxLevel Then intMaxLevel = .intGroup
                    End With
                End If
            Next

            ' Group levels in their order.
            For intLevel = 0 To intMaxLevel
                ' Levels are emitted in order and, within a level, in slot order; an unused level
                ' number adds nothing. Example: BUMON at level 0 and TENPO at level 1 give GROUP
                ' BY urtzm.BUMON, urtzm.TENPO.
                For intI = 1 To mstr基本列.GetUpperBound(0)
                    If mstr基本列(intI) <> "" AndAlso gPara基本(intI).intGroup = intLevel Then
                        strSelect = strSelect & mstr基本列(intI) & " AS " & mstr基本名(intI) & ", "
                        strGroup = strGroup & IIf(strGroup = "", "", ", ") & mstr基本列(intI)
                    End If
                Next
            Next

            If gPara取得(51).blnGetFlag Then
                strSelect = strSelect & "SUM(urtzm.KOSU) AS URIALL_KOSU, SUM(urtzm.URKEI) AS URIALL_URKEI, "
            End If
            ' Removes the trailing comma and space left by the last column.
            strSelect = strSelect.TrimEnd(" "c, ","c)

            For intI = 1 To gPara明細.GetUpperBound(0)
                ' Example: kinds 1 and 3 give MEISAI IN (1, 3).
                If gPara明細(intI).blnGetFlag Then strKinds = strKinds & IIf(strKinds = "", "", ", ") & intI
            Next
            If strKinds <> "" Then strWhere = strWhere & " AND urtzm.MEISAI IN (" & strKinds & ")"

            ' The inner join keeps only sales lines whose customer exists in KMF for the same
            ' company.
            cmd.CommandText = "SELECT" & gParaヒント(4).strHinto & " " & strSelect & _
                              " FROM URTZM urtzm INNER JOIN KMF kmf ON kmf.KAISYA = urtzm.KAISYA AND kmf.KYAKU = urtzm.KYAKU" & _
                              strWhere
            If strGroup <> "" Then
                ' Ordering by the same list returns the rows sorted by level 0 first, then level
                ' 1, and so on.
                cmd.CommandText = cmd.CommandText & " GROUP BY " & strGroup & " ORDER BY " & strGroup
            End If

            ' Each run replaces the reference with a new table; a caller holding the previous
            ' table keeps its old rows.
            gudtOutTable_1 = New DataTable
            Using adp As New NpgsqlDataAdapter(cmd)
                adp.Fill(gudtOutTable_1)
            End Using
        End Using
        For Each colData As DataColumn In gudtOutTable_1.Columns
            ' PostgreSQL folds unquoted aliases to lower case, so names such as GYMD and
            ' URIALL_KOSU come back in lower case; upper-casing restores the names that callers
            ' look up.
            colData.ColumnName = colData.ColumnName.ToUpper
        Next
    End Sub

End Class
