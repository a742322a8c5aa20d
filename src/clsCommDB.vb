Imports System.IO
Imports System.Xml.Serialization
Imports Oracle.DataAccess.Client

''' <summary>
''' Common start and end, the database connection, messages, the error log and the save dialog
''' with its writer that the CSV and PDF output share.
''' </summary>
Public Class clsCommDB

#Region "初期設定構造体 Xml初期設定"
    ''' <summary>
    ''' The initial settings, one file INI\H0543MTA_初期設定.xml in Shift_JIS. XmlSerializer stores
    ''' each member under its own name.
    ''' </summary>
    Public Structure udtXml初期設定
        Dim Xml会社 As Integer
        Dim Xml店舗 As Integer
        Dim Xml名称 As String
        Dim Xml端末 As Integer
        Dim Xml端末名称 As String
        Dim Xml担当者 As String
        Dim Xml複数起動 As Integer
        ''' <summary>
        ''' Passed unchanged as the connection string by pfcDBOpen.
        ''' </summary>
        Dim Xmlオラクル As String
        Dim XmlCSV_READ_PATH As String
        Dim XmlCSV_READ_PATHLast As String
        Dim XmlCSV_READ_Last As Integer
        Dim XmlCSV_WRITE_PATH As String
        Dim XmlCSV_WRITE_PATHLast As String
        Dim XmlCSV_WRITE_Last As Integer
        Dim XmlEXCEL_PATH As String
        Dim XmlPDF_PATH As String
        Dim XmlLOG_PATH As String
        Dim XmlLOG As String
        Dim Xml端末Level As Integer
        Dim Xml担当Level As Integer
        Dim XmlメンテMode As Integer
        Dim Xml実行チェック As Boolean
        Dim XmlSuperPassWord As Integer
        Dim XmlPrintNo As Integer
        Dim Xml検索 As Integer
        Dim Xml処理店舗 As Integer
        Dim Xmlプリンター As String
        Dim Xml週開始曜日 As Integer
        Dim Xml下代表示 As Integer
        Dim XmlTotalPage As Integer
    End Structure
#End Region

#Region "メンバー定義"
    ''' <summary>
    ''' Joined to mstrPATH by concatenation; Path.Combine would drop mstrPATH because this name
    ''' begins with a separator.
    ''' </summary>
    Private Const mstr初期設定_File As String = "\INI\H0543MTA_初期設定.xml"
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' One serializer, typed for the structure, serves both the read and the write-back.
    ''' </summary>
    Private serializer As New XmlSerializer(GetType(udtXml初期設定))

    ''' <summary>
    ''' Held from pfc共通開始 until psb共通終了, so any change made in between is written back to the file.
    ''' </summary>
    Public Xml初期設定 As udtXml初期設定
    Public mstrPATH As String = ""
    Public gintSYS_TYPE As Integer = 0
    Public mstrSYSTEM_DIR As String = ""
    Public mcnnMate As New OracleConnection

    Public mintSYSDATE As Integer
    Public mintSYSDATE_Time As Integer
    Public mstrMsg_1 As String = ""

    Public mstrCSV_Write_Title As String = ""
    Public mstrCSV_Write_Path As String = ""
    Public mstrCSV_Write_Name As String = ""
    Public mstrCSV_Write_Filter As String = ""
    Public mstrCSV_Write_Filter_Chk As String = ""
    Public mstrCSV_Write_File_Name As String = ""
    Public mintCSV_Write_Status As Integer
#End Region

#Region "共通開始・終了"
    ''' <summary>
    ''' Reads the initial settings; False when the file cannot be read.
    ''' </summary>
    Public Function pfc共通開始(ByVal objForm As Object) As Boolean
        Try
            ' Any failure, such as a missing file or malformed XML, returns False and leaves
            ' Xml初期設定 as it was.
            Using reader As New StreamReader(mstrPATH & mstr初期設定_File, Shift_JIS)
                Xml初期設定 = CType(serializer.Deserialize(reader), udtXml初期設定)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the initial settings back.
    ''' </summary>
    Public Sub psb共通終了()
        ' Replaces the whole file. An exception here reaches the caller.
        Using writer As New StreamWriter(mstrPATH & mstr初期設定_File, False, Shift_JIS)
            serializer.Serialize(writer, Xml初期設定)
        End Using
    End Sub

    Public Function pfcDBOpen() As Boolean
        Try
            ' A new connection is made on each call, and a failure is logged under the name
            ' DBOpen.
            mcnnMate = New OracleConnection(Xml初期設定.Xmlオラクル)
            mcnnMate.Open()
            Return True
        Catch ex As Exception
            psbログ出力ERR(gstrPGMID, "DBOpen", ex)
            Return False
        End Try
    End Function
#End Region

#Region "データベース日時・メッセージ"
    ''' <summary>
    ''' The database clock as yyyyMMdd and HHmmss.
    ''' </summary>
    Public Sub pfcGetSysdate()
        ' Taken from DUAL so that both values come from the server's clock and not the client's.
        Dim strSQL As String = "SELECT TO_CHAR(SYSDATE,'YYYYMMDD') AS SDATE, TO_CHAR(SYSDATE,'HH24MISS') AS STIME FROM DUAL"
        Try
            Dim cmd As New OracleCommand(strSQL, mcnnMate)
            Using drReader As OracleDataReader = cmd.ExecuteReader()
                ' Without a row, the previous values are kept.
                If drReader.Read() Then
                    mintSYSDATE = CInt(drReader(0))
                    mintSYSDATE_Time = CInt(drReader(1))
                End If
            End Using
        Catch ex As Exception
            psbログ出力ERR(gstrPGMID, strSQL, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Puts the text of message intMsgNo into mstrMsg_1; False when there is none.
    ''' </summary>
    Public Function FncGET_MSG(ByVal intMsgNo As Integer, ByVal intMsgNo2 As Integer) As Boolean
        Dim strSQL As String = "SELECT MSG FROM MSGMF WHERE MSGNO = :MSGNO"
        Try
            Dim cmd As New OracleCommand(strSQL, mcnnMate)
            ' When there is no row or a NULL, the function returns False and mstrMsg_1 keeps its
            ' last text.
            cmd.Parameters.Add("MSGNO", intMsgNo)
            Dim objMsg As Object = cmd.ExecuteScalar()
            If objMsg Is Nothing OrElse IsDBNull(objMsg) Then Return False
            mstrMsg_1 = CStr(objMsg).TrimEnd()
            Return True
        Catch ex As Exception
            psbログ出力ERR(gstrPGMID, strSQL, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Appends the date, program id, SQL and error to the day's log file in the log folder.
    ''' </summary>
    Public Sub psbログ出力ERR(ByVal strPGMID As String, ByVal strSQL As String, ByVal ex As Exception)
        Try
            ' With no log path set, the log goes into mstrPATH itself.
            Dim strDir As String = Path.Combine(mstrPATH, If(Xml初期設定.XmlLOG_PATH, ""))
            Directory.CreateDirectory(strDir)
            ' One file for each program and each day, appended to by every error of that day.
            Dim strFile As String = Path.Combine(strDir, strPGMID & "_" & Format(Now, "yyyyMMdd") & ".log")
            Dim strErr As String = If(ex Is Nothing, "", ex.Message)
            ' Any failure while logging is swallowed so that reporting an error can never raise a
            ' new one in the caller.
            File.AppendAllText(strFile, Format(Now, "yyyy/MM/dd HH:mm:ss") & vbTab & strPGMID & vbTab & strSQL & vbTab & strErr & vbCrLf, Shift_JIS)
        Catch
        End Try
    End Sub
#End Region

#Region "ファイル書出し"
    ''' <summary>
    ''' The save dialog. mintCSV_Write_Status: 0 chosen, 1 no name, 2 folder missing, 9 cancelled.
    ''' </summary>
    Public Sub pfcCSV_Write_Main()
        Using dlg As New SaveFileDialog
            dlg.Title = mstrCSV_Write_Title
            dlg.InitialDirectory = Path.Combine(mstrPATH, If(mstrCSV_Write_Path, ""))
            dlg.FileName = mstrCSV_Write_Name
            dlg.Filter = mstrCSV_Write_Filter
            ' The dialog may return a folder that does not exist. It is tested below after the
            ' extension is added, and gives status 2.
            dlg.CheckPathExists = False
            ' An existing file is taken without asking; pfcCSV_Write_Item's append flag decides
            ' whether it is replaced.
            dlg.OverwritePrompt = False
            If dlg.ShowDialog() <> DialogResult.OK Then
                mintCSV_Write_Status = 9
                Return
            End If
            Dim strFile As String = dlg.FileName
            If Path.GetFileName(strFile).Trim() = "" Then
                mintCSV_Write_Status = 1
                Return
            End If
            ' With ".csv" as the check, "list" becomes "list.csv", while "LIST.CSV" is kept as it
            ' is because case is ignored.
            If Not strFile.EndsWith(mstrCSV_Write_Filter_Chk, StringComparison.OrdinalIgnoreCase) Then
                strFile &= mstrCSV_Write_Filter_Chk
            End If
            If Not Directory.Exists(Path.GetDirectoryName(strFile)) Then
                mintCSV_Write_Status = 2
                Return
            End If
            mstrCSV_Write_File_Name = strFile
            ' Remembered so the next dialog opens there; Path.Combine keeps this rooted folder and
            ' drops mstrPATH.
            mstrCSV_Write_Path = Path.GetDirectoryName(strFile)
            mintCSV_Write_Status = 0
        End Using
    End Sub

    ''' <summary>
    ''' Writes strData as one line in Shift_JIS; a new file when blnAppend is False.
    ''' </summary>
    Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strData As String) As Boolean
        Try
            ' The first line of an output is written with blnAppend False to start the file, and
            ' later lines with True. Only IOException is caught and logged; other exceptions reach
            ' the caller.
            Using writer As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, Shift_JIS)
                writer.WriteLine(strData)
            End Using
            Return True
        Catch ex As IOException
            psbログ出力ERR(strPGMID, mstrCSV_Write_File_Name, ex)
            Return False
        End Try
    End Function
#End Region

End Class
