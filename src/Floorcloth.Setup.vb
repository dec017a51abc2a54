Partial Public Class Floorcloth
    Partial Private Structure DropParameter
        Public Sub New(ByVal X As Integer, ByVal Y As Integer, ByVal Type As PartsNo)
            Position = New Point(X, Y)
            Me.Type = Type
        End Sub
    End Structure

    Public Sub Initialize()
    End Sub
End Class
