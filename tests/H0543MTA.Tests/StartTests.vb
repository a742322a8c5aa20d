''' <summary>
''' Checks the range screen at start-up and its entry handling: header and visible fields, the staff
''' change, F3's reset and the entry checks. Each test seeds with subSeed. Screen state is read
''' inside a step, because the program ends once the steps run out, and is asserted after subRun
''' returns.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub Start_ShowsRangeScreenAndWritesDefinition()
        subSeed()
        Dim strState As String = ""
        subRun(Sub()
                   With gFrmプリント範囲
                       strState = String.Join(",", .CntHP.mcntHP_NAME(0), .CntHP.mcntHP_NAME(1), .CntHP.mcntHP_NAME(8),
                                              .txt店舗To.Visible, .txt部門To.Visible, .txt商品To.Visible, .txt委託To.Visible,
                                              .txt年月日To.Visible, .txt日付From.Visible, .chk1_1.Text, .chk1_1.Checked,
                                              .chk1_2.Text, .chk1_2.Checked, .CntFP.mbtnF(1).Visible, .CntFP.mbtnF(3).Visible,
                                              .CntFP.mbtnF(8).Text.Replace(vbCrLf, " "))
                   End With
               End Sub)
        ' The staff appears five digits wide. Only chk1_1 starts ticked, the single-date box is
        ' hidden, and F3's button is not visible.
        Assert.Equal("価格変更確認表,H0543MTA,00001,True,True,True,True,True,False,未実行,True,実行済み,False,True,False,F8 ＣＳＶ", strState)
        ' subReset deletes the definition file, so its presence shows that start-up wrote it.
        Assert.True(File.Exists(Path.Combine(gstrDir, "INI", "H0543MTA_価格変更確認.xml")))
    End Sub

    <Fact>
    Public Sub ShiftF1_ChangesStaffCheckedInMaster_AndF1KeepsIt()
        subSeed()
        Dim strStaff As String = "", strRefused As String = ""
        ' Staff 123 is seeded in TANTO and shows as 00123. Staff 999 is not, so it is refused with
        ' a message box and the header keeps 00123.
        subRun(Sub() subKey(Keys.F1 Or Keys.Shift),
               fncAnswer("123"),
               Sub() strStaff = gFrmプリント範囲.CntHP.mcntHP_NAME(8),
               Sub() subKey(Keys.F1 Or Keys.Shift),
               fncAnswer("999"),
               Sub() strRefused = gFrmプリント範囲.CntHP.mcntHP_NAME(8) & " " & String.Join("", mlstMsg))
        Assert.Equal("00123", strStaff)
        Assert.Equal("00123 担当者 999 は登録されていません。", strRefused)
        ' The accepted staff is saved to the settings file that subReset copied in.
        Dim strSettings As String = String.Join("", fncRead(Path.Combine(gstrDir, "INI", "H0543MTA_初期設定.xml")))
        Assert.Contains("<Xml担当者>00123</Xml担当者>", strSettings)
    End Sub

    <Fact>
    Public Sub F3_PutsEntriesBack()
        subSeed()
        Dim strState As String = ""
        ' Wrong and changed entries plus an F5 with an error, so that F3 has something to put
        ' back.
        subRun(Sub()
                   gFrmプリント範囲.txt店舗From.Text = "x"
                   gFrmプリント範囲.txt年月日To.Text = "20260101"
                   gFrmプリント範囲.chk1_1.Checked = False
                   gFrmプリント範囲.chk1_2.Checked = True
                   subKey(Keys.F5)
               End Sub,
               Sub() subKey(Keys.F3),
               Sub()
                   With gFrmプリント範囲
                       strState = String.Join(",", .txt店舗From.Text, .txt年月日To.Text, .chk1_1.Checked, .chk1_2.Checked, .mblnERR_On)
                   End With
               End Sub)
        ' F3 restores the defaults: store From 0, date To 99999999, only chk1_1 ticked and no
        ' error flag.
        Assert.Equal("0,99999999,True,False,False", strState)
    End Sub

    ''' <summary>
    ''' A wrong entry shows its guidance on leaving and holds mblnERR_On until it is right; F5
    ''' then answers message 17, as with neither status box ticked.
    ''' </summary>
    <Fact>
    Public Sub EntryChecks_ShowGuidanceAndStopOutput()
        subSeed()
        Dim lstState As New List(Of String)
        ' Focusing the box, typing, then moving focus to chk1_1 makes the box's leave check run.
        ' The error flag and footer message are recorded afterwards.
        Dim subEnter = Sub(txt As Control, strText As String)
                           txt.Focus()
                           txt.Text = strText
                           gFrmプリント範囲.chk1_1.Focus()
                           lstState.Add(gFrmプリント範囲.mblnERR_On & " " & gFrmプリント範囲.CntFP.mcntFPstrMsg)
                       End Sub
        subRun(Sub()
                   ' With department To at 10, the later From of 20 exceeds it and is refused.
                   gFrmプリント範囲.txt部門To.Text = "10"
                   subEnter(gFrmプリント範囲.txt店舗From, "1a")
               End Sub,
               Sub() subEnter(gFrmプリント範囲.txt部門From, "20"),
               Sub() subEnter(gFrmプリント範囲.txt店舗From, "1"),
               Sub() subEnter(gFrmプリント範囲.txt部門From, "10"),
               Sub() subEnter(gFrmプリント範囲.txt年月日From, "2026/02/01"),
               Sub() subEnter(gFrmプリント範囲.txt年月日To, "2026/13/01"),
               Sub() subEnter(gFrmプリント範囲.txt年月日To, "20260301"),
               Sub()
                   ' 100000 is past the five-digit range the guidance gives. Then, with both
                   ' status boxes unticked, F8 shows the same message without raising the flag.
                   gFrmプリント範囲.txt店舗To.Text = "100000"
                   subKey(Keys.F5)
                   lstState.Add(gFrmプリント範囲.mblnERR_On & " " & gFrmプリント範囲.CntFP.mcntFPstrMsg)
                   gFrmプリント範囲.txt店舗To.Text = "2"
                   gFrmプリント範囲.chk1_1.Checked = False
                   subKey(Keys.F8)
                   lstState.Add(gFrmプリント範囲.mblnERR_On & " " & gFrmプリント範囲.CntFP.mcntFPstrMsg)
               End Sub)
        Assert.Equal({"True 店舗を設定してください。　０－９９９９９",
                      "True 部門を設定してください。　０－９９９９",
                      "True 店舗を設定してください。　０－９９９９９",
                      "False 部門を設定してください。　０－９９９９",
                      "False 処理日付を設定してください。",
                      "True 処理日付を設定してください。",
                      "False 処理日付を設定してください。",
                      "True 入力に誤りがあります。確認してください。",
                      "False 入力に誤りがあります。確認してください。"}, lstState.ToArray())
        ' None of these errors opened a message box; all of them went to the footer.
        Assert.Empty(mlstMsg)
    End Sub

End Class
