Imports Oracle.DataAccess.Client

''' <summary>
''' What every master class holds: the connection and the common object that logs its errors.
''' </summary>
Public Class clsMaster
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB

    ''' <summary>
    ''' Runs strSQL with the parameters given as name, value pairs; Nothing on an error.
    ''' </summary>
    Public Function fncSQL_Table_Get(ByVal strSQL As String, ByVal ParamArray objParam() As Object) As DataTable
        Dim dtbTable As New DataTable
        Try
            Dim cmd As New OracleCommand(strSQL, mcnnMate)
            For i As Integer = 0 To objParam.Length - 1 Step 2
                cmd.Parameters.Add(CStr(objParam(i)), objParam(i + 1))
            Next
            Using drReader As OracleDataReader = cmd.ExecuteReader()
                dtbTable.Load(drReader)
            End Using
            Return dtbTable
        Catch ex As Exception
            If mobjcommDB IsNot Nothing Then mobjcommDB.psbログ出力ERR(gstrPGMID, strSQL, ex)
            Return Nothing
        End Try
    End Function
End Class

#Region "その他名称 SNAME"
Public Class clsSNAME
    Inherits clsMaster

    Public Structure udtSNAME
        Dim mintKAISYA As Integer
        Dim mintMAIN As Integer
        Dim mlngSUB As Long
        Dim mstrNM As String
        Dim mdecVALUE1 As Decimal
    End Structure

    Public mudtSNAME(0) As udtSNAME

    ''' <summary>
    ''' True, with the name and VALUE1, when the entry for company, main and sub exists.
    ''' </summary>
    Public Function fncその他名_get() As Boolean
        With mudtSNAME(0)
            Dim dtbTable As DataTable = fncSQL_Table_Get("SELECT NM, VALUE1 FROM SNAME WHERE KAISYA = :KAISYA AND MAIN = :MAIN AND SUB = :SUB",
                                                       "KAISYA", .mintKAISYA, "MAIN", .mintMAIN, "SUB", .mlngSUB)
            If dtbTable Is Nothing OrElse dtbTable.Rows.Count = 0 Then Return False
            .mstrNM = CStr(dtbTable.Rows(0)("NM"))
            .mdecVALUE1 = CDec(dtbTable.Rows(0)("VALUE1"))
        End With
        Return True
    End Function
End Class
#End Region

#Region "システム SYSTM"
Public Class clsSYSTM
    Inherits clsMaster

    Public Structure udtSYSTM
        Dim mintKAISYA As Integer
        Dim mintHAJIME As Integer
        Dim mintSIME As Integer
    End Structure

    Public mudtSYSTM(0) As udtSYSTM

    Public Sub subシステム_Clear_All()
        mudtSYSTM(0) = New udtSYSTM
    End Sub

    ''' <summary>
    ''' Fills the start of the business year and the closing day of the company.
    ''' </summary>
    Public Function fncシステム_get() As Boolean
        With mudtSYSTM(0)
            Dim dtbTable As DataTable = fncSQL_Table_Get("SELECT HAJIME, SIME FROM SYSTM WHERE KAISYA = :KAISYA", "KAISYA", .mintKAISYA)
            If dtbTable Is Nothing OrElse dtbTable.Rows.Count = 0 Then Return False
            .mintHAJIME = CInt(dtbTable.Rows(0)("HAJIME"))
            .mintSIME = CInt(dtbTable.Rows(0)("SIME"))
        End With
        Return True
    End Function
End Class
#End Region

#Region "担当者 TANTO"
Public Class clsTANTO
    Inherits clsMaster

    ''' <summary>
    ''' True when the staff number is in the staff master of the company.
    ''' </summary>
    Public Function fncTanto_Chk(ByVal intKAISYA As Integer, ByVal lngTANTO As Long) As Boolean
        Dim dtbTable As DataTable = fncSQL_Table_Get("SELECT TANTO FROM TANTO WHERE KAISYA = :KAISYA AND TANTO = :TANTO",
                                                   "KAISYA", intKAISYA, "TANTO", lngTANTO)
        Return dtbTable IsNot Nothing AndAlso dtbTable.Rows.Count > 0
    End Function
End Class
#End Region

#Region "店舗・商品・税・メッセージ"
Public Class clsTENPO
    Inherits clsMaster
End Class

Public Class clsSYOHN
    Inherits clsMaster
    Public mintSyohnTenpoLock As Integer
End Class

Public Class clsTAXMF
    Inherits clsMaster
End Class

Public Class clsFrmMs_Get
    Inherits clsMaster
End Class
#End Region

#Region "日付管理"
Public Class cls日付管理
    Public mint週開始 As Integer
    Public mint期首 As Integer
    Public mint締日 As Integer
End Class
#End Region
