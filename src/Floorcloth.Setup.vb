Partial Public Class Floorcloth
    Partial Private Structure DropParameter
        Public Sub New(ByVal X As Integer, ByVal Y As Integer, ByVal Type As PartsNo)
            Position = New Point(X, Y)
            Me.Type = Type
        End Sub
    End Structure

    ''' <summary>
    ''' Dry, upright and out of view: the pivot waits a whole cloth below the bottom edge and
    ''' rises to it as water arrives, so the cloth stands beside the table edge the drops fall
    ''' from.
    ''' </summary>
    Public Sub Initialize()
        _Status = StatusNo.Regular
        With FCloth
            .Water = 0
            .Swing = 4
            .SwingFlag = False
            .StopPos = New Point(ScreenData.Table.X - 24, ScreenData.Client.Height)
            .Position = .StopPos + New Size(0, Space + GrpPage(PartsNo.Floorcloth).Bmp.Height)
        End With
        DropList.Clear()
    End Sub
End Class
