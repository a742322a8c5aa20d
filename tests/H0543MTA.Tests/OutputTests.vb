Public Class OutputTests

    <Fact>
    Public Sub F8_WritesCsvOfEveryRowSortedWithNames()
        subSeed()
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "h0543_all.csv")
        File.Delete(strFile)
        Dim strMsg As String = ""
        subRun(Sub() gFrmプリント範囲.chk1_2.Checked = True,
               Sub() subKey(Keys.F8),
               Sub() subAnswer(strFile),
               Sub() strMsg = gFrmプリント範囲.CntFP.mcntFPstrMsg)
        Dim strLine() As String = fncRead(strFile)
        Assert.Equal("価格変更確認表(H0543MTA)", strLine(0))
        Assert.Equal("店舗,店舗名称,部門,部門名称,商品,商品名称,コード,処理日,売上税区分,原価(抜),原価(込),税１売価(抜),税１売価(込),税１(%),税２売価(抜),税２売価(込),税２(%),処理,", strLine(2))
        Assert.Equal(3 + 48, strLine.Length)
        Assert.Equal("1,本店,10,食品,4901000000001,商品1,1,2026/01/01,1,100.50,110.55,201,221,10,0,0,0,未実行", strLine(3))
        Assert.Equal("1,本店,10,食品,4901000000001,商品1,1,2026/02/01,1,100.50,110.55,201,221,10,0,0,0,実行済み", strLine(4))
        Assert.Equal("2,駅前店,20,日用品,4901000000006,商品6,6,2026/04/01,1,100.50,110.55,206,226,10,0,0,0,実行済み", strLine(50))
        Assert.Equal("ＣＳＶ書出しが終了しました。", strMsg)
    End Sub

End Class
