Imports Oracle.DataAccess.Client

''' <summary>
''' The range screen: the entry rows and boxes that the screen definition flags, with the header
''' and the footer keys. The program's own work runs in the handlers of its events.
''' </summary>
Public Class Frmプリント範囲
    Inherits System.Windows.Forms.Form

#Region "イベント定義"
    ''' <summary>
    ''' Frmプリント範囲_ShownGo is raised once, from the Shown handler, after the form is on screen.
    ''' </summary>
    Public Event Frmプリント範囲_ShownGo()
    Public Event Frmプリント範囲_Disp_New_Go()
    ''' <summary>
    ''' Carries the key number: 1 to 12 for F1 to F12 and 13 to 24 for Shift with the same key.
    ''' </summary>
    Public Event Frmプリント範囲_Out(ByVal e As Integer)
    Public Event Frmプリント範囲_TxtIn(ByVal e As Integer)
    ''' <summary>
    ''' Got, Lost and Txtchg carry the item's mintIndex from gudt項目Data, not the item number held in
    ''' the box's Tag.
    ''' </summary>
    Public Event Frmプリント範囲_Lost(ByVal e As Integer)
    Public Event Frmプリント範囲_Got(ByVal e As Integer)
    Public Event Frmプリント範囲_Txtchg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn2Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn3Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk2chg(ByVal e As Integer)
#End Region

#Region "メンバー定義"
    Public CntHP As New cntHeaderPanel
    Public WithEvents CntFP As New cntFooterPanel
    ''' <summary>
    ''' Indexed by key number, 1 to 24. subFkey_Out drops any key whose entry is False, and
    ''' subFkey_Function copies only entries 1 to 12 onto the footer buttons.
    ''' </summary>
    Public Fkey(24) As Boolean

    ''' <summary>
    ''' When True, leaving a box skips the checks, but Frmプリント範囲_Lost is still raised.
    ''' </summary>
    Public mblnChk_Cancel As Boolean = False
    ''' <summary>
    ''' Recomputed when a box is left and by sub全項目_Chk, and cleared by sub初期値_Set; the handlers of
    ''' Frmプリント範囲_Out can read it to decide whether to go on.
    ''' </summary>
    Public mblnERR_On As Boolean = False
    Public glngIni担当者 As Long
    Public gobjCommDB As clsCommDB
    Public mcnnMate As OracleConnection
    ''' <summary>
    ''' The settings dialog joins this name to gstrAPL_PATH to find the screen definition file.
    ''' </summary>
    Public mstr画面定義_File As String = ""

    ''' <summary>
    ''' These arrays are indexed by item or group number. Load reads gudt項目Data at 1, 3, 6, 9, 13
    ''' and 20 and the box data at 1, so they must be filled before the form loads.
    ''' </summary>
    Public gudtCommandData() As udtCommandData
    Public gudtチェックボックス項目Data() As udtボックス項目Data
    Public gudtラジオボックス項目Data() As udtボックス項目Data
    Public gudt項目Data() As udt項目Data

    Public txt店舗From As New NnsTextBox.NnsTextBox
    Public txt店舗To As New NnsTextBox.NnsTextBox
    Public txt日付From As New NnsTextBox.NnsTextBox
    Public txt日付To As New NnsTextBox.NnsTextBox
    Public txt部門From As New NnsTextBox.NnsTextBox
    Public txt部門To As New NnsTextBox.NnsTextBox
    Public txt商品From As New NnsTextBox.NnsTextBox
    Public txt商品To As New NnsTextBox.NnsTextBox
    Public txt委託From As New NnsTextBox.NnsTextBox
    Public txt委託To As New NnsTextBox.NnsTextBox
    Public txt年月日From As New NnsTextBox.NnsTextBox
    Public txt年月日To As New NnsTextBox.NnsTextBox

    Public grp1 As New GroupBox
    Public chk1_1 As New CheckBox
    Public chk1_2 As New CheckBox

    ' The items that have boxes: 1 store, 3 date, 6 department, 9 product, 13 code, 20 date.
    Private ReadOnly mint項目() As Integer = {1, 3, 6, 9, 13, 20}
    ''' <summary>
    ''' Indexed by item number. Only the six numbers in mint項目 hold boxes and the other slots stay
    ''' Nothing, so loops go through mint項目 instead of 0 to 23.
    ''' </summary>
    Private mtxtFrom(23) As NnsTextBox.NnsTextBox
    Private mtxtTo(23) As NnsTextBox.NnsTextBox
#End Region

#Region "コンストラクタ"
    Public Sub New()
        Me.Text = "価格変更確認表"
        Me.ClientSize = New Size(1000, 660)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.KeyPreview = True
        Me.BackColor = Color.FromArgb(224, 224, 224)

        ' Ties each pair of boxes to its item number so that one loop can treat all six pairs
        ' alike.
        mtxtFrom(1) = txt店舗From : mtxtTo(1) = txt店舗To
        mtxtFrom(3) = txt日付From : mtxtTo(3) = txt日付To
        mtxtFrom(6) = txt部門From : mtxtTo(6) = txt部門To
        mtxtFrom(9) = txt商品From : mtxtTo(9) = txt商品To
        mtxtFrom(13) = txt委託From : mtxtTo(13) = txt委託To
        mtxtFrom(20) = txt年月日From : mtxtTo(20) = txt年月日To

        For Each i As Integer In mint項目
            For Each txt As NnsTextBox.NnsTextBox In {mtxtFrom(i), mtxtTo(i)}
                ' The handlers are shared by every box and read this Tag to find the box's
                ' definition. Each box stays hidden until Load finds its item flagged.
                txt.Tag = i
                txt.Visible = False
                AddHandler txt.Enter, AddressOf subTxt_Enter
                AddHandler txt.Leave, AddressOf subTxt_Leave
                AddHandler txt.TextChanged, AddressOf subTxt_TextChanged
                Me.Controls.Add(txt)
            Next
        Next

        ' The group stays hidden unless the definition of group 1 has Flag 1.
        grp1.Visible = False
        grp1.Controls.Add(chk1_1)
        grp1.Controls.Add(chk1_2)
        AddHandler chk1_1.CheckedChanged, AddressOf subChk1_CheckedChanged
        AddHandler chk1_2.CheckedChanged, AddressOf subChk1_CheckedChanged
        Me.Controls.Add(grp1)

        ' The footer docks to the bottom; the entry boxes use the fixed positions from the
        ' definition.
        Me.Controls.Add(CntHP)
        Me.Controls.Add(CntFP)
    End Sub
#End Region

#Region "Load・Shown"
    Private Sub Frmプリント範囲_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Taken from the module so that Shift+F1 can change it for this screen.
        glngIni担当者 = mdlH0543MTA.glngIni担当者

        For Each i As Integer In mint項目
            With gudt項目Data(i)
                If .mintFlag = 1 Then
                    Dim lbl As New Label
                    lbl.Text = .mstrName.Trim
                    lbl.SetBounds(.mintPosX, .mintPosY + 3, 150, 24)
                    Me.Controls.Add(lbl)

                    ' A box is 11 pixels for each byte plus 16. With MaxByte 6 it is 82 wide, the
                    ' To box starts at PosX+272 and the ～ sign sits at PosX+242.
                    Dim intWidth As Integer = .mintNnsMaxByte * 11 + 16
                    mtxtFrom(i).SetBounds(.mintPosX + 150, .mintPosY, intWidth, 24)
                    mtxtTo(i).SetBounds(.mintPosX + 150 + intWidth + 40, .mintPosY, intWidth, 24)
                    ' With mintIndex 3, From gets tab 6 and To gets tab 7, so Tab moves through
                    ' the pairs in definition order.
                    mtxtFrom(i).TabIndex = .mintIndex * 2
                    mtxtTo(i).TabIndex = .mintIndex * 2 + 1
                    mtxtFrom(i).Visible = True
                    ' An item with one box shows only From; fnc項目_Chk then ignores To.
                    mtxtTo(i).Visible = (.mintToTxtFlag = 1)
                    If mtxtTo(i).Visible Then
                        Dim lblKara As New Label
                        lblKara.Text = "～"
                        lblKara.SetBounds(.mintPosX + 150 + intWidth + 10, .mintPosY + 3, 24, 24)
                        Me.Controls.Add(lblKara)
                    End If
                End If
                ' MaxByte is set on hidden boxes too.
                mtxtFrom(i).MaxByte = .mintNnsMaxByte
                mtxtTo(i).MaxByte = .mintNnsMaxByte
            End With
        Next

        With gudtチェックボックス項目Data(1)
            If .mintFlag = 1 Then
                grp1.Text = .mstrGbxNm
                grp1.SetBounds(.mintLocationX, .mintLocationY, .mintSizeWidth, .mintSizeHeight)
                chk1_1.Text = .mstrchkNm1
                chk1_1.SetBounds(.mintchkNm1_X, .mintchkNm1_Y, 200, 24)
                chk1_1.Visible = .mblnchkNm1Flag
                chk1_2.Text = .mstrchkNm2
                chk1_2.SetBounds(.mintchkNm2_X, .mintchkNm2_Y, 200, 24)
                chk1_2.Visible = .mblnchkNm2Flag
                grp1.Visible = True
            End If
        End With

        ' Runs after the layout so the boxes that are shown open with their initial values.
        Call sub初期値_Set()
    End Sub

    Private Sub Frmプリント範囲_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        RaiseEvent Frmプリント範囲_ShownGo()
    End Sub

    ''' <summary>
    ''' Every entry at its initial value, and box 1 of group 1 ticked as the definition says.
    ''' </summary>
    Private Sub sub初期値_Set()
        For Each i As Integer In mint項目
            ' InitFrom and InitTo are also the bounds in fnc値_Get, so each box starts at the edge
            ' of its allowed range.
            mtxtFrom(i).Text = CStr(gudt項目Data(i).mlngInitFrom)
            mtxtTo(i).Text = CStr(gudt項目Data(i).mlngInitTo)
        Next
        chk1_1.Checked = gudtチェックボックス項目Data(1).mblnchkNm1_Chk
        ' The second box always starts unticked, whatever the definition says.
        chk1_2.Checked = False
        mblnERR_On = False
    End Sub
#End Region

#Region "ファンクションキー"
    ''' <summary>
    ''' Enables each footer key as Fkey says.
    ''' </summary>
    Public Sub subFkey_Function()
        ' Only keys 1 to 12 have buttons. The Shift keys 13 to 24 are allowed or refused through
        ' Fkey alone.
        For n As Integer = 1 To 12
            CntFP.mbtnF(n).Enabled = Fkey(n)
        Next
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        If e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F12 Then
            e.Handled = True
            ' F5 gives 5 and Shift+F5 gives 5+12 = 17. Marking the key handled keeps it from
            ' reaching the focused box.
            subFkey_Out(e.KeyCode - Keys.F1 + 1 + If(e.Shift, 12, 0))
        End If
        MyBase.OnKeyDown(e)
    End Sub

    Private Sub CntFP_cntFP_Click(ByVal intFkey As Integer) Handles CntFP.cntFP_Click
        ' Clicks give only 1 to 12; the Shift keys come only from the keyboard.
        subFkey_Out(intFkey)
    End Sub

    ''' <summary>
    ''' F3 puts the entries back, Shift+F1 enters another staff number; every key that Fkey allows
    ''' is then handed on as Frmプリント範囲_Out. Keys other than F1 and F3 check the entries first.
    ''' </summary>
    Public Sub subFkey_Out(ByVal intFkey As Integer)
        ' A refused key does nothing at all, and no event is raised.
        If Fkey(intFkey) = False Then Exit Sub
        Select Case intFkey
            ' F1 passes straight on without any check.
            Case 1
            ' F3 resets the entries and clears the message before Frmプリント範囲_Out(3) is raised.
            Case 3
                Call sub初期値_Set()
                CntFP.mcntFPstrMsg = ""
                CntFP.cntsubFP_Disp(5)
                RaiseEvent Frmプリント範囲_Disp_New_Go()
            Case 13
                Call sub担当者_Set()
            ' Every other key runs the full check first. Frmプリント範囲_Out is raised whatever the
            ' result, so its handler must look at mblnERR_On.
            Case Else
                Call sub全項目_Chk()
        End Select
        RaiseEvent Frmプリント範囲_Out(intFkey)
    End Sub

    Private Sub sub担当者_Set()
        ' The current number is offered as the default. Cancel or a blank entry returns an empty
        ' string and leaves the number unchanged.
        Dim strTanto As String = InputBox("担当者番号を入力してください。", "担当者", Format(glngIni担当者, "0")).Trim
        If strTanto = "" Then Exit Sub
        ' The Like pattern repeats # once per character, so "123" must match "###". Signs,
        ' decimals and exponents that IsNumeric would accept are refused before the number is
        ' looked up in the master.
        If IsNumeric(strTanto) AndAlso strTanto Like New String("#"c, strTanto.Length) _
           AndAlso gobjTanto.fncTanto_Chk(gintIni会社, CLng(strTanto)) Then
            glngIni担当者 = CLng(strTanto)
            ' The header shows the number in five digits: 42 becomes 00042.
            CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            CntHP.mcntHP_Disp()
        Else
            MsgBox("担当者 " & strTanto & " は登録されていません。")
        End If
    End Sub
#End Region

#Region "入力チェック"
    Private Sub subTxt_Enter(ByVal sender As Object, ByVal e As EventArgs)
        Dim i As Integer = CInt(CType(sender, Control).Tag)
        ' Shows the item's guidance as soon as its box is entered.
        CntFP.mcntFPstrMsg = gudt項目Data(i).mstrMemo1.Trim
        CntFP.cntsubFP_Disp(5)
        RaiseEvent Frmプリント範囲_Got(gudt項目Data(i).mintIndex)
    End Sub

    Private Sub subTxt_Leave(ByVal sender As Object, ByVal e As EventArgs)
        Dim i As Integer = CInt(CType(sender, Control).Tag)
        If mblnChk_Cancel = False Then
            ' Only the box being left is reported, but the error flag is recomputed over every
            ' item, so fixing one box can clear it.
            If fnc項目_Chk(i) = False Then
                CntFP.mcntFPstrMsg = gudt項目Data(i).mstrMemo1.Trim
                CntFP.cntsubFP_Disp(5)
            End If
            mblnERR_On = Not fnc全項目_OK()
        End If
        RaiseEvent Frmプリント範囲_Lost(gudt項目Data(i).mintIndex)
    End Sub

    Private Sub subTxt_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent Frmプリント範囲_Txtchg(gudt項目Data(CInt(CType(sender, Control).Tag)).mintIndex)
    End Sub

    Private Sub subChk1_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Reports 1 for the first box of group 1 and 2 for the second.
        RaiseEvent Frmプリント範囲_Chk1Chg(If(sender Is chk1_1, 1, 2))
    End Sub

    ''' <summary>
    ''' Sets mblnERR_On from every shown item and shows the guidance of the first wrong one.
    ''' </summary>
    Private Sub sub全項目_Chk()
        ' Stops at the first wrong item in mint項目 order, so only that item's guidance is shown.
        mblnERR_On = False
        For Each i As Integer In mint項目
            If fnc項目_Chk(i) = False Then
                mblnERR_On = True
                CntFP.mcntFPstrMsg = gudt項目Data(i).mstrMemo1.Trim
                CntFP.cntsubFP_Disp(5)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs the same checks as sub全項目_Chk but shows no message and leaves the flag to its caller.
    ''' </summary>
    Private Function fnc全項目_OK() As Boolean
        For Each i As Integer In mint項目
            If fnc項目_Chk(i) = False Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' An item with Flag 1 holds numbers within InitFrom to InitTo, and From is not above To.
    ''' </summary>
    Private Function fnc項目_Chk(ByVal i As Integer) As Boolean
        Dim lngFrom, lngTo As Long
        With gudt項目Data(i)
            ' An item that is not shown always passes. To is checked only when its box is shown,
            ' so From 5 with To 3 fails but From 5 alone passes.
            If .mintFlag <> 1 Then Return True
            If fnc値_Get(i, mtxtFrom(i).Text, lngFrom) = False Then Return False
            If .mintToTxtFlag = 1 Then
                If fnc値_Get(i, mtxtTo(i).Text, lngTo) = False Then Return False
                If lngFrom > lngTo Then Return False
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' The entry as a number within the item's range; a date item (NoteFlag 2) also takes
    ''' yyyy/MM/dd.
    ''' </summary>
    Private Function fnc値_Get(ByVal i As Integer, ByVal strText As String, ByRef lngValue As Long) As Boolean
        Dim strValue As String = strText.Trim
        Dim dteValue As Date
        ' Only a date item is converted, and only when the whole entry parses as yyyy/MM/dd. That
        ' entry becomes its eight digits, and anything else goes to the digit check unchanged.
        If gudt項目Data(i).mintNoteFlag = 2 AndAlso
           Date.TryParseExact(strValue, "yyyy/MM/dd", Nothing, Globalization.DateTimeStyles.None, dteValue) Then
            strValue = Format(dteValue, "yyyyMMdd")
        End If
        ' Up to 18 digits always fits in a Long. An empty entry, a sign, a space or a nineteenth
        ' digit fails here, while "007" passes as 7.
        If strValue = "" OrElse strValue.Length > 18 OrElse Not strValue Like New String("#"c, strValue.Length) Then Return False
        lngValue = CLng(strValue)
        ' Both bounds are inclusive.
        Return lngValue >= gudt項目Data(i).mlngInitFrom AndAlso lngValue <= gudt項目Data(i).mlngInitTo
    End Function
#End Region

End Class
