' Runs the price change confirmation: the form never shows its own screen and instead hosts the
' shared range dialog gFrmプリント範囲. Load starts the common DB object, shares one Oracle connection
' with every helper object, copies startup settings into globals, then loads (or creates) the
' screen-definition XML and splits its comma records into the global item, checkbox, radio, header
' and command arrays before defining the columns of gdtbMain. Shown hands those arrays to the
' dialog, sets up its header and function-key footer, subscribes to its events and runs it
' modally. Function keys return through gFrmプリント範囲_Out, which checks the input, fills gdtbMain
' from gobjKAKHN in sorted order and then previews, prints, writes a PDF or writes CSV. Load must
' finish before Shown, because Shown copies arrays that Load fills; FormClosed writes settings
' back and releases the shared objects.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text
Imports System.Data
Imports System.Windows.Forms
Imports Oracle.DataAccess.Client

Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Data
Imports GrapeCity.ActiveReports.Document

Partial Public Class mFrmH0543MTA
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' STAThread puts the UI thread in a single-threaded apartment, which Windows Forms needs for
    ''' its message loop and for the common file dialogs.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        ' This form is the application's main form, so closing it at the end of Shown ends the
        ' message loop and the process.
        System.Windows.Forms.Application.Run(New mFrmH0543MTA())
    End Sub

#Region "メンバー定義"
    ''' <summary>
    ''' True only when Load opened the connection itself through pfcDBOpen; FormClosed closes the
    ''' connection only in that case and leaves a connection that was already open to whoever opened
    ''' it.
    ''' </summary>
    Private mblnDBOpen As Boolean                     'データベースOpen区分

    ''' <summary>
    ''' Relative path; subXml_画面定義_Read prefixes it with either the system directory or the
    ''' application path.
    ''' </summary>
    Private mstr画面定義_File As String = "\INI\H0543MTA_価格変更確認.xml"
    ''' <summary>
    ''' Fully resolved definition path, used both for reading and, when the file is missing, as the
    ''' target that subXML_NoFile writes the defaults to.
    ''' </summary>
    Private mstrXml画面定義_File As String
    ''' <summary>
    ''' The definition file is read and written with Shift_JIS so that its Japanese labels
    ''' round-trip; reading it with another encoding would garble every label and name.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

    ''' <summary>
    ''' Holds the deserialized definition; each member is one comma-separated record whose first
    ''' field is a placeholder that the parsers skip.
    ''' </summary>
    Public mXml画面定義 As XmlData = Nothing
    ''' <summary>
    ''' Built once for XmlData and shared by Deserialize in subXml_画面定義_Read and Serialize in
    ''' subXML_NoFile, so both use the same element layout.
    ''' </summary>
    Private serializer As New System.Xml.Serialization.XmlSerializer(GetType(XmlData))

    ''' <summary>
    ''' Row count of gdtbMain after the last fetch; a value of zero makes Fncデータ取得実行 report no data
    ''' and return False.
    ''' </summary>
    Private mdecRec_Cnt As Decimal = 0
    Private mdecRec_Cnt_M As Decimal = 0
    Private mdecRec_Cnt_T As Decimal = 0

    Private mTxtBox As NnsTextBox.NnsTextBox

    Private mintTag As Integer

    ''' <summary>
    ''' Raw command-line text captured in Load; subXml_to_項目Data splits it on commas into
    ''' gudtCommandData as its last step.
    ''' </summary>
    Private mstrCommand As String
    Private mintBakGot_e As Integer

    Private mblnBumonFree_Get As Boolean = False  '部門任意
    Private mblnMakerFree_Get As Boolean = False  'メーカー任意
    Private mblnkisetFree_Get As Boolean = False  '季節任意

#End Region

#Region "画面項目定義用構造体 XmlData"

    ''' <summary>
    ''' Each member is serialized by XmlSerializer as an element holding one comma-separated record;
    ''' field 0 is a placeholder, the parsers read from index 1, and subXml_to_項目Data decides which
    ''' target array slot each member fills.
    ''' </summary>
    Public Structure XmlData
        Dim Xml名称 As String
        Dim Xmlタイトル As String
        Dim Xml店舗 As String
        Dim Xml年月 As String
        Dim Xml日付 As String
        Dim Xml大分類 As String
        Dim Xml分類 As String
        Dim Xml部門 As String
        Dim Xml仕入先 As String
        Dim Xmlメーカー As String
        Dim Xml商品 As String
        Dim Xml得意先 As String
        Dim Xml担当者 As String
        Dim Xmlクラス As String
        Dim Xml委託 As String
        Dim Xmlレポート As String
        Dim Xmlレジ As String
        Dim Xml品番 As String
        Dim Xmlカラー As String
        Dim Xmlサイズ As String
        Dim Xml季節 As String
        Dim Xml年月日 As String
        Dim Xml年月日２ As String
        Dim Xml年月日３ As String
        Dim Xml年月日４ As String
        Dim Xmlチェック1 As String
        Dim Xmlチェック2 As String
        Dim Xmlラジオ1 As String
        Dim Xmlラジオ2 As String
        Dim Xmlラジオ3 As String
        Dim Xml帳票ヘッダーA As String
        Dim Xml帳票ヘッダーB As String
        Dim Xml帳票ヘッダーC As String
        Dim Xml帳票ヘッダーD As String
        Dim Xmlプリンター As String
    End Structure

#End Region

#Region " FormClosed イベント"

    ''' <summary>
    ''' Runs after the dialog loop ends: writes the operator and related settings back into Xml初期設定,
    ''' ends common processing, closes the connection only if this form opened it, and drops every
    ''' shared global.
    ''' </summary>
    Private Sub mFrmH0543MTA_FormClosed(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        'HACHI用
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        ' The operator code was stored above as five digits, e.g. 42 becomes "00042"; the level is
        ' stored without padding.
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")

        ' gstrIniCSV_WRITE_PATHLast is updated only after a fully successful CSV export, so this
        ' writes back the last folder that worked.
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast


        ' The values above are assigned before psb共通終了 runs, so they are in place when common end
        ' processing is performed.
        Call gobjCommDB.psb共通終了()

        ' Closes only a connection that Load opened itself; when Load reused an already open
        ' connection, mblnDBOpen is False and the connection stays open.
        If mblnDBOpen = True Then
            gobjCommDB.mcnnMate.Close()
        End If

        ' After these assignments any event handler that touches the shared objects would fail,
        ' which is why gFrmプリント範囲_Lost checks for Nothing first.
        gobjCommDB = Nothing

        gobjTenpo = Nothing
        gobjTanto = Nothing
        gobjSystm = Nothing
        gobjSyohn = Nothing
        gobjTaxmf = Nothing
        gobjKAKHN = Nothing

        gFrmMs_Get = Nothing
        gFrmプリント範囲 = Nothing
        gobjSNAME = Nothing
    End Sub

#End Region

#Region " Load イベント"

    ''' <summary>
    ''' Order matters: common start, connection, wiring of helpers, settings, lookups, definition
    ''' XML, system record and then the table schema, because each later step reads values that the
    ''' earlier ones set.
    ''' </summary>
    Private Sub mFrmH0543MTA_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' ProductVersion comes from the assembly attributes and is shown later in header slot 2.
        gstrVER = " Ver " & Me.ProductVersion
        gstrAPL_PATH = Application.StartupPath
        ' The application path is handed to the common object before pfc共通開始 is called.
        gobjCommDB.mstrPATH = gstrAPL_PATH

        '共通開始処理


        If gobjCommDB.pfc共通開始(Nothing) = False Then
            ' End stops the process at once, so FormClosed does not run and nothing is written
            ' back.
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If

        ' A closed shared connection is opened through pfcDBOpen and adopted; an already open one
        ' is pushed into the common object instead, and mblnDBOpen records which side owns it.
        If mcnnMate.State = ConnectionState.Closed Then
            If gobjCommDB.pfcDBOpen() = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            Else
                ' Copies the freshly opened connection back so this form's own commands in
                ' fncSQL_DataTable_EXEC use the same session.
                mcnnMate = gobjCommDB.mcnnMate
                mblnDBOpen = True
            End If
        Else
            ' Reuses the caller's open connection; mblnDBOpen stays False so FormClosed will not
            ' close it.
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False
        End If

        ' Every helper object gets the same connection, so all of their queries run in one
        ' session.
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjTaxmf.mcnnMate = gobjCommDB.mcnnMate
        gobjKAKHN.mcnnMate = gobjCommDB.mcnnMate

        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate
        gobjSNAME.mcnnMate = gobjCommDB.mcnnMate

        ' The helpers also receive the common object, which carries settings and messages;
        ' gFrmプリント範囲 receives it through its own gobjCommDB field.
        gobjTenpo.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjTaxmf.mobjcommDB = gobjCommDB
        gobjKAKHN.mobjcommDB = gobjCommDB

        gFrmプリント範囲.gobjCommDB = gobjCommDB
        gobjSNAME.mobjcommDB = gobjCommDB

        ' Start date and time come from the database here, but lines further down replace them
        ' with the local clock.
        Call gobjCommDB.pfcGetSysdate()
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        '-------------------------------------------------------------------------
        ' 初期設定ファイルの読込み
        '-------------------------------------------------------------------------

        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社
        ' Settings are copied from Xml初期設定 into globals, which the rest of the program reads;
        ' glngIni担当者 and the last CSV path are written back in FormClosed.
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = gobjCommDB.Xml初期設定.Xml端末
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        ' Operator code, later replaced by the dialog's value when F1 closes the screen, and then
        ' written back as five digits.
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

        gintIni下代表示 = gobjCommDB.Xml初期設定.Xml下代表示

        gintIniTotalPage = gobjCommDB.Xml初期設定.XmlTotalPage

        '-------------------------------------------------------------------------
        '店舗照会コード
        Dim intTenpoLock As Integer = 0
        ' Looks up the name entry with main 999 and sub 40; VALUE1 becomes the store lock. If the
        ' lookup fails the lock stays 0, and a nonzero lock makes Fncデータ取得実行 ignore the store
        ' boxes and use 0 to 0.
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 40
            If .fncその他名_get() = True Then
                intTenpoLock = .mudtSNAME(0).mdecVALUE1
            End If
        End With
        ' The lock is kept globally and also given to the product helper, so both use the same
        ' setting.
        gintSyohnTenpoLock = intTenpoLock
        gobjSyohn.mintSyohnTenpoLock = gintSyohnTenpoLock
        '-------------------------------------------------------------------------
        '数量単位
        gintTANI = 0
        ' Same lookup with sub 79 for the quantity unit; on failure gintTANI keeps the 0 assigned
        ' just above.
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 79
            If .fncその他名_get() = True Then
                gintTANI = .mudtSNAME(0).mdecVALUE1
            End If
        End With

        '-------------------------------------------------------------------------

        'Command受取
        mstrCommand = Command()

        ' Must run after Command() is captured, because subXml_to_項目Data ends by splitting
        ' mstrCommand into gudtCommandData.
        Call subXml_画面定義_Read()


        'システム情報の読込み
        gobjSystm.subシステム_Clear_All()

        ' The company code is set before the read; the period start and closing day from the first
        ' record feed the globals and the date manager.
        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        gobjSystm.fncシステム_get()

        ' The values are read from record 0 whatever fncシステム_get returned, so after a failed read
        ' they are whatever the clear call left.
        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME

        ' The date manager takes the week start from the settings file and the period start and
        ' closing day from the system record.
        gobj日付管理.mint週開始 = gintIni週開始曜日
        gobj日付管理.mint期首 = gint期首
        gobj日付管理.mint締日 = gint締日

        ' Replaces the database values with the local clock; Format gives text that is converted
        ' to Integer, so 09:30:07 becomes 93007 and its leading zero is lost.
        gintSTART_Date = Format(Now, "yyyyMMdd")
        gintSTART_Time = Format(Now, "HHmmss")

        ' Columns are added only here; DataTable.Clear removes rows but keeps columns, and adding
        ' the same column name a second time would throw DuplicateNameException.
        Call subMainDataTable_Set()

    End Sub

#End Region

#Region " Shown イベント"

    ''' <summary>
    ''' The whole session runs inside the dialog's ShowDialog below; this handler returns only after
    ''' the dialog has been closed.
    ''' </summary>
    Private Sub FrmH0543MTA_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown

        Dim f As Integer

        'イベントの定義 Start-------------------------------------------------------------------------------------
        With gFrmプリント範囲

            ' Each event the dialog raises is routed to the handler of the same name below;
            ' gFrmプリント範囲_Out carries the function key number and drives all output.
            AddHandler gFrmプリント範囲.Frmプリント範囲_ShownGo, AddressOf gFrmプリント範囲_ShownGo
            AddHandler gFrmプリント範囲.Frmプリント範囲_Disp_New_Go, AddressOf gFrmプリント範囲_Disp_New_Go
            AddHandler gFrmプリント範囲.Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out
            AddHandler gFrmプリント範囲.Frmプリント範囲_TxtIn, AddressOf gFrmプリント範囲_TxtIn
            AddHandler gFrmプリント範囲.Frmプリント範囲_Lost, AddressOf gFrmプリント範囲_Lost
            AddHandler gFrmプリント範囲.Frmプリント範囲_Got, AddressOf gFrmプリント範囲_Got
            AddHandler gFrmプリント範囲.Frmプリント範囲_Txtchg, AddressOf gFrmプリント範囲_TxtChg
            AddHandler gFrmプリント範囲.Frmプリント範囲_Rbn1Chg, AddressOf gFrmプリント範囲_Rbn1Chg
            AddHandler gFrmプリント範囲.Frmプリント範囲_Rbn2Chg, AddressOf gFrmプリント範囲_Rbn2Chg
            AddHandler gFrmプリント範囲.Frmプリント範囲_Rbn3Chg, AddressOf gFrmプリント範囲_Rbn3Chg
            AddHandler gFrmプリント範囲.Frmプリント範囲_Chk1Chg, AddressOf gFrmプリント範囲_Chk1Chg
            AddHandler gFrmプリント範囲.Frmプリント範囲_Chk2chg, AddressOf gFrmプリント範囲_Chk2Chg

            ' The dialog receives the same relative definition path this form used.
            .mstr画面定義_File = mstr画面定義_File

            '初期設定値再度セット
            ReDim .gudtCommandData(gudtCommandData.Length)
            .gudtCommandData = gudtCommandData

            ReDim .gudtチェックボックス項目Data(gudtチェックボックス項目Data.Length)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data
            ReDim .gudtラジオボックス項目Data(gudtラジオボックス項目Data.Length)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data

            ReDim .gudt項目Data(gudt項目Data.Length)
            .gudt項目Data = gudt項目Data

            ' The title comes from Memo1 of item 0 with trailing whitespace removed; it is also
            ' the base for the CSV and PDF titles and file names.
            gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd

            '初期表示
            .CntHP.mcntHP_Init()
            ' Header slots 0 to 8 hold title, program ID, version and labelled store, terminal and
            ' operator numbers formatted without padding.
            .CntHP.mcntHP_NAME(0) = gHeaderTitle '企画書ID
            .CntHP.mcntHP_NAME(1) = gstrPGMID

            .CntHP.mcntHP_NAME(2) = gstrVER                         'Ver
            .CntHP.mcntHP_NAME(3) = "店舗番号:"                    '店舗番号
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
            .CntHP.mcntHP_NAME(5) = "端末番号:"                     '端末番号
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
            .CntHP.mcntHP_NAME(7) = "担当者:"                      '担当者
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")

            ' Slot 11 shows the printer only when the definition names one; with the default empty
            ' value it is left as mcntHP_Init set it.
            If Len(mXml画面定義.Xmlプリンター.Trim) > 0 Then
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター            'プリンター
            End If
            .CntHP.mcntHP_Disp()

            'フッダー設定
            .CntFP.mcntFP_Init()

            ' For each key slot the footer keeps an enabled flag, a key label, a caption and two
            ' colours.
            .CntFP.mcntFPintF_FUNC(0) = True

            .CntFP.mcntFPintF_FUNC(1) = True            'F1
            .CntFP.mcntFPstrL_NAME(1) = "F1"
            .CntFP.mcntFPstrB_NAME(1) = "終了"
            .CntFP.mcntFPcolBColor(1) = Color.LightCoral 'gcolB固定
            .CntFP.mcntFPcolFColor(1) = Color.Black   'gcolF固定

            .CntFP.mcntFPintF_FUNC(3) = False            'F3
            .CntFP.mcntFPstrL_NAME(3) = "F3"
            .CntFP.mcntFPstrB_NAME(3) = "中止"
            .CntFP.mcntFPcolBColor(3) = Color.LightPink 'gcolB固定
            .CntFP.mcntFPcolFColor(3) = Color.Red   'gcolF固定

            .CntFP.mcntFPintF_FUNC(5) = True            'F5
            .CntFP.mcntFPstrL_NAME(5) = "F5"
            .CntFP.mcntFPstrB_NAME(5) = "表示"
            .CntFP.mcntFPcolBColor(5) = gcolB表示 'gcolB固定
            .CntFP.mcntFPcolFColor(5) = gcolF表示   'gcolF固定

            .CntFP.mcntFPintF_FUNC(6) = True            'F6
            .CntFP.mcntFPstrL_NAME(6) = "F6"
            .CntFP.mcntFPstrB_NAME(6) = "即印字"
            .CntFP.mcntFPcolBColor(6) = gcolB即印字 'gcolB固定
            .CntFP.mcntFPcolFColor(6) = gcolF即印字   'gcolF固定

            .CntFP.mcntFPintF_FUNC(7) = True            'F7
            .CntFP.mcntFPstrL_NAME(7) = "F7"
            .CntFP.mcntFPstrB_NAME(7) = "ＰＤＦ"
            .CntFP.mcntFPcolBColor(7) = gcolBＰＤＦ
            .CntFP.mcntFPcolFColor(7) = gcolFＰＤＦ

            .CntFP.mcntFPintF_FUNC(8) = True            'F8
            .CntFP.mcntFPstrL_NAME(8) = "F8"
            .CntFP.mcntFPstrB_NAME(8) = "ＣＳＶ"
            .CntFP.mcntFPcolBColor(8) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(8) = gcolFＣＳＶ

            .CntFP.mcntFPintF_FUNC(9) = False           'F9
            .CntFP.mcntFPstrL_NAME(9) = "F9"
            .CntFP.mcntFPstrB_NAME(9) = "再分析"
            .CntFP.mcntFPcolBColor(9) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(9) = gcolFＣＳＶ

            .CntFP.mcntFPintF_FUNC(12) = False            'F12
            .CntFP.mcntFPstrL_NAME(12) = "F12"
            .CntFP.mcntFPstrB_NAME(12) = "実行"
            .CntFP.mcntFPcolBColor(12) = Color.White 'gcolB実行
            .CntFP.mcntFPcolFColor(12) = Color.Black   'gcolF実行

            ' Slots 13 and 17 carry the labels "F1 " and "F5 " with a trailing space;
            ' gFrmプリント範囲_Out treats event 17 as the settings dialog.
            .CntFP.mcntFPintF_FUNC(13) = False          'F1
            .CntFP.mcntFPstrL_NAME(13) = "F1 "
            .CntFP.mcntFPstrB_NAME(13) = "担当者"
            .CntFP.mcntFPcolBColor(13) = Color.LightGray 'gcolB担当者
            .CntFP.mcntFPcolFColor(13) = Color.Black   'gcolF担当者

            .CntFP.mcntFPintF_FUNC(17) = False          'F5
            .CntFP.mcntFPstrL_NAME(17) = "F5 "
            .CntFP.mcntFPstrB_NAME(17) = "設定"
            .CntFP.mcntFPcolBColor(17) = Color.LightGray 'gcolB実行
            .CntFP.mcntFPcolFColor(17) = Color.Black   'gcolF実行

            ' Copies the footer flags for all 24 slots into Fkey before the fixed overrides below.
            For f = 1 To 24
                .Fkey(f) = .CntFP.mcntFPintF_FUNC(f)
            Next f

            ' Mode 1 redraws the footer keys; elsewhere mode 5 follows a message change and mode 6
            ' follows a progress bar change.
            .CntFP.cntsubFP_Disp(1)
            .mblnChk_Cancel = False

            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            .CntHP.mcntHP_Disp()

            ' These overrides win over the flags above: F3, slot 13 and slot 17 end up enabled
            ' although declared False, and F12 ends up disabled.
            .Fkey(1) = True
            .Fkey(3) = True
            .Fkey(5) = True
            .Fkey(6) = True
            .Fkey(7) = True
            .Fkey(8) = True
            .Fkey(12) = False
            .Fkey(13) = True
            .Fkey(17) = True

            .subFkey_Function()
            ' Sets gint処理タイプ from the first command field before the dialog starts.
            Call subCommand_処理()

            ' Pre-checks the first box of checkbox group 1; fnc実行条件チェック refuses to run when
            ' neither chk1_1 nor chk1_2 is checked.
            .gudtチェックボックス項目Data(1).mblnchkNm1_Chk = True
            ' Modal: user actions come back through the subscribed events until F1 closes the
            ' dialog.
            .ShowDialog()

        End With

        ' Mono ignores Close on a disabled form, and the designer disables this one.
        Me.Enabled = True
        ' Closing the main form ends Application.Run and triggers FormClosed.
        Me.Close()

    End Sub

#End Region

#Region "コマンド処理 Sub subCommand_処理"

    ''' <summary>
    ''' Empty first command field gives 0; otherwise Val reads leading digits, so "2" gives 2, "3x"
    ''' gives 3 and "abc" gives 0.
    ''' </summary>
    Private Sub subCommand_処理()
        If gudtCommandData(1).mstrCommand = "" Then
            gint処理タイプ = 0
        Else
            ' Val never throws on text that is not a number; it returns 0 instead.
            gint処理タイプ = Val(gudtCommandData(1).mstrCommand)
        End If
    End Sub

#End Region

#Region " mFrmH0543MTA コンストラクタ "

    ''' <summary>
    ''' InitializeComponent must run before any control is touched.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub
#End Region


#Region " ＣＳＶ書出し Private Sub subＣＳＶ書出処理()"

    ''' <summary>
    ''' Shows message 26, fills the common object's write settings, lets pfcCSV_Write_Main pick the
    ''' file and then branches on its status; title line, column titles and rows are written only on
    ''' status 0, and the folder is remembered only when every write succeeded.
    ''' </summary>
    Private Sub subＣＳＶ書出処理()

        With gobjCommDB
            ' The message is shown before the file dialog opens.
            If .FncGET_MSG(26, 26) = True Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, ChrW(12288), ""), " ", "") & "ＣＳＶ書出し"
        ' A setting of 1 starts from the last used folder; any other value starts from the
        ' configured CSV folder.
        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If
        ' Suggested name is the cleaned title, an underscore, the program ID and ".csv".
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, ChrW(12288), ""), " ", "") & "_" & gstrPGMID & ".csv"
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"
        gobjCommDB.pfcCSV_Write_Main()
        ' Status 0 is success, 1 no file given, 2 file not found; any other value is treated as
        ' cancel.
        Dim intRet As Integer = gobjCommDB.mintCSV_Write_Status

        ' Each outcome shows its own message: 21 for status 1, 22 for status 2 and 20 for the
        ' rest.
        Select Case intRet
            Case 0
                '成功
                With gobjCommDB
                    If .FncGET_MSG(26, 26) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                ' Header first, then rows; a failure in the header skips the rows and the folder
                ' update.
                If fncCSV_Write_Head() = True Then
                    If fncCSV_Write_Item() = True Then
                        With gobjCommDB
                            If .FncGET_MSG(27, 27) = True Then
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                            End If
                        End With
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        ' Recorded only after every row was written, so FormClosed keeps the last
                        ' folder that produced a complete file.
                        gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path
                    End If
                End If
            Case 1
                'ファイル指定なし
                With gobjCommDB
                    If .FncGET_MSG(21, 21) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                End With
            Case 2
                'ファイル存在せず
                With gobjCommDB
                    If .FncGET_MSG(22, 22) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
            Case Else
                'キャンセル
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                End With
        End Select


    End Sub

#End Region

#Region " ＣＳＶヘッダー書込 Private Function fncCSV_Write_Head() As Boolean"

    ''' <summary>
    ''' Writes the title line and then the column titles, returning True only when both writes
    ''' succeed; a failed title line shows message 20 and skips the column titles.
    ''' </summary>
    Private Function fncCSV_Write_Head() As Boolean

        ' Cleaned title with the program ID in parentheses, ending in a line break.
        Dim strTitle As String = Replace(Replace(gHeaderTitle, ChrW(12288), ""), " ", "") & "(" & gstrPGMID & ")" & ControlChars.NewLine

        ' The only write that passes False as the second argument; the column titles and every
        ' data row pass True.
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strTitle) = True Then
            If fncCSV_Write_Title() = True Then
                fncCSV_Write_Head = True
            Else
                fncCSV_Write_Head = False
            End If
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            fncCSV_Write_Head = False
        End If

        Return fncCSV_Write_Head


    End Function

#End Region

#Region "ＣＳＶタイトル Private Function fncCSV_Write_Title() As Boolean"

    ''' <summary>
    ''' Joins header names 1 to 18 of header definition 1, each followed by a comma; with the
    ''' defaults this gives "店舗,店舗名称,…,処理," with a trailing comma.
    ''' </summary>
    Private Function fncCSV_Write_Title() As Boolean

        Dim strTitle As String

        strTitle = ""

        ' These 18 names line up with the 18 values fncCSV_Write_Item writes per row, from store
        ' code to processing status.
        With gudt帳票ヘッダー項目Data(1)
            strTitle = strTitle & .mstrHeaderNm1 & ","
            strTitle = strTitle & .mstrHeaderNm2 & ","
            strTitle = strTitle & .mstrHeaderNm3 & ","
            strTitle = strTitle & .mstrHeaderNm4 & ","
            strTitle = strTitle & .mstrHeaderNm5 & ","
            strTitle = strTitle & .mstrHeaderNm6 & ","
            strTitle = strTitle & .mstrHeaderNm7 & ","
            strTitle = strTitle & .mstrHeaderNm8 & ","
            strTitle = strTitle & .mstrHeaderNm9 & ","
            strTitle = strTitle & .mstrHeaderNm10 & ","
            strTitle = strTitle & .mstrHeaderNm11 & ","
            strTitle = strTitle & .mstrHeaderNm12 & ","
            strTitle = strTitle & .mstrHeaderNm13 & ","
            strTitle = strTitle & .mstrHeaderNm14 & ","
            strTitle = strTitle & .mstrHeaderNm15 & ","
            strTitle = strTitle & .mstrHeaderNm16 & ","
            strTitle = strTitle & .mstrHeaderNm17 & ","
            strTitle = strTitle & .mstrHeaderNm18 & ","

        End With


        ' A failed write shows message 20 in a box and returns False, which stops
        ' fncCSV_Write_Head and the row export.
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strTitle) = True Then
            fncCSV_Write_Title = True
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            fncCSV_Write_Title = False
        End If

        Return fncCSV_Write_Title
    End Function
#End Region

#Region " ＣＳＶデーター書込 Private Function fncCSV_Write_Item() As Boolean"

    ''' <summary>
    ''' Writes one line per row of gdtbMain in its sorted order and updates the progress bar on each
    ''' row; returns False at the first failed write, leaving the lines written so far in the file.
    ''' </summary>
    Private Function fncCSV_Write_Item() As Boolean

        Const cintBar_value As Integer = 0
        Const cintBar_count As Integer = 1

        Dim drowData As DataRow
        Dim intLoop_Max As Integer = gdtbMain.Rows.Count
        Dim strWork As String
        Dim i As Integer

        With gFrmプリント範囲
            ' Bar maximum is the last index and the count starts at 0; with 250 rows the maximum
            ' is 249 and the count runs 0 to 249.
            gFrmプリント範囲.CntFP.mcntFPintPbar(cintBar_value) = intLoop_Max - 1
            gFrmプリント範囲.CntFP.mcntFPintPbar(cintBar_count) = 0

            ' With no rows the loop does not run and the function returns True; the output keys
            ' never get here with zero rows because Fncデータ取得実行 returns False then.
            For i = 0 To intLoop_Max - 1

                gFrmプリント範囲.CntFP.mcntFPintPbar(cintBar_count) = i
                gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

                drowData = gdtbMain.Rows(i)

                strWork = ""

                ' Codes are written without padding and each code is followed by its name from the
                ' lookup functions.
                strWork = strWork & Format(CInt(drowData("TENPO")), "0") & ","                            '店舗コード
                strWork = strWork & fncTenpo_Nm_Get(drowData("TENPO")) & ","                        '店舗名
                strWork = strWork & Format(CInt(drowData("BUMON")), "0") & ","                                '部門コード
                strWork = strWork & fncBumon_Nm_Get(drowData("BUMON")) & ","                        '部門名
                strWork = strWork & Format(CLng(drowData("JAN")), "0") & ","                               '商品コード
                strWork = strWork & CStr(drowData("SNM")) & ","                                             '商品名称
                strWork = strWork & Format(CInt(drowData("CD")), "0") & ","                                'コード   
                ' The 8-digit integer gets slashes after the fourth and sixth digits, e.g.
                ' 12345678 becomes "1234/56/78".
                strWork = strWork & Format(CInt(drowData("STRDATE")), "0000/00/00") & ","                  '日付
                strWork = strWork & Format(CInt(drowData("URITAX")), "0") & ","                            '売上税区分
                ' Cost values keep two decimals, e.g. 123.4 becomes "123.40".
                strWork = strWork & Format(CDec(drowData("DKIN")), "0.00") & ","                           '原価(抜)            
                strWork = strWork & Format(CDec(drowData("DKINS")), "0.00") & ","                          '原価(込)            
                ' Selling prices are Decimal columns but are written through CInt, which rounds
                ' half to even: 100.5 becomes 100 and 101.5 becomes 102.
                strWork = strWork & Format(CInt(drowData("UKIN")), "0") & ","                              '税1売価(抜)         
                strWork = strWork & Format(CInt(drowData("UKINS")), "0") & ","                             '税1売価(込)         
                strWork = strWork & Format(CInt(drowData("TAXRATE1")), "0") & ","                          '税1(%)              
                strWork = strWork & Format(CInt(drowData("UKIN_K2")), "0") & ","                           '税2売価(抜)         
                strWork = strWork & Format(CInt(drowData("UKINS_K2")), "0") & ","                          '税2売価(込)         
                strWork = strWork & Format(CInt(drowData("TAXRATE2")), "0") & ","                          '税2(%)              

                ' FLAG 0 and 1 get their status words; any other value leaves the last field
                ' empty.
                Select Case CInt(drowData("FLAG"))
                    Case 0
                        strWork = strWork & "未実行"  '処理 
                    Case 1
                        strWork = strWork & "実行済み"  '処理 
                    Case Else
                        strWork = strWork & ""  '処理        

                End Select


                ' Unlike the column title line, data lines have no trailing comma after the last
                ' field.
                If FncCSV_Write(strWork) = False Then
                    fncCSV_Write_Item = False
                    Exit Function
                End If
            Next
        End With

        fncCSV_Write_Item = True

    End Function

#End Region

#Region " ＣＳＶ書込 Private Function FncCSV_Write()"

    ''' <summary>
    ''' Appends one line through the common object; on failure shows message 20 in a box and returns
    ''' False so the caller stops.
    ''' </summary>
    Private Function FncCSV_Write(ByVal strData As String) As Boolean

        Dim blnRet As Boolean = True

        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) = False Then
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            blnRet = False
        End If
        Return blnRet
    End Function

#End Region

#Region "初期設定読込処理 Sub subXml_画面定義_Read()"
    ''' <summary>
    ''' Resolves the definition path, deserializes the file when it exists and otherwise writes the
    ''' defaults to that path, then converts the records into the global arrays.
    ''' </summary>
    Private Sub subXml_画面定義_Read()

        With gobjCommDB
            ' System type 1 tries the system directory first and falls back to the application
            ' path when the file is not there; other types use only the application path.
            If .gintSYS_TYPE = 1 Then
                mstrXml画面定義_File = .mstrSYSTEM_DIR & mstr画面定義_File
                If System.IO.File.Exists(mstrXml画面定義_File) = False Then
                    mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File
                End If
            Else
                mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File
            End If
        End With

        ' When neither location has the file, the defaults are written to the path resolved last,
        ' so the next start finds them.
        If System.IO.File.Exists(mstrXml画面定義_File) = True Then

            ' The reader is closed explicitly on both the success and the error path.
            Dim reader As StreamReader = New _
            StreamReader(mstrXml画面定義_File, Shift_JIS)
            ' The conversion call is inside the Try, so a field that fails to convert is caught
            ' here as well as malformed XML.
            Try
                Me.mXml画面定義 = _
                CType(serializer.Deserialize(reader), XmlData)

                reader.Close()

                Call subXml_to_項目Data()
            Catch ex As Exception
                ' Message 90 is shown in a box, the reader is closed and the form is asked to
                ' close; the global arrays keep whatever was filled before the failure.
                With gobjCommDB
                    If .FncGET_MSG(90, 90) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With

                reader.Close()

                Me.Close()
            End Try

        Else
            'Xmlファイルがない？場合の処理
            Call subXML_NoFile()

            Call subXml_to_項目Data()

        End If

    End Sub

#End Region

#Region "Xmlファイルがない？場合の処理 Sub subXML_NoFile()"
    ''' <summary>
    ''' Fills every record with built-in defaults and serializes them to the resolved path,
    ''' overwriting any file there, so later starts read the same layout from disk.
    ''' </summary>
    Private Sub subXML_NoFile()

        ' Column guide for the item records; every item string below follows this order, and
        ' sub各項目定義変換処理 reads fields 1 to 18 from it.
        mXml画面定義.Xml名称 = "Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"
        mXml画面定義.Xmlタイトル = "Dummy,           ,0001,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,価格変更確認表　　                                  　      ,                  ,"
        ' Flag 0001 makes mintFlag 1; in these defaults store, department, product, code and
        ' processing date have it, which are the slots 1, 6, 9, 13 and 20 that FncKAKHN_Data_GET
        ' tests before adding a range.
        mXml画面定義.Xml店舗 = "Dummy,店舗コード*:   ,0001,003,0220,0110,0001,0001,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
        mXml画面定義.Xml年月 = "Dummy,基準年月*:     ,0000,000,0220,0160,0000,0000,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
        mXml画面定義.Xml日付 = "Dummy,登録日付*:     ,0000,001,0220,0260,0000,0000,0900,00000,0002,日付                  ,000000001,0000000000000,0000099999999,0000000010,00000000,登録日付を設定してください。                               ,                  ,"
        mXml画面定義.Xml大分類 = "Dummy,大分類*:     ,0000,004,0220,0215,0000,0000,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml分類 = "Dummy,分類*:         ,0000,005,0220,0160,0000,0000,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml部門 = "Dummy,部門*:      　 ,0001,006,0220,0160,0002,0001,0005,00001,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml仕入先 = "Dummy,仕入先*:     ,0000,007,0220,0300,0000,0000,0008,00001,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"
        mXml画面定義.Xmlメーカー = "Dummy,メーカー*: ,0000,008,0220,0350,0000,0000,0009,00001,0000,メーカー              ,000000001,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"
        mXml画面定義.Xml商品 = "Dummy,商品コード*:   ,0001,010,0220,0210,0003,0001,0101,00001,0000,商品　　              ,000000001,0000000000000,9999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
        mXml画面定義.Xml得意先 = "Dummy,得意先*:     ,0000,012,0220,0554,0000,0000,0022,00001,0000,得意先　              ,000000001,0000000000000,0000000999999,0000000005,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xml担当者 = "Dummy,担当者*:   　,0000,011,0220,0234,0000,0000,0014,00001,0000,担当者　　            ,000000001,0000000000000,0000000099999,0000000005,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xmlクラス = "Dummy,クラス*:   　,0000,009,0220,0498,0000,0000,0023,00001,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml委託 = "Dummy,コード :   　　,0001,019,0220,0260,0004,0001,0999,00001,0001,　　                  ,000000001,0000000000000,0000000009999,0000000004,00000001,コードを設定してください。　０－９９９９       　　      　,                  ,"
        mXml画面定義.Xmlレポート = "Dummy,棚番号 :   ,0000,015,0220,0400,0000,0000,0999,00001,0000,棚番号　　            ,000000001,0000000000000,0000099999999,0000000008,00000000,棚番号を設定してください。　０－９９９９９９９９  　       ,                  ,"
        mXml画面定義.Xmlレジ = "Dummy,レジ番号 :     ,0000,020,0220,0430,0000,0000,0999,00001,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"
        ' Blank and letter InitFrom/InitTo values would not convert to numbers; sub各項目定義変換処理 keeps
        ' slot 16 as strings for that reason.
        mXml画面定義.Xml品番 = "Dummy,品番*: 　　　　,0000,021,0220,0436,0000,0000,0030,00001,0000,品番番号　            ,000000001,           ,zzzzzzzzzzzzzzz,0000000015,00000001,品番を設定してください。　　　　　　　　　　　　     　　  ,                  ,"
        mXml画面定義.Xmlカラー = "Dummy,カラー*: 　　,0000,021,0220,0436,0000,0000,1308,00001,0000,カラー　　            ,000000001,0000000000000,0000000000999,0000000003,00000001,カラー番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xmlサイズ = "Dummy,サイズ*: 　　,0000,021,0220,0486,0000,0000,1306,00001,0000,サイズ                ,000000001,0000000000000,0000000000099,0000000003,00000001,サイズ番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xml季節 = "Dummy,シーズン*: 　　,0000,021,0220,0160,0000,0000,1303,00001,0000,シーズン              ,000000001,0000000000000,0000000000009,0000000001,00000001,シーズン番号を設定してください。　　　　　　　　　　　　   ,                  ,"
        mXml画面定義.Xml年月日 = "Dummy,  処理日付*: ,0001,001,0220,0310,0005,0001,0900,00001,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000001,処理日付を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日２ = "Dummy,売上期間*: ,0000,001,0220,0265,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,売上対象期間を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日３ = "Dummy,年月日３*: ,0000,001,0220,0486,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日４ = "Dummy,年月日４*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"

        ' Layout: placeholder, flag, group name, X, Y, width, height, then eight boxes of flag, X,
        ' Y and label, reaching index 38; the first two labels match the status words written for
        ' FLAG 0 and 1.
        mXml画面定義.Xmlチェック1 = "Dummy,1,対象データー,220,500,590,062,1,152,024,未実行　　,1,388,024,実行済み,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6            ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlチェック2 = "Dummy,0,０を印字する,220,500,590,062,1,152,024,数量０を印字する,0,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,0,588,014,box7,0,588,014,box8,"

        ' The leading spaces before the placeholder are harmless because field 0 is never read.
        mXml画面定義.Xmlラジオ1 = "  Dummy,0,対象データー,220,500,590,062,1,152,024,全データー,1,388,024,実行済み,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6            ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlラジオ2 = "　Dummy,0,期間指定    ,010,100,200,300,1,040,040,日 次   ,1,040,080,週      ,1,040,120,月　次  ,1,040,160,４半期  ,1,040,200,年　次  ,1,040,240,期間指定        ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlラジオ3 = "　Dummy,0,横軸項目    ,820,360,180,250,1,040,030,売上数  ,1,040,055,売上額  ,1,040,080,仕入数  ,1,040,105,仕入額  ,1,040,130,在庫数　,1,040,155,在庫額　        ,1,040,180,粗利益率,1,040,205,粗利益額,"
        ' Header A holds the 18 column names used for the CSV title line; B to D are placeholders
        ' followed by empty fields.
        mXml画面定義.Xml帳票ヘッダーA = "Dummy,店舗,店舗名称,部門,部門名称,商品,商品名称,コード,処理日,売上税区分,原価(抜),原価(込),税１売価(抜),税１売価(込),税１(%),税２売価(抜),税２売価(込),税２(%),処理,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーB = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーC = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーD = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xmlプリンター = ""

        ' False means any existing file is overwritten rather than appended to.
        Dim Writer As StreamWriter = New _
        StreamWriter(mstrXml画面定義_File, False, Shift_JIS)

        serializer.Serialize(Writer, mXml画面定義)
        Writer.Close()

    End Sub

#End Region

#Region "Xml項目 to 項目Data Sub subXml_to_項目Data()"

    ''' <summary>
    ''' Splits each record on commas and sends it to its converter: items into slots 0 to 23,
    ''' checkbox groups 1 and 2, radio groups 1 to 3, header definitions 1 to 4, then the printer
    ''' name and the command line; item records need at least 19 fields, checkbox and radio records
    ''' 39 and header records 31, or indexing throws.
    ''' </summary>
    Private Sub subXml_to_項目Data()

        Dim strData() As String

        '項目設定クリア
        gudt項目Data(0).mintHome = 14           'No1.Home位置指定


        '------------------------------------------------------------------------------------------------------
        'タイトル
        strData = Split(mXml画面定義.Xmlタイトル, ",")
        ' The title record's own Home field replaces the 14 assigned to slot 0 just above.
        Call sub各項目定義変換処理(strData, 0)

        '------------------------------------------------------------------------------------------------------
        '店舗
        strData = Split(mXml画面定義.Xml店舗, ",")
        Call sub各項目定義変換処理(strData, 1)
        '------------------------------------------------------------------------------------------------------
        '年月
        strData = Split(mXml画面定義.Xml年月, ",")
        Call sub各項目定義変換処理(strData, 2)
        '------------------------------------------------------------------------------------------------------
        '日付
        strData = Split(mXml画面定義.Xml日付, ",")
        Call sub各項目定義変換処理(strData, 3)
        '------------------------------------------------------------------------------------------------------
        '大分類
        strData = Split(mXml画面定義.Xml大分類, ",")
        Call sub各項目定義変換処理(strData, 4)
        '------------------------------------------------------------------------------------------------------
        '分類
        strData = Split(mXml画面定義.Xml分類, ",")
        Call sub各項目定義変換処理(strData, 5)
        '------------------------------------------------------------------------------------------------------
        '部門
        strData = Split(mXml画面定義.Xml部門, ",")
        Call sub各項目定義変換処理(strData, 6)
        '------------------------------------------------------------------------------------------------------
        '仕入先
        strData = Split(mXml画面定義.Xml仕入先, ",")
        Call sub各項目定義変換処理(strData, 7)
        '------------------------------------------------------------------------------------------------------
        'メーカー
        strData = Split(mXml画面定義.Xmlメーカー, ",")
        Call sub各項目定義変換処理(strData, 8)
        '------------------------------------------------------------------------------------------------------
        '商品
        strData = Split(mXml画面定義.Xml商品, ",")
        Call sub各項目定義変換処理(strData, 9)
        '------------------------------------------------------------------------------------------------------
        '得意先
        strData = Split(mXml画面定義.Xml得意先, ",")
        Call sub各項目定義変換処理(strData, 10)
        '------------------------------------------------------------------------------------------------------
        '担当者
        strData = Split(mXml画面定義.Xml担当者, ",")
        Call sub各項目定義変換処理(strData, 11)
        '------------------------------------------------------------------------------------------------------
        'クラス
        strData = Split(mXml画面定義.Xmlクラス, ",")
        Call sub各項目定義変換処理(strData, 12)
        '------------------------------------------------------------------------------------------------------
        '委託
        strData = Split(mXml画面定義.Xml委託, ",")
        Call sub各項目定義変換処理(strData, 13)
        '------------------------------------------------------------------------------------------------------
        'レポート
        strData = Split(mXml画面定義.Xmlレポート, ",")
        Call sub各項目定義変換処理(strData, 14)

        'レジ
        strData = Split(mXml画面定義.Xmlレジ, ",")
        Call sub各項目定義変換処理(strData, 15)
        '------------------------------------------------------------------------------------------------------
        '品番
        strData = Split(mXml画面定義.Xml品番, ",")
        Call sub各項目定義変換処理(strData, 16)
        '------------------------------------------------------------------------------------------------------
        'カラー
        strData = Split(mXml画面定義.Xmlカラー, ",")
        Call sub各項目定義変換処理(strData, 17)
        '------------------------------------------------------------------------------------------------------
        'サイズ
        strData = Split(mXml画面定義.Xmlサイズ, ",")
        Call sub各項目定義変換処理(strData, 18)
        '------------------------------------------------------------------------------------------------------
        '季節
        strData = Split(mXml画面定義.Xml季節, ",")
        Call sub各項目定義変換処理(strData, 19)

        '------------------------------------------------------------------------------------------------------
        '年月日
        strData = Split(mXml画面定義.Xml年月日, ",")
        Call sub各項目定義変換処理(strData, 20)

        '------------------------------------------------------------------------------------------------------
        '年月日２
        strData = Split(mXml画面定義.Xml年月日２, ",")
        Call sub各項目定義変換処理(strData, 21)

        '------------------------------------------------------------------------------------------------------
        '年月日３
        strData = Split(mXml画面定義.Xml年月日３, ",")
        Call sub各項目定義変換処理(strData, 22)

        '------------------------------------------------------------------------------------------------------
        '年月日４
        strData = Split(mXml画面定義.Xml年月日４, ",")
        Call sub各項目定義変換処理(strData, 23)


        '------------------------------------------------------------------------------------------------------
        'チェックボックス項目
        strData = Split(mXml画面定義.Xmlチェック1, ",")
        ' Checkbox and radio groups start at index 1, not 0.
        Call subチェックボックス定義変換処理(strData, 1)

        strData = Split(mXml画面定義.Xmlチェック2, ",")
        Call subチェックボックス定義変換処理(strData, 2)

        '------------------------------------------------------------------------------------------------------
        'ラジオボックス項目
        strData = Split(mXml画面定義.Xmlラジオ1, ",")
        Call subラジオボックス定義変換処理(strData, 1)

        strData = Split(mXml画面定義.Xmlラジオ2, ",")
        Call subラジオボックス定義変換処理(strData, 2)

        strData = Split(mXml画面定義.Xmlラジオ3, ",")
        Call subラジオボックス定義変換処理(strData, 3)

        '------------------------------------------------------------------------------------------------------
        'ヘッダー項目
        strData = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 1)

        strData = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 2)

        strData = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 3)

        strData = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 4)

        ' Printer name for the report side; an empty value also keeps header slot 11 unset in
        ' Shown.
        gstrPrinterNm = mXml画面定義.Xmlプリンター

        'Command分割
        strData = Split(mstrCommand, ",")
        ' Split of an empty command line gives one empty field, so gudtCommandData(1) becomes ""
        ' and subCommand_処理 gives type 0.
        Call subＣｏｍｍａｎｄ項目定義変換処理(strData)

    End Sub

#End Region

#Region "Xml項目 to チェックボックス項目Data Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As  Integer)"

    ''' <summary>
    ''' Maps a split checkbox record onto one slot; strings become Integer and Boolean through
    ''' implicit conversion, so "1" gives True and "024" gives 24, and non-numeric text in a numeric
    ''' field throws.
    ''' </summary>
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtチェックボックス項目Data(intI)
            ' The group name is kept as written, while the eight box labels are trimmed.
            .mintFlag = strData(1)
            .mstrGbxNm = strData(2)
            .mintLocationX = strData(3)
            .mintLocationY = strData(4)
            .mintSizeWidth = strData(5)
            .mintSizeHeight = strData(6)
            ' A Boolean takes its value from the numeric string: "0" is False and any other number
            ' is True.
            .mblnchkNm1Flag = strData(7)
            .mintchkNm1_X = strData(8)
            .mintchkNm1_Y = strData(9)
            .mstrchkNm1 = strData(10).Trim()
            .mblnchkNm2Flag = strData(11)
            .mintchkNm2_X = strData(12)
            .mintchkNm2_Y = strData(13)
            .mstrchkNm2 = strData(14).Trim()
            .mblnchkNm3Flag = strData(15)
            .mintchkNm3_X = strData(16)
            .mintchkNm3_Y = strData(17)
            .mstrchkNm3 = strData(18).Trim()
            .mblnchkNm4Flag = strData(19)
            .mintchkNm4_X = strData(20)
            .mintchkNm4_Y = strData(21)
            .mstrchkNm4 = strData(22).Trim()

            .mblnchkNm5Flag = strData(23)
            .mintchkNm5_X = strData(24)
            .mintchkNm5_Y = strData(25)
            .mstrchkNm5 = strData(26).Trim()

            .mblnchkNm6Flag = strData(27)
            .mintchkNm6_X = strData(28)
            .mintchkNm6_Y = strData(29)
            .mstrchkNm6 = strData(30).Trim()

            .mblnchkNm7Flag = strData(31)
            .mintchkNm7_X = strData(32)
            .mintchkNm7_Y = strData(33)
            .mstrchkNm7 = strData(34).Trim()

            .mblnchkNm8Flag = strData(35)
            .mintchkNm8_X = strData(36)
            .mintchkNm8_Y = strData(37)
            .mstrchkNm8 = strData(38).Trim()


        End With

    End Sub

#End Region

#Region "Xml項目 to ラジオボックス項目Data Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As  Integer)"

    ''' <summary>
    ''' Same record layout and conversions as the checkbox converter, applied to one radio group
    ''' slot.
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
            .mstrchkNm1 = strData(10).Trim()
            .mblnchkNm2Flag = strData(11)
            .mintchkNm2_X = strData(12)
            .mintchkNm2_Y = strData(13)
            .mstrchkNm2 = strData(14).Trim()
            .mblnchkNm3Flag = strData(15)
            .mintchkNm3_X = strData(16)
            .mintchkNm3_Y = strData(17)
            .mstrchkNm3 = strData(18).Trim()
            .mblnchkNm4Flag = strData(19)
            .mintchkNm4_X = strData(20)
            .mintchkNm4_Y = strData(21)
            .mstrchkNm4 = strData(22).Trim()

            .mblnchkNm5Flag = strData(23)
            .mintchkNm5_X = strData(24)
            .mintchkNm5_Y = strData(25)
            .mstrchkNm5 = strData(26).Trim()

            .mblnchkNm6Flag = strData(27)
            .mintchkNm6_X = strData(28)
            .mintchkNm6_Y = strData(29)
            .mstrchkNm6 = strData(30).Trim()

            .mblnchkNm7Flag = strData(31)
            .mintchkNm7_X = strData(32)
            .mintchkNm7_Y = strData(33)
            .mstrchkNm7 = strData(34).Trim()

            .mblnchkNm8Flag = strData(35)
            .mintchkNm8_X = strData(36)
            .mintchkNm8_Y = strData(37)
            .mstrchkNm8 = strData(38).Trim()

        End With

    End Sub

#End Region

#Region "Xml項目 to 項目Data Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)"

    ''' <summary>
    ''' Maps a split item record onto one slot of gudt項目Data in the column order named by the Xml名称
    ''' guide; numeric fields convert implicitly, so "0000000099999" becomes 99999.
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

            ' The text-box flag counts only for items with Flag 1; every other item gets 0.
            If .mintFlag = 1 Then
                .mintToTxtFlag = CInt(strData(12))
            Else
                .mintToTxtFlag = 0
            End If

            ' Slot 16 keeps its range as strings, trimming only the upper end; all other slots
            ' store the range as Long.
            If (intI = 16) Then
                .mstrInitFrom = strData(13)
                .mstrInitTo = strData(14).Trim
            Else
                ' A blank range field would throw on conversion here, which is why slot 16 takes
                ' the string branch.
                .mlngInitFrom = strData(13)
                .mlngInitTo = strData(14)
            End If
            .mintNnsMaxByte = CInt(strData(15))
            .mintCopyFlag = CInt(strData(16))
            ' Memo fields are kept untrimmed, which is why Shown trims Memo1 of slot 0 before
            ' using it as the title.
            .mstrMemo1 = strData(17)
            .mstrMemo2 = strData(18)
        End With
    End Sub

#End Region

#Region "Xmlから　Command項目Data Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)"

    ''' <summary>
    ''' Copies the first five comma-separated command fields into gudtCommandData slots 1 to 5 in
    ''' order; e.g. "2,ABC" fills slot 1 with "2" and slot 2 with "ABC", and fields beyond the fifth
    ''' are ignored.
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)

        Dim intI As Integer

        ' Slots for fields that are not present keep their earlier values.
        For intI = 0 To strData.GetUpperBound(0) Step 1

            Select Case intI
                Case 0
                    gudtCommandData(1).mstrCommand = strData(0)
                Case 1
                    gudtCommandData(2).mstrCommand = strData(1)
                Case 2
                    gudtCommandData(3).mstrCommand = strData(2)
                Case 3
                    gudtCommandData(4).mstrCommand = strData(3)
                Case 4
                    gudtCommandData(5).mstrCommand = strData(4)
            End Select

        Next

    End Sub

#End Region

#Region "Xml項目 to 帳票ヘッダー項目Data　Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)"

    ''' <summary>
    ''' Copies header names 1 to 30 of a split header record into one header definition slot; the
    ''' record needs at least 31 fields.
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

#End Region

#Region "SQL Sub fncSQL_DataTable_EXEC(ByVal strSQL As String,ByRef dtbTable As DataTable ) As Boolean"

    ''' <summary>
    ''' Runs a query on this form's command object and loads the results into the given table,
    ''' overwriting rows with matching keys; on any exception it logs the SQL and returns False.
    ''' </summary>
    Public Function fncSQL_DataTable_EXEC(ByVal strSQL As String, _
                                           ByRef dtbTable As DataTable) As Boolean
        Dim blnRet As Boolean = True
        Dim drReader As OracleDataReader

        Try
            With mcmdMate
                .CommandText = strSQL
                .Connection = mcnnMate
            End With
            ' If ExecuteReader throws, the table is not cleared and keeps its old rows; if Load
            ' throws, the table has already been cleared.
            drReader = mcmdMate.ExecuteReader()
            dtbTable.Clear()
            dtbTable.Load(drReader, LoadOption.OverwriteChanges)

        Catch ex As Exception
            ' Only the program ID and SQL text are logged; the exception object is not passed on.
            gobjCommDB.psbログ出力ERR(gstrPGMID, strSQL, Nothing)
            blnRet = False
        End Try
        drReader = Nothing
        Return blnRet

    End Function
#End Region

#Region "メインデーターへーブル項目定義 Private Sub subMainDataTable_Set()"
    ''' <summary>
    ''' Defines the columns gobjKAKHN fills and the CSV and report read; every column defaults to 0
    ''' or an empty string so new rows have no nulls.
    ''' </summary>
    Private Sub subMainDataTable_Set()

        With gdtbMain
            ' Clear removes only rows; on a table that already has these columns the Add calls
            ' would throw.
            .Clear()
            .Columns.Add("TENPO", GetType(Integer)).DefaultValue = 0     '店
            .Columns.Add("BUMON", GetType(Integer)).DefaultValue = 0     '部門
            .Columns.Add("JAN", GetType(Long)).DefaultValue = 0        'JAN
            .Columns.Add("CD", GetType(Integer)).DefaultValue = 0        'コード
            .Columns.Add("STRDATE", GetType(Integer)).DefaultValue = 0
            .Columns.Add("SNM", GetType(String)).DefaultValue = ""     '商品名称
            .Columns.Add("URITAX", GetType(Integer)).DefaultValue = 0
            .Columns.Add("DKIN", GetType(Decimal)).DefaultValue = 0
            .Columns.Add("DKINS", GetType(Decimal)).DefaultValue = 0
            .Columns.Add("UKIN", GetType(Decimal)).DefaultValue = 0
            .Columns.Add("UKINS", GetType(Decimal)).DefaultValue = 0
            .Columns.Add("TAXRATE1", GetType(Integer)).DefaultValue = 0
            .Columns.Add("UKIN_K2", GetType(Decimal)).DefaultValue = 0
            .Columns.Add("UKINS_K2", GetType(Decimal)).DefaultValue = 0
            .Columns.Add("TAXRATE2", GetType(Integer)).DefaultValue = 0
            .Columns.Add("FLAG", GetType(Integer)).DefaultValue = 0
        End With

    End Sub
#End Region

#Region "Private Function Fncデータ取得実行() As Boolean"
    ''' <summary>
    ''' Reads the ranges from the dialog, fetches the price changes, rebuilds gdtbMain in key order
    ''' and returns False on a failed fetch or zero rows; the progress bar runs through steps 1 to 3
    ''' of 3 and is reset at the end whatever the outcome.
    ''' </summary>
    Private Function Fncデータ取得実行() As Boolean

        Dim blnRet As Boolean = True

        With gFrmプリント範囲

            ' Maximum 3 matches the three steps marked below.
            .CntFP.mcntFPintPbar(0) = 3
            .CntFP.cntsubFP_Disp(6)
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)
            .CntFP.Refresh()

            ' Previous results are dropped before the new fetch.
            gdtbMain.Clear()

            ' With no store lock the store text boxes give the range; with a lock the range is
            ' fixed at 0 to 0.
            If gintSyohnTenpoLock = 0 Then
                If .txt店舗To.Visible = True Then
                    gintTenpoS = .txt店舗From.Text
                    gintTenpoE = .txt店舗To.Text
                Else
                    gintTenpoS = .txt店舗From.Text
                    gintTenpoE = gintTenpoS
                End If
            Else
                gintTenpoS = 0
                gintTenpoE = 0
            End If

            ' When the To box is hidden only one value is entered, and the range becomes that
            ' single value, e.g. department 12 gives 12 to 12.
            If .txt部門To.Visible = True Then
                gintBumonS = .txt部門From.Text
                gintBumonE = .txt部門To.Text
            Else
                gintBumonS = .txt部門From.Text
                gintBumonE = gintBumonS
            End If

            If .txt商品To.Visible = True Then
                glngJanS = .txt商品From.Text
                glngJanE = .txt商品To.Text
            Else
                glngJanS = .txt商品From.Text
                glngJanE = glngJanS
            End If

            If .txt委託To.Visible = True Then
                gintCdS = .txt委託From.Text
                gintCdE = .txt委託To.Text
            Else
                gintCdS = .txt委託From.Text
                gintCdE = gintCdS
            End If

            ' Slashes are removed before the integer conversion, e.g. "1234/56/78" becomes
            ' 12345678.
            If .txt年月日To.Visible = True Then
                gintDateS = Replace(.txt年月日From.Text, "/", "")
                gintDateE = Replace(.txt年月日To.Text, "/", "")
            Else
                gintDateS = Replace(.txt年月日From.Text, "/", "")
                gintDateE = gintDateS
            End If
        End With


        ' blnRet is still True here; the check keeps the step pattern used below.
        If blnRet = True Then
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 1
            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
            gFrmプリント範囲.CntFP.Refresh()

            'データー取得処理実行 価格変更取得
            blnRet = FncKAKHN_Data_GET()
        End If
        Dim drwView As DataRowView
        Dim dtwTable As DataTable

        If blnRet = True Then
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 2
            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
            gFrmプリント範囲.CntFP.Refresh()

            ' Sorting the view does not reorder the table, so the rows are imported into an empty
            ' clone in view order and the clone replaces gdtbMain; the CSV and report then read
            ' rows by index in that order.
            With gdtbMain
                Dim myView As DataView = .DefaultView
                dtwTable = gdtbMain.Clone

                ' Order is store, department, product, code and date.
                myView.Sort = "TENPO , BUMON , JAN , CD , STRDATE "

                ' ImportRow copies each row with its values into the clone, which already has the
                ' same columns through Clone.
                For Each drwView In myView
                    dtwTable.ImportRow(drwView.Row)
                Next

                ' Clears the old table object before the global is pointed at the sorted copy.
                gdtbMain.Clear()
                gdtbMain = dtwTable

            End With

        End If

        If blnRet = True Then
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 3
            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
            ' Zero rows shows the no-data message and returns False, so none of the output paths
            ' run.
            mdecRec_Cnt = gdtbMain.Rows.Count                         'レコード数保存
            If mdecRec_Cnt = 0 Then
                Call SubNo_Data()
                blnRet = False
            End If
        End If

        ' Resets the bar and clears the message on every path, including failures.
        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(0) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)
            .CntFP.Refresh()
        End With

        Return blnRet

    End Function
#End Region

#Region "Private Sub SubNo_Data()"
    ''' <summary>
    ''' Shows message 15, moves focus to the store From box when it is enabled and otherwise to the
    ''' date From box, and resets the progress count; none of this happens if the message cannot be
    ''' read.
    ''' </summary>
    Private Sub SubNo_Data()
        With gobjCommDB
            If .FncGET_MSG(15, 15) = True Then

                MsgBox(.mstrMsg_1)
                ' Focus goes where the user is most likely to change the range.
                If gFrmプリント範囲.txt店舗From.Enabled = True Then
                    gFrmプリント範囲.txt店舗From.Focus()
                Else
                    gFrmプリント範囲.txt日付From.Focus()
                End If

                With gFrmプリント範囲
                    .CntFP.mcntFPintPbar(1) = 0
                    .CntFP.cntsubFP_Disp(6)
                End With

            End If
        End With


    End Sub
#End Region

#Region "価格変更情報取得"

    ''' <summary>
    ''' Configures gobjKAKHN for the current company and the ranges read by Fncデータ取得実行, then lets it
    ''' fill gdtbMain; returns that fill's result.
    ''' </summary>
    Private Function FncKAKHN_Data_GET() As Boolean
        Dim f As Integer
        FncKAKHN_Data_GET = True

        With gobjKAKHN
            .mintKAISYA = gintIni会社
            ' Departments are inner joined and products outer joined; product names and department
            ' codes are requested, department names are not.
            .mblnBumon_LeftJoin = False     '外部結合
            .mblnSyohn_LeftJoin = True     '外部結合
            .mblnSyohn_Nm_Get = True
            .mblnBumon_Cd_Get = True
            .mblnBumon_Nm_Get = False

            ' Marks entries 6 to 15 of mbln有効 as enabled.
            For f = 6 To 15
                .mbln有効(f) = True
            Next f

            ' A range is applied only for items whose definition Flag is 1; with the default
            ' definitions those are store, department, product, code and processing date.
            If gudt項目Data(1).mintFlag = 1 Then
                .mblnTenpo_Where = True
                .mintTenpoS = gintTenpoS
                .mintTenpoE = gintTenpoE
            End If
            If gudt項目Data(6).mintFlag = 1 Then
                .mblnBumon_Where = True
                .mintBumonS = gintBumonS
                .mintBumonE = gintBumonE
            End If

            If gudt項目Data(9).mintFlag = 1 Then
                .mblnJan_Where = True
                .mlngJanS = glngJanS
                .mlngJanE = glngJanE
            End If


            If gudt項目Data(13).mintFlag = 1 Then
                .mblnCd_Where = True
                .mintCdS = gintCdS
                .mintCdE = gintCdE
            End If

            If gudt項目Data(20).mintFlag = 1 Then
                .mblnStrDate_Where = True
                .mintStrDateS = gintDateS
                .mintStrDateE = gintDateE
            End If

            ' Both status boxes checked gives no status filter; only the first gives 0 to 0 and
            ' only the second gives 1 to 1. Neither checked is rejected earlier by fnc実行条件チェック.
            If gFrmプリント範囲.chk1_1.Checked And gFrmプリント範囲.chk1_2.Checked Then
                .mblnFlag_Where = False
            Else
                .mblnFlag_Where = True
                If gFrmプリント範囲.chk1_1.Checked Then
                    .mintFlagS = 0
                    .mintFlagE = 0
                Else
                    .mintFlagS = 1
                    .mintFlagE = 1
                End If


            End If


            ' Sorting happens afterwards in Fncデータ取得実行, so the order of rows here does not matter.
            FncKAKHN_Data_GET = .FncKAKHN_To_DataTable_Get(gdtbMain)
        End With

    End Function

#End Region

#Region "Frmプリント範囲_TxtIn"

    Public Sub gFrmプリント範囲_TxtIn(ByVal e As Integer)

        Select Case e
            Case 0

        End Select

    End Sub

#End Region

#Region "Frmプリント範囲_ShownGo"

    ''' <summary>
    ''' After the dialog is shown, refreshes its title and puts the cursor in the store From box.
    ''' </summary>
    Public Sub gFrmプリント範囲_ShownGo()

        With gFrmプリント範囲
            .CntHP.mcntHP_NAME(0) = gHeaderTitle '企画書ID
            .CntHP.mcntHP_Disp()
            .txt店舗From.Focus()

        End With

    End Sub

#End Region

#Region "Frmプリント範囲_Disp_New_Go"

    ''' <summary>
    ''' With a processing store of 99999, focus goes to the store box when the store item is enabled
    ''' and to the date box otherwise; any other store setting focuses the 日付From box.
    ''' </summary>
    Public Sub gFrmプリント範囲_Disp_New_Go()

        With gFrmプリント範囲

            ' The check uses the dialog's copy of gudt項目Data, which shares its element array with
            ' the global one.
            If gintIni処理店舗 = 99999 Then
                If .gudt項目Data(1).mintFlag = 1 Then
                    .txt店舗From.Focus()
                    .txt店舗From.SelectAll()
                Else
                    .txt年月日From.Focus()

                End If
            Else
                .txt日付From.Focus()

            End If

        End With


    End Sub

#End Region

#Region "Frmプリント範囲_TxtChg"

    Public Sub gFrmプリント範囲_TxtChg(ByVal e As Integer)

        With gFrmプリント範囲

            Select Case e
                Case 1

                Case 2

                Case 3

                Case 4

                Case 5

            End Select
        End With
    End Sub

#End Region

#Region "Frmプリント範囲_Lost"

    ''' <summary>
    ''' Called when a dialog field loses focus; a pending cancel flag skips the field handling once
    ''' and is then reset.
    ''' </summary>
    Public Sub gFrmプリント範囲_Lost(ByVal e As Integer)

        ' FormClosed sets the global to Nothing, so a late lost-focus event must not reach the
        ' dialog.
        If gFrmプリント範囲 Is Nothing Then Exit Sub

        With gFrmプリント範囲
            If .mblnChk_Cancel = True Then

            Else
                Select Case e
                    Case 1

                    Case 2

                    Case 3

                    Case 4

                    Case 5

                End Select
            End If

            ' Cleared on every call so a cancel skips only the next lost-focus check.
            .mblnChk_Cancel = False

        End With
    End Sub

#End Region

#Region "Frmプリント範囲_Rbn1Chg"

    Public Sub gFrmプリント範囲_Rbn1Chg(ByVal e As Integer)

        Select Case e

            Case 1

            Case 2

            Case 3

            Case 4

            Case 5

        End Select
    End Sub

#End Region

#Region "Frmプリント範囲_Rbn2Chg"

    Public Sub gFrmプリント範囲_Rbn2Chg(ByVal e As Integer)

        Select Case e

            Case 1

            Case 2

            Case 3

            Case 4

            Case 5

        End Select
    End Sub

#End Region

#Region "Frmプリント範囲_Rbn3Chg"

    Public Sub gFrmプリント範囲_Rbn3Chg(ByVal e As Integer)

        Select Case e

            Case 1

            Case 2

            Case 3

            Case 4

            Case 5

        End Select
    End Sub

#End Region

#Region "Frmプリント範囲_Chk1Chg"

    Public Sub gFrmプリント範囲_Chk1Chg(ByVal e As Integer)

        Select Case e

            Case 1

            Case 2

            Case 3

            Case 4

            Case 5

        End Select

    End Sub

#End Region

#Region "Frmプリント範囲_Chk2Chg"

    Public Sub gFrmプリント範囲_Chk2Chg(ByVal e As Integer)

        Select Case e

            Case 1

            Case 2

            Case 3

            Case 4

            Case 5

        End Select


    End Sub

#End Region

#Region "Frmプリント範囲_Got"

    Public Sub gFrmプリント範囲_Got(ByVal e As Integer)

    End Sub

#End Region

#Region "Frmプリント範囲_Out"

    ''' <summary>
    ''' e is the pressed function key: 17 opens the settings dialog, 1 ends the program, and 5, 6, 7
    ''' and 8 validate, fetch and then preview, print, write PDF or write CSV; gintPrintType is set
    ''' to 1, 2 or 3 just before the report form is shown.
    ''' </summary>
    Private Sub gFrmプリント範囲_Out(ByVal e As Integer)

        ' A new report form is created for each function key event and disposed after it has been
        ' shown once.
        Dim FrmRptPreView As New mFrmRptPrint
        Dim intRet As Integer

        Dim FrmSetei As FrmH0543MTA_設定


        With gFrmプリント範囲
            ' Progress bar and message are reset before every key so nothing from the previous
            ' action remains on screen.
            .CntFP.mcntFPintPbar(0) = 0
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)
        End With

        Select Case e


            ' The settings dialog is modal and disposed right away; the footer is then redrawn.
            Case 17
                FrmSetei = New FrmH0543MTA_設定
                FrmSetei.ShowDialog()
                FrmSetei.Dispose()
                FrmSetei = Nothing
                gFrmプリント範囲.CntFP.cntsubFP_Disp(1)

            ' Takes the operator code from the dialog so FormClosed writes the current operator
            ' back, then closes the dialog and this form.
            Case 1
                glngIni担当者 = gFrmプリント範囲.glngIni担当者
                gFrmプリント範囲.Close()
                Me.Close()

            ' Preview: runs only when the input check and the fetch both succeed.
            Case 5
                If fnc実行条件チェック() = True Then
                    If Fncデータ取得実行() = True Then
                        gintPrintType = 1
                        FrmRptPreView.ShowDialog()
                        FrmRptPreView.Dispose()
                        FrmRptPreView = Nothing
                    End If
                End If

            ' Direct print shows message 24 before and 25 after the report form.
            Case 6
                If fnc実行条件チェック() = True Then
                    If Fncデータ取得実行() = True Then
                        gintPrintType = 2
                        With gobjCommDB
                            If .FncGET_MSG(24, 24) = True Then
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                            End If
                        End With
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        gFrmプリント範囲.CntFP.Refresh()
                        FrmRptPreView.ShowDialog()
                        FrmRptPreView.Dispose()
                        FrmRptPreView = Nothing
                        With gobjCommDB
                            If .FncGET_MSG(25, 25) = True Then
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                            End If
                        End With
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                    End If
                End If

            ' PDF asks for the file first and shows the report only on status 0; a failed fetch
            ' clears the footer message.
            Case 7
                If fnc実行条件チェック() = True Then
                    If Fncデータ取得実行() = True Then
                        With gobjCommDB
                            If .FncGET_MSG(28, 28) = True Then
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                            End If
                        End With
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        ' subPDFFile_Out shows its own status message, so only the status is
                        ' tested here.
                        intRet = subPDFFile_Out()
                        If intRet = 0 Then
                            gintPrintType = 3
                            FrmRptPreView.ShowDialog()
                            FrmRptPreView.Dispose()
                            FrmRptPreView = Nothing
                        End If
                    Else
                        With gobjCommDB
                            gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
                        End With
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                    End If
                End If

            ' CSV export has its own messages inside subＣＳＶ書出処理.
            Case 8
                If fnc実行条件チェック() = True Then

                    If Fncデータ取得実行() = True Then
                        subＣＳＶ書出処理()
                    End If


                End If

        End Select
        e = 0
    End Sub

#End Region

#Region "Private Function fnc実行条件チェック() As Boolean"

    ''' <summary>
    ''' Returns True unless the dialog has an error state or neither status box is checked; both
    ''' failures show message 17 in the footer.
    ''' </summary>
    Private Function fnc実行条件チェック() As Boolean

        fnc実行条件チェック = True

        With gFrmプリント範囲

            ' mblnERR_On is tested first, so an error state is reported even when the boxes are
            ' checked correctly.
            If .mblnERR_On = True Then
                With gobjCommDB
                    If .FncGET_MSG(17, 17) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With

                .CntFP.cntsubFP_Disp(5)
                Return False

            ElseIf (.chk1_1.Checked = False And .chk1_2.Checked = False) Then
                ' With no status box checked FncKAKHN_Data_GET would have no valid status range,
                ' so the run is refused here.
                With gobjCommDB
                    If .FncGET_MSG(17, 17) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With

                .CntFP.cntsubFP_Disp(5)
                fnc実行条件チェック = False
                Exit Function

            End If
        End With

    End Function

#End Region

#Region " ＰＤＦ書出し Private Function subPDFFile_Out() As Integer"

    ''' <summary>
    ''' Same file-choice flow as the CSV export using the common object's write fields, but always
    ''' starting from the configured PDF folder; returns the status so only 0 leads to output.
    ''' </summary>
    Private Function subPDFFile_Out() As Integer

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, ChrW(12288), ""), " ", "") & "ＰＤＦ書出し"

        ' No last-used folder is kept for PDF, unlike the CSV path.
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH

        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, ChrW(12288), ""), " ", "") & "_" & gstrPGMID & ".PDF"

        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"
        gobjCommDB.pfcCSV_Write_Main()

        ' Messages differ from the CSV mapping: 29 on success, 22 for status 1, 23 for status 2
        ' and 20 for any other value.
        Dim intRet As Integer = gobjCommDB.mintCSV_Write_Status

        Select Case intRet
            Case 0
                '成功
                With gobjCommDB
                    If .FncGET_MSG(29, 29) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            Case 1
                'ファイル指定なし
                With gobjCommDB
                    If .FncGET_MSG(22, 22) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                End With
            Case 2
                'ファイル存在せず
                With gobjCommDB
                    If .FncGET_MSG(23, 23) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
            Case Else
                'キャンセル
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                End With
        End Select

        Return intRet

    End Function

#End Region

End Class
