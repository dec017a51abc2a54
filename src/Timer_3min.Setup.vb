Partial Public Class Timer_3min
    Partial Private Structure PendulumParameter
        Partial Structure IntelligentPoint
            ''' <summary>
            ''' Taken Mod Time1Roll, so the pointer above the right (Motu gives 720 to 900) comes
            ''' out as 0 to 180. Coordinates is Roll(Number) on the pendulum's circle: 180 right,
            ''' 360 straight down, 540 left.
            ''' </summary>
            Public Property Number As Integer
                Get
                    Return _Number
                End Get
                Set(ByVal Value As Integer)
                    _Number = Value Mod Time1Roll
                    Coordinates = New Point(Roll(_Number).X * Radius.Pendulum, Roll(_Number).Y * Radius.Pendulum)
                End Set
            End Property
        End Structure
    End Structure

    ''' <summary>
    ''' Roll(k) is the unit point k/720 of a turn clockwise from 12 o'clock, in screen coordinates.
    ''' </summary>
    Shared Sub New()
        For k As Integer = 0 To Time1Roll - 1
            Roll(k) = New PointF(Math.Sin(2 * Math.PI * k / Time1Roll), -Math.Cos(2 * Math.PI * k / Time1Roll))
        Next
    End Sub

    ''' <summary>
    ''' The clock stands on the table right of the cup at the centre: its centre at X 264, so the
    ''' belt (radius 68) ends at 332 inside the 340 px play area.
    ''' </summary>
    Public Sub New()
        Make()
        With TimerData
            .Center = New Size(64, 70)
            .StopY = CommonInfo.ScreenData.Table.Y - GrpPage(PageIndex.Timer).Bmp.Height
            .Font = New Font("ＭＳ ゴシック", 18, FontStyle.Bold)
            .Color = Color.White
            .Format = New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
        End With
        ' An arrow above the resting clock, pointing up: the three minutes are done and the clock
        ' can be dragged away.
        Dim Top As Point = New Point(200 + TimerData.Center.Width, TimerData.StopY - 10)
        mySign = New ActionSign
        mySign.Add("Finish", New ActionSign.DataCapsule_Arrow_Straight( _
                   New ActionSign.DataCapsule_Arrow_Straight.PointParameter(Top, New Point(0, -2)), _
                   New ActionSign.DataCapsule_Arrow_Straight.PointParameter(Top - New Size(0, 40), New Point(0, -2)), _
                   Color.Orange, 5, True))
        Initialize()
    End Sub

    ''' <summary>
    ''' Off screen above and not drawn; Form_Main sets Slide to bring it down to StopY.
    ''' </summary>
    Public Sub Initialize()
        _Status = StatusNo.Nothing
        _Position = New Point(200, -GrpPage(PageIndex.Timer).Bmp.Height)
        TimerData.Counter = 0
        With PendulumData
            .Status = PendulumParameter.StatusNo.Taiki
            .Position.Number = 360
            .RailAngle = 0
            .Speed = 0
        End With
        GearRoll(0) = 0
        GearRoll(1) = 0
        mySign("Finish") = False
        mySign.Blink("Finish") = False
    End Sub

    ''' <summary>
    ''' Timer: 128 x 138, centre (64, 70). A rim of radius 46 round a clear face (the gears and
    ''' hands drawn under it show through), the crown at centre - (0, 57), and a foot on the
    ''' bottom row, where the belt (radius 68) meets the table. Rail: a quarter arc of radius 55
    ''' round (4, 4), from the right down to the bottom. Ring: lying flat (left half) and raised
    ''' (right half), centred on the crown. GearL and GearS: 12 and 6 teeth, so the small one turns
    ''' twice as fast.
    ''' </summary>
    Private Sub Make()
        Dim Path As New Drawing2D.GraphicsPath
        With GrpPage(PageIndex.Timer)
            .Bmp = New Bitmap(128, 138)
            .Grp = Graphics.FromImage(.Bmp)
            .Grp.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            '台
            .Grp.FillRectangle(Brushes.DimGray, 38, 133, 52, 5)
            '竜頭
            .Grp.FillRectangle(Brushes.Silver, 60, 17, 8, 8)
            .Grp.FillRectangle(Brushes.Silver, 57, 8, 14, 10)
            .Grp.DrawRectangle(Pens.DimGray, 57, 8, 14, 10)
            For x As Integer = 60 To 68 Step 4
                .Grp.DrawLine(Pens.DimGray, x, 9, x, 17)
            Next
            '文字盤
            .Grp.FillEllipse(New SolidBrush(Color.FromArgb(&H30FFFFFF)), 64 - 40, 70 - 40, 80, 80)
            With Path
                .AddEllipse(64 - 46, 70 - 46, 92, 92)
                .AddEllipse(64 - 40, 70 - 40, 80, 80)
            End With
            .Grp.FillPath(Brushes.Silver, Path)
            .Grp.DrawPath(Pens.DimGray, Path)
            '目盛
            For k As Integer = 0 To Time1Roll - 1 Step Time1Roll \ 12
                .Grp.DrawLine(New Pen(Color.Silver, 2), 64 + Roll(k).X * 36, 70 + Roll(k).Y * 36, 64 + Roll(k).X * 40, 70 + Roll(k).Y * 40)
            Next
        End With

        With GrpPage(PageIndex.Rail)
            .Bmp = New Bitmap(64, 64)
            .Grp = Graphics.FromImage(.Bmp)
            .Grp.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            .Grp.DrawArc(New Pen(Color.Gray, 4), 4 - Radius.Pendulum, 4 - Radius.Pendulum, Radius.Pendulum * 2, Radius.Pendulum * 2, 0, 90)
            .Grp.FillEllipse(Brushes.Gray, 0, 0, 8, 8)
        End With

        With GrpPage(PageIndex.Ring)
            .Bmp = New Bitmap(30, 16)
            .Grp = Graphics.FromImage(.Bmp)
            .Grp.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            .Grp.DrawEllipse(New Pen(Color.Silver, 2), 1, 10, 12, 4)
            .Grp.DrawEllipse(New Pen(Color.Silver, 2), 16, 1, 12, 13)
        End With

        For i As PageIndex = PageIndex.GearL To PageIndex.GearS
            Dim Teeth As Integer = IIf(i = PageIndex.GearL, 12, 6)
            Dim Outer As Integer = IIf(i = PageIndex.GearL, 15, 8)
            Dim Size As Integer = Outer * 2 + 2
            Dim p(Teeth * 4 - 1) As PointF
            ' Each tooth takes a quarter of its pitch at the root, rises, and stays a quarter at
            ' the tip, 3 px out.
            For n As Integer = 0 To p.Length - 1
                Dim k As Integer = Time1Roll * n \ p.Length
                Dim R As Integer = IIf(n Mod 4 = 1 OrElse n Mod 4 = 2, Outer, Outer - 3)
                p(n) = New PointF(Size \ 2 + Roll(k).X * R, Size \ 2 + Roll(k).Y * R)
            Next
            With GrpPage(i)
                .Bmp = New Bitmap(Size, Size)
                .Grp = Graphics.FromImage(.Bmp)
                .Grp.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                .Grp.FillPolygon(Brushes.Goldenrod, p)
                .Grp.DrawPolygon(Pens.DarkGoldenrod, p)
                .Grp.FillEllipse(Brushes.DarkGoldenrod, Size \ 2 - 2, Size \ 2 - 2, 4, 4)
            End With
        Next
        Path.Dispose()
    End Sub
End Class
