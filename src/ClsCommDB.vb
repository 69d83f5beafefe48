Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports Npgsql

''' <summary>
''' The suite's common class: settings file, database connection, system date, messages and the
''' CSV/PDF file choice.
''' </summary>
Public Class ClsCommDB

    ''' <summary>
    ''' One field per setting of INI\初期設定.xml. XmlSerializer writes the public fields under
    ''' these names.
    ''' </summary>
    Public Structure XmlData
        Public Xml会社 As String
        Public Xml店舗 As String
        Public Xml名称 As String
        Public Xml端末 As String
        Public Xml端末名称 As String
        Public Xml担当者 As String
        Public Xml複数起動 As String
        Public Xmlオラクル As String
        Public XmlCSV_READ_PATH As String
        Public XmlCSV_READ_PATHLast As String
        Public XmlCSV_READ_Last As String
        Public XmlCSV_WRITE_PATH As String
        Public XmlCSV_WRITE_PATHLast As String
        Public XmlCSV_WRITE_Last As String
        Public XmlEXCEL_PATH As String
        Public XmlPDF_PATH As String
        Public XmlLOG_PATH As String
        Public XmlLOG As String
        Public Xml端末Level As String
        Public Xml担当Level As String
        Public XmlメンテMode As String
        Public Xml実行チェック As String
        Public XmlSuperPassWord As String
        Public XmlPrintNo As String
        Public Xml検索 As String
        Public Xml処理店舗 As String
        Public Xmlプリンター As String
        Public Xml週開始曜日 As String
        Public XmlTotalPage As String
    End Structure

    Public Xml初期設定 As New XmlData
    Public mstrPATH As String
    Public mcnnMate As New NpgsqlConnection

    Public mintSYSDATE As Integer
    Public mintSYSDATE_Time As Integer
    Public mstrMsg_1 As String
    Public mintPrintSEQ_999 As Integer

    '-- CSV/PDF ファイル選択 --'
    Public mstrCSV_Write_Title As String
    Public mstrCSV_Write_Path As String
    Public mstrCSV_Write_Name As String
    Public mstrCSV_Write_Filter As String
    Public mstrCSV_Write_Filter_Chk As String
    Public mstrCSV_Write_File_Name As String
    Public mintCSV_Write_Status As Integer

    Private Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")
    Private serializer As New XmlSerializer(GetType(XmlData))
    Private Const C_初期設定_File As String = "\INI\初期設定.xml"

    ''' <summary>
    ''' Reads the settings file. False when it is missing or cannot be read.
    ''' </summary>
    Public Function pfc共通開始(ByVal objFrm As Form) As Boolean
        Dim strFile As String = mstrPATH & C_初期設定_File

        If Not File.Exists(strFile) Then Return False
        Try
            Using sr As New StreamReader(strFile, Shift_JIS)
                Xml初期設定 = CType(serializer.Deserialize(sr), XmlData)
            End Using
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Writes the settings back to the settings file.
    ''' </summary>
    Public Sub psb共通終了()
        Using sw As New StreamWriter(mstrPATH & C_初期設定_File, False, Shift_JIS)
            serializer.Serialize(sw, Xml初期設定)
        End Using
    End Sub

    ''' <summary>
    ''' Opens mcnnMate with the connection string of Xmlオラクル. False when it cannot be opened.
    ''' </summary>
    Public Function pfcDBOpen() As Boolean
        Try
            mcnnMate = New NpgsqlConnection(Xml初期設定.Xmlオラクル)
            mcnnMate.Open()
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' The database's current date (yyyymmdd) and time (hhmmss).
    ''' </summary>
    Public Sub pfcGetSysdate()
        Using cmd As New NpgsqlCommand("SELECT TO_CHAR(LOCALTIMESTAMP, 'YYYYMMDD'), TO_CHAR(LOCALTIMESTAMP, 'HH24MISS')", mcnnMate)
            Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
                rdr.Read()
                mintSYSDATE = CInt(rdr.GetString(0))
                mintSYSDATE_Time = CInt(rdr.GetString(1))
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Reads the first message numbered intFrom to intTo into mstrMsg_1. False when there is none.
    ''' </summary>
    Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
        Dim objMsg As Object = fncValue_Get(mcnnMate, "SELECT MSG FROM MSGMF WHERE MSGNO BETWEEN @FROM AND @TO ORDER BY MSGNO", _
                                             "FROM", intFrom, "TO", intTo)
        mstrMsg_1 = If(objMsg Is Nothing, "", objMsg.ToString)
        Return objMsg IsNot Nothing
    End Function

    ''' <summary>
    ''' Asks for the output file. mintCSV_Write_Status: 0 chosen and writable, 1 cancelled, 2 the
    ''' file cannot be opened. The extension mstrCSV_Write_Filter_Chk is added when missing.
    ''' </summary>
    Public Sub pfcCSV_Write_Main()
        Using dlg As New SaveFileDialog
            dlg.Title = mstrCSV_Write_Title
            dlg.InitialDirectory = mstrCSV_Write_Path
            dlg.FileName = mstrCSV_Write_Name
            dlg.Filter = mstrCSV_Write_Filter
            dlg.OverwritePrompt = False
            If dlg.ShowDialog() <> DialogResult.OK Then
                mintCSV_Write_Status = 1
                Exit Sub
            End If
            mstrCSV_Write_File_Name = dlg.FileName
        End Using

        If Not mstrCSV_Write_File_Name.ToUpper.EndsWith(mstrCSV_Write_Filter_Chk.ToUpper) Then
            mstrCSV_Write_File_Name = mstrCSV_Write_File_Name & mstrCSV_Write_Filter_Chk
        End If
        mstrCSV_Write_Path = Path.GetDirectoryName(mstrCSV_Write_File_Name)

        Try
            Using fs As New FileStream(mstrCSV_Write_File_Name, FileMode.OpenOrCreate, FileAccess.Write)
            End Using
        Catch ex As Exception
            mintCSV_Write_Status = 2
            Exit Sub
        End Try
        mintCSV_Write_Status = 0
    End Sub

    ''' <summary>
    ''' Writes one line to mstrCSV_Write_File_Name in Shift_JIS; a new file when blnAppend is False.
    ''' </summary>
    Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strLine As String) As Boolean
        Try
            Using sw As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, Shift_JIS)
                If strLine.EndsWith(vbCrLf) Then
                    sw.Write(strLine)
                Else
                    sw.Write(strLine & vbCrLf)
                End If
            End Using
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

End Class
