' Stand-in for the maker's entry box control NnsTextBox: a TextBox whose length is bounded in
' Shift_JIS bytes (MaxByte), as the screen definition's NnsMaxByte gives it.
Imports System.Windows.Forms

Namespace NnsTextBox

    Public Class NnsTextBox
        Inherits TextBox

        Private Shared ReadOnly Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

        ''' <summary>
        ''' The most bytes the entry may hold; 0 means no bound.
        ''' </summary>
        Public Property MaxByte As Integer = 0

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            If MaxByte > 0 AndAlso Not Char.IsControl(e.KeyChar) Then
                Dim strNew As String = Text.Remove(SelectionStart, SelectionLength) & e.KeyChar
                If Shift_JIS.GetByteCount(strNew) > MaxByte Then e.Handled = True
            End If
            MyBase.OnKeyPress(e)
        End Sub

    End Class

End Namespace
