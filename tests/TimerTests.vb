''' <summary>
''' The timer driven as Form_Main drives it: the pointer and left button in CommonInfo.MouseData,
''' one Behaving per tick. The pendulum, counter and sign are private, so they are read by
''' reflection.
''' </summary>
Public Class TimerTests
    Private Const Flags As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance
    Private ReadOnly Center As Point

    Private ReadOnly myTimer As Timer_3min

    Public Sub New()
        FormHarness.FreshCommonInfo()
        myTimer = New Timer_3min
        myTimer.Initialize()
        ' Form_Main slides it in once the pot has gone.
        myTimer.Status = Timer_3min.StatusNo.Slide
        For t As Integer = 1 To 40
            myTimer.Behaving()
        Next
        Center = myTimer.Position + New Size(64, 70)
    End Sub

    Private Function Field(ByVal Owner As Object, ByVal Name As String) As Object
        Return Owner.GetType().GetField(Name, Flags).GetValue(Owner)
    End Function
    Private ReadOnly Property Pendulum As Object
        Get
            Return Field(myTimer, "PendulumData")
        End Get
    End Property
    Private ReadOnly Property Number As Integer
        Get
            Return Field(Pendulum, "Position").Number
        End Get
    End Property
    Private ReadOnly Property Counter As Integer
        Get
            Return Field(Field(myTimer, "TimerData"), "Counter")
        End Get
    End Property
    Private ReadOnly Property Finish As Boolean
        Get
            Return CType(Field(myTimer, "mySign"), ActionSign)("Finish")
        End Get
    End Property

    Private Sub Tick(ByVal Pointer As Point, ByVal Left As Boolean)
        CommonInfo.MouseData.Position(Mouse.PositionKey.Master) = Pointer
        CommonInfo.MouseData.LeftButton(Mouse.ButtomKey.Master) = Left
        myTimer.Behaving()
    End Sub

    ''' <summary>The pointer on the pendulum's circle at screen angle Deg (0 right, 90 down).</summary>
    Private Function OnRail(ByVal Deg As Double) As Point
        Return Center + New Size(CInt(55 * Math.Cos(Deg * Math.PI / 180)), CInt(55 * Math.Sin(Deg * Math.PI / 180)))
    End Function

    ''' <summary>Grabs the pendulum at rest, drags it through Path and lets go.</summary>
    Private Sub Pull(ByVal ParamArray Path As Double())
        Tick(OnRail(90), True)
        For Each Deg As Double In Path
            Tick(OnRail(Deg), True)
        Next
        Tick(OnRail(Path(Path.Length - 1)), False)
    End Sub

    ''' <summary>Ticks until the pendulum waits again, and returns how many ticks that took.</summary>
    Private Function Settle() As Integer
        Dim Ticks As Integer = 0
        Do While Pendulum.Status <> 0
            Ticks += 1
            myTimer.Behaving()
            Assert.True(Ticks < 100)
        Loop
        Return Ticks
    End Function

    <Fact>
    Public Sub PendulumIsClampedToItsRailAndFallsBack()
        Assert.Equal(Timer_3min.StatusNo.Taiki, myTimer.Status)
        Assert.Equal(416 - 138, myTimer.Position.Y)
        ' Waiting picks the ring's left half, at x 0 of its bitmap.
        myTimer.Draw(Graphics.FromImage(New Bitmap(340, 480)))

        ' Rail at 0: from the right (180) down to the bottom (360).
        Tick(OnRail(90), True)
        Tick(OnRail(135), True)
        Assert.Equal(360, Number)
        Tick(OnRail(-20), True)
        Assert.Equal(180, Number)
        Tick(OnRail(45), True)
        Assert.Equal(270, Number)
        Tick(OnRail(45), False)
        ' Falls to 360, and the counter moves twice the swing.
        myTimer.Behaving()
        Assert.Equal(2, Field(Pendulum, "Position").Number - 270)
        Assert.Equal(4, Counter)
        Do Until Number = 360
            myTimer.Behaving()
        Loop
        Assert.Equal(180, Counter)

        ' The rail turns to the other side in 10 ticks, then bottom (360) to left (540).
        Assert.Equal(10, Settle())
        Assert.Equal(90, Pendulum.RailAngle)
        Tick(OnRail(90), True)
        Tick(OnRail(20), True)
        Assert.Equal(360, Number)
        Tick(OnRail(200), True)
        Assert.Equal(540, Number)
        ' Pulled off the rail, it falls even with the button held.
        Tick(Center, True)
        Settle()
        Assert.Equal(360, Number)
        Assert.Equal(0, Pendulum.RailAngle)
        Assert.Equal(180 + 360, Counter)
    End Sub

    <Fact>
    Public Sub SixFullSwingsFinishThreeMinutesAndTheClockGoesAway()
        ' Held but not finished, the clock let go above the top comes back.
        Tick(Center, True)
        Tick(Center - New Size(0, 400), True)
        Assert.Equal(-84, myTimer.Position.Y)
        Tick(Center - New Size(0, 400), False)
        Assert.Equal(Timer_3min.StatusNo.Slide, myTimer.Status)
        Do Until myTimer.Status = Timer_3min.StatusNo.Taiki
            myTimer.Behaving()
        Loop

        For Swing As Integer = 1 To 6
            Assert.False(Finish)
            If Pendulum.RailAngle = 0 Then Pull(0) Else Pull(180)
            Settle()
            Assert.Equal(360 * Swing, Counter)
        Next
        Assert.True(Finish)
        Assert.Equal(1.0!, myTimer.Progress)
        ' Another swing does not run past three minutes.
        Pull(0)
        Settle()
        Assert.Equal(2160, Counter)

        ' Dragged up by the body and let go above the top, it goes away.
        Tick(Center, True)
        Tick(Center - New Size(0, 300), True)
        Assert.False(Finish)
        Tick(Center - New Size(0, 300), False)
        Assert.Equal(Timer_3min.StatusNo.Simau, myTimer.Status)
        Do Until myTimer.Status = Timer_3min.StatusNo.Nothing
            myTimer.Behaving()
            Assert.True(myTimer.Position.Y > -200)
        Loop
    End Sub
End Class
