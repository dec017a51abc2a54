' Draws an on-screen mouth figure (lips, teeth, tongue) with two circular gauges around it, and
' animates it from the mouse position relative to Position. Make must render the bitmaps into
' GrpPage before Draw, ShadowDraw's siblings or Preview_ToClipboard read them. Behaving is called
' once per tick: in Dasu it lowers AppearCounter, which fades the face in, then switches to
' Susuru. In Susuru it turns the mouse offset into polar form in LungSubSystem, picks a zone by
' radius and updates the shared operation hints. Circling the mouse inside the gauge ring drives
' _Force and the lung air, which cycles between 0 and CapacityMax. Mouse clicks and HotSurprise
' move the teeth through ToothStatus, and Draw renders whatever state the last Behaving call left.
Partial Public Class HumanBody
    ''' <summary>
    ''' Holds front and rear amounts; the constructor and both setters refresh the cached gauge
    ''' value, so it always matches the current total.
    ''' </summary>
    Public Structure MouthPalameter
        Public Function GetTotal() As Integer
            Return _Front + _Rear
        End Function
        Public Sub New(ByVal FrontValue As Integer, ByVal RearValue As Integer)
            _Front = FrontValue
            _Rear = RearValue
            NoodlePercentage()
        End Sub

        Private _Front As Integer
        Public Property Front() As Integer
            Get
                Return _Front
            End Get
            Set(ByVal value As Integer)
                _Front = value
                NoodlePercentage()
            End Set
        End Property
        Private _Rear As Integer
        Public Property Rear() As Integer
            Get
                Return _Rear
            End Get
            Set(ByVal value As Integer)
                _Rear = value
                NoodlePercentage()
            End Set
        End Property

        Private _NoodlePercentage As Byte
        Public ReadOnly Property GetNoodlePercentage() As Byte
            Get
                Return _NoodlePercentage
            End Get
        End Property
        Private Sub NoodlePercentage()
            ' Scales the total to 0..65 rather than a percentage, so Draw's ring radius 41 + value
            ' spans 41..106, the gauge band in HoverJudge. Example: total 1024 gives 32.5, which
            ' CByte rounds to even, giving 32. A negative total, or one large enough to pass 255,
            ' makes CByte throw.
            _NoodlePercentage = CByte(GetTotal() / HumanBody.CapacityMax * 65)
        End Sub
    End Structure
    ''' <summary>
    ''' Keeps the current and previous mouse offsets in polar form so GetPower can measure circular
    ''' motion around the face.
    ''' </summary>
    Public Structure LungParameter 'Air gauge Parameter
        Private Structure Pos
            Public WriteOnly Property SetPos() As Point
                Set(ByVal value As Point)
                    X = value.X
                    Y = value.Y
                End Set
            End Property
            Dim X As Integer
            Dim Y As Integer
            Dim Angle As Double
            Dim Range As Integer
        End Structure
        Enum BreathStatusNo As Byte
            [In]
            Out
        End Enum

        Private NowPos As Pos
        Private BeforePos As Pos

        Public BreathStatus As BreathStatusNo
        ''' <summary>
        ''' With InitFlag set, both samples end up equal, so the next GetPower returns 0 and the
        ''' first frame causes no jump.
        ''' </summary>
        Public Sub SetNowPos(ByVal Position As Point, Optional ByVal InitFlag As Boolean = False)
            If Not InitFlag Then BeforePos = NowPos
            NowPos.SetPos = Position
            If NowPos.X = 0 Then
                NowPos.Angle = Math.PI / 2
            Else
                ' Atan gives (-π/2, π/2); adding π to negatives maps it to [0, π), and the Y<0
                ' step below lifts the other half to [π, 2π). Example: (1,-1) gives -π/4, then
                ' 3π/4, then 7π/4.
                NowPos.Angle = Math.Atan(NowPos.Y / NowPos.X)
                If NowPos.Angle < 0 Then
                    NowPos.Angle += Math.PI
                End If
            End If
            ' The Y=0, X<0 case is needed because Atan(0/-1) is 0, not negative, so without it
            ' (-5,0) would get angle 0 instead of π.
            If NowPos.Y < 0 Or (NowPos.Y = 0 And NowPos.X < 0) Then
                NowPos.Angle += Math.PI
            End If
            ' Range is the rounded distance from the face centre, which HoverJudge classifies.
            NowPos.Range = CInt(Math.Sqrt(NowPos.X ^ 2 + NowPos.Y ^ 2))
            If InitFlag Then BeforePos = NowPos
        End Sub
        Public Function GetPower() As Integer
            ' The sign of the angle change gives the rotation direction; a change of π or more is
            ' read as crossing the 0/2π seam, so the sign is flipped. Example: 6.2 to 0.1 rad
            ' gives -1, flipped to +1.
            Dim RotFlag As Integer = Math.Sign(NowPos.Angle - BeforePos.Angle)
            If Math.Abs(NowPos.Angle - BeforePos.Angle) >= Math.PI Then
                RotFlag = -RotFlag
            End If
            ' Magnitude is the straight distance between the two samples, not the arc. Example:
            ' (30,0) to (0,30) gives +42.
            Dim Power As Integer = CInt(Math.Sqrt((NowPos.X - BeforePos.X) ^ 2 + (NowPos.Y - BeforePos.Y) ^ 2) * RotFlag)
            Return Power
        End Function

        Public ReadOnly Property GetRange() As Integer
            Get
                Return NowPos.Range
            End Get
        End Property

        Private _Air As Integer
        Public Property Air() As Integer
            Get
                Return _Air
            End Get
            Set(ByVal value As Integer)
                ' Clamping makes Air land exactly on 0 or CapacityMax, which Behaving's Select
                ' Case needs to flip BreathStatus.
                Select Case value
                    Case Is < 0
                        _Air = 0
                    Case Is > HumanBody.CapacityMax
                        _Air = HumanBody.CapacityMax
                    Case Else
                        _Air = value
                End Select
                AirPercentage()
            End Set
        End Property
        Private _AirPercentage As Byte
        Public ReadOnly Property GetAirPercentage() As Byte
            Get
                Return _AirPercentage
            End Get
        End Property
        Private Sub AirPercentage()
            ' Same 0..65 scaling as the mouth gauge, giving the second ring's radius.
            _AirPercentage = CByte(_Air / HumanBody.CapacityMax * 65)
        End Sub
    End Structure
    Private Structure TongueParameter
        Public _Counter As Byte
        Public Property Counter() As Byte
            Get
                Return _Counter
            End Get
            Set(ByVal value As Byte)
                _Counter = value
            End Set
        End Property

        Function GetPosition(Optional ByVal NextFlag As Boolean = True) As Point
            Dim P As Point
            ' CInt(True) is -1 in VB, so the term is 4 when _Counter > 2 and 0 otherwise. Counters
            ' 0,1,2,3 give offsets 0,1,2,1, and X values 131,139,147,139, a back-and-forth sway.
            Dim CountAbs As Byte = CByte(Math.Abs(CInt(_Counter > 2) * -4 - _Counter))
            P.X = 131 + (8 * CountAbs)
            P.Y = 132
            ' Wraps the counter through 0..3, so four calls complete one sway.
            If NextFlag Then _Counter = CByte((_Counter + 1) Mod 4)
            Return P
        End Function
    End Structure
    Private Enum AreaNo As Byte
        Other
        Mouth
        Gauge
    End Enum
    Private Structure GraphicPage
        Dim Bmp As Bitmap
        Dim Grp As Graphics
        Dim Center As Point
    End Structure
    Enum StatusNo As Byte
        [Nothing]
        Preview
        Dasu
        Susuru
    End Enum
    Enum PageIndex As Byte
        Lip
        Tooth
        Tongue
        Length
    End Enum
    ''' <summary>
    ''' Draw shows the open teeth frame only for Open; every other value shows the closed frame.
    ''' </summary>
    Private Enum ToothStatusNo As Byte
        Open
        ButtonClose
        NeverClose
        CountDownClose
    End Enum
    ''' <summary>
    ''' Shared upper bound for the mouth total and lung air, and the divisor for both gauge values.
    ''' </summary>
    Public Const CapacityMax As Integer = 2048

    Public mySteam As Steam

    Private GrpPage() As GraphicPage
    Private Sub Make()
        GrpPage(PageIndex.Lip).Bmp = New Bitmap(213, 213)
        GrpPage(PageIndex.Lip).Grp = Graphics.FromImage(GrpPage(PageIndex.Lip).Bmp)
        With GrpPage(PageIndex.Lip)
            ' The bitmap is 213 pixels wide, so the centre is (106,106), where Draw pins Position
            ' in the Dasu and Susuru states.
            .Center = New Point(.Bmp.Size.Width \ 2, .Bmp.Size.Height \ 2)
            ' Start 180 with sweep 180 draws only the upper halves, so the two offset arcs form
            ' the upper lip and the next call's lower half-ellipse forms the lower lip.
            Circle(.Grp, Color.Red, .Center - New Size(12, 0), New Size(29, 56), 180, 180)
            Circle(.Grp, Color.Red, .Center + New Size(12, 0), New Size(29, 56), 180, 180)
            Circle(.Grp, Color.Red, .Center, New Size(41, 52), , 180)
            Circle(.Grp, Color.Black, .Center, New Size(40, 40))

            .Bmp.SetPixel(.Center.X, .Center.Y, Color.Red)
            Dim R As Integer = .Center.X
            ' A circle of radius 106 reaches the bitmap edge and matches the largest gauge radius.
            .Grp.DrawEllipse(Pens.White, .Center.X - R, .Center.Y - R, R * 2, R * 2)

        End With

        ' Fuchsia serves as a key colour: everything painted with it becomes transparent at
        ' MakeTransparent below.
        Dim Col As Color = Color.Fuchsia
        Dim TPic As GraphicPage
        Dim Loop1 As Integer
        ' Two stacked 81-pixel frames: rows 0–80 become the open teeth and rows 81–161 the closed
        ' teeth.
        TPic.Bmp = New Bitmap(81, 162)
        TPic.Grp = Graphics.FromImage(TPic.Bmp)
        TPic.Grp.Clear(Col)
        For Loop1 = 0 To 1
            Circle(TPic.Grp, Color.White, New Point(40, 40 + (81 * Loop1)), New Size(40, 40))
        Next

        For Loop1 = 1 To 3
            ' Key-coloured lines at x = 20, 40, 60 split each disc into separate teeth.
            TPic.Grp.DrawLine(New Pen(Col), Loop1 * 20, 0, Loop1 * 20, 161)
        Next

        ' Cutting out rows 24–72 of the top frame leaves upper and lower teeth with a gap, the
        ' open frame; the bottom frame gets only a one-pixel seam at y = 121.
        TPic.Grp.FillRectangle(New SolidBrush(Col), 0, 24, 81, 49)
        TPic.Grp.DrawLine(New Pen(Col), 0, 121, 80, 121)

        TPic.Bmp.MakeTransparent(Col)

        Dim PID As Integer = PageIndex.Tooth
        With GrpPage(PID)
            .Bmp = CType(TPic.Bmp.Clone, Bitmap)
            .Grp = Graphics.FromImage(.Bmp)
            ' Height\4 is 40, the centre of the first 81-pixel frame, so either frame drawn with
            ' this centre lands on Position.
            .Center = New Point(.Bmp.Size.Width \ 2, .Bmp.Size.Height \ 4)

            ' Black discs go under the teeth so the cut-out gaps show the dark mouth rather than
            ' the background.
            For Loop1 = 0 To 1
                Circle(.Grp, Color.Black, New Point(40, 40 + (81 * Loop1)), New Size(40, 40))
            Next
            .Grp.DrawImage(TPic.Bmp, 0, 0)
            TPic.Bmp.Dispose()
            TPic.Grp.Dispose()
        End With

        PID = PageIndex.Tongue
        GrpPage(PID).Bmp = New Bitmap(63, 63)
        GrpPage(PID).Grp = Graphics.FromImage(GrpPage(PID).Bmp)
        With GrpPage(PID)
            .Center = New Point(.Bmp.Size.Width \ 2, .Bmp.Size.Height \ 2)
            Dim TGPath As New Drawing2D.GraphicsPath
            With TGPath
                .AddArc(0, 0, 15, 15, 180, 90)
                .AddArc(24, 0, 7, 7, 270, 90)
                .AddArc(31, 0, 7, 7, 180, 90)
                .AddArc(47, 0, 15, 15, 270, 90)
                .AddArc(0, 31, 62, 31, 0, 180)
                .CloseFigure()
            End With
            .Grp.FillPath(New SolidBrush(Color.FromArgb(&HFFDF0010)), TGPath)
            .Grp.DrawPath(Pens.Red, TGPath)
            .Grp.DrawLine(Pens.Pink, 31, 4, 31, 6)
            .Grp.DrawLine(Pens.DarkRed, 31, 8, 31, 61)
        End With
    End Sub

    Private _Status As StatusNo
    Public Property Status() As StatusNo
        Get
            Return _Status
        End Get
        Set(ByVal value As StatusNo)
            _Status = value
        End Set
    End Property

    Private _Position As Point
    Public Property Position() As Point
        Get
            Return _Position
        End Get
        Set(ByVal value As Point)
            _Position = value
        End Set
    End Property

    ''' <summary>
    ''' Cp is the centre and R holds the horizontal and vertical radii; St and Sa are start and
    ''' sweep angles in degrees, defaulting to a full ellipse. Outlining in the same colour covers
    ''' the pie's edge pixels.
    ''' </summary>
    Private Sub Circle(ByVal G As Graphics, ByVal C As Color, ByVal Cp As Point, ByVal R As Size, Optional ByVal St As Integer = 0, Optional ByVal Sa As Integer = 360)
        G.FillPie(New SolidBrush(C), Cp.X - R.Width, Cp.Y - R.Height, R.Width * 2, R.Height * 2, St, Sa)
        G.DrawPie(New Pen(C), Cp.X - R.Width, Cp.Y - R.Height, R.Width * 2, R.Height * 2, St, Sa)
    End Sub

    ''' <summary>
    ''' Because MouthPalameter is a Structure, the getter returns a copy; a change only takes effect
    ''' once the whole value is written back through the setter.
    ''' </summary>
    Public Property Quantity() As MouthPalameter
        Get
            Return MouthSubSystem
        End Get
        Set(ByVal value As MouthPalameter)
            MouthSubSystem = value
        End Set
    End Property
    Private _Force As Integer
    Public ReadOnly Property Force() As Integer
        Get
            Return _Force
        End Get
    End Property

    ''' <summary>
    ''' AppearCounter is the alpha of Draw's black fade overlay; CloseCounter counts released-button
    ''' ticks before the teeth reopen; AtitiFlag keeps the steam and tongue animation running.
    ''' </summary>
    Dim AppearCounter As Byte
    Dim MouthSubSystem As MouthPalameter
    Dim LungSubSystem As LungParameter
    Dim ToothStatus As ToothStatusNo
    Dim CloseCounter As Byte
    Dim AtitiFlag As Boolean
    Dim Tongue As TongueParameter

    Sub Behaving()
        ' A Static local in an instance method persists per instance between calls, so hints are
        ' rebuilt only when the zone changes.
        Static LastArea As AreaNo = AreaNo.Other
        If Status = StatusNo.Susuru Then
            _Force = 0
            Dim Power As Integer = 0
            '<mouth->lung(Air)>
            Dim MousePos As Point = CommonInfo.MouseData(Mouse.PositionKey.Mouth)
            ' Offsets are taken from Position, so angle and range are measured around the face
            ' centre.
            LungSubSystem.SetNowPos(New Point(MousePos.X - Position.X, MousePos.Y - Position.Y))
            Dim Area As AreaNo = HoverJudge(LungSubSystem.GetRange)
            Select Case Area
                Case AreaNo.Gauge
                    ' LastArea becomes Gauge only in the Else branch, so entering the ring with
                    ' the button held keeps the old area and skips the breathing block below until
                    ' release.
                    If LastArea = Area AndAlso CommonInfo.OpHint.Enabled Then
                    ElseIf CommonInfo.MouseData.LeftButton(Mouse.ButtomKey.Mouth) Then
                    Else
                        LastArea = Area
                        With CommonInfo.OpHint
                            With .ActionShow
                                .Clear()
                                .Enqueue(OperationHint.ActionBit.LungSlope)
                            End With
                        End With
                    End If
                Case AreaNo.Mouth
                    If LastArea = Area Then
                    Else
                        LastArea = Area
                        With CommonInfo.OpHint
                            With .ActionShow
                                .Clear()
                                .Enqueue(OperationHint.ActionBit.MouthOpen)
                                .Enqueue(OperationHint.ActionBit.None)
                            End With
                            .Interval = 15
                            .Enabled = True
                        End With
                    End If
                Case AreaNo.Other
                    If LastArea = Area Then
                    Else
                        LastArea = Area
                        CommonInfo.OpHint.Enabled = False
                    End If
            End Select
            If LastArea = AreaNo.Gauge Then
                ' f grows with radius, from 0.24 at the inner gauge edge to 0.88 at the outer.
                ' Example: range 68 gives f 0.5, and GetPower 21 gives 10.5, then Int(11.49),
                ' which is 11.
                Dim f As Single = (LungSubSystem.GetRange - 18) / 100
                Dim Counter As Integer = CInt(Int((LungSubSystem.GetPower * f) + 0.99))
                _DebugBreathGauge = Counter.ToString + "(" + f.ToString + ")"

                If LungSubSystem.BreathStatus <> LungParameter.BreathStatusNo.Out OrElse Counter <= 0 Then
                    ' Integer division truncates toward zero, so a Counter of -7 gives a _Force of
                    ' -1. Force is only produced while the mouth is below capacity.
                    If MouthSubSystem.GetTotal < HumanBody.CapacityMax Then _Force = Counter \ 4
                    If LungSubSystem.GetPower <> 0 Then
                        Power = LungSubSystem.GetPower \ 3
                    End If
                End If

                With CommonInfo.OpHint
                    ' The hint is shown only while the rotation yields no count, so it disappears
                    ' as soon as the user circles.
                    If Counter = 0 Then
                        If Not .Enabled Then
                            .Enabled = True
                        End If
                    Else
                        If .Enabled Then
                            .Enabled = False
                        End If
                    End If
                End With

            End If
            ' Baseline drift each tick: +11 while breathing in, -14 while breathing out. Example:
            ' Air 2040 breathing in reaches 2051, clamps to 2048, flips to Out and zeroes _Force.
            Power += If(LungSubSystem.BreathStatus = LungParameter.BreathStatusNo.In, 11, -14)
            LungSubSystem.Air += Power
            Select Case LungSubSystem.Air
                Case 0
                    LungSubSystem.BreathStatus = LungParameter.BreathStatusNo.In
                Case HumanBody.CapacityMax
                    LungSubSystem.BreathStatus = LungParameter.BreathStatusNo.Out
                    _Force = 0
            End Select
            '</mouth->lung(Air)>

            If MouthSubSystem.Front > 0 AndAlso MouthSubSystem.GetTotal = CapacityMax Then
                ' A full mouth with front content forces a cut, holds the teeth open and switches
                ' breathing to Out.
                Cut()
                ToothStatus = ToothStatusNo.NeverClose
                LungSubSystem.BreathStatus = LungParameter.BreathStatusNo.Out
            End If
            If CommonInfo.MouseData.LeftButton(Mouse.ButtomKey.Mouth) Then
                '<tooth open>
                If LastArea = AreaNo.Mouth AndAlso (ToothStatus = ToothStatusNo.Open OrElse ToothStatus = ToothStatusNo.NeverClose) Then
                    ' Clicking inside the mouth radius with the teeth open either cuts and starts
                    ' a countdown from 0, which reopens on the first released tick, or waits for
                    ' release in ButtonClose.
                    If MouthSubSystem.Front > 0 Then
                        Cut()
                        ToothStatus = ToothStatusNo.CountDownClose
                        CloseCounter = 0
                    Else
                        ToothStatus = ToothStatusNo.ButtonClose
                    End If
                    CommonInfo.OpHint.Enabled = False
                End If
                '</tooth open>
            Else
                Select Case ToothStatus
                    Case ToothStatusNo.ButtonClose
                        '<tooth close>

                        Dim CutX As Integer = CInt(MouthSubSystem.Rear - (HumanBody.CapacityMax / 5))
                        ' The line above removes a fifth of capacity from Rear: 1000 - 409.6 gives
                        ' CInt 590. The clamp stops it going below 0.
                        If CutX < 0 Then CutX = 0
                        MouthSubSystem.Rear = CutX
                        ToothStatus = ToothStatusNo.Open

                        '</tooth close>
                    Case ToothStatusNo.CountDownClose
                        ' The countdown only advances while the button is up; HotSurprise's 90
                        ' reopens the teeth on the 91st released tick.
                        If CloseCounter = 0 Then
                            ToothStatus = ToothStatusNo.Open
                        Else
                            CloseCounter -= 1
                        End If
                End Select
            End If
        ElseIf Status = StatusNo.Dasu Then
            '<face appear>
            If AppearCounter > 16 Then
                ' The face fades in by 16 alpha per tick; from 255 it goes 239, 223 … 15, then
                ' takes the Else branch.
                AppearCounter -= 16
            Else
                AppearCounter = 0
                Status = StatusNo.Susuru
                Dim MousePos As Point = CommonInfo.MouseData(Mouse.PositionKey.Mouth)
                ' Seeds both lung samples with InitFlag so the first Susuru tick has zero power.
                LungSubSystem.SetNowPos(New Point(MousePos.X - Position.X, MousePos.Y - Position.Y), True)
            End If
            '</face appear>
        End If

        ' The steam keeps animating until a tick finds the teeth out of CountDownClose, and only
        ' then is the flag cleared.
        If AtitiFlag Then
            mySteam.Behaving()
            If ToothStatus <> ToothStatusNo.CountDownClose Then
                AtitiFlag = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Under 42 counts as the mouth opening; 42–106 matches the gauge rings' radius range of 41 +
    ''' 0..65.
    ''' </summary>
    Private Function HoverJudge(ByVal Range As Integer) As AreaNo
        Select Case Range
            Case Is < 42 : Return AreaNo.Mouth
            Case Is < (107) : Return AreaNo.Gauge
        End Select
        Return AreaNo.Other
    End Function

    ''' <summary>
    ''' Steam launches only once per flag cycle, 8 pixels above the face. Every call still refills
    ''' the lung and holds the teeth closed for 90 released ticks.
    ''' </summary>
    Sub HotSurprise()
        If AtitiFlag = False Then
            With mySteam
                .Position = Position - New Size(0, 8)
                .Launch()
                AtitiFlag = True
                Tongue.Counter = 1
            End With
        End If
        LungSubSystem.Air = CapacityMax
        CloseCounter = 90
        ToothStatus = ToothStatusNo.CountDownClose
    End Sub

    Sub Draw(ByVal Grp As Graphics)
        Select Case Status
            Case StatusNo.Dasu, StatusNo.Susuru
                Grp.DrawImage(GrpPage(PageIndex.Lip).Bmp, Position - CType(GrpPage(PageIndex.Lip).Center, Size))

                ' CInt(True) is -1, so any non-Open status selects source row 81, the closed
                ' frame.
                Grp.DrawImage(GrpPage(PageIndex.Tooth).Bmp, Position.X - GrpPage(PageIndex.Tooth).Center.X, Position.Y - GrpPage(PageIndex.Tooth).Center.Y, New Rectangle(0, -81 * CInt(ToothStatus <> ToothStatusNo.Open), 81, 81), GraphicsUnit.Pixel)

                Dim R As Byte
                Dim C As Color

                Dim GaugePen As Pen
                ' Each gauge is drawn twice: a translucent 3-pixel ring for glow, then a 1-pixel
                ' solid ring on top.
                R = CByte(41 + MouthSubSystem.GetNoodlePercentage)
                C = Color.LightGreen
                GaugePen = New Pen(Color.FromArgb(160, C), 3)
                Grp.DrawEllipse(GaugePen, New Rectangle(Position - New Point(R, R), New Size(R * 2, R * 2)))
                GaugePen.Dispose()
                GaugePen = New Pen(C)
                Grp.DrawEllipse(GaugePen, New Rectangle(Position - New Point(R, R), New Size(R * 2, R * 2)))
                GaugePen.Dispose()

                R = CByte(41 + LungSubSystem.GetAirPercentage)
                C = Color.LightBlue
                GaugePen = New Pen(Color.FromArgb(160, C), 3)
                Grp.DrawEllipse(GaugePen, New Rectangle(Position - New Point(R, R), New Size(R * 2, R * 2)))
                GaugePen.Dispose()
                GaugePen = New Pen(C)
                Grp.DrawEllipse(GaugePen, New Rectangle(Position - New Point(R, R), New Size(R * 2, R * 2)))
                GaugePen.Dispose()

                ' GetPosition advances the animation on every Draw call, and its coordinates are
                ' fixed rather than offset by Position.
                If AtitiFlag Then Grp.DrawImage(GrpPage(PageIndex.Tongue).Bmp, Tongue.GetPosition)

                ' &HFFUI is 255, so the overlay is skipped only at full opacity; at 0 it is fully
                ' transparent.
                If AppearCounter < &HFFUI Then
                    Dim FadeBrush As New SolidBrush(Color.FromArgb(AppearCounter, Color.Black))
                    Grp.FillRectangle(FadeBrush, New Rectangle(Position - CType(GrpPage(PageIndex.Lip).Center, Size), GrpPage(PageIndex.Lip).Bmp.Size))
                    FadeBrush.Dispose()
                End If
            Case StatusNo.Preview
                ' Preview lays the parts out as a sheet: the lip at Position, the open teeth
                ' centred on it, the full tooth strip below and the tongue to its right.
                Grp.DrawImage(GrpPage(PageIndex.Lip).Bmp, Position)
                Grp.DrawImage(GrpPage(PageIndex.Tooth).Bmp, (Position.X + GrpPage(PageIndex.Lip).Center.X) - GrpPage(PageIndex.Tooth).Center.X, (Position.Y + GrpPage(PageIndex.Lip).Center.Y) - GrpPage(PageIndex.Tooth).Center.Y, New Rectangle(0, 0 * 81, 81, 81), GraphicsUnit.Pixel)
                Grp.DrawImage(GrpPage(PageIndex.Tooth).Bmp, Position + New Size(0, GrpPage(PageIndex.Lip).Bmp.Height))
                Grp.DrawImage(GrpPage(PageIndex.Tongue).Bmp, Position + New Size(GrpPage(PageIndex.Tooth).Bmp.Width, GrpPage(PageIndex.Lip).Bmp.Height))
        End Select
    End Sub


    Private _DebugBreathGauge As String
    ''' <summary>
    ''' Shades the lower open mouth with a gradient from black at y 121 to transparent at y 171. The
    ''' region is the disc clipped to a band, at fixed coordinates not offset by Position.
    ''' </summary>
    Sub ShadowDraw(ByVal Grp As Graphics)
        If ToothStatus = ToothStatusNo.Open Then
            Dim Gpath As New Drawing2D.GraphicsPath
            Gpath.AddEllipse(131, 99, 79, 79)

            Dim RRegion As Region
            RRegion = New Region(New Rectangle(130, 122, 80, 49))

            RRegion.Intersect(Gpath)

            Dim lgb As Drawing2D.LinearGradientBrush
            lgb = New Drawing2D.LinearGradientBrush(New Point(170, 121), New Point(170, 171), Color.Black, Color.FromArgb(0))

            Grp.FillRegion(lgb, RRegion)
            lgb.Dispose()
            RRegion.Dispose()
            Gpath.Dispose()
        End If
    End Sub

    Sub Preview_ToClipboard(ByVal Index As Byte)
        If Not (GrpPage(Index).Bmp Is Nothing) Then
            ' Passing True keeps the bitmap on the clipboard after the application exits; Index is
            ' a PageIndex value.
            Clipboard.SetDataObject(GrpPage(Index).Bmp, True)
        End If
    End Sub

    ''' <summary>
    ''' Returns "Counter(f)" as last set in the gauge branch of Behaving, for example "11(0.5)"; it
    ''' is Nothing until the gauge is first used.
    ''' </summary>
    Public Function OutputParameter() As String
        Return _DebugBreathGauge
    End Function
End Class
