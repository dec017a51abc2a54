Partial Public Class Thermometer
    ''' <summary>
    ''' A glass tube hung from BasePoint near its top, with the bulb below. Relative to BasePoint
    ''' the red column fills x -4..4 from y 121 up to y -7, so the tube's bore is drawn there.
    ''' </summary>
    Private Sub Make()
        GrpPage.Bmp = New Bitmap(24, 156)
        GrpPage.Grp = Graphics.FromImage(GrpPage.Bmp)
        BasePoint = New Point(12, 16)
        With GrpPage.Grp
            .SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            Dim Glass As New Drawing2D.GraphicsPath
            With Glass
                .AddArc(5, 2, 14, 14, 180, 180)
                .AddLine(19, 9, 19, 138)
                .AddArc(2, 134, 20, 20, 315, 270)
                .AddLine(5, 137, 5, 9)
                .CloseFigure()
            End With
            .FillPath(New SolidBrush(Color.FromArgb(&HFFE8F4FF)), Glass)
            .DrawPath(Pens.SteelBlue, Glass)
            Glass.Dispose()

            ' The bulb is always red; the column drawn over the bore rises from it.
            .FillEllipse(Brushes.Red, 5, 137, 14, 14)
            .DrawEllipse(Pens.DarkRed, 5, 137, 14, 14)
            .FillRectangle(Brushes.Red, 8, 16 + 121, 7, 3)

            ' Ticks every 16 px of the scale, and longer ones at the low and middle levels.
            For Level As Integer = 0 To ThermoMax Step 128
                Dim Y As Integer = BasePoint.Y + 121 - Level \ Magnification
                Dim Length As Integer = If(Level = LowLevelHeight OrElse Level = MidLevelHeight, 5, 2)
                .DrawLine(Pens.DimGray, 19 - Length, Y, 18, Y)
            Next
        End With
    End Sub

    Public Sub Initialize()
        _Status = StatusNo.Nothing
        ' Off screen where Simau slides it out to, at the height of the noodles lifted beside it.
        _Position = New Point(-33, 240)
        _Thermo = 0
        Swing = New SwingRoutine
    End Sub
End Class
