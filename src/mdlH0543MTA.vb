Imports Oracle.DataAccess.Client

Public Module mdlH0543MTA

#Region "プログラム共通"
    Public Const gstrPGMID As String = "H0543MTA"
    Public gstrVER As String = ""
    Public gstrAPL_PATH As String = ""
    ''' <summary>
    ''' Drawn, centred, as the title of every report page.
    ''' </summary>
    Public gHeaderTitle As String = ""
    ''' <summary>
    ''' Read by the report's immediate print; a blank name keeps the default printer.
    ''' </summary>
    Public gstrPrinterNm As String = ""

    Public gint処理タイプ As Integer = 0
    ''' <summary>
    ''' Any other value makes the report draw its pages but neither show, print nor close.
    ''' </summary>
    Public gintPrintType As Integer = 0          '1 プレビュー 2 即印字 3 ＰＤＦ

    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
#End Region

#Region "データベース"
    ' Closed at start; the main form opens it through gobjCommDB.pfcDBOpen.
    Public mcnnMate As New OracleConnection
    Public mcmdMate As New OracleCommand
    ''' <summary>
    ''' The rows of the price-change report, in print order. fncRow_Get reads the columns TENPO,
    ''' BUMON, JAN, SNM, CD, STRDATE, URITAX, DKIN, DKINS, UKIN, UKINS, TAXRATE1, UKIN_K2, UKINS_K2,
    ''' TAXRATE2 and FLAG by these upper-case names.
    ''' </summary>
    Public gdtbMain As New DataTable
#End Region

#Region "共通オブジェクト"
    ''' <summary>
    ''' Supplies mstrCSV_Write_File_Name, which the report uses as its PDF path.
    ''' </summary>
    Public gobjCommDB As New clsCommDB
    Public gobjSNAME As New clsSNAME
    Public gobjSystm As New clsSYSTM
    ''' <summary>
    ''' Also runs the department lookup, because fncName_Get sends every name query through this
    ''' object.
    ''' </summary>
    Public gobjTenpo As New clsTENPO
    Public gobjTanto As New clsTANTO
    Public gobjSyohn As New clsSYOHN
    Public gobjTaxmf As New clsTAXMF
    Public gobjKAKHN As New clsKAKHN
    Public gFrmMs_Get As New clsFrmMs_Get
    Public gobj日付管理 As New cls日付管理
    ''' <summary>
    ''' One instance for the whole program, created when the module is first used.
    ''' </summary>
    Public gFrmプリント範囲 As New Frmプリント範囲
#End Region

#Region "初期設定"
    ''' <summary>
    ''' The company code bound as KAISYA in both name lookups.
    ''' </summary>
    Public gintIni会社 As Integer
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
    Public gintIni下代表示 As Integer
    Public gintIniTotalPage As Integer

    Public gintSyohnTenpoLock As Integer
    Public gintTANI As Integer
    Public gint期首 As Integer
    Public gint締日 As Integer
#End Region

#Region "抽出範囲"
    Public gintTenpoS As Integer
    Public gintTenpoE As Integer
    Public gintBumonS As Integer
    Public gintBumonE As Integer
    Public glngJanS As Long
    Public glngJanE As Long
    Public gintCdS As Integer
    Public gintCdE As Integer
    Public gintDateS As Integer
    Public gintDateE As Integer
#End Region

#Region "ファンクションキー色"
    Public gcolB表示 As Color = Color.LightSkyBlue
    Public gcolF表示 As Color = Color.Black
    Public gcolB即印字 As Color = Color.LightGreen
    Public gcolF即印字 As Color = Color.Black
    Public gcolBＰＤＦ As Color = Color.Khaki
    Public gcolFＰＤＦ As Color = Color.Black
    Public gcolBＣＳＶ As Color = Color.PaleGoldenrod
    Public gcolFＣＳＶ As Color = Color.Black
#End Region

#Region "画面定義構造体"
    ''' <summary>
    ''' One entry item of the screen definition (fields 1 to 18 of its record).
    ''' </summary>
    Public Structure udt項目Data
        Dim mstrName As String
        Dim mintFlag As Integer
        Dim mintKey As Integer
        Dim mintPosX As Integer
        Dim mintPosY As Integer
        Dim mintIndex As Integer
        Dim mintTabStop As Integer
        Dim mintHome As Integer
        Dim mintOrder As Integer
        Dim mintNoteFlag As Integer
        Dim mstrNoteContents As String
        Dim mintToTxtFlag As Integer
        Dim mstrInitFrom As String
        Dim mstrInitTo As String
        Dim mlngInitFrom As Long
        Dim mlngInitTo As Long
        Dim mintNnsMaxByte As Integer
        Dim mintCopyFlag As Integer
        Dim mstrMemo1 As String
        Dim mstrMemo2 As String
    End Structure

    Public Structure udtCommandData
        Dim mstrCommand As String
    End Structure

    ''' <summary>
    ''' A checkbox or radio group: flag, caption, place and size, then eight boxes of flag, X, Y
    ''' and caption. mblnchkNm1_Chk ticks the first box.
    ''' </summary>
    Public Structure udtボックス項目Data
        Dim mintFlag As Integer
        Dim mstrGbxNm As String
        Dim mintLocationX As Integer
        Dim mintLocationY As Integer
        Dim mintSizeWidth As Integer
        Dim mintSizeHeight As Integer
        Dim mblnchkNm1Flag As Boolean
        Dim mintchkNm1_X As Integer
        Dim mintchkNm1_Y As Integer
        Dim mstrchkNm1 As String
        Dim mblnchkNm2Flag As Boolean
        Dim mintchkNm2_X As Integer
        Dim mintchkNm2_Y As Integer
        Dim mstrchkNm2 As String
        Dim mblnchkNm3Flag As Boolean
        Dim mintchkNm3_X As Integer
        Dim mintchkNm3_Y As Integer
        Dim mstrchkNm3 As String
        Dim mblnchkNm4Flag As Boolean
        Dim mintchkNm4_X As Integer
        Dim mintchkNm4_Y As Integer
        Dim mstrchkNm4 As String
        Dim mblnchkNm5Flag As Boolean
        Dim mintchkNm5_X As Integer
        Dim mintchkNm5_Y As Integer
        Dim mstrchkNm5 As String
        Dim mblnchkNm6Flag As Boolean
        Dim mintchkNm6_X As Integer
        Dim mintchkNm6_Y As Integer
        Dim mstrchkNm6 As String
        Dim mblnchkNm7Flag As Boolean
        Dim mintchkNm7_X As Integer
        Dim mintchkNm7_Y As Integer
        Dim mstrchkNm7 As String
        Dim mblnchkNm8Flag As Boolean
        Dim mintchkNm8_X As Integer
        Dim mintchkNm8_Y As Integer
        Dim mstrchkNm8 As String
        Dim mblnchkNm1_Chk As Boolean
    End Structure

    Public Structure udt帳票ヘッダー項目Data
        ''' <summary>
        ''' Thirty heading names; the report uses only the first 18.
        ''' </summary>
        Dim mstrHeaderNm1, mstrHeaderNm2, mstrHeaderNm3, mstrHeaderNm4, mstrHeaderNm5 As String
        Dim mstrHeaderNm6, mstrHeaderNm7, mstrHeaderNm8, mstrHeaderNm9, mstrHeaderNm10 As String
        Dim mstrHeaderNm11, mstrHeaderNm12, mstrHeaderNm13, mstrHeaderNm14, mstrHeaderNm15 As String
        Dim mstrHeaderNm16, mstrHeaderNm17, mstrHeaderNm18, mstrHeaderNm19, mstrHeaderNm20 As String
        Dim mstrHeaderNm21, mstrHeaderNm22, mstrHeaderNm23, mstrHeaderNm24, mstrHeaderNm25 As String
        Dim mstrHeaderNm26, mstrHeaderNm27, mstrHeaderNm28, mstrHeaderNm29, mstrHeaderNm30 As String
    End Structure

    ''' <summary>
    ''' VB array bounds are upper bounds, so these arrays hold 24, 6, 3, 4 and 5 elements, counted
    ''' from 0. The report reads header element 1.
    ''' </summary>
    Public gudt項目Data(23) As udt項目Data
    Public gudtCommandData(5) As udtCommandData
    Public gudtチェックボックス項目Data(2) As udtボックス項目Data
    Public gudtラジオボックス項目Data(3) As udtボックス項目Data
    Public gudt帳票ヘッダー項目Data(4) As udt帳票ヘッダー項目Data
#End Region

#Region "名称取得"
    ''' <summary>
    ''' The store name of the company, or "" when there is none.
    ''' </summary>
    Public Function fncTenpo_Nm_Get(ByVal intTenpo As Integer) As String
        ' The SQL must use exactly the parameters :KAISYA and :CD, the two names fncName_Get
        ' passes.
        Return fncName_Get("SELECT TNM FROM TENPO WHERE KAISYA = :KAISYA AND TENPO = :CD", intTenpo)
    End Function

    ''' <summary>
    ''' The department name of the company, or "" when there is none.
    ''' </summary>
    Public Function fncBumon_Nm_Get(ByVal intBumon As Integer) As String
        ' Sent through gobjTenpo, the same object used for the store lookup.
        Return fncName_Get("SELECT BNM FROM BUMON WHERE KAISYA = :KAISYA AND BUMON = :CD", intBumon)
    End Function

    Private Function fncName_Get(ByVal strSQL As String, ByVal intCd As Integer) As String
        ' The SQL is followed by name and value pairs: the company from the settings, then the
        ' code being looked up.
        Dim dtbTable As DataTable = gobjTenpo.fncSQL_Table_Get(strSQL, "KAISYA", gintIni会社, "CD", intCd)
        ' A failed or empty lookup prints a blank name instead of stopping the report.
        If dtbTable Is Nothing OrElse dtbTable.Rows.Count = 0 Then Return ""
        ' Only the first column of the first row is used. TrimEnd removes trailing padding, as in
        ' fixed-width CHAR columns.
        Return CStr(dtbTable.Rows(0)(0)).TrimEnd()
    End Function
#End Region

End Module
