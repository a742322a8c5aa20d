Public Class StartTests

    <Fact>
    Public Sub Start_ShowsRangeScreen()
        Dim strHeader As String = ""
        subRun(Sub()
                   strHeader = gFrmプリント範囲.CntHP.mcntHP_NAME(0)
               End Sub)
        Assert.Equal("価格変更確認表", strHeader)
    End Sub

End Class
