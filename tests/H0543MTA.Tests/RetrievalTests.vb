Imports Oracle.DataAccess.Client

Public Class RetrievalTests

    ''' <summary>
    ''' The joins and column switches of gobjKAKHN: a price change whose product is missing from
    ''' the product master stays only with the outer join; the department name joins the department
    ''' master; a column switched off is not read; a failing query answers False.
    ''' </summary>
    <Fact>
    Public Sub KAKHN_JoinsAndColumnsFollowTheSwitches()
        subSeed()
        subSQL("INSERT INTO KAKHN VALUES (1, 1, 4909999999999, 9, 20260101, 1, 1, 1, 1, 1, 10, 0, 0, 0, 0)")
        Dim objKAKHN As New clsKAKHN
        objKAKHN.mcnnMate = New OracleConnection("User Id=h0543;Password=h0543;Data Source=localhost:5432/h0543")
        objKAKHN.mcnnMate.Open()
        objKAKHN.mobjcommDB = New clsCommDB
        Dim dtbTable As New DataTable
        With objKAKHN
            .mintKAISYA = 1
            .mblnSyohn_LeftJoin = True
            .mblnSyohn_Nm_Get = True
            .mblnBumon_Cd_Get = True
            .mblnJan_Where = True : .mlngJanS = 4909999999999 : .mlngJanE = 4909999999999
            Assert.True(.FncKAKHN_To_DataTable_Get(dtbTable))
            Assert.Equal(1, dtbTable.Rows.Count)
            Assert.Equal("0   9", dtbTable.Rows(0)("BUMON").ToString() & " " & CStr(dtbTable.Rows(0)("SNM")) & " " & dtbTable.Rows(0)("CD").ToString())

            .mblnSyohn_LeftJoin = False
            Assert.True(.FncKAKHN_To_DataTable_Get(dtbTable))
            Assert.Equal(0, dtbTable.Rows.Count)

            .mblnJan_Where = False
            .mblnBumon_Nm_Get = True
            .mblnBumon_Where = True : .mintBumonS = 20 : .mintBumonE = 20
            .mbln有効(7) = True
            dtbTable = New DataTable
            Assert.True(.FncKAKHN_To_DataTable_Get(dtbTable))
            Assert.Equal(24, dtbTable.Rows.Count)
            Assert.Equal({"日用品"}, dtbTable.AsEnumerable().Select(Function(r) CStr(r("BNM"))).Distinct().ToArray())
            Assert.True(dtbTable.Columns.Contains("DKIN"))
            Assert.False(dtbTable.Columns.Contains("UKIN"))

            .mcnnMate.Close()
            Assert.False(.FncKAKHN_To_DataTable_Get(dtbTable))
        End With
    End Sub

End Class
