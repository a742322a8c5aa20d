''' <summary>
''' Price changes of two stores and two departments, both statuses: stores 1 and 2, products
''' 4901000000001 to 4901000000006 (odd ones department 10, even ones 20, code = product number),
''' dates 20260101 to 20260401 with FLAG 0 on January and March, 1 on February and April.
''' </summary>
Public Module TestData

    Public Sub subSeed()
        For Each strTable As String In {"KAKHN", "SYOHN", "BUMON", "TENPO", "TANTO", "SNAME", "SYSTM"}
            subSQL("DELETE FROM " & strTable)
        Next
        subSQL("INSERT INTO TENPO VALUES (1, 1, '本店'), (1, 2, '駅前店')")
        subSQL("INSERT INTO BUMON VALUES (1, 10, '食品'), (1, 20, '日用品')")
        subSQL("INSERT INTO TANTO VALUES (1, 123, '山田')")
        subSQL("INSERT INTO SYSTM VALUES (1, 4, 20)")
        For p As Integer = 1 To 6
            subSQL("INSERT INTO SYOHN VALUES (1, " & (4901000000000L + p) & ", '商品" & p & "', " & If(p Mod 2 = 1, 10, 20) & ")")
            For t As Integer = 1 To 2
                For m As Integer = 1 To 4
                    subSQL("INSERT INTO KAKHN VALUES (1, " & t & ", " & (4901000000000L + p) & ", " & p & ", 2026" & m.ToString("00") & "01, 1, " &
                           "100.5, 110.55, " & (200 + p) & ", " & (220 + p) & ", 10, 0, 0, 0, " & (1 - m Mod 2) & ")")
                Next
            Next
        Next
    End Sub

    Public Function fncRead(ByVal strFile As String) As String()
        Return File.ReadAllLines(strFile, Text.Encoding.GetEncoding("Shift_JIS"))
    End Function

End Module
