''' <summary>
''' Checks the CSV, preview, printer, PDF and printer-choice outputs of the range screen. Each test
''' seeds the database with subSeed and plays keys and dialog answers through subRun. Steps run in
''' order; those made with fncAnswer or fncOn wait for the window they name, and a plain last step
''' runs only once the output step has returned, so it reads the final footer message. The program
''' has ended when subRun returns, so screen state is captured inside a step, while files, read as
''' Shift_JIS, and the print queue, read through lpstat, are checked afterwards.
''' </summary>
Public Class OutputTests

    <Fact>
    Public Sub F8_WritesCsvOfEveryRowSortedWithNames()
        subSeed()
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "h0543_all.csv")
        File.Delete(strFile)
        Dim strMsg As String = ""
        ' Ticking chk1_2 adds the second status to the default one, so rows of both FLAG values
        ' are written. The dialog is answered with the full path.
        subRun(Sub() gFrmプリント範囲.chk1_2.Checked = True,
               Sub() subKey(Keys.F8),
               fncAnswer(strFile),
               Sub() strMsg = gFrmプリント範囲.CntFP.mcntFPstrMsg)
        Dim strLine() As String = fncRead(strFile)
        Assert.Equal("価格変更確認表(H0543MTA)", strLine(0))
        Assert.Equal("店舗,店舗名称,部門,部門名称,商品,商品名称,コード,処理日,売上税区分,原価(抜),原価(込),税１売価(抜),税１売価(込),税１(%),税２売価(抜),税２売価(込),税２(%),処理,", strLine(2))
        ' There are three header lines plus 48 rows: 6 products × 2 stores × 4 months.
        Assert.Equal(3 + 48, strLine.Length)
        ' Rows come in store, department, product and date order. 100.5 is written with two
        ' decimals, and FLAG 0 shows as 未実行.
        Assert.Equal("1,本店,10,食品,4901000000001,商品1,1,2026/01/01,1,100.50,110.55,201,221,10,0,0,0,未実行", strLine(3))
        Assert.Equal("1,本店,10,食品,4901000000001,商品1,1,2026/02/01,1,100.50,110.55,201,221,10,0,0,0,実行済み", strLine(4))
        ' The last row (3 + 47) is store 2, department 20, product 6, April.
        Assert.Equal("2,駅前店,20,日用品,4901000000006,商品6,6,2026/04/01,1,100.50,110.55,206,226,10,0,0,0,実行済み", strLine(50))
        Assert.Equal("ＣＳＶ書出しが終了しました。", strMsg)
    End Sub

    ''' <summary>
    ''' F8 with the entries given, answering the dialog with strFile; the CSV's rows.
    ''' </summary>
    Private Function fncCSV_Rows(ByVal strFile As String, ByVal actEntry As Action) As String()
        ' Deleting first lets File.Exists show whether this run wrote the file. No file gives an
        ' empty array, which then fails the row comparison.
        File.Delete(strFile)
        subRun(actEntry, Sub() subKey(Keys.F8), fncAnswer(strFile))
        If Not File.Exists(strFile) Then Return {}
        ' Skips the three header lines and keeps fields 0–7 (store to date) plus field 17
        ' (status). For example, the first data row becomes
        ' "1,本店,10,食品,4901000000001,商品1,1,2026/01/01,未実行".
        Return fncRead(strFile).Skip(3).Select(Function(l) String.Join(",", l.Split(","c).Take(8)) & "," & l.Split(","c)(17)).ToArray()
    End Function

    <Fact>
    Public Sub F8_NarrowsToTheRangesAndStatus()
        subSeed()
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "h0543_range.csv")
        Dim strRow() As String = fncCSV_Rows(strFile,
            Sub()
                With gFrmプリント範囲
                    .txt店舗From.Text = "2" : .txt店舗To.Text = "2"
                    .txt部門From.Text = "20" : .txt部門To.Text = "20"
                    ' Store 2, department 20 and only the executed status leave even products 2, 4
                    ' and 6 in February and April: six rows.
                    .chk1_1.Checked = False : .chk1_2.Checked = True
                End With
            End Sub)
        Assert.Equal({"2,駅前店,20,日用品,4901000000002,商品2,2,2026/02/01,実行済み",
                      "2,駅前店,20,日用品,4901000000002,商品2,2,2026/04/01,実行済み",
                      "2,駅前店,20,日用品,4901000000004,商品4,4,2026/02/01,実行済み",
                      "2,駅前店,20,日用品,4901000000004,商品4,4,2026/04/01,実行済み",
                      "2,駅前店,20,日用品,4901000000006,商品6,6,2026/02/01,実行済み",
                      "2,駅前店,20,日用品,4901000000006,商品6,6,2026/04/01,実行済み"}, strRow)

        ' subReset builds a new range screen on each run, so the first call's entries do not carry
        ' over.
        strRow = fncCSV_Rows(strFile,
            Sub()
                With gFrmプリント範囲
                    ' Products 1–3 and codes 3–5 meet only at product 3.
                    .txt商品From.Text = "4901000000001" : .txt商品To.Text = "4901000000003"
                    .txt委託From.Text = "3" : .txt委託To.Text = "5"
                    ' The To date is accepted without slashes. February (executed) and March (not
                    ' executed) fall in range, and both statuses are ticked, giving 2 stores × 2
                    ' dates.
                    .txt年月日From.Text = "2026/02/01" : .txt年月日To.Text = "20260301"
                    .chk1_2.Checked = True
                End With
            End Sub)
        Assert.Equal({"1,本店,10,食品,4901000000003,商品3,3,2026/02/01,実行済み",
                      "1,本店,10,食品,4901000000003,商品3,3,2026/03/01,未実行",
                      "2,駅前店,10,食品,4901000000003,商品3,3,2026/02/01,実行済み",
                      "2,駅前店,10,食品,4901000000003,商品3,3,2026/03/01,未実行"}, strRow)
    End Sub

    <Fact>
    Public Sub StoreLock_ReadsOnlyStore0()
        subSeed()
        ' With this SNAME row added, the only row read is the store-0 one, even with txt店舗From set
        ' to 1.
        subSQL("INSERT INTO SNAME VALUES (1, 999, 40, '店舗照会', 1)")
        subSQL("INSERT INTO KAKHN VALUES (1, 0, 4901000000001, 1, 20260101, 1, 1, 1, 1, 1, 10, 0, 0, 0, 0)")
        Dim strRow() As String = fncCSV_Rows(Path.Combine(Path.GetTempPath(), "h0543_lock.csv"), Sub() gFrmプリント範囲.txt店舗From.Text = "1")
        ' The store name is empty because TENPO has no store 0.
        Assert.Equal({"0,,10,食品,4901000000001,商品1,1,2026/01/01,未実行"}, strRow)
    End Sub

    <Fact>
    Public Sub NoRowsShowsMessage15_CancelShowsMessage20()
        subSeed()
        ' A From date past every seeded date leaves no rows. The driver reads the resulting
        ' message box into mlstMsg and closes it.
        subRun(Sub() gFrmプリント範囲.txt年月日From.Text = "20300101", Sub() subKey(Keys.F8))
        Assert.Equal({"該当するデータがありません。"}, mlstMsg.ToArray())

        Dim strMsg As String = ""
        ' fncOn("*") waits for any window above the range screen, here F7's file dialog, and
        ' presses its cancel button.
        subRun(Sub() subKey(Keys.F7),
               fncOn("*", Sub() CType(fncTop().CancelButton, Button).PerformClick()),
               Sub() strMsg = gFrmプリント範囲.CntFP.mcntFPstrMsg)
        Assert.Equal("キャンセルしました。", strMsg)
    End Sub

    <Fact>
    Public Sub F5_ShowsEveryPageInPreview()
        subSeed()
        Dim strState As String = ""
        subRun(Sub() gFrmプリント範囲.chk1_2.Checked = True,
               Sub() subKey(Keys.F5),
               fncOn("mFrmRptPrint", Sub()
                   Dim frm As Form = fncTop()
                   Dim ppc As PrintPreviewControl = CType(fncFind(frm, Function(c) TypeOf c Is PrintPreviewControl), PrintPreviewControl)
                   Dim nud As NumericUpDown = CType(fncFind(frm, Function(c) TypeOf c Is NumericUpDown), NumericUpDown)
                   ' One page shown, as wide as the preview less its scroll bar and padding.
                   strState = frm.GetType().Name & " " & gintPrintType & " " & nud.Maximum & " " & (ppc.Document IsNot Nothing) &
                              " " & ppc.Rows & " " & CInt(ppc.Zoom * 1169 + SystemInformation.VerticalScrollBarWidth + 16 - ppc.ClientSize.Width)
                   frm.Close()
               End Sub))
        ' The page count of 2 agrees with the two page objects in the PDF test. The last figure is
        ' zero when the page exactly fills the preview's width.
        Assert.Equal("mFrmRptPrint 1 2 True 0 0", strState)
    End Sub

    <Fact>
    Public Sub F6_PrintsOnThePrinterQueue()
        subSeed()
        ' Counting before printing lets the later count show exactly one new job.
        Dim intJobs As Integer = fncCompletedJobs()
        Dim strMsg As String = ""
        subRun(Sub() subKey(Keys.F6), Sub() strMsg = gFrmプリント範囲.CntFP.mcntFPstrMsg)
        Assert.Equal("印字が終了しました。", strMsg)
        ' The queue completes the job after the program returns, so this polls up to 50 × 200 ms.
        For i As Integer = 1 To 50
            If fncCompletedJobs() > intJobs Then Exit For
            Threading.Thread.Sleep(200)
        Next
        Assert.Equal(intJobs + 1, fncCompletedJobs())
    End Sub

    Private Function fncCompletedJobs() As Integer
        ' Lists the completed jobs of the PDF queue, one per line.
        Dim psi As New Diagnostics.ProcessStartInfo("lpstat", "-W completed -o PDF") With {.RedirectStandardOutput = True, .UseShellExecute = False}
        Using prc As Diagnostics.Process = Diagnostics.Process.Start(psi)
            Dim strOut As String = prc.StandardOutput.ReadToEnd()
            prc.WaitForExit()
            Return strOut.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Length
        End Using
    End Function

    <Fact>
    Public Sub F7_WritesThePagesAsPdf()
        subSeed()
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "h0543.pdf")
        File.Delete(strFile)
        Dim strMsg As String = ""
        subRun(Sub() gFrmプリント範囲.chk1_2.Checked = True,
               Sub() subKey(Keys.F7),
               fncAnswer(Path.Combine(Path.GetTempPath(), "h0543")),
               Sub() strMsg = gFrmプリント範囲.CntFP.mcntFPstrMsg)
        Dim strPdf As String = File.ReadAllText(strFile, Text.Encoding.ASCII)
        Assert.StartsWith("%PDF", strPdf)
        ' \b keeps "/Pages" from matching, so only page objects are counted.
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(strPdf, "/Type\s*/Page\b").Count)
        Assert.Equal("ＰＤＦ書出しが終了しました。", strMsg)
    End Sub

    <Fact>
    Public Sub ShiftF5_ChoosesThePrinter()
        subSeed()
        Dim strHeader As String = ""
        ' The settings window is accepted with its preselected choice. That choice is expected to
        ' appear in header item 11 and gstrPrinterNm, and to be saved in the definition XML that
        ' subReset deletes.
        subRun(Sub() subKey(Keys.F5 Or Keys.Shift),
               fncOn("FrmH0543MTA_設定", Sub() CType(fncTop().AcceptButton, Button).PerformClick()),
               Sub() strHeader = gFrmプリント範囲.CntHP.mcntHP_NAME(11) & " " & gstrPrinterNm)
        Assert.Equal("PDF PDF", strHeader)
        Assert.Contains("<Xmlプリンター>PDF</Xmlプリンター>", String.Join("", fncRead(Path.Combine(gstrDir, "INI", "H0543MTA_価格変更確認.xml"))))
    End Sub

End Class
