''' <summary>
''' The footer of the range screen: the message line, the progress bar and the keys F1 to F12.
''' cntsubFP_Disp(1) redraws the keys, (5) the message, (6) the progress bar.
''' </summary>
Public Class cntFooterPanel
    Inherits UserControl

    ''' <summary>
    ''' Raised with the clicked key number, 1 to 12.
    ''' </summary>
    Public Event cntFP_Click(ByVal intFkey As Integer)

    ''' <summary>
    ''' Sized 0 to 24 alongside Fkey, but only entries 1 to 12 are drawn.
    ''' </summary>
    Public mcntFPintF_FUNC(24) As Boolean
    Public mcntFPstrL_NAME(24) As String
    Public mcntFPstrB_NAME(24) As String
    Public mcntFPcolBColor(24) As Color
    Public mcntFPcolFColor(24) As Color
    Public mcntFPstrMsg As String = ""
    Public mcntFPintPbar(1) As Integer          '(0) 最大値 (1) 現在値

    Public mbtnF(12) As Button
    Private mlblMsg As New Label
    Private mpbrBar As New ProgressBar

    ''' <summary>
    ''' A key that the mouse presses without taking the focus from the entry box.
    ''' </summary>
    Private Class FkeyButton
        Inherits Button
        Public Sub New()
            ' Clicking leaves the focus in the entry box, so its Leave checks do not run just
            ' because a key was clicked.
            SetStyle(ControlStyles.Selectable, False)
        End Sub
    End Class

    Public Sub New()
        Me.Dock = DockStyle.Bottom
        Me.Height = 96
        mlblMsg.SetBounds(10, 4, 700, 24)
        mlblMsg.ForeColor = Color.Red
        mpbrBar.SetBounds(720, 4, 270, 20)
        Me.Controls.Add(mlblMsg)
        Me.Controls.Add(mpbrBar)
        For n As Integer = 1 To 12
            mbtnF(n) = New FkeyButton
            ' Keys are 80 pixels apart with an extra 10 after every group of four: F5 starts at
            ' 10+320+10 = 340.
            mbtnF(n).SetBounds(10 + (n - 1) * 80 + ((n - 1) \ 4) * 10, 36, 76, 50)
            mbtnF(n).Tag = n
            AddHandler mbtnF(n).Click, AddressOf subFkey_Click
            Me.Controls.Add(mbtnF(n))
        Next
        mcntFP_Init()
    End Sub

    Private Sub subFkey_Click(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent cntFP_Click(CInt(CType(sender, Button).Tag))
    End Sub

    ''' <summary>
    ''' Resets every key, the message and the progress bar, then redraws all three.
    ''' </summary>
    Public Sub mcntFP_Init()
        For n As Integer = 0 To 24
            mcntFPintF_FUNC(n) = False
            mcntFPstrL_NAME(n) = ""
            mcntFPstrB_NAME(n) = ""
            mcntFPcolBColor(n) = SystemColors.Control
            mcntFPcolFColor(n) = SystemColors.ControlText
        Next
        mcntFPstrMsg = ""
        mcntFPintPbar(0) = 0
        mcntFPintPbar(1) = 0
        cntsubFP_Disp(1)
        cntsubFP_Disp(5)
        cntsubFP_Disp(6)
    End Sub

    Public Sub cntsubFP_Disp(ByVal intMode As Integer)
        Select Case intMode
            Case 1
                For n As Integer = 1 To 12
                    With mbtnF(n)
                        .Visible = mcntFPintF_FUNC(n)
                        .Text = mcntFPstrL_NAME(n) & vbCrLf & mcntFPstrB_NAME(n)
                        .BackColor = mcntFPcolBColor(n)
                        .ForeColor = mcntFPcolFColor(n)
                    End With
                Next
            Case 5
                mlblMsg.Text = mcntFPstrMsg
            Case 6
                ' ProgressBar rejects a Value outside 0 to Maximum, so both values are clamped: a
                ' current value of 150 against a maximum of 100 shows 100, and a negative one
                ' shows 0.
                mpbrBar.Maximum = Math.Max(0, mcntFPintPbar(0))
                mpbrBar.Value = Math.Min(Math.Max(0, mcntFPintPbar(1)), mpbrBar.Maximum)
        End Select
    End Sub

End Class
