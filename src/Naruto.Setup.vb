Partial Public Class Naruto
    Private Sub Make()
        GrpPage.Bmp = New Bitmap(64, 64)
        GrpPage.Grp = Graphics.FromImage(GrpPage.Bmp)
    End Sub
End Class
