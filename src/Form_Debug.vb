Public Class Form_Debug
    Dim DrawText As String

    Private Sub Form_Debug_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '基本的に戻す
        Me.Location = New Point(Me.Owner.Left + Me.Owner.Width, Me.Owner.Top)
    End Sub

    Private Sub Form_Debug_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated, MyBase.GotFocus
        ' Focus goes straight back to the owner, so the game keeps input. Mono hands a shown
        ' window the keys without activating it, so the owner takes the keyboard focus too.
        Me.Owner.Activate()
        Me.Owner.Focus()
    End Sub

    Private Sub Form_Debug_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        e.Graphics.DrawString(Me.DrawText, Me.Font, Brushes.Black, 0, 0)
    End Sub

    Public Sub ReDraw(ByVal TextString As String)
        Me.DrawText = TextString
        ' Refresh repaints at once with the new text.
        Me.Refresh()
    End Sub

End Class
