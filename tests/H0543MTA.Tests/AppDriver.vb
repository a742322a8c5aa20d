Imports System.Linq
Imports System.Reflection
Imports Oracle.DataAccess.Client

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program as its Sub Main does, with the steps of a script played one a timer tick
''' inside its message loops, so that a step may open a modal window that a later step answers.
''' Message boxes are read into mlstMsg and closed; F1 ends the program when the steps run out.
''' </summary>
Public Module AppDriver

    ' The program reads its INI folder beside the process's executable, here the test host.
    Public ReadOnly gstrDir As String = Application.StartupPath
    Private mqueSteps As Queue(Of Action)
    Public mlstMsg As New List(Of String)
    Private mexStep As Exception
    Private mintRunning As Integer
    Private mswRun As Diagnostics.Stopwatch
    Private mdicWait As New Dictionary(Of Action, String)

    ''' <summary>
    ''' Fresh shared objects, settings and screen definition, as on a first start.
    ''' </summary>
    Public Sub subReset()
        gobjCommDB = New clsCommDB : gobjSNAME = New clsSNAME : gobjSystm = New clsSYSTM
        gobjTenpo = New clsTENPO : gobjTanto = New clsTANTO : gobjSyohn = New clsSYOHN
        gobjTaxmf = New clsTAXMF : gobjKAKHN = New clsKAKHN : gFrmMs_Get = New clsFrmMs_Get
        gFrmプリント範囲 = New Frmプリント範囲
        mcnnMate = New OracleConnection : gdtbMain = New DataTable
        gstrPrinterNm = ""
        mlstMsg.Clear()
        mexStep = Nothing
        mintRunning = 0
        mswRun = Diagnostics.Stopwatch.StartNew()
        Directory.CreateDirectory(Path.Combine(gstrDir, "INI"))
        File.Delete(Path.Combine(gstrDir, "INI", "H0543MTA_価格変更確認.xml"))
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "INI", "H0543MTA_初期設定.xml"),
                  Path.Combine(gstrDir, "INI", "H0543MTA_初期設定.xml"), True)
    End Sub

    Public Sub subRun(ByVal ParamArray stepList() As Action)
        Dim exError As Exception = Nothing
        Dim thr As New Threading.Thread(
            Sub()
                Try
                    subReset()
                    mqueSteps = New Queue(Of Action)(stepList)
                    Using tmr As New Timer With {.Interval = 200}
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
        If mexStep IsNot Nothing Then Throw New Exception("step failed", mexStep)
    End Sub

    Private Sub subTick(ByVal sender As Object, ByVal e As EventArgs)
        Dim frm As Form = fncTop()
        If frm Is Nothing OrElse gFrmプリント範囲 Is Nothing OrElse Not gFrmプリント範囲.Visible Then Exit Sub
        If mswRun.Elapsed.TotalSeconds > 40 Then
            ' Stuck: record it, drop the steps and close the windows from the top.
            If mexStep Is Nothing Then mexStep = New TimeoutException("steps left: " & mqueSteps.Count)
            mqueSteps.Clear()
        End If
        If frm.GetType().Name = "MessageBoxForm" Then
            mlstMsg.Add(CStr(frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)))
            frm.Close()
        ElseIf mqueSteps.Count > 0 Then
            ' A step waits for the window it names: by default the range screen, "*" any other.
            Dim strWait As String = ""
            If mdicWait.ContainsKey(mqueSteps.Peek()) Then strWait = mdicWait(mqueSteps.Peek())
            ' A step on the range screen also waits until the steps before it have returned.
            If strWait = "" AndAlso (frm IsNot gFrmプリント範囲 OrElse mintRunning > 0) Then Exit Sub
            If strWait = "*" AndAlso frm Is gFrmプリント範囲 Then Exit Sub
            If strWait <> "" AndAlso strWait <> "*" AndAlso frm.GetType().Name <> strWait Then Exit Sub
            Dim actStep As Action = mqueSteps.Dequeue()
            mintRunning += 1
            ' Run from the message queue: a timer does not tick again while its own handler runs.
            gFrmプリント範囲.BeginInvoke(
                Sub()
                    Try
                        actStep()
                    Catch ex As Exception
                        If mexStep Is Nothing Then mexStep = ex
                    End Try
                    mintRunning -= 1
                End Sub)
        ElseIf frm Is gFrmプリント範囲 AndAlso mintRunning = 0 Then
            gFrmプリント範囲.BeginInvoke(Sub() subKey(Keys.F1))
        Else
            frm.Close()
        End If
    End Sub

    ''' <summary>
    ''' The window on top: the last one opened and shown, or the active one where that is not
    ''' listed (the file dialog). Mono's print controller leaves its status form open but hidden.
    ''' </summary>
    Public Function fncTop() As Form
        Dim frm As Form = Nothing
        For Each f As Form In Application.OpenForms
            If f.Visible Then frm = f
        Next
        Dim frmActive As Form = Form.ActiveForm
        If frmActive IsNot Nothing AndAlso frmActive.Visible AndAlso Not Application.OpenForms.Cast(Of Form).Contains(frmActive) Then Return frmActive
        Return frm
    End Function

    ''' <summary>
    ''' A step that waits until the window on top is of that class ("*": any but the range screen).
    ''' </summary>
    Public Function fncOn(ByVal strForm As String, ByVal actStep As Action) As Action
        mdicWait(actStep) = strForm
        Return actStep
    End Function

    Public Function fncAnswer(ByVal strText As String) As Action
        Return fncOn("*", Sub() subAnswer(strText))
    End Function

    ''' <summary>
    ''' A key pressed on the range screen.
    ''' </summary>
    Public Sub subKey(ByVal key As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(gFrmプリント範囲, {New KeyEventArgs(key)})
    End Sub

    ''' <summary>
    ''' Answers the window on top: the text goes into its file name box or its entry box, then its
    ''' accept button is pressed.
    ''' </summary>
    Public Sub subAnswer(ByVal strText As String)
        Dim frm As Form = fncTop()
        Dim ctlBox As Control = fncFind(frm, Function(c) TypeOf c Is ComboBox AndAlso c.Text.Contains("_" & gstrPGMID & "."))
        If ctlBox Is Nothing Then ctlBox = fncFind(frm, Function(c) TypeOf c Is TextBox)
        ctlBox.Text = strText
        CType(frm.AcceptButton, Button).PerformClick()
    End Sub

    Public Function fncFind(ByVal ctlParent As Control, ByVal fncMatch As Func(Of Control, Boolean)) As Control
        For Each c As Control In ctlParent.Controls
            If fncMatch(c) Then Return c
            Dim ctlFound As Control = fncFind(c, fncMatch)
            If ctlFound IsNot Nothing Then Return ctlFound
        Next
        Return Nothing
    End Function

    Public Sub subSQL(ByVal strSQL As String)
        Using cnn As New OracleConnection("User Id=h0543;Password=h0543;Data Source=localhost:5432/h0543")
            cnn.Open()
            Call New OracleCommand(strSQL, cnn).ExecuteNonQuery()
        End Using
    End Sub

End Module
