Imports Oracle.DataAccess.Client

''' <summary>
''' Price changes (KAKHN), with the product and department masters joined as the switches say.
''' </summary>
Public Class clsKAKHN
    Inherits clsMaster

#Region "メンバー定義"
    Public mintKAISYA As Integer

    ''' <summary>
    ''' Each LeftJoin switch keeps price changes that have no matching master row instead of
    ''' dropping them.
    ''' </summary>
    Public mblnSyohn_LeftJoin As Boolean = False   '商品外部結合
    Public mblnBumon_LeftJoin As Boolean = False   '部門外部結合
    Public mblnSyohn_Nm_Get As Boolean = False     '商品名称
    Public mblnBumon_Cd_Get As Boolean = False     '部門コード
    Public mblnBumon_Nm_Get As Boolean = False     '部門名称

    ' Switches the columns of gdtbMain from URITAX (6) to FLAG (15).
    Public mbln有効(15) As Boolean
    ''' <summary>
    ''' The first six entries are blank so that the index matches mbln有効.
    ''' </summary>
    Private ReadOnly mstr有効項目() As String = {"", "", "", "", "", "", "URITAX", "DKIN", "DKINS", "UKIN", "UKINS",
                                                 "TAXRATE1", "UKIN_K2", "UKINS_K2", "TAXRATE2", "FLAG"}

    Public mblnTenpo_Where As Boolean = False
    Public mintTenpoS As Integer
    Public mintTenpoE As Integer
    Public mblnBumon_Where As Boolean = False
    Public mintBumonS As Integer
    Public mintBumonE As Integer
    Public mblnJan_Where As Boolean = False
    Public mlngJanS As Long
    Public mlngJanE As Long
    Public mblnCd_Where As Boolean = False
    Public mintCdS As Integer
    Public mintCdE As Integer
    Public mblnStrDate_Where As Boolean = False
    Public mintStrDateS As Integer
    Public mintStrDateE As Integer
    Public mblnFlag_Where As Boolean = False
    Public mintFlagS As Integer
    Public mintFlagE As Integer
#End Region

#Region "価格変更取得 FncKAKHN_To_DataTable_Get"
    ''' <summary>
    ''' Fills dtbTable with the price changes of mintKAISYA in the ranges switched on; False, with
    ''' the SQL logged, on an error.
    ''' </summary>
    Public Function FncKAKHN_To_DataTable_Get(ByVal dtbTable As DataTable) As Boolean
        ' SYOHN is joined whenever any product or department column or filter is needed, because
        ' the department code comes from the product.
        Dim blnSyohn As Boolean = mblnSyohn_Nm_Get Or mblnBumon_Cd_Get Or mblnBumon_Nm_Get Or mblnBumon_Where
        Dim strBumon As String = "S.BUMON"
        Dim strSQL As String = "SELECT K.TENPO, K.JAN, K.CD, K.STRDATE"
        Dim cmd As New OracleCommand("", mcnnMate)

        ' COALESCE gives 0 or a blank when an outer join finds no product or department.
        If mblnBumon_Cd_Get Then strSQL &= ", COALESCE(S.BUMON, 0) AS BUMON"
        If mblnSyohn_Nm_Get Then strSQL &= ", COALESCE(S.SNM, ' ') AS SNM"
        If mblnBumon_Nm_Get Then strSQL &= ", COALESCE(B.BNM, ' ') AS BNM"
        For f As Integer = 6 To 15
            If mbln有効(f) Then strSQL &= ", K." & mstr有効項目(f)
        Next

        strSQL &= " FROM KAKHN K"
        If blnSyohn Then
            strSQL &= If(mblnSyohn_LeftJoin, " LEFT OUTER JOIN", " INNER JOIN") &
                      " SYOHN S ON S.KAISYA = K.KAISYA AND S.JAN = K.JAN"
        End If
        ' BUMON is joined through S, which is always present here because mblnBumon_Nm_Get also
        ' turns on blnSyohn.
        If mblnBumon_Nm_Get Then
            strSQL &= If(mblnBumon_LeftJoin, " LEFT OUTER JOIN", " INNER JOIN") &
                      " BUMON B ON B.KAISYA = S.KAISYA AND B.BUMON = S.BUMON"
            ' With BUMON joined, the department filter applies to its code; otherwise it applies
            ' to the product's code.
            strBumon = "B.BUMON"
        End If

        strSQL &= " WHERE K.KAISYA = :KAISYA"
        ' The parameters are added in the same order as their placeholders appear. ODP.NET binds
        ' by position unless BindByName is set, so this order must be kept.
        cmd.Parameters.Add("KAISYA", mintKAISYA)
        If mblnTenpo_Where Then strSQL &= fncRange_Where(cmd, "K.TENPO", "TENPO", mintTenpoS, mintTenpoE)
        If mblnBumon_Where Then strSQL &= fncRange_Where(cmd, strBumon, "BUMON", mintBumonS, mintBumonE)
        If mblnJan_Where Then strSQL &= fncRange_Where(cmd, "K.JAN", "JAN", mlngJanS, mlngJanE)
        If mblnCd_Where Then strSQL &= fncRange_Where(cmd, "K.CD", "CD", mintCdS, mintCdE)
        If mblnStrDate_Where Then strSQL &= fncRange_Where(cmd, "K.STRDATE", "STRDATE", mintStrDateS, mintStrDateE)
        If mblnFlag_Where Then strSQL &= fncRange_Where(cmd, "K.FLAG", "FLAG", mintFlagS, mintFlagE)

        Try
            cmd.CommandText = strSQL
            Using drReader As OracleDataReader = cmd.ExecuteReader()
                ' Old rows are removed first, so the table holds only this result.
                dtbTable.Clear()
                dtbTable.Load(drReader, LoadOption.OverwriteChanges)
            End Using
            Return True
        Catch ex As Exception
            mobjcommDB.psbログ出力ERR(gstrPGMID, strSQL, ex)
            Return False
        End Try
    End Function

    Private Function fncRange_Where(ByVal cmd As OracleCommand, ByVal strColumn As String, ByVal strName As String,
                                    ByVal objS As Object, ByVal objE As Object) As String
        ' The names become, for example, TENPOS and TENPOE, and the range is inclusive. The
        ' parameters are added in placeholder order to suit binding by position.
        cmd.Parameters.Add(strName & "S", objS)
        cmd.Parameters.Add(strName & "E", objE)
        Return " AND " & strColumn & " BETWEEN :" & strName & "S AND :" & strName & "E"
    End Function
#End Region

End Class
