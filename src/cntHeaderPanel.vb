''' <summary>
''' The header of the range screen: title, program id, Ver, store, terminal, staff and printer,
''' mcntHP_NAME(0) to (11), shown by mcntHP_Disp.
''' </summary>
Public Class cntHeaderPanel
    Inherits UserControl

    Public mcntHP_NAME(11) As String
    Private mlblName(11) As Label

    ' Place and width of each name: title, program id, Ver, then the label and value pairs.
    Private ReadOnly mintX() As Integer = {10, 700, 800, 10, 90, 170, 250, 330, 400, 480, 560, 640}
    Private ReadOnly mintY() As Integer = {8, 14, 14, 52, 52, 52, 52, 52, 52, 52, 52, 52}
    Private ReadOnly mintW() As Integer = {680, 100, 190, 80, 70, 80, 70, 70, 70, 80, 70, 350}

    Public Sub New()
        Me.Dock = DockStyle.Top
        Me.Height = 84
        Me.BackColor = Color.Navy
        For i As Integer = 0 To 11
            mlblName(i) = New Label
            With mlblName(i)
                .Location = New Point(mintX(i), mintY(i))
                .Size = New Size(mintW(i), If(i = 0, 36, 24))
                .ForeColor = Color.White
                If i = 0 Then .Font = New Font(Me.Font.FontFamily, 18, FontStyle.Bold)
            End With
            Me.Controls.Add(mlblName(i))
        Next
    End Sub

    Public Sub mcntHP_Init()
        For i As Integer = 0 To 11
            mcntHP_NAME(i) = ""
        Next
        mcntHP_Disp()
    End Sub

    Public Sub mcntHP_Disp()
        For i As Integer = 0 To 11
            mlblName(i).Text = mcntHP_NAME(i)
        Next
    End Sub

End Class
