' Shows a thermometer that slides along x toward 47, tilts and settles, displays a clamped reading
' as a red column, and slides back toward -33. Status picks the phase: setting Dasu fills the
' reading and starts a tilt, and setting Simau starts the reverse tilt. Behaving moves the body up
' to 8 px per tick and hands the tilt to SwingRoutine's damped swing on arrival. The tilt advances
' only when Draw reads Swing.Angle, so it runs at the draw rate, not the Behaving rate.
Partial Public Class Thermometer
    ''' <summary>
    ''' Tilt state machine: Go and Back head for +15 and -15 degrees at 1 per step; Swing heads for
    ''' minus half the current angle and repeats until the angle is 0, then becomes Nothing.
    ''' </summary>
    Private Structure SwingRoutine
        Public Enum StatusNo As Byte
            [Nothing]
            Go
            Swing
            Back
        End Enum

        Private _Status As StatusNo, _Angle As Single, Limit As Single, Speed As Single

        Public Property Status() As StatusNo
            Get
                Return _Status
            End Get
            Set(ByVal Value As StatusNo)
                _Status = Value
                Select Case _Status
                    Case StatusNo.Go
                        Limit = +15.0!
                        Speed = +1.0!
                    Case StatusNo.Swing
                        ' Integer division truncates toward zero: from 15 the limit is -7 at speed
                        ' -3, then 3, then -1, then 0. With a limit of 0 the speed is set to 0.1
                        ' toward zero, so the last step still arrives.
                        Limit = CLng(_Angle) \ -2L
                        If Limit <> 0 Then Speed = _Angle / -5 Else Speed = -0.1 * Math.Sign(_Angle)
                    Case StatusNo.Back
                        Limit = -15.0!
                        Speed = -1.0!
                End Select
            End Set
        End Property
        ''' <summary>
        ''' Each read moves the angle one Speed step; once it is within one step of Limit it snaps
        ''' there. In Swing status it then starts the next, smaller swing or stops at 0, while Go
        ''' and Back stay at their limit.
        ''' </summary>
        Public Property Angle() As Single
            Get
                If Math.Abs(Limit - _Angle) > Math.Abs(Speed) Then
                    _Angle += Speed
                Else
                    _Angle = Limit
                    If _Status = StatusNo.Swing Then
                        If _Angle <> 0 Then Status = StatusNo.Swing Else Status = StatusNo.Nothing
                    End If
                End If
                Return _Angle
            End Get
            Set(ByVal Value As Single)
                _Angle = Value
            End Set
        End Property
    End Structure
    Private Structure GraphicPage
        Public Bmp As Bitmap
        Public Grp As Graphics
    End Structure
    Public Enum StatusNo As Byte
        [Nothing]
        Preview
        Taiki
        Dasu
        Simau
    End Enum
    Public Enum ThermoLevelNo As Byte
        Low
        Middle
        Height
    End Enum

    ''' <summary>
    ''' The reading runs from 0 to 1024, with one pixel of column per 8 units, so a full column is
    ''' 128 px; Low covers up to 384 and Middle up to 640.
    ''' </summary>
    Private Const Magnification As Integer = 8, ThermoMax As Integer = 1024, LowLevelHeight As Integer = 384, MidLevelHeight As Integer = 640

    Private GrpPage As GraphicPage, _Status As StatusNo, _Position As Point, BasePoint As Point, _Thermo As Integer, Swing As SwingRoutine

    Public Sub New()
        Make()

        _Status = StatusNo.Nothing
    End Sub

    Public Property Status() As StatusNo
        Get
            Return _Status
        End Get
        Set(ByVal Value As StatusNo)
            _Status = Value
            Select Case _Status
                Case StatusNo.Dasu
                    _Thermo = ThermoMax
                    Swing.Status = SwingRoutine.StatusNo.Go
                Case StatusNo.Simau
                    Swing.Status = SwingRoutine.StatusNo.Back
            End Select
        End Set
    End Property
    Public Property Position() As Point
        Get
            Return _Position
        End Get
        Set(ByVal Value As Point)
            _Position = Value
        End Set
    End Property

    Public Property Thermo() As Integer
        Get
            Return _Thermo
        End Get
        Set(ByVal Value As Integer)
            ' Clamps to 0..ThermoMax; 1500 stores 1024 and -3 stores 0.
            Select Case Value
                Case Is > ThermoMax
                    Value = ThermoMax
                Case Is < 0
                    Value = 0
            End Select
            _Thermo = Value
        End Set
    End Property
    ''' <summary>
    ''' Boundary values fall in the lower level: 640 is Middle and 384 is Low.
    ''' </summary>
    Public Function GetThermoLevel() As ThermoLevelNo
        Select Case _Thermo
            Case Is > MidLevelHeight
                Return ThermoLevelNo.Height
            Case Is > LowLevelHeight
                Return ThermoLevelNo.Middle
            Case Else
                Return ThermoLevelNo.Low
        End Select
    End Function

    Public Sub Behaving()
        Dim Vacant As Boolean, DestX As Integer

        Select Case _Status
            Case StatusNo.Dasu
                ' Move returns True on the tick the thermometer arrives, and Status switches to
                ' Taiki then.
                DestX = 47 - _Position.X
                Vacant = Move(DestX)
                If Vacant Then
                    _Status = StatusNo.Taiki
                    Swing.Status = SwingRoutine.StatusNo.Swing
                End If
            Case StatusNo.Simau
                DestX = -33 - _Position.X
                Vacant = Move(DestX)
                ' Once back out, a tilt still at Back is turned into a damped swing, and Status
                ' becomes Nothing only after that swing reaches Nothing. Move(0) arrives at once,
                ' so this check repeats every tick.
                If Vacant Then
                    Select Case Swing.Status
                        Case SwingRoutine.StatusNo.Back
                            Swing.Status = SwingRoutine.StatusNo.Swing
                        Case SwingRoutine.StatusNo.Nothing
                            _Status = StatusNo.Nothing
                    End Select
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Steps at most 8 px per call; from 0 to 47 it moves 8 five times to 40, then 7, and returns
    ''' True.
    ''' </summary>
    Private Function Move(ByVal Value As Integer) As Boolean
        If Math.Abs(Value) > 8 Then
            _Position.X += 8 * Math.Sign(Value)
            Return False
        End If
        _Position.X += Value
        Return True
    End Function

    Public Sub Draw(ByVal Grp As Graphics)
        Dim ThermoLvl As Integer

        Select Case _Status
            Case StatusNo.Taiki, StatusNo.Dasu, StatusNo.Simau
                With Grp
                    ' Rotates about the point BasePoint away from Position and draws the bitmap so
                    ' that BasePoint lands on that pivot; the column is drawn under the same
                    ' transform, so it tilts with the body.
                    .TranslateTransform(_Position.X + BasePoint.X, _Position.Y + BasePoint.Y)
                    .RotateTransform(Swing.Angle)
                    .DrawImage(GrpPage.Bmp, -BasePoint.X, -BasePoint.Y)
                    ' For whole readings this acts as a ceiling: 1 gives 1 px, 9 gives 2, 1024
                    ' gives 128 and 0 gives 0.
                    ThermoLvl = CInt(Int(_Thermo / Magnification + 0.9R))
                    ' The column grows upward from y 121, ThermoLvl pixels tall.
                    .FillRectangle(Brushes.Red, -4, 121 - ThermoLvl, 7, ThermoLvl)
                    .DrawLine(Pens.DarkRed, 4, 121 - ThermoLvl, 4, 121)
                    .ResetTransform()
                End With
            Case StatusNo.Preview
                ' Preview draws only the plain bitmap at Position, with no rotation and no column.
                Grp.DrawImage(GrpPage.Bmp, _Position)
        End Select
    End Sub
    Public Sub Preview_ToClipboard()
        If GrpPage.Bmp IsNot Nothing Then
            Clipboard.SetDataObject(GrpPage.Bmp, True)
        End If
    End Sub
End Class
