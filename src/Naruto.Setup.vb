Partial Public Class Naruto
    ''' <summary>
    ''' A white fish-cake disc with a pink spiral, 48 x 48, so the grab radius is 24.
    ''' </summary>
    Private Sub Make()
        GrpPage.Bmp = New Bitmap(48, 48)
        GrpPage.Grp = Graphics.FromImage(GrpPage.Bmp)
        With GrpPage.Grp
            .SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            .FillEllipse(Brushes.White, 1, 1, 45, 45)
            .DrawEllipse(New Pen(Color.FromArgb(&HFFD8D0C8), 2), 1, 1, 45, 45)

            ' The spiral winds out three turns from the centre to radius 18.
            Dim Spiral(72) As PointF
            For n As Integer = 0 To Spiral.Length - 1
                Dim Angle As Double = n / 24 * 2 * Math.PI
                Dim R As Double = n / 4
                Spiral(n) = New PointF(CSng(24 + R * Math.Cos(Angle)), CSng(24 + R * Math.Sin(Angle)))
            Next
            Dim SpiralPen As New Pen(Color.FromArgb(&HFFFF5FA0), 3)
            SpiralPen.StartCap = Drawing2D.LineCap.Round
            SpiralPen.EndCap = Drawing2D.LineCap.Round
            .DrawLines(SpiralPen, Spiral)
            SpiralPen.Dispose()
        End With
    End Sub
End Class
