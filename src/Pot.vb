''' <summary>
''' Models and draws a pump pot: it slides down from above the screen and is filled by pressing the
''' mouse buttons in turn over its water window. The wheel over its pressure window heats it, and it
''' pours while pressure and water remain. Make paints the part bitmaps once and Initialize resets
''' for a new game. Behaving runs each frame: it steps the state machine in _Status from the hover
''' area and mouse input, then pours and cools; Draw renders that state. Poured water collects in
''' HotWater._OutValue until OutHotWater reads it. The Finish sign appears once Complete is set, and
''' lifting the pot then stows it.
''' </summary>
Public Class Pot
#Region "定数・列挙"

#Region "定数"
    ''' <summary>
    ''' Gauge ceiling for HotWater.Gauge; it equals the water window's 128-px height, so one gauge
    ''' unit is one pixel of the meter.
    ''' </summary>
    Public Const TankMax As Integer = 128
#End Region
#Region "列挙"
    ''' <summary>
    ''' Behaving switches on these values and Draw compares them by order: values before Slide draw
    ''' the handle lowered, while Slide and later draw it upright, so the order must be kept.
    ''' </summary>
    Public Enum StatusNo As Byte
        [Nothing]
        Preview
        Taiki
        Tameru
        Sousa
        Slide
        Motu
        Simau
    End Enum
    ''' <summary>
    ''' Results of HoverArea, which never returns Nothing; Free means the cursor is over no control.
    ''' </summary>
    Private Enum AreaNo As Byte
        [Nothing]
        Free
        HotwaterGauge
        PressureGauge
        Handle
        Switch
    End Enum
#End Region
#End Region


    ''' <summary>
    ''' The arrow keyed "Finish": Complete, Behaving and Initialize set its shown state through the
    ''' indexer and its blinking through Blink.
    ''' </summary>
    Private mySign As ActionSign
    ''' <summary>
    ''' Top of PotData.PressureGauge (64); the pressure window is &amp;H41 rows tall, so even full
    ''' pressure leaves a one-row RANGE in Draw.
    ''' </summary>
    Private Const PressureMax As Byte = &H40
    ''' <summary>
    ''' The AddCounter value at which filling stops adding and starts draining one unit per frame
    ''' while the same button stays held.
    ''' </summary>
    Private Const OneClickLimit As Byte = 5
#Region "危険域"
#Region "使われるデータ"
    '!!--- データ ---!!
#Region "定数"
#End Region
#Region "変数"
    Private GrpPage(PageIndex.Length - 1) As GraphicPage
    Private _Status As StatusNo
    ''' <summary>
    ''' _SoupHeight shortens the drawn stream so it ends at the soup surface; it is set from outside
    ''' through SoupHeight.
    ''' </summary>
    Private _Position As Point, _SoupHeight As Integer
    Private PotData As PotParameter, HotWater As HotWaterParameter
#End Region
#End Region
#End Region


#Region "プロパティ"

    ''' <summary>
    ''' Only this setter applies the Preview presets: pressure 16 and gauge 128 * 0.75 = 96.
    ''' Behaving writes _Status directly and bypasses them.
    ''' </summary>
    Public Property Status() As StatusNo
        Get
            Return Me._Status
        End Get
        Set(ByVal Value As StatusNo)
            Me._Status = Value
            Select Case Me._Status
                Case StatusNo.Preview
                    PotData.PressureGauge = &H10
                    HotWater.Gauge = TankMax * 0.75
            End Select

        End Set
    End Property
    Public Property Position() As Point
        Get
            Return Me._Position
        End Get
        Set(ByVal Value As Point)
            Me._Position = Value
        End Set
    End Property
    ''' <summary>
    ''' Read-and-clear: returns the water poured since the last read and zeroes the store, so a
    ''' reader gets each unit once.
    ''' </summary>
    Public ReadOnly Property OutHotWater() As Byte
        Get
            Dim WorkBA As Byte
            WorkBA = HotWater._OutValue
            HotWater._OutValue = 0
            Return WorkBA
        End Get
    End Property
    Public WriteOnly Property SoupHeight() As Integer
        Set(ByVal Value As Integer)
            _SoupHeight = Value
        End Set
    End Property
    ''' <summary>
    ''' Once the flag is True the setter does nothing; otherwise the first assignment stores Value
    ''' and shows the Finish arrow, whatever Value is.
    ''' </summary>
    Public Property Complete() As Boolean
        Get
            Return PotData._CompleteFlag
        End Get
        Set(ByVal Value As Boolean)
            If PotData._CompleteFlag Then
            Else
                PotData._CompleteFlag = Value
                mySign("Finish") = True
            End If
        End Set
    End Property

#End Region


    Public Sub New()
        '-----
        '停止位置
        '-----
        ' The stream leaves the spout at Y + &H59 and runs &H94 - SoupHeight px, so it meets the
        ' soup (the cup's top + &H74 - Percent) when the pot stops 121 px above the cup's top,
        ' which stands &H7A tall on the table.
        PotData.StopY = CommonInfo.ScreenData.Table.Y - &H7A + &H74 - (&H59 + &H94)

        '-----
        '完了サイン
        '-----
        ' An up arrow by the pot's right side, near the handle, says the pot can be carried up and
        ' away. It rises while it blinks.
        Me.mySign = New ActionSign
        ' Both points sit at x = client width - 8, 128 and 48 px below StopY, each with a (0, -2)
        ' step, placing the arrow beside the pot's resting spot.
        Me.mySign.Add("Finish", New ActionSign.DataCapsule_Arrow_Straight( _
                      New ActionSign.DataCapsule_Arrow_Straight.PointParameter( _
                          New Point(CommonInfo.ScreenData.Client.Width - &H8, PotData.StopY + &H80), New Point(0, -2)), _
                      New ActionSign.DataCapsule_Arrow_Straight.PointParameter( _
                          New Point(CommonInfo.ScreenData.Client.Width - &H8, PotData.StopY + &H30), New Point(0, -2)), _
                      Color.Orange, 6, False))

        ' Make must run before Initialize, which reads the pot bitmap's height.
        Call Me.Make()
    End Sub
    ''' <summary>
    ''' The art fits HoverArea and Draw: the hot-water window at x &H3C..&H5F, y &H4C..&HCF, the
    ''' pressure window at x &H62..&H85, y &H8C..&HCF, the switch at x &H9E..&HA8 on the top edge,
    ''' the spout's mouth at (9, &H59), and the handle's hinge at (&H82, &H44).
    ''' </summary>
    Private Sub Make()
        Dim Path As New Drawing2D.GraphicsPath
        Dim Shade As Drawing2D.LinearGradientBrush
        ' Dark gray at the left edge, brightest at 35 %, then gray at the right, giving the body a
        ' rounded sheen.
        Dim Blend As New Drawing2D.ColorBlend
        Blend.Colors = New Color() {Color.DarkGray, Color.WhiteSmoke, Color.Gray}
        Blend.Positions = New Single() {0.0!, 0.35!, 1.0!}
        '-----
        '鍋本体
        '-----
        With GrpPage(PageIndex.Pot)
            .Bmp = New Bitmap(&HB0, &HD8)
            .Grp = Graphics.FromImage(.Bmp)
            .Grp.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

            '注ぎ口
            ' From the head's left side down to the mouth at x 9..&H17, y &H59.
            With Path
                .AddLine(&H2A, &H12, &H16, &H14)
                .AddBezier(&H16, &H14, &HC, &H16, &H8, &H1E, &H8, &H2A)
                .AddLine(&H8, &H2A, &H8, &H58)
                .AddLine(&H18, &H58, &H18, &H2C)
                .AddBezier(&H18, &H2C, &H18, &H28, &H1C, &H26, &H22, &H26)
                .AddLine(&H22, &H26, &H2A, &H26)
                .CloseFigure()
            End With
            .Grp.FillPath(Brushes.Gray, Path)
            .Grp.DrawPath(Pens.DimGray, Path)
            ' A black slot across the spout's mouth at y &H56..&H58, just above where the stream
            ' starts at &H59.
            .Grp.FillRectangle(Brushes.Black, &H9, &H56, &HE, &H3)

            '胴
            Path.Reset()
            With Path
                ' Four 32-px corner arcs make a rounded body from (&H22, &H28) to (&HAB, &HD5).
                .AddArc(&H22, &H28, &H20, &H20, 180, 90)
                .AddArc(&H8B, &H28, &H20, &H20, 270, 90)
                .AddArc(&H8B, &HB5, &H20, &H20, 0, 90)
                .AddArc(&H22, &HB5, &H20, &H20, 90, 90)
                .CloseFigure()
            End With
            ' The two White colors are replaced by the Blend through InterpolationColors; the
            ' gradient spans the body's width from x &H22 to &HAC.
            Shade = New Drawing2D.LinearGradientBrush(New Point(&H22, 0), New Point(&HAC, 0), Color.White, Color.White)
            Shade.InterpolationColors = Blend
            .Grp.FillPath(Shade, Path)
            .Grp.DrawPath(Pens.DimGray, Path)

            '頭
            ' The pump head; the push button rises from its flat top at x &H58..&H78.
            Path.Reset()
            With Path
                .AddArc(&H28, &H8, &H18, &H18, 180, 90)
                .AddArc(&H92, &H8, &H18, &H18, 270, 90)
                .AddLine(&HAA, &H2E, &H28, &H2E)
                .CloseFigure()
            End With
            .Grp.FillPath(New Drawing2D.LinearGradientBrush(New Point(0, &H8), New Point(0, &H2E), Color.Gray, Color.DimGray), Path)
            .Grp.DrawPath(Pens.Black, Path)

            'スイッチ
            .Grp.FillRectangle(Brushes.Red, &H9F, &H1, &H8, &H7)
            .Grp.DrawRectangle(Pens.DarkRed, &H9F, &H1, &H8, &H7)

            '湯量窓
            ' Draw fills the meter over x &H3E..&H5E, y &H4E..&HCE.
            .Grp.FillRectangle(New SolidBrush(Color.FromArgb(&HFF203040)), &H3E, &H4E, &H20, &H80)
            .Grp.DrawRectangle(New Pen(Color.Black, 2.0!), &H3D, &H4D, &H22, &H82)
            ' Nine ticks 16 px apart, one for every 16 gauge units.
            For Y As Integer = &H4E To &HCE Step &H10
                .Grp.DrawLine(Pens.LightGray, &H58, Y, &H5D, Y)
            Next

            '火力窓
            ' Draw fills the meter over x &H64..&H84, y &H8D..&HCE.
            .Grp.FillRectangle(New SolidBrush(Color.FromArgb(&HFF302020)), &H64, &H8D, &H20, &H41)
            .Grp.DrawRectangle(New Pen(Color.Black, 2.0!), &H63, &H8C, &H22, &H43)
        End With

        '-----
        '押しボタン
        '-----
        ' Draw puts it at (&H58, 6 - 16 + heat \ 4) under the pot, so the cap stands above the
        ' head when cold and sinks into it as the heat rises.
        With GrpPage(PageIndex.PushButton)
            ' 32 x 24: an 8-px cap across the full width over a 16-px wide stem centered below it.
            .Bmp = New Bitmap(&H20, &H18)
            .Grp = Graphics.FromImage(.Bmp)
            .Grp.FillRectangle(Brushes.Gray, &H8, &H6, &H10, &H12)
            .Grp.DrawRectangle(Pens.DimGray, &H8, &H6, &HF, &H11)
            .Grp.FillRectangle(Brushes.OrangeRed, 0, 0, &H20, &H8)
            .Grp.DrawRectangle(Pens.DarkRed, 0, 0, &H1F, &H7)
        End With

        '-----
        '取っ手
        '-----
        ' The hinge ring around (16, 16), where HoverArea catches it, and the grip running right.
        With GrpPage(PageIndex.Handle)
            ' The ring is a 270-degree arc from 135 degrees, closed by a 10-px half circle at the
            ' grip end, x &H32..&H3C, with a silver pin over the pivot.
            .Bmp = New Bitmap(&H40, &H20)
            .Grp = Graphics.FromImage(.Bmp)
            .Grp.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            Path.Reset()
            With Path
                .AddArc(&H5, &H5, &H16, &H16, 135, 270)
                .AddArc(&H32, &HB, &HA, &HA, 270, 180)
                .CloseFigure()
            End With
            .Grp.FillPath(Brushes.DimGray, Path)
            .Grp.DrawPath(Pens.Black, Path)
            .Grp.FillEllipse(Brushes.Silver, &HC, &HC, &H8, &H8)
            .Grp.DrawEllipse(Pens.Black, &HC, &HC, &H8, &H8)
        End With

        '-----
        '湯
        '-----
        ' Draw copies &H94 - SoupHeight rows from CopyTop 0..15, so the stream is &H94 + 16 tall;
        ' its highlights repeat every 16 px, so the scroll has no seam.
        With GrpPage(PageIndex.HotWater)
            .Bmp = New Bitmap(&HE, &HA4)
            .Grp = Graphics.FromImage(.Bmp)
            ' Starts 1 px in and is 12 px wide, leaving columns 0 and 13 transparent; the
            ' light-blue lines edge the stream.
            .Grp.FillRectangle(New SolidBrush(Color.FromArgb(Soup.HotWaterColor)), 1, 0, &HC, &HA4)
            .Grp.DrawLine(Pens.LightBlue, 1, 0, 1, &HA3)
            .Grp.DrawLine(Pens.LightBlue, &HC, 0, &HC, &HA3)
            For Y As Integer = 0 To &HA4 - 1 Step &H10
                .Grp.DrawLine(Pens.White, 4, Y, 4, Y + 6)
                .Grp.DrawLine(Pens.White, 9, Y + 8, 9, Y + 13)
            Next
        End With

        Path.Dispose()
    End Sub
    ''' <summary>
    ''' A new game: off screen above the top edge with the stream over the screen center, empty,
    ''' cold and not complete. Form_Main sets Slide to bring it down to StopY.
    ''' </summary>
    Public Sub Initialize()
        ' Fields are written directly, so the Preview presets of Status are not applied.
        _Status = StatusNo.Nothing
        ' Y equals minus the pot bitmap's 216-px height, so the whole pot starts above the top
        ' edge.
        _Position = New Point(CommonInfo.ScreenData.Client.Width \ 2 - &H10, -GrpPage(PageIndex.Pot).Bmp.Height)
        _SoupHeight = 0
        With PotData
            .CatchY = 0
            .PressureGauge = 0
            ._CompleteFlag = False
        End With
        With HotWater
            .Gauge = 0
            .SeesawButton.Clear()
            .AddCounter = 0
            .OutFlag = False
            ._OutValue = 0
            .CopyTop = 0
        End With
        ' Hides the arrow and stops its blinking for the new game.
        mySign("Finish") = False
        mySign.Blink("Finish") = False
    End Sub

    ''' <summary>
    ''' Called once per frame: reads the hovered area at the Pot cursor position, runs the current
    ''' state's step, then pours and cools whatever the state.
    ''' </summary>
    Public Sub Behaving()
        Dim HoveredArea As AreaNo, Delta As Integer
        HoveredArea = Me.HoverArea(CommonInfo.MouseData.Position(Mouse.PositionKey.Pot))

        Select Case _Status
            ' Idle: the hovered area picks the next state; entering a control locks the Pot key
            ' and shows the hand cursor only when GetLockersName is false.
            Case StatusNo.Taiki
                '---------------------------------------
                '----- 待機時
                '---------------------------------------
                    Select Case HoveredArea
                        Case AreaNo.HotwaterGauge
                            ' Clearing the seesaw lets the first press of either button count.
                            _Status = StatusNo.Tameru
                            '水増やし時
                            HotWater.SeesawButton.Clear()
                            With MouseData
                                If .GetLockersName(Mouse.PositionKey.Pot) Then
                                Else
                                    .Locked(Mouse.PositionKey.Pot)
                                    .Cursor = Cursors.Hand
                                End If
                            End With
                            With OpHint
                                .ActionShow.Clear()
                                ' The left and right marks alternate with Interval 15, 16 frames
                                ' each, hinting that the buttons are pressed in turn.
                                .ActionShow.Enqueue(OperationHint.ActionBit.LPush)
                                .ActionShow.Enqueue(OperationHint.ActionBit.RPush)
                                .Interval = 15
                                .Enabled = True
                            End With '.OpHint


                        Case AreaNo.PressureGauge
                            ' The wheel delta is zeroed on entry, so scrolling done before
                            ' reaching the window does not change the pressure.
                            _Status = StatusNo.Sousa
                            '火力調節時
                            MouseData.Delta(True) = 0
                            With MouseData
                                If .GetLockersName(Mouse.PositionKey.Pot) Then
                                Else
                                    .Locked(Mouse.PositionKey.Pot)
                                    .Cursor = Cursors.Hand
                                End If
                            End With
                            With OpHint
                                .ActionShow.Clear()
                                .ActionShow.Enqueue(OperationHint.ActionBit.Roll)
                                ' Roll paired with Nothing makes the wheel mark blink.
                                .ActionShow.Enqueue(OperationHint.ActionBit.Nothing)
                                .Interval = 15
                                .Enabled = True
                            End With


                        ' Grabbing is refused while water is pouring; otherwise hovering shows the
                        ' hand cursor and the left-button hint.
                        Case AreaNo.Handle
                            '持つ
                            If Me.HotWater.OutFlag Then
                                '出湯中
                            Else
                                With MouseData
                                    If .GetLockersName(Mouse.PositionKey.Pot) Then
                                    Else
                                        .Locked(Mouse.PositionKey.Pot)
                                        .Cursor = Cursors.Hand
                                        With CommonInfo.OpHint
                                            .ActionShow.Clear()
                                            .ActionShow.Enqueue(OperationHint.ActionBit.LPush)
                                            .Enabled = True
                                        End With
                                    End If
                                    If .LeftButton(Mouse.ButtomKey.Pot) Then
                                        _Status = StatusNo.Motu
                                        ' CatchY is the pot top's offset from the cursor, so the
                                        ' pot keeps its grip point while carried; a pot at Y 100
                                        ' grabbed at cursor Y 170 gives CatchY -70.
                                        PotData.CatchY = _Position.Y - .Position(Mouse.PositionKey.Pot).Y
                                        .Locked(Mouse.ButtomKey.Pot)
                                        ' An arrow already showing starts blinking while the pot
                                        ' is held.
                                        If Me.mySign("Finish") Then
                                            Me.mySign.Blink("Finish") = True
                                        End If
                                        .Cursor = Cursors.PanNorth
                                        CommonInfo.OpHint.Enabled = False
                                    End If
                                End With '.MouseData

                            End If


                        ' Only with CommonInfo.ShortCut: the left button sets the gauge to 100,
                        ' and the right button sets _OutValue to 100 whatever the gauge held,
                        ' empties the gauge and marks the pot complete.
                        Case AreaNo.Switch
                            'スイッチ
                            If CommonInfo.ShortCut Then
                                With CommonInfo.MouseData
                                    If .GetLockersName(Mouse.PositionKey.Pot) Then
                                    Else
                                        .Locked(Mouse.PositionKey.Pot)
                                    End If
                                    .Cursor = Cursors.Hand
                                End With
                                CommonInfo.OpHint.Enabled = False
                                If MouseData.LeftButton(Mouse.ButtomKey.Pot) AndAlso HotWater.Gauge <> 100 Then
                                    'タンク満たす
                                    HotWater.Gauge = 100
                                    Beep()
                                ElseIf MouseData.RightButton(Mouse.ButtomKey.Pot) AndAlso HotWater.Gauge > 0 Then
                                    '鍋に移す
                                    _Status = StatusNo.Sousa
                                    HotWater._OutValue = 100
                                    HotWater.Gauge = 0
                                    Me.Complete = True
                                    Beep()
                                End If
                            End If

                        ' Leaving every control releases the lock, cursor and hint, but only when
                        ' GetLockersName is true for the Pot key.
                        Case AreaNo.Free
                            '無関係
                                If MouseData.GetLockersName(Mouse.PositionKey.Pot) Then
                                    MouseData.Locked(Mouse.PositionKey.Pot)
                                    MouseData.Cursor = Cursors.Default
                                    OpHint.Enabled = False
                                End If

                    End Select


            ' Filling: each permitted press restarts AddCounter, and presses must alternate left
            ' and right. Holding adds 1, 2, 3, 4, 5 over five frames (15 units), after which each
            ' further held frame drains one unit.
            Case StatusNo.Tameru
                '---------------------------------------
                '----- 水増やし時 -----
                '---------------------------------------
                    Dim BTN As SeesawButtonSystem.Button
                    If MouseData.LeftButton(Mouse.ButtomKey.HotWater) Then
                        BTN = SeesawButtonSystem.Button.Left
                    ElseIf MouseData.RightButton(Mouse.ButtomKey.HotWater) Then
                        BTN = SeesawButtonSystem.Button.Right
                    Else
                        BTN = SeesawButtonSystem.Button.Nothing
                        ' Releasing raises AddCounter to 6, past both branches below; a repeat
                        ' press of the same button, which Permit refuses and so does not reset the
                        ' counter, then adds nothing.
                        If HotWater.AddCounter < &H6 Then
                            'ボタンを離して操作上限に到達されてると
                            '急なカウンタ減少がか考えられる
                            HotWater.AddCounter = 6
                        End If
                    End If
                    ' With no button held, the state returns to idle only once the cursor leaves
                    ' the window.
                    If BTN = SeesawButtonSystem.Button.Nothing Then
                        If HoveredArea = AreaNo.HotwaterGauge Then
                        Else
                            _Status = StatusNo.Taiki
                        End If
                    Else
                        With MouseData
                            .Locked(Mouse.ButtomKey.HotWater)
                            If HotWater.SeesawButton.Permit(BTN) Then
                                HotWater.AddCounter = 0
                            End If
                        End With 'MouseData
                        If HotWater.AddCounter < OneClickLimit Then
                            HotWater.AddCounter += 1
                            HotWater.Gauge += HotWater.AddCounter
                            ' The gauge is capped at TankMax (128).
                            If HotWater.Gauge > TankMax Then
                                '最大値の制限
                                HotWater.Gauge = TankMax
                            End If
                        ElseIf HotWater.AddCounter = OneClickLimit Then
                            '過増加制限
                            If HotWater.Gauge > 0 Then
                                HotWater.Gauge -= 1
                            End If
                        End If

                    End If


            ' Pressure: each WHEEL_DELTA of wheel movement changes pressure by 4, and a negative
            ' delta raises it; integer division drops partial steps, and the result is clamped to
            ' 0..PressureMax.
            Case StatusNo.Sousa
                '---------------------------------------
                '----- 火力調節時 -----
                '---------------------------------------
                Delta = CommonInfo.MouseData.Delta(True)
                If Delta = 0 Then
                Else
                    ' A Delta of -2 * WHEEL_DELTA gives -2 * 4 = -8 here, so the pressure rises by
                    ' 8.
                    PotData.PressureGauge -= (Delta \ Mouse.WHEEL_DELTA) * 4
                    If PotData.PressureGauge > PressureMax Then
                        PotData.PressureGauge = PressureMax
                    End If
                    If PotData.PressureGauge < 0 Then
                        PotData.PressureGauge = 0
                    End If
                End If
                If HoveredArea = AreaNo.PressureGauge Then
                Else
                    _Status = StatusNo.Taiki
                End If

            ' Carrying: while the left button stays down, the pot follows the cursor vertically,
            ' clamped between Min and StopY.
            Case StatusNo.Motu
                '---------------------------------------
                '----- 鍋持ち時 -----
                '---------------------------------------
                With CommonInfo.MouseData
                    If .LeftButton(Mouse.ButtomKey.Pot) Then
                        '機能中
                        Dim Max As Integer, Min As Integer
                        _Position.Y = .Position(Mouse.PositionKey.Pot).Y + PotData.CatchY
                        ' Min = -(176 \ 3) * 2 = -116, so the pot's top can be dragged at most 116
                        ' px above the screen.
                        Min = -(GrpPage(PageIndex.Pot).Bmp.Size.Width \ 3) * &H2
                        Max = PotData.StopY
                        ' CType(True, Integer) is -1 in VB, so an out-of-range term cancels the
                        ' overshoot: Y = -130 adds -1 * (-130 + 116) = 14, giving -116; in range,
                        ' both terms are 0.
                        _Position.Y += CType(_Position.Y < Min, Integer) * (_Position.Y - Min) + _
                                        CType(_Position.Y > Max, Integer) * (_Position.Y - Max)
                        ' Once complete, lifting the pot's top above y 33 hides the arrow, and
                        ' lowering it shows the arrow again.
                        If PotData._CompleteFlag Then
                            '盛り付け制限
                            If _Position.Y < 33 Then
                                If Me.mySign("Finish") Then
                                    Me.mySign("Finish") = False
                                End If
                            Else
                                If Me.mySign("Finish") Then
                                Else
                                    Me.mySign("Finish") = True
                                End If
                            End If
                        End If
                    Else
                        ' Releasing above y 33 after completion stows the pot; otherwise it slides
                        ' back to StopY and the arrow stops blinking.
                        If PotData._CompleteFlag AndAlso _Position.Y < 33 Then
                            _Status = StatusNo.Simau
                        Else
                            _Status = StatusNo.Slide
                            If Me.mySign.Blink("Finish") Then
                                Me.mySign.Blink("Finish") = False
                            End If
                        End If
                        .Locked(Mouse.PositionKey.Pot)
                        .Cursor = Cursors.Default
                    End If
                End With
            ' Moves 16 px per frame toward StopY and snaps when within 16; from 40 px away it goes
            ' to 24, then 8, then snaps and turns idle.
            Case StatusNo.Slide
                '---------------------------------------
                '----- 鍋スライド -----
                '---------------------------------------
                If Math.Abs(_Position.Y - PotData.StopY) > &H10 Then
                    '16ずつ停止位置へ
                    _Position.Y += &H10 * Math.Sign(PotData.StopY - _Position.Y)
                Else
                    _Position.Y = PotData.StopY
                    _Status = StatusNo.Taiki
                End If
            ' Rises 16 px per frame until its top is above minus the bitmap height; then the
            ' Nothing status makes Draw skip the pot.
            Case StatusNo.Simau
                '---------------------------------------
                '----- 鍋収納時
                '---------------------------------------
                If _Position.Y < -GrpPage(PageIndex.Pot).Bmp.Size.Height Then
                    _Status = StatusNo.Nothing
                Else
                    _Position.Y -= &H10
                End If

        End Select

        '-----
        '付加出力
        '-----
        If PotData.PressureGauge > 0 AndAlso HotWater.Gauge > 0 Then
            ' Pours in any state, whenever pressure and water remain.
            Dim Flow As Byte, PourVolume As Byte
            ' Flow = 1 + pressure \ 16: pressure 1..15 pours 1 unit per frame, 16..31 pours 2, and
            ' 64 pours 5; PourVolume is the lesser of Flow and the water left.
            Flow = &H1 + PotData.PressureGauge \ &H10
            PourVolume = IIf(HotWater.Gauge < Flow, HotWater.Gauge, Flow)
            HotWater._OutValue += PourVolume
            ' Subtracts the whole unread _OutValue; when OutHotWater is read every frame, that
            ' equals PourVolume.
            HotWater.Gauge -= HotWater._OutValue
            ' Moves the stream's source window up by the amount poured, wrapped into 0..15, which
            ' scrolls the highlights down: CopyTop 0 with 2 poured becomes 14.
            HotWater.CopyTop = (HotWater.CopyTop - HotWater._OutValue + &H10) Mod &H10
            HotWater.OutFlag = True
        ElseIf HotWater.OutFlag Then
            HotWater.OutFlag = False

        End If
        ' Pressure cools by 1 per frame unless the wheel moved this frame. Delta is set only in
        ' the pressure state and is 0 elsewhere, so full pressure 64 fades to 0 in 64 frames.
        If Delta <> 0 OrElse PotData.PressureGauge <= 0 Then
        Else
            'まだ下がれる
            PotData.PressureGauge -= 1

        End If

    End Sub
    ''' <summary>
    ''' Maps a cursor position, in the same coordinates as _Position, to a control of the pot using
    ''' offsets that match Make's art; tests run in order, the first match wins, and borders are
    ''' excluded.
    ''' </summary>
    Private Function HoverArea(ByVal MousePos As Point) As AreaNo
        Dim PosA As Point, LocalPos As Point, Center As Point
        '取っ手中心の計算
        LocalPos = Me._Position
        Center = New Point(&H82, &H44)
        ' PosA is the hinge in those coordinates, the center of the handle test's 13-px radius.
        PosA = LocalPos + New Size(Center)
        '-----
        If _Position.X + &H3C < MousePos.X AndAlso _
           _Position.X + &H5F > MousePos.X AndAlso _
           _Position.Y + &H4C < MousePos.Y AndAlso _
           _Position.Y + &HCF > MousePos.Y Then
            'HOT WATER
            Return AreaNo.HotwaterGauge
        ElseIf _Position.X + &H62 < MousePos.X AndAlso _
           _Position.X + &H85 > MousePos.X AndAlso _
           _Position.Y + &H8C < MousePos.Y AndAlso _
           _Position.Y + &HCF > MousePos.Y Then
            'PRESSURE
            Return AreaNo.PressureGauge
        ElseIf Math.Abs(Math.Sqrt((PosA.X - MousePos.X) ^ &H2 + (PosA.Y - MousePos.Y) ^ &H2)) < &HD Then
            '取っ手
            Return AreaNo.Handle
        ElseIf _Position.X + &H9E < MousePos.X AndAlso _
               _Position.X + &HA8 > MousePos.X AndAlso _
               _Position.Y - &H1 < MousePos.Y AndAlso _
               _Position.Y + &H9 > MousePos.Y Then
            'スイッチ
            Return AreaNo.Switch
        Else
            Return AreaNo.Free
        End If
    End Function
    ''' <summary>
    ''' Paints back to front: the Finish sign, the push button, the pot body, the rotated handle,
    ''' both meters, then the stream; nothing is drawn while the status is Nothing.
    ''' </summary>
    Public Sub Draw(ByVal Grp As Graphics)
        Dim WorkA As Byte, WorkPOS As Point, TopPOS As Point
        Dim RANGE As Byte
        Dim Theta As Single
        If Me._Status = StatusNo.Nothing Then Exit Sub

        ' The sign goes first so the pot covers it. The push button then sits at y 6 - WorkA,
        ' where WorkA = 16 - pressure \ 4 (16 in Preview): y -10 when cold, y 6 at pressure 64. It
        ' is drawn before the pot, so the head hides its stem.
        Call Me.mySign.Draw(Grp)
        '-----
        'メーター調整
        '-----
        WorkA = &H10 - IIf(Me._Status <> StatusNo.Preview, Me.PotData.PressureGauge \ &H4, 0)
        '-----
        'press置き
        '-----
        Grp.DrawImage(GrpPage(PageIndex.PushButton).Bmp, Me._Position + New Size(&H58, &H6 - WorkA))
        '-----
        '鍋描
        '-----
        Grp.DrawImage(GrpPage(PageIndex.Pot).Bmp, Me._Position)
        '-----
        '取っ手
        '-----
        Theta = If(_Status < StatusNo.Slide, &H14, &H10E)
        ' Theta is 20 degrees before Slide and 270 while sliding, carrying or stowing, lifting the
        ' grip upright. Translating to the hinge first makes the rotation pivot there, and
        ' ResetTransform also drops any transform Grp had on entry.
        Grp.TranslateTransform(Me._Position.X + &H82, Me._Position.Y + &H44)
        Grp.RotateTransform(Theta)
        Grp.DrawImage(GrpPage(PageIndex.Handle).Bmp, -&H10, -&H10)
        Grp.ResetTransform()
        '-----
        '湯量メーター
        '-----
        WorkPOS = Me._Position + New Size(&H5E, &HCE)
        ' The meter grows upward by Gauge px from the window's bottom-right (&H5E, &HCE) and is 32
        ' px wide; Gauge 96 fills rows &H6E..&HCE.
        TopPOS = WorkPOS - New Size(&H20, HotWater.Gauge)
        Dim MeterBrush As New SolidBrush(Color.FromArgb(&H8000FFFF))
        Grp.FillRectangle(MeterBrush, New Rectangle(TopPOS, New Size(WorkPOS - New Size(TopPOS))))
        '-----
        '火力メーター
        '-----
        RANGE = &H41 - PotData.PressureGauge
        ' RANGE = 65 - pressure rows are filled from the bottom, with alpha 3 * pressure. At 0 the
        ' whole window is covered but transparent; at 32, the bottom 33 rows at alpha 96; at 64,
        ' one row at alpha 192.
        WorkA = PotData.PressureGauge * &H3
        MeterBrush.Color = Color.FromArgb(WorkA, Color.Red)
        Grp.FillRectangle(MeterBrush, New Rectangle(Me._Position + _
                                New Size(&H64, &HCE - RANGE), New Size(&H20, RANGE)))
        MeterBrush.Dispose()
        '-----
        '出湯状況の描
        '-----
        If HotWater.OutFlag Then
            '送り出し中
            WorkA = &H94 - Me._SoupHeight
            ' Copies &H94 - SoupHeight rows from CopyTop to the spout's mouth at (9, &H59), so
            ' higher soup shortens the stream; in Preview the whole bitmap is drawn without
            ' pouring.
            Grp.DrawImage(GrpPage(PageIndex.HotWater).Bmp, _
                          Me._Position.X + &H9, Me._Position.Y + &H59, _
                          New Rectangle(0, HotWater.CopyTop, &HE, WorkA), _
                          GraphicsUnit.Pixel)
        ElseIf _Status = StatusNo.Preview Then
            '設定中
            Grp.DrawImage(GrpPage(PageIndex.HotWater).Bmp, Me._Position + New Size(&H9, &H59))
        End If
    End Sub
    ''' <summary>
    ''' Copies a part bitmap to the clipboard; Index is a PageIndex value below Length (4).
    ''' </summary>
    Public Sub Preview_ToClipboard(ByVal Index As Byte)
        If GrpPage(Index).Bmp Is Nothing Then Exit Sub
        Clipboard.SetDataObject(GrpPage(Index).Bmp, True)

    End Sub

#Region "構造体"

#Region "パラメータ"
    ''' <summary>
    ''' PotData is a field, so With PotData and member writes change the pot's own copy of this
    ''' structure.
    ''' </summary>
    Private Structure PotParameter
        ''' <summary>
        ''' StopY is the resting Y, CatchY the grab offset used while carrying, and _CompleteFlag
        ''' what Complete reports.
        ''' </summary>
        Public StopY As Integer, CatchY As Integer, _CompleteFlag As Boolean
        '-----
        '火力ゲージ 0～64
        '-----
        Public PressureGauge As Integer
    End Structure
    Private Structure HotWaterParameter
        ''' <summary>
        ''' Gauge runs 0..TankMax when filled by hand, while the switch sets it to 100.
        ''' </summary>
        Public Gauge As Integer, SeesawButton As SeesawButtonSystem
        ''' <summary>
        ''' AddCounter drives the fill rate, OutFlag is true on frames that poured, _OutValue holds
        ''' pour not yet read by OutHotWater, and CopyTop is the stream's scroll row, 0..15.
        ''' </summary>
        Public AddCounter As Byte, OutFlag As Boolean, _OutValue As Byte, CopyTop As Integer
    End Structure
    Private Structure SeesawButtonSystem
        Private LastButton As Button
        Public Sub Clear()
            LastButton = Button.Nothing
        End Sub
        ''' <summary>
        ''' Refuses only a repeat of the last non-Nothing button: Left then Left gives True, False,
        ''' while Left then Right gives True, True; a refused press leaves LastButton unchanged.
        ''' </summary>
        Public Function Permit(ByVal NowButton As Button) As Boolean
            '同じボタンの連打は不許可
            Permit = Not (LastButton <> Button.Nothing AndAlso NowButton = LastButton)
            If Permit Then
                LastButton = NowButton
            End If
        End Function
        Public Enum Button As Byte
            [Nothing]
            Left
            Right
        End Enum
    End Structure
#End Region
#Region "グラフィック資源"
    ''' <summary>
    ''' Public so callers can pass these to Preview_ToClipboard; Length sizes GrpPage.
    ''' </summary>
    Public Enum PageIndex As Byte
        Pot
        PushButton
        Handle
        HotWater
        Length
    End Enum
    Private Structure GraphicPage
        Public Bmp As Bitmap, Grp As Graphics
    End Structure
#End Region

#End Region
End Class
