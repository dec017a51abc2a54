' Runs and paints a dial that is wound by a pendulum. Behaving is called once per tick to read the
' shared mouse state in CommonInfo and step the dial and pendulum state machines. Draw then paints
' whatever state results onto a Graphics. Pulling the pendulum to one side and releasing it lets
' it fall back to the bottom, and each unit it falls adds 2 to TimerData.Counter until Counter
' reaches SetTimer, which raises the "Finish" flag on mySign. After each fall the rail swings 90
' degrees, so the next pull goes to the other side. The dial itself can be dragged vertically; it
' slides back to StopY, or it leaves upward once finished.
Partial Public Class Timer_3min
    ''' <summary>
    ''' Holds keyed flags and blink state for the "Finish" sign. Behaving raises or clears them as
    ''' the count completes or the dial moves above Y 0, and Draw paints the sign first, underneath
    ''' the dial.
    ''' </summary>
    Private mySign As ActionSign
    ''' <summary>
    ''' Dial states driven by Behaving: Taiki is idle and interactive, Motu is being dragged, Slide
    ''' returns to StopY, Simau rises out of view and then becomes Nothing, which Draw skips.
    ''' Behaving does nothing in Preview, where Draw only lays out the page bitmaps.
    ''' </summary>
    Public Enum StatusNo As Byte
        [Nothing]
        Preview
        Taiki
        Slide
        Motu
        Simau
    End Enum
    Public Property Status As StatusNo '時計のステータス
    ''' <summary>
    ''' Draw places the top-left corner of the Timer bitmap here, and every hit test adds
    ''' TimerData.Center to it.
    ''' </summary>
    Public Property Position As Point '時計の中心位置
    ''' <summary>
    ''' Holds one bitmap page per PageIndex value, indexed 0 to PageIndex.Length - 1. Behaving also
    ''' reads the Timer page's size to set drag limits.
    ''' </summary>
    Private GrpPage(PageIndex.Length - 1) As GraphicPage
    Private TimerData As TimerParameter '時計の盤面
    Private PendulumData As PendulumParameter '振り子の情報
    ''' <summary>
    ''' Index 0 is the large gear and index 1 the small one, in degrees; Draw keeps both values
    ''' within 0 up to 360.
    ''' </summary>
    Private GearRoll(PageIndex.GearS - PageIndex.GearL) As Single '歯車の角度
    ''' <summary>
    ''' Shared by all instances. Draw reads entries 0 to 719 and scales them by 16, 32 or 36 px out
    ''' from the dial centre.
    ''' </summary>
    Private Shared Roll(Time1Roll - 1) As PointF '計量器回転座標
    ''' <summary>
    ''' The order matters: Length is the page count, GearRoll is sized from GearS - GearL, and Draw
    ''' indexes GearRoll with i - GearL.
    ''' </summary>
    Public Enum PageIndex As Byte
        Timer
        Rail
        Ring
        GearL
        GearS
        Length
    End Enum
    Private Structure GraphicPage
        Public Bmp As Bitmap
        Public Grp As Graphics 'Device
    End Structure
    Partial Private Structure PendulumParameter
        Public Status As StatusNo '自身の状態
        Partial Structure IntelligentPoint
            Private _Number As Integer
            Public Coordinates As Point
        End Structure
        ''' <summary>
        ''' Number is twice the screen angle in degrees plus 180, so 180 is right of the centre, 360
        ''' straight below and 540 to the left.
        ''' </summary>
        Public Position As IntelligentPoint
        ''' <summary>
        ''' Measured in Number units per Rakka tick: it is reset to 0 on release, then raised by 2
        ''' per tick up to 16.
        ''' </summary>
        Public Speed As Byte '自己移動速度
        ''' <summary>
        ''' Rotation of the rail image in degrees, either 0 or 90 at rest; it decides which side of
        ''' 360 a pull may reach.
        ''' </summary>
        Public RailAngle As Integer 'レールの角度
        Enum Move As Byte
            Left
            Right
        End Enum
        ''' <summary>
        ''' Direction of the next RailIdou swing: Left adds 9 degrees per tick and Right subtracts
        ''' 9. It is set when a fall reaches 360.
        ''' </summary>
        Public RailMove As Move '移動
        ''' <summary>
        ''' Pendulum states: Taiki waits for a grab, Motu follows the mouse, Rakka falls back to 360
        ''' while winding the counter, and RailIdou swings the rail.
        ''' </summary>
        Enum StatusNo As Byte
            Taiki
            Motu
            Rakka
            RailIdou
        End Enum
    End Structure
    Private Structure TimerParameter
        Public Center As Size '計量器の中心位置への移動量
        ''' <summary>
        ''' The Y position that Slide returns Position to after a drag ends.
        ''' </summary>
        Public StopY As Integer '計量器のストップ位置
        ''' <summary>
        ''' Set on grab as Position.Y minus the mouse Y, so Motu keeps the grab offset; a dial at 40
        ''' grabbed at 70 gives -30.
        ''' </summary>
        Public CatchY As Integer 'キャッチ時の中心位置の不足量
        ''' <summary>
        ''' Runs from 0 up to SetTimer. Rakka adds 2 per Number unit fallen, and Draw derives the
        ''' hands and digits from this value.
        ''' </summary>
        Public Counter As Integer '現在時刻
        Public Font As Font '現在時刻のフォント
        Public Color As Color '現在時刻のフォント塗色
        Public Format As StringFormat '時間を描画する文書
    End Structure
    Private Enum Radius As Byte '係る円の半径
        Minute_point = 32
        Minute_fat = 16
        Second_point = 36
        Second_fat = 32
        Pendulum = 55
    End Enum
    ''' <summary>
    ''' Counter units per full turn: m = Counter Mod 720 indexes Roll, which has this many entries.
    ''' </summary>
    Private Const Time1Roll As Integer = 720
    ''' <summary>
    ''' The full count, three turns of Time1Roll; reaching it raises "Finish".
    ''' </summary>
    Private Const SetTimer As Integer = 2160
    Public ReadOnly Property Progress As Single '時計回転角度
        Get
            ' Counter 1080 gives 0.5; the / operator yields a fraction, not an integer quotient.
            Progress = TimerData.Counter / SetTimer
        End Get
    End Property
    ''' <summary>
    ''' Returns the bounding box of an ellipse centred on Center. With Ratio up to 1, the half-width
    ''' is Radius and the half-height is Radius*Ratio; above 1, the half-width is Radius*(Ratio-1)
    ''' and the half-height is Radius. For example, Radius 68 with Ratio 0.75 gives half-sizes 68
    ''' and 51, so X = Center.X - 68 and the box is 136 by 102.
    ''' </summary>
    Private Function C2R(ByVal Center As Point, ByVal Radius As Integer, Optional ByVal Ratio As Single = 1) As Rectangle 'Center To Rectangle
        Dim Size As Size
        If Ratio <= 1 Then
            Size.Width = Radius
            Size.Height = Radius * Ratio
        Else
            Size.Width = Radius * (Ratio - 1)
            Size.Height = Radius
        End If
        C2R.X = Center.X - Size.Width
        C2R.Y = Center.Y - Size.Height
        C2R.Width = Size.Width * 2
        C2R.Height = Size.Height * 2
    End Function
    ''' <summary>
    ''' Records which hot spot the mouse was last over. Behaving keeps it in a Static local so that
    ''' the hint and cursor are set once on entering an area, not on every tick.
    ''' </summary>
    Private Enum AreaNo As Byte
        [Nothing]
        Free
        Pendulum
        Body
        Ryuuzu
    End Enum
    ''' <summary>
    ''' Advances one tick. The outer Select steps the dial state, and inside Taiki a second Select
    ''' steps the pendulum. It reads and changes the shared mouse lock, cursor and operation hint in
    ''' CommonInfo.
    ''' </summary>
    Public Sub Behaving()
        ' Persists between calls on the same instance. Setting it to Nothing after a release makes
        ' the next hover over any spot count as a fresh entry.
        Static Area As AreaNo = AreaNo.Free
        Select Case _Status
            Case StatusNo.Taiki
                Select Case PendulumData.Status
                    Case PendulumParameter.StatusNo.Taiki
                        ' Spots are tested in order: pendulum (8 px round its drawn centre), body
                        ' (17 px round the dial centre), then the crown (13 px round a point 57 px
                        ' above the centre). The first match wins where spots overlap.
                        If AreaJudge(_Position + TimerData.Center + PendulumData.Position.Coordinates, 8, CommonInfo.MouseData(Mouse.PositionKey.Timer)) = True Then
                            If Area <> AreaNo.Pendulum Then
                                Area = AreaNo.Pendulum
                                With CommonInfo.MouseData
                                    .Locked(Mouse.PositionKey.Timer)
                                    .Cursor = Cursors.Hand
                                End With
                                ' Queues nine Operation frames and then one Light for the hint
                                ' animation, clearing the queue first so it never grows across
                                ' entries.
                                With CommonInfo.OpHint
                                    .ActionShow.Clear()
                                    .ActionShow.Enqueue(OperationHint.ActionBit.Operation)
                                    .ActionShow.Enqueue(OperationHint.ActionBit.Operation)
                                    .ActionShow.Enqueue(OperationHint.ActionBit.Operation)
                                    .ActionShow.Enqueue(OperationHint.ActionBit.Operation)
                                    .ActionShow.Enqueue(OperationHint.ActionBit.Operation)
                                    .ActionShow.Enqueue(OperationHint.ActionBit.Operation)
                                    .ActionShow.Enqueue(OperationHint.ActionBit.Operation)
                                    .ActionShow.Enqueue(OperationHint.ActionBit.Operation)
                                    .ActionShow.Enqueue(OperationHint.ActionBit.Operation)
                                    .ActionShow.Enqueue(OperationHint.ActionBit.Light)
                                    .Interval = 6
                                    .Enabled = True
                                End With
                            End If
                            ' A grab starts Motu, and the cursor shows the only pull direction the
                            ' rail allows: east for rail 0, west otherwise.
                            If CommonInfo.MouseData.LeftButton(Mouse.ButtomKey.Timer) = True Then
                                PendulumData.Status = PendulumParameter.StatusNo.Motu
                                CommonInfo.MouseData.Locked(Mouse.ButtomKey.Pendulum)
                                CommonInfo.MouseData.Cursor = IIf(PendulumData.RailAngle = 0, Cursors.PanEast, Cursors.PanWest)
                                CommonInfo.OpHint.Enabled = False
                            End If
                        ElseIf AreaJudge(_Position + TimerData.Center, 17, CommonInfo.MouseData(Mouse.PositionKey.Timer)) = True Then
                            If Area <> AreaNo.Body Then
                                Area = AreaNo.Body
                                With CommonInfo.MouseData
                                    .Locked(Mouse.PositionKey.Timer)
                                    .Cursor = Cursors.Hand
                                End With
                                With CommonInfo.OpHint
                                    .ActionShow.Clear()
                                    .ActionShow.Enqueue(OperationHint.ActionBit.Operation)
                                    .Enabled = True
                                End With
                            End If
                            If CommonInfo.MouseData.LeftButton(Mouse.ButtomKey.Timer) = True Then
                                _Status = StatusNo.Motu
                                TimerData.CatchY = _Position.Y - CommonInfo.MouseData(Mouse.PositionKey.Timer).Y
                                CommonInfo.MouseData.Locked(Mouse.ButtomKey.Timer)
                                CommonInfo.MouseData.Cursor = Cursors.PanNorth
                                CommonInfo.OpHint.Enabled = False
                                ' If the finished sign is showing, it blinks while the dial is
                                ' held.
                                If mySign("Finish") = True Then
                                    mySign.Blink("Finish") = True
                                End If
                            End If
                        ElseIf AreaJudge(_Position + TimerData.Center - New Point(0, 57), 13, CommonInfo.MouseData(Mouse.PositionKey.Timer)) = True Then
                            ' The crown acts only when CommonInfo.ShortCut is set and the count is
                            ' below SetTimer. A left click jumps straight to the full count, and a
                            ' right click adds one unit on each call where the button reports
                            ' pressed.
                            If CommonInfo.ShortCut = True Then
                                With CommonInfo.MouseData
                                    If .GetLockersName(Mouse.PositionKey.Pot) = False Then
                                        .Locked(Mouse.PositionKey.Pot)
                                    End If
                                    .Cursor = Cursors.Hand
                                End With
                                CommonInfo.OpHint.Enabled = False
                                If TimerData.Counter < SetTimer Then
                                    If Area <> AreaNo.Ryuuzu Then
                                        Area = AreaNo.Ryuuzu
                                        With CommonInfo.MouseData
                                            .Locked(Mouse.PositionKey.Timer)
                                            .Cursor = Cursors.Hand
                                        End With
                                        CommonInfo.OpHint.Enabled = False
                                    End If
                                    If CommonInfo.MouseData.LeftButton(Mouse.ButtomKey.Timer) = True Then
                                        TimerData.Counter = SetTimer
                                        mySign("Finish") = True
                                        Beep()
                                    ElseIf CommonInfo.MouseData.RightButton(Mouse.ButtomKey.Timer) = True Then
                                        TimerData.Counter += 1
                                    End If
                                End If
                            End If
                        ElseIf CommonInfo.MouseData.GetLockersName(Mouse.PositionKey.Timer) = True Then
                            Area = AreaNo.Free
                            CommonInfo.MouseData.Locked(Mouse.PositionKey.Timer)
                            CommonInfo.MouseData.Cursor = Cursors.Default
                            CommonInfo.OpHint.Enabled = False
                        End If
                    Case PendulumParameter.StatusNo.Motu
                        Dim PoRaP As PendulumParameter.IntelligentPoint '計量器の中心の位置に対する振子の座標
                        With PoRaP
                            ' The offset of the mouse from the dial centre.
                            .Coordinates = CommonInfo.MouseData(Mouse.PositionKey.Timer) - _Position - TimerData.Center
                            Dim Angle As Double '振子の角度
                            ' Angle ends in the range 0 up to 2π, measured from +X toward +Y,
                            ' which points down on screen. Atan gives a value between -π/2 and
                            ' π/2, negative values move up by π, and points above the centre or
                            ' straight left gain another π. X = 0 is set directly to π/2.
                            If .Coordinates.X = 0 Then
                                Angle = Math.PI / 2
                            Else
                                Angle = Math.Atan(.Coordinates.Y / .Coordinates.X)
                                If Angle < 0 Then Angle += Math.PI
                            End If
                            ' And binds tighter than Or, so this reads Y < 0 Or (Y = 0 And X < 0).
                            If .Coordinates.Y < 0 Or .Coordinates.Y = 0 And .Coordinates.X < 0 Then Angle += Math.PI
                            ' Doubled degrees plus 180: right is 180, down 360, left 540 and up
                            ' 720. An offset of (10, 10) is 45 degrees, giving 270.
                            .Number = Angle / Math.PI * 180 * 2 + 180
                        End With
                        ' The test uses PoRaP.Coordinates as they stand after Number was assigned;
                        ' if the mouse is 8 px or more away, the pendulum drops.
                        If AreaJudge(_Position + TimerData.Center + PoRaP.Coordinates, 8, CommonInfo.MouseData(Mouse.PositionKey.Timer)) = True Then
                            ' Rail 0 allows only 180 to 360 (right to bottom), and any other rail
                            ' angle allows 360 to 540 (bottom to left). Values outside the range
                            ' snap to the nearer end, so 700 on rail 0 becomes 360.
                            If PendulumData.RailAngle = 0 Then 'レールが0°のとき
                                If PoRaP.Number < 180 Then
                                    PoRaP.Number = 180
                                ElseIf PoRaP.Number > 360 Then
                                    PoRaP.Number = 360
                                End If
                            Else 'レールが0°以外のとき
                                If PoRaP.Number > 540 Then
                                    PoRaP.Number = 540
                                ElseIf PoRaP.Number < 360 Then
                                    PoRaP.Number = 360
                                End If
                            End If
                            PendulumData.Position.Number = PoRaP.Number
                            ' The cursor follows the pull: north below 240, NE below 300, east
                            ' below 360, then west, NW and north above 360. Exactly 360 and 540
                            ' leave it unchanged.
                            If PendulumData.Position.Number < 240 Then
                                If CommonInfo.MouseData.Cursor <> Cursors.PanNorth Then
                                    CommonInfo.MouseData.Cursor = Cursors.PanNorth
                                End If
                            ElseIf PendulumData.Position.Number < 300 Then
                                If CommonInfo.MouseData.Cursor <> Cursors.PanNE Then
                                    CommonInfo.MouseData.Cursor = Cursors.PanNE
                                End If
                            ElseIf PendulumData.Position.Number < 360 Then
                                If CommonInfo.MouseData.Cursor <> Cursors.PanEast Then
                                    CommonInfo.MouseData.Cursor = Cursors.PanEast
                                End If
                            ElseIf PendulumData.Position.Number = 360 Then
                            ElseIf PendulumData.Position.Number < 420 Then
                                If CommonInfo.MouseData.Cursor <> Cursors.PanWest Then
                                    CommonInfo.MouseData.Cursor = Cursors.PanWest
                                End If
                            ElseIf PendulumData.Position.Number < 480 Then
                                If CommonInfo.MouseData.Cursor <> Cursors.PanNW Then
                                    CommonInfo.MouseData.Cursor = Cursors.PanNW
                                End If
                            ElseIf PendulumData.Position.Number < 540 Then
                                If CommonInfo.MouseData.Cursor <> Cursors.PanNorth Then
                                    CommonInfo.MouseData.Cursor = Cursors.PanNorth
                                End If
                            End If
                        Else
                            PendulumData.Status = PendulumParameter.StatusNo.Rakka
                        End If
                        If CommonInfo.MouseData.LeftButton(Mouse.ButtomKey.Pendulum) = False Then PendulumData.Status = PendulumParameter.StatusNo.Rakka
                        If PendulumData.Status = PendulumParameter.StatusNo.Rakka Then
                            ' A release away from the bottom starts a fall from rest. A release
                            ' already at 360 goes straight back to Taiki and adds nothing to the
                            ' count.
                            If PendulumData.Position.Number <> 360 Then
                                PendulumData.Speed = 0
                            Else
                                PendulumData.Status = PendulumParameter.StatusNo.Taiki
                            End If
                            CommonInfo.MouseData.Locked(Mouse.PositionKey.Timer)
                            CommonInfo.MouseData.Cursor = Cursors.Default
                            Area = AreaNo.Nothing
                        End If
                    Case PendulumParameter.StatusNo.Rakka
                        ' A True comparison is -1 in VB, so this adds 2 while Speed is under 16,
                        ' giving 2, 4, … 16, after which it stays at 16.
                        PendulumData.Speed += -2 * (PendulumData.Speed < 16)
                        Dim Radian As Byte '下へ行くまでの量
                        ' The step is the smaller of the distance to 360 and Speed, so the fall
                        ' stops exactly on 360. Number stays within 180 to 540, so the distance
                        ' fits in a Byte.
                        Radian = Math.Abs(PendulumData.Position.Number - 360)
                        Radian = IIf(Radian < PendulumData.Speed, Radian, PendulumData.Speed)
                        PendulumData.Position.Number += IIf(PendulumData.RailAngle = 0, Radian, -Radian)
                        ' The counter gains 2 per unit fallen. A full pull from 180 falls 180
                        ' units (2 + 4 + … + 14, then 16s, then 12) and adds 360, so six full
                        ' pulls reach SetTimer.
                        Radian *= 2
                        ' If the step would reach or pass SetTimer, the count is pinned to it
                        ' instead.
                        If Math.Abs(SetTimer - TimerData.Counter) <= Radian Then
                            TimerData.Counter = SetTimer
                            If mySign("Finish") = False Then
                                mySign("Finish") = True
                            End If
                        Else
                            TimerData.Counter += Radian
                        End If
                        ' At the bottom the rail starts swinging toward the other side, so the
                        ' next pull goes the other way.
                        If PendulumData.Position.Number = 360 Then
                            PendulumData.Status = PendulumParameter.StatusNo.RailIdou
                            PendulumData.RailMove = IIf(PendulumData.RailAngle = 0, PendulumParameter.Move.Left, PendulumParameter.Move.Right)
                        End If
                    Case PendulumParameter.StatusNo.RailIdou
                        PendulumData.RailAngle += IIf(PendulumData.RailMove = PendulumParameter.Move.Left, 9, -9)
                        ' Ten steps of 9 degrees carry the rail from one end to the other, 0 or
                        ' 90.
                        If PendulumData.RailAngle = 0 OrElse PendulumData.RailAngle = 90 Then
                            PendulumData.Status = PendulumParameter.StatusNo.Taiki
                        End If
                End Select
            Case StatusNo.Motu
                _Position.Y = CommonInfo.MouseData(Mouse.PositionKey.Timer).Y + TimerData.CatchY
                Dim Limit(1) As Integer
                ' The limits keep the dial between -(Width \ 3) * 2 and the table top minus the
                ' dial height.
                Limit(0) = -(GrpPage(PageIndex.Timer).Bmp.Size.Width \ 3) * 2
                Limit(1) = CommonInfo.ScreenData.Table.Y - GrpPage(PageIndex.Timer).Bmp.Size.Height
                ' Each True comparison is -1, which pulls Y back onto the limit it passed. With
                ' Limit(0) = -100 and Y = -130, Y += -1 * (-30) gives -100.
                _Position.Y += (_Position.Y < Limit(0)) * (_Position.Y - Limit(0)) + (_Position.Y > Limit(1)) * (_Position.Y - Limit(1))
                ' While the count is full, the sign shows only when the dial is at Y 0 or lower;
                ' dragging the dial above 0 hides it.
                If TimerData.Counter = SetTimer Then
                    If _Position.Y < 0 Then
                        If mySign("Finish") = True Then
                            mySign("Finish") = False
                        End If
                    Else
                        If mySign("Finish") = False Then
                            mySign("Finish") = True
                        End If
                    End If
                End If
                If CommonInfo.MouseData.LeftButton(Mouse.ButtomKey.Timer) = False Then
                    ' Releasing a finished dial above Y 0 puts it away (Simau); otherwise it
                    ' slides back to StopY.
                    If TimerData.Counter = SetTimer AndAlso _Position.Y < 0 Then
                        _Status = StatusNo.Simau
                        mySign.Blink("Finish") = False
                    Else
                        _Status = StatusNo.Slide
                        If mySign.Blink("Finish") = True Then
                            mySign.Blink("Finish") = False
                        End If
                    End If
                    CommonInfo.MouseData.Locked(Mouse.PositionKey.Timer)
                    CommonInfo.MouseData.Cursor = Cursors.Default
                    Area = AreaNo.Nothing
                End If
            Case StatusNo.Slide
                ' Moves 16 px per tick and snaps once within 16: from Y 50 toward StopY 10 it goes
                ' 34, 18, then 10.
                If Math.Abs(_Position.Y - TimerData.StopY) > 16 Then
                    _Position.Y += 16 * Math.Sign(TimerData.StopY - _Position.Y)
                Else
                    _Position.Y = TimerData.StopY
                    _Status = StatusNo.Taiki
                End If
            Case StatusNo.Simau
                ' Rises 16 px per tick until fully above the top edge, then becomes Nothing.
                If _Position.Y < -GrpPage(PageIndex.Timer).Bmp.Size.Height Then
                    _Status = StatusNo.Nothing
                Else
                    _Position.Y -= 16
                End If
        End Select
    End Sub
    Private Function AreaJudge(ByVal Center As Point, ByVal Radius As Integer, ByVal JudgePoint As Point) As Boolean
        ' True only strictly inside the circle; a point exactly Radius away counts as outside.
        AreaJudge = Math.Sqrt(Math.Pow(Center.X - JudgePoint.X, 2) + Math.Pow(Center.Y - JudgePoint.Y, 2)) < Radius
    End Function
    ''' <summary>
    ''' Paints back to front: sign, belt, gears, ring strip, rail, pendulum, hands, dial bitmap,
    ''' then the digits. The gear angles advance here, once per paint. ResetTransform after each
    ''' rotated image leaves Grp at the identity transform.
    ''' </summary>
    Public Sub Draw(ByVal Grp As Graphics)
        Select Case _Status
            Case StatusNo.Taiki, StatusNo.Slide, StatusNo.Motu, StatusNo.Simau
                mySign.Draw(Grp)
                Dim Path As New Drawing2D.GraphicsPath
                With Path
                    'ベルト
                    .AddArc(C2R(_Position + TimerData.Center, 68, 0.75), 180, 180)
                    .AddArc(C2R(_Position + TimerData.Center, 68), 0, 180)
                End With
                Dim BeltBrush As New SolidBrush(Color.FromArgb(&HDF080808))
                Grp.FillPath(BeltBrush, Path)
                BeltBrush.Dispose()
                Path.Dispose()
                Select Case PendulumData.Status
                    Case PendulumParameter.StatusNo.Rakka
                        ' The gears turn only while the pendulum falls or the rail swings, with
                        ' the small gear turning twice as fast in the opposite direction.
                        GearRoll(0) += 4
                        GearRoll(1) -= 8
                    Case PendulumParameter.StatusNo.RailIdou
                        GearRoll(0) -= 2
                        GearRoll(1) += 4
                End Select
                ' Adding 360 before Mod keeps the angle non-negative after a backward step, so -2
                ' becomes 358.
                GearRoll(0) = (GearRoll(0) + 360) Mod 360
                GearRoll(1) = (GearRoll(1) + 360) Mod 360
                For i As PageIndex = PageIndex.GearL To PageIndex.GearS '歯車
                    ' Each gear pivots at a fixed offset from Position: (54, 75) for GearL and
                    ' (73, 84) for GearS.
                    Grp.TranslateTransform(_Position.X + IIf(i = PageIndex.GearL, 54, 73), _Position.Y + IIf(i = PageIndex.GearL, 75, 84))
                    ' GearRoll counts its gears from GearL.
                    If GearRoll(i - PageIndex.GearL) = 180 Then
                        Grp.TranslateTransform(1, 1)
                    End If
                    Grp.RotateTransform(GearRoll(i - PageIndex.GearL))
                    ' Half the bitmap size is subtracted so the image is centred on the pivot.
                    Grp.DrawImage(GrpPage(i).Bmp, New Point(-GrpPage(i).Bmp.Width \ 2, -GrpPage(i).Bmp.Height \ 2))
                    Grp.ResetTransform()
                Next
                ' The source is the left half of the Ring bitmap while Taiki and the right half
                ' otherwise: Not False is True (-1), negated to 1, then multiplied by half the
                ' width.
                Grp.DrawImage(GrpPage(PageIndex.Ring).Bmp, _Position.X + 57, _Position.Y - 6, New Rectangle((GrpPage(PageIndex.Ring).Bmp.Size.Width \ 2) * -(Not (Status = StatusNo.Taiki)), 0, GrpPage(PageIndex.Ring).Bmp.Size.Width \ 2, GrpPage(PageIndex.Ring).Bmp.Size.Height), GraphicsUnit.Pixel) '大歯車のベルト
                Grp.TranslateTransform(_Position.X + TimerData.Center.Width, _Position.Y + TimerData.Center.Height) '振子レール
                Grp.RotateTransform(PendulumData.RailAngle)
                Grp.DrawImage(GrpPage(PageIndex.Rail).Bmp, -4, -4)
                Grp.ResetTransform()
                Dim PoRaDraw As Point = _Position + TimerData.Center + PendulumData.Position.Coordinates '実視点
                Grp.FillEllipse(Brushes.Blue, New Rectangle(PoRaDraw - New Point(7, 7), New Size(14, 14))) '振子
                ' The border is light while the pendulum waits or is held and dark while it falls
                ' or the rail moves, which relies on the enum order Taiki, Motu, Rakka, RailIdou.
                Grp.DrawEllipse(IIf(PendulumData.Status < PendulumParameter.StatusNo.Rakka, Pens.LightBlue, Pens.DarkBlue), New Rectangle(PoRaDraw - New Point(7, 7), New Size(14, 14))) '振子の縁
                If PendulumData.Status = PendulumParameter.StatusNo.Motu Then Grp.DrawEllipse(Pens.LightBlue, New Rectangle(PoRaDraw - New Point(5, 5), New Size(10, 10)))
                Dim s As Integer '秒
                ' s is Counter / 12, running from 0 to 180 across the full count, so it spans a
                ' quarter of Roll's entries.
                s = TimerData.Counter / Time1Roll * 60
                Dim p(3) As Point
                ' The arrowhead's tip sits 32 px along entry s and its base corners 16 px along
                ' the entries 40 before and after. SubTime wraps below 0, and AddTime stays at
                ' most 220.
                Dim SubTime As Integer = (s - 40 + Time1Roll) Mod Time1Roll
                Dim AddTime As Integer = s + 40
                p(0) = _Position + TimerData.Center
                p(1) = p(0) + New Point(Roll(SubTime).X * 16, Roll(SubTime).Y * 16)
                p(2) = p(0) + New Point(Roll(s).X * 32, Roll(s).Y * 32)
                p(3) = p(0) + New Point(Roll(AddTime).X * 16, Roll(AddTime).Y * 16)
                Grp.FillPolygon(Brushes.Red, p)
                Grp.DrawPolygon(Pens.DarkRed, p)
                Dim HandPen As New Pen(Color.FromArgb(&HFFFF4040))
                Grp.DrawLine(HandPen, p(0), p(2))
                HandPen.Dispose()
                Dim m As Integer '分
                ' m cycles once per Time1Roll units and drives a 3 px line out to 32 px plus a
                ' thin line out to 36 px.
                m = TimerData.Counter Mod Time1Roll
                p(1) = p(0) + New Point(Roll(m).X * 32, Roll(m).Y * 32)
                p(2) = p(0) + New Point(Roll(m).X * 36, Roll(m).Y * 36)
                HandPen = New Pen(Color.Blue, 3)
                Grp.DrawLine(HandPen, p(0), p(1))
                HandPen.Dispose()
                Grp.DrawLine(Pens.LightBlue, p(0), p(2))
                Grp.DrawImage(GrpPage(PageIndex.Timer).Bmp, _Position)
                Dim z As Integer 'ゼロ時間
                ' z is the number of turns left, rounded up: Counter 0 gives 3, 1 gives 3 (2.9986
                ' + 0.999), 720 gives 2, 2159 gives 1 and 2160 gives 0.
                z = Int((SetTimer - TimerData.Counter) / Time1Roll + 0.999)
                Dim Zero_Force As Integer '強さ:0
                Dim Prev_Force As Integer '前までの強さ:1
                ' Within each turn, digit z fades from alpha 255 at m 360 to about 64 at m 719,
                ' while z - 1 fades in from 0 at m 540 to about 191; m 630 gives 111 and 96. Once
                ' m reaches the threshold, (Counter - 360) Mod 720 equals m - 360.
                If m < 360 Then
                    Zero_Force = &HFF
                Else
                    Zero_Force = 255 - 192 / 360 * ((TimerData.Counter - 360) Mod Time1Roll)
                End If
                If m < 540 Then
                    Prev_Force = 0
                Else
                    Prev_Force = 192 / 180 * ((TimerData.Counter - 540) Mod Time1Roll)
                End If
                Dim PtTime As Point = _Position + TimerData.Center + New Size(1, 2)
                Dim DigitBrush As New SolidBrush(Color.FromArgb(Prev_Force, TimerData.Color))
                ' Both digits share one brush and one position and are drawn over each other; only
                ' the brush alpha changes between the two calls.
                Grp.DrawString(CStr(z - 1), TimerData.Font, DigitBrush, PtTime.X, PtTime.Y, TimerData.Format)
                DigitBrush.Color = Color.FromArgb(Zero_Force, TimerData.Color)
                Grp.DrawString(CStr(z), TimerData.Font, DigitBrush, PtTime.X, PtTime.Y, TimerData.Format)
                DigitBrush.Dispose()
            Case StatusNo.Preview
                ' Lays out every page unrotated: the rail at the dial centre, Timer at Position,
                ' Ring to its right, and Rail, GearL and GearS in a row beneath.
                Grp.TranslateTransform(_Position.X + TimerData.Center.Width, _Position.Y + TimerData.Center.Height) '振子レール
                Grp.RotateTransform(0)
                Grp.DrawImage(GrpPage(PageIndex.Rail).Bmp, -3, -3)
                Grp.ResetTransform()
                Grp.DrawImage(GrpPage(PageIndex.Timer).Bmp, _Position)
                Grp.DrawImage(GrpPage(PageIndex.Ring).Bmp, _Position + New Point(GrpPage(PageIndex.Timer).Bmp.Size.Width, 0))
                Grp.DrawImage(GrpPage(PageIndex.Rail).Bmp, _Position + New Point(0, GrpPage(PageIndex.Timer).Bmp.Size.Height))
                Grp.DrawImage(GrpPage(PageIndex.GearL).Bmp, _Position + New Point(GrpPage(PageIndex.Rail).Bmp.Width, GrpPage(PageIndex.Timer).Bmp.Size.Height))
                Grp.DrawImage(GrpPage(PageIndex.GearS).Bmp, _Position + New Point(GrpPage(PageIndex.Rail).Bmp.Width + GrpPage(PageIndex.GearL).Bmp.Width, GrpPage(PageIndex.Timer).Bmp.Size.Height))
        End Select
    End Sub
    Public Sub Preview_ToClipboard(ByVal Index As Byte)
        ' Passing True keeps the bitmap on the clipboard after the program exits. Index must be a
        ' PageIndex value from 0 to 4.
        If GrpPage(Index).Bmp Is Nothing = False Then Clipboard.SetDataObject(GrpPage(Index).Bmp, True)
    End Sub
End Class
