''' <summary>
''' The cup and the pot as Form_Main joins them: a Cup with its Noodles and Soup, a Pot, and the
''' Mouse driving them one game tick at a time, with Game_Play's hand-offs between them.
''' </summary>
Public Class CupPotTests
    Private ReadOnly MyCup As Cup
    Private ReadOnly MyPot As Pot
    Private Pointer As Point

    ' Inside the pot's hot-water and pressure gauges at its stop (154, 173), clear of the cup at
    ' the centre.
    Private Shared ReadOnly HotWaterGauge As New Point(235, 320)
    Private Shared ReadOnly PressureGauge As New Point(270, 350)

    Public Sub New()
        FormHarness.FreshCommonInfo()
        MyCup = New Cup
        MyPot = New Pot
        MyCup.Initialize()
        MyPot.Initialize()
    End Sub

    Private ReadOnly Property MySoup As Soup
        Get
            Return MyCup.myNoodles.mySoup
        End Get
    End Property

    ''' <summary>One game tick in Game_Play's order; returns what the pot poured into the soup.</summary>
    Private Function Tick() As Integer
        CommonInfo.MouseData(Mouse.PositionKey.Master) = Pointer
        MyCup.Action()
        MyCup.Behaving()
        MyPot.Behaving()
        Dim Poured As Integer = MyPot.OutHotWater
        MySoup.InHotWater = Poured
        MyPot.SoupHeight = MySoup.Quantity.Percent
        Return Poured
    End Function

    Private Sub Ticks(ByVal Count As Integer)
        For n As Integer = 1 To Count
            Tick()
        Next
    End Sub

    Private Sub Button(ByVal Down As Boolean, Optional ByVal Right As Boolean = False)
        FormHarness.SetButton(Down, Right)
    End Sub

    ''' <summary>The cup slides to the centre; Form_Main makes the pot its partner and slides it down.</summary>
    Private Sub BringThePot()
        MyCup(Cup.PageIndex.Cup) = New Point(117, 294)
        MyCup.Status = Cup.CupStatus.Slide
        Tick()
        Assert.Equal(Cup.CupStatus.Taiki, MyCup.Status)
        MyCup.Partner = Cup.Name.Pot
        MyPot.Status = Pot.StatusNo.Slide
        Ticks(30)
        Assert.Equal(Pot.StatusNo.Taiki, MyPot.Status)
        Pointer = HotWaterGauge
        Tick()
    End Sub

    ''' <summary>One press on the hot-water gauge held for the five adding ticks, then let go.</summary>
    Private Sub Press(ByVal Right As Boolean)
        Button(True, Right)
        Ticks(5)
        Button(False, Right)
        Tick()
    End Sub

    ''' <summary>Over the pressure gauge, the wheel turned 16 notches up: full heat.</summary>
    Private Sub HeatUp()
        Pointer = PressureGauge
        Ticks(2)
        CommonInfo.MouseData.Delta(True) = -Mouse.WHEEL_DELTA * 16
    End Sub

    <Theory>
    <InlineData(125, Cup.CupStatus.Taiki, 117)>
    <InlineData(40, Cup.CupStatus.Oku, 40)>
    <InlineData(15, Cup.CupStatus.Oku, 9)>
    <InlineData(0, Cup.CupStatus.Nothing, 0)>
    Public Sub TheCupLetGoSlidesToTheGoalStaysSlidesLeftOrFallsAway(ByVal X As Integer, ByVal Expected As Cup.CupStatus, ByVal EndX As Integer)
        ' Grabbed in the middle of the waiting cup (its left edge at 224), dragged until its left
        ' edge is at X, let go. 125 is within the Stop sign's 16 px of the goal, 40 past
        ' Table.X - 42, 15 short of it, and 0 at the throw-away edge (X <= 8).
        Pointer = New Point(224 + 53, 354)
        Button(True)
        Tick()
        Assert.Equal(Cup.CupStatus.Idou, MyCup.Status)
        Pointer.X = X + 53
        Tick()
        Button(False)
        Ticks(20)

        Assert.Equal(Expected, MyCup.Status)
        Assert.Equal(EndX, MyCup(Cup.PageIndex.Cup).X)
        Assert.Equal(Expected = Cup.CupStatus.Taiki, MySoup.Status = Soup.StatusNo.Show)
    End Sub

    <Fact>
    Public Sub TheTankFillsOnlyWhenLeftAndRightAlternate()
        BringThePot()
        ' 15 a press; a press of the same button as the last one adds nothing.
        Press(False) : Press(False) : Press(True) : Press(True) : Press(False)
        HeatUp()
        Dim Total As Integer
        For n As Integer = 1 To 100
            Total += Tick()
        Next
        Assert.Equal(45, Total)
    End Sub

    <Fact>
    Public Sub TheWheelHeatsThePotWhichPoursByItsHeatAndCoolsOneATick()
        BringThePot()
        For n As Integer = 1 To 6
            Press(n Mod 2 = 0)
        Next
        HeatUp()
        Dim Flow As New List(Of Integer)
        For n As Integer = 1 To 19
            Flow.Add(Tick())
        Next
        ' 1 + heat \ 16 a tick: 5 at the ceiling 64, held on the wheel's tick, then 4 for the 16
        ' ticks from 63 to 48, then 3.
        Assert.Equal(New Integer() {5, 5}.Concat(Enumerable.Repeat(4, 16)).Concat(New Integer() {3}), Flow)
        Assert.Equal(0, MyPot.OutHotWater)
    End Sub

    <Fact>
    Public Sub WaterPouredWhileTheCupIsHeldAwayGoesToTheFloorcloth()
        BringThePot()
        Press(False) : Press(True)
        HeatUp()
        Ticks(3)
        Dim InTheCup As Integer = MySoup.Quantity.Value
        Assert.True(InTheCup > 0)
        Assert.Equal(0, MySoup.myFloorcloth.Overflow)

        ' The cup lifted off the centre: the soup is no longer shown and takes nothing.
        Pointer = New Point(170, 360)
        Button(True)
        Ticks(3)
        Assert.Equal(Cup.CupStatus.Idou, MyCup.Status)
        Assert.Equal(InTheCup, MySoup.Quantity.Value)
        Assert.True(MySoup.myFloorcloth.Overflow > 0)
    End Sub
End Class
