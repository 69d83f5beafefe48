Option Explicit On

Imports Npgsql

''' <summary>
''' The one-value lookup of the masters and the common class.
''' </summary>
Public Module modMaster
    ''' <summary>
    ''' The first value of the SELECT, with its parameters given as name, value, name, value …;
    ''' Nothing when there is no row.
    ''' </summary>
    Public Function fncValue_Get(ByVal cnn As NpgsqlConnection, ByVal strSQL As String, ParamArray objPara() As Object) As Object
        Dim intI As Integer

        Using cmd As New NpgsqlCommand(strSQL, cnn)
            For intI = 0 To objPara.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(objPara(intI)), objPara(intI + 1))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function
End Module

''' <summary>
''' 店舗マスター.
''' </summary>
Public Class ClsTenpo
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As ClsCommDB
    Public mintKaisya As Integer
    Public mintCd As Integer
    Public mstrTenpo_Name As String

    ''' <summary>
    ''' True and mstrTenpo_Name when the store is found.
    ''' </summary>
    Public Function fncTenpo_Check() As Boolean
        Dim objName As Object = fncValue_Get(mcnnMate, "SELECT NAME FROM TENPO WHERE KAISYA = @KAISYA AND TENPO = @TENPO", _
                                             "KAISYA", mintKaisya, "TENPO", mintCd)
        mstrTenpo_Name = If(objName Is Nothing, "", objName.ToString)
        Return objName IsNot Nothing
    End Function
End Class

''' <summary>
''' 分類マスター.
''' </summary>
Public Class ClsBunri
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As ClsCommDB
End Class

''' <summary>
''' 部門マスター.
''' </summary>
Public Class ClsBumon
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As ClsCommDB
End Class

''' <summary>
''' 商品マスター.
''' </summary>
Public Class ClsSyohn
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As ClsCommDB
End Class

''' <summary>
''' 担当者マスター.
''' </summary>
Public Class ClsTanto
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As ClsCommDB
    Public mintKaisya As Integer
    Public mlngCd As Long
    Public mstrTanto_Name As String

    ''' <summary>
    ''' True and mstrTanto_Name when the staff number is found.
    ''' </summary>
    Public Function fncTanto_Check() As Boolean
        Dim objName As Object = fncValue_Get(mcnnMate, "SELECT NAME FROM TANTO WHERE KAISYA = @KAISYA AND TANTO = @TANTO", _
                                             "KAISYA", mintKaisya, "TANTO", mlngCd)
        mstrTanto_Name = If(objName Is Nothing, "", objName.ToString)
        Return objName IsNot Nothing
    End Function
End Class

''' <summary>
''' システムマスター (期首, 締日).
''' </summary>
Public Class ClsSystm
    Public Structure udtSYSTM
        Public mintKAISYA As Integer
        Public mintHAJIME As Integer
        Public mintSIME As Integer
    End Structure

    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As ClsCommDB
    Public mudtSYSTM(0) As udtSYSTM

    Public Sub subシステム_Clear_All()
        ReDim mudtSYSTM(0)
    End Sub

    ''' <summary>
    ''' Reads the system record of mudtSYSTM(0).mintKAISYA. False when there is none.
    ''' </summary>
    Public Function fncシステム_get() As Boolean
        Using cmd As New NpgsqlCommand("SELECT HAJIME, SIME FROM SYSTM WHERE KAISYA = @KAISYA", mcnnMate)
            cmd.Parameters.AddWithValue("KAISYA", mudtSYSTM(0).mintKAISYA)
            Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
                If Not rdr.Read() Then Return False
                mudtSYSTM(0).mintHAJIME = rdr.GetInt32(0)
                mudtSYSTM(0).mintSIME = rdr.GetInt32(1)
            End Using
        End Using
        Return True
    End Function
End Class

''' <summary>
''' 顧客マスター KMF.
''' </summary>
Public Class ClsKmf
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As ClsCommDB
    Public mintKaisya As Integer
    Public mlngCd As Long
    Public mstrKmf_Name As String

    Public Sub sub顧客_Clear_All()
        mlngCd = 0
        mstrKmf_Name = ""
    End Sub

    ''' <summary>
    ''' True and mstrKmf_Name when the customer is found.
    ''' </summary>
    Public Function fncKmf_Check() As Boolean
        Dim objName As Object = fncValue_Get(mcnnMate, "SELECT NAME FROM KMF WHERE KAISYA = @KAISYA AND KYAKU = @KYAKU", _
                                             "KAISYA", mintKaisya, "KYAKU", mlngCd)
        mstrKmf_Name = If(objName Is Nothing, "", objName.ToString)
        Return objName IsNot Nothing
    End Function

    ''' <summary>
    ''' Adds one row per customer of the store and customer range to dtbMain, in the layout of
    ''' grouping mode intMode (1 customer, 2 district, 3 postal code, 4 rank): under the home store
    ''' when blnItemTenpo is on and under 99999 when blnAllTenpo is on.
    ''' </summary>
    Public Function FncKMF_DataTable_Get_A(ByVal dtbMain As DataTable, ByVal intMode As Integer, _
                                           ByVal blnItemTenpo As Boolean, ByVal blnAllTenpo As Boolean, _
                                           ByVal intTenpoFrom As Integer, ByVal intTenpoTo As Integer, _
                                           ByVal lngKyakuFrom As Long, ByVal lngKyakuTo As Long) As Boolean
        Dim strSQL As String = "SELECT TENPO, KYAKU, NAME, CHIKU, ZIPCD, RANK FROM KMF" & _
                               " WHERE KAISYA = @KAISYA AND TENPO BETWEEN @TFROM AND @TTO" & _
                               " AND KYAKU BETWEEN @KFROM AND @KTO ORDER BY TENPO, KYAKU"
        Using cmd As New NpgsqlCommand(strSQL, mcnnMate)
            cmd.Parameters.AddWithValue("KAISYA", mintKaisya)
            cmd.Parameters.AddWithValue("TFROM", intTenpoFrom)
            cmd.Parameters.AddWithValue("TTO", intTenpoTo)
            cmd.Parameters.AddWithValue("KFROM", lngKyakuFrom)
            cmd.Parameters.AddWithValue("KTO", lngKyakuTo)
            Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
                While rdr.Read()
                    If blnItemTenpo Then Call subKMF_Row_Add(dtbMain, intMode, rdr.GetInt32(0), rdr)
                    If blnAllTenpo Then Call subKMF_Row_Add(dtbMain, intMode, 99999, rdr)
                End While
            End Using
        End Using
        Return True
    End Function

    Private Sub subKMF_Row_Add(ByVal dtbMain As DataTable, ByVal intMode As Integer, ByVal intTenpo As Integer, ByVal rdr As NpgsqlDataReader)
        Dim rowNew As DataRow = dtbMain.NewRow()
        rowNew("TENPO") = intTenpo
        rowNew("KYAKU") = rdr.GetInt64(1)
        rowNew("NAME") = rdr.GetString(2)
        Select Case intMode
            Case 2
                rowNew("CHIKU") = rdr.GetInt32(3)
            Case 3
                rowNew("ZIPCD") = rdr.GetInt32(4)
            Case 4
                rowNew("RANK") = rdr.GetInt32(5)
        End Select
        Dim objKeys(dtbMain.PrimaryKey.Length - 1) As Object
        For intI As Integer = 0 To objKeys.Length - 1
            objKeys(intI) = rowNew(dtbMain.PrimaryKey(intI))
        Next
        If dtbMain.Rows.Find(objKeys) Is Nothing Then
            dtbMain.Rows.Add(rowNew)
        End If
    End Sub
End Class

''' <summary>
''' 郵便番号マスター.
''' </summary>
Public Class ClsZipmf
    Public Structure udtZIPMF
        Public mintCD As Integer
        Public mstrNM1 As String
        Public mstrNM2 As String
    End Structure

    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As ClsCommDB
    Public mudtZIPMF(0) As udtZIPMF

    ''' <summary>
    ''' Names of the postal code mudtZIPMF(0).mintCD. False when it is not found.
    ''' </summary>
    Public Function fnc郵便番号_get() As Boolean
        Using cmd As New NpgsqlCommand("SELECT NM1, NM2 FROM ZIPMF WHERE ZIPCD = @ZIPCD", mcnnMate)
            cmd.Parameters.AddWithValue("ZIPCD", mudtZIPMF(0).mintCD)
            Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
                If Not rdr.Read() Then Return False
                mudtZIPMF(0).mstrNM1 = rdr.GetString(0)
                mudtZIPMF(0).mstrNM2 = rdr.GetString(1)
            End Using
        End Using
        Return True
    End Function
End Class

''' <summary>
''' 営業日・天候マスター.
''' </summary>
Public Class ClsEigyo
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As ClsCommDB
    Public mintKAISYA As Integer
    Public mintTENPO As Integer
    Public mintYMD As Integer
    Public mstrTENKINM1 As String

    ''' <summary>
    ''' The weather name of the store's business day. False when the day is not found.
    ''' </summary>
    Public Function Fnc日付_３天気名称() As Boolean
        Dim objName As Object = fncValue_Get(mcnnMate, "SELECT TENKINM FROM EIGYO WHERE KAISYA = @KAISYA AND TENPO = @TENPO AND YMD = @YMD", _
                                             "KAISYA", mintKAISYA, "TENPO", mintTENPO, "YMD", mintYMD)
        mstrTENKINM1 = If(objName Is Nothing, "", objName.ToString)
        Return objName IsNot Nothing
    End Function
End Class

''' <summary>
''' マスター取得画面. Only its connection is used here.
''' </summary>
Public Class FrmMs_Get
    Inherits Form
    Public mcnnMate As NpgsqlConnection
End Class
