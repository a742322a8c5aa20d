Imports System.Reflection
Imports Oracle.DataAccess.Client

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program as its Sub Main does, with the steps of a script played one a timer tick
''' inside its message loops, so that a step may open a modal window that a later step answers.
''' </summary>
Public Module AppDriver

    ' The program reads its INI folder beside the process's executable, here the test host.
    Public ReadOnly gstrDir As String = Application.StartupPath
    Private mqueSteps As Queue(Of Action)
    Public mlstMsg As New List(Of String)

    ''' <summary>
    ''' Fresh shared objects, settings and screen definition, as on a first start.
    ''' </summary>
    Public Sub subReset()
        gobjCommDB = New clsCommDB : gobjSNAME = New clsSNAME : gobjSystm = New clsSYSTM
        gobjTenpo = New clsTENPO : gobjTanto = New clsTANTO : gobjSyohn = New clsSYOHN
        gobjTaxmf = New clsTAXMF : gobjKAKHN = New clsKAKHN : gFrmMs_Get = New clsFrmMs_Get
        gFrmプリント範囲 = New Frmプリント範囲
        mcnnMate = New OracleConnection : gdtbMain = New DataTable
        mlstMsg.Clear()
        File.Delete(Path.Combine(gstrDir, "INI", "H0543MTA_価格変更確認.xml"))
        Directory.CreateDirectory(Path.Combine(gstrDir, "INI"))
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "INI", "H0543MTA_初期設定.xml"), Path.Combine(gstrDir, "INI", "H0543MTA_初期設定.xml"), True)
    End Sub

    ''' <summary>
    ''' Starts the program and plays the steps; F1 ends it when the steps run out.
    ''' </summary>
    Public Sub subRun(ByVal ParamArray stepList() As Action)
        Dim exError As Exception = Nothing
        Dim thr As New Threading.Thread(
            Sub()
                Try
                    subReset()
                    mqueSteps = New Queue(Of Action)(stepList)
                    Using tmr As New Timer With {.Interval = 150}
                        AddHandler tmr.Tick, AddressOf subTick
                        tmr.Start()
                        mFrmH0543MTA.Main()
                    End Using
                Catch ex As Exception
                    exError = ex
                End Try
            End Sub)
        thr.SetApartmentState(Threading.ApartmentState.STA)
        thr.Start()
        thr.Join()
        If exError IsNot Nothing Then Throw New Exception("run failed", exError)
    End Sub

    Private Sub subTick(ByVal sender As Object, ByVal e As EventArgs)
        Dim frm As Form = Nothing
        For Each f As Form In Application.OpenForms
            frm = f
        Next
        If frm Is Nothing OrElse gFrmプリント範囲 Is Nothing OrElse Not gFrmプリント範囲.Visible Then Exit Sub
        If frm.GetType().Name = "MessageBoxForm" Then
            mlstMsg.Add(CStr(frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)))
            frm.Close()
            Exit Sub
        End If
        If mqueSteps.Count > 0 Then
            mqueSteps.Dequeue()()
        ElseIf frm Is gFrmプリント範囲 Then
            subKey(Keys.F1)
        End If
    End Sub

    ''' <summary>
    ''' A key pressed on the range screen.
    ''' </summary>
    Public Sub subKey(ByVal key As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(gFrmプリント範囲, {New KeyEventArgs(key)})
    End Sub

    Public Sub subSQL(ByVal strSQL As String)
        Using cnn As New OracleConnection("User Id=h0543;Password=h0543;Data Source=localhost:5432/h0543")
            cnn.Open()
            Call New OracleCommand(strSQL, cnn).ExecuteNonQuery()
        End Using
    End Sub

End Module
