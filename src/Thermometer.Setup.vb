Partial Public Class Thermometer
    Private Sub Make()
        GrpPage.Bmp = New Bitmap(16, 140)
        GrpPage.Grp = Graphics.FromImage(GrpPage.Bmp)
    End Sub

    Public Sub Initialize()
    End Sub
End Class
