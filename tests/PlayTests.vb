''' <summary>
''' The play jobs through Form_Main itself: a loaded form whose Game_Behaving runs one frame of play
''' per tick, with the pointer and buttons in CommonInfo.MouseData as Game_Play sets them.
''' </summary>
Public Class PlayTests
    Private ReadOnly Game As Form_Main
    Private ReadOnly MyCup As Cup
    Private ReadOnly MyPot As Pot
    Private ReadOnly MyTimer As Timer_3min
    Private ReadOnly MyEater As Eater
    Private Pointer As Point

    ' The cup at the centre is 117..223, the pot stops at (154, 173), the clock's centre at (264, 348)
    ' and the mouth is at (170, 138).
    Private Shared ReadOnly HotWaterGauge As New Point(235, 320)
    Private Shared ReadOnly PressureGauge As New Point(270, 350)
    Private Shared ReadOnly PotHandle As New Point(284, 241)
    Private Shared ReadOnly PotSwitch As New Point(317, 177)
    Private Shared ReadOnly ClockCenter As New Point(264, 348)
    Private Shared ReadOnly Mouth As New Point(170, 138)

    Public Sub New()
        Game = FormHarness.LoadedForm()
        FormHarness.NewGame(Game)
        FormHarness.SetField(Game, "Status", "Playing")
        CommonInfo.ShortCut = False
        MyCup = FormHarness.GetField(Game, "myCup")
        MyPot = FormHarness.GetField(Game, "myPot")
        MyTimer = FormHarness.GetField(Game, "myTimer")
        MyEater = FormHarness.GetField(Game, "myEater")
    End Sub

    Private ReadOnly Property MySoup As Soup
        Get
            Return MyCup.myNoodles.mySoup
        End Get
    End Property

    Private Sub Tick(Optional ByVal Count As Integer = 1)
        For n As Integer = 1 To Count
            CommonInfo.MouseData(Mouse.PositionKey.Master) = Pointer
            FormHarness.Run(Game, "Game_Behaving")
        Next
    End Sub

    Private Sub Button(ByVal Down As Boolean, Optional ByVal Right As Boolean = False)
        FormHarness.SetButton(Down, Right)
        Tick()
    End Sub

    ''' <summary>Moves the pointer to Target in 20 px steps, a tick each.</summary>
    Private Sub MoveTo(ByVal Target As Point)
        Dim Start As Point = Pointer
        Dim Steps As Integer = Math.Max(Math.Abs(Target.X - Start.X), Math.Abs(Target.Y - Start.Y)) \ 20 + 1
        For n As Integer = 1 To Steps
            Pointer = Start + New Size((Target.X - Start.X) * n \ Steps, (Target.Y - Start.Y) * n \ Steps)
            Tick()
        Next
    End Sub

    Private Sub Drag(ByVal From As Point, ByVal Target As Point)
        Pointer = From
        Tick()
        Button(True)
        MoveTo(Target)
        Button(False)
    End Sub

    ''' <summary>The cup dragged from its place on the right to the middle, where it settles.</summary>
    Private Sub CupToTheMiddle()
        Drag(New Point(277, 350), New Point(172, 350))
        Tick(30)
    End Sub

    ''' <summary>With the F5 shortcut, presses on the pot's switch fill and pour; then the pot goes.</summary>
    Private Sub PotByShortcut()
        CupToTheMiddle()
        CommonInfo.ShortCut = True
        Pointer = PotSwitch
        Button(True) : Button(False)
        Button(True, True) : Button(False, True)
        CommonInfo.ShortCut = False
        Drag(PotHandle, New Point(PotHandle.X, 20))
        Tick(70)
    End Sub

    ''' <summary>Six swings of the pendulum from the bottom round to the side and let go.</summary>
    Private Sub SixSwings()
        For Swing As Integer = 1 To 6
            Dim Side As Integer = If(Swing Mod 2 = 1, 1, -1)
            Pointer = ClockCenter + New Size(0, 55)
            Tick()
            Button(True)
            For Deg As Integer = 80 To 0 Step -10
                Pointer = ClockCenter + New Size(CInt(Side * 55 * Math.Cos(Deg * Math.PI / 180)), CInt(55 * Math.Sin(Deg * Math.PI / 180)))
                Tick()
            Next
            Button(False)
            Tick(40)
        Next
    End Sub

    <Fact>
    Public Sub TheCupBroughtToTheMiddleCallsThePot()
        CupToTheMiddle()
        Assert.Equal(Cup.CupStatus.Taiki, MyCup.Status)
        Assert.Equal(New Point(117, 294), MyCup(Cup.PageIndex.Cup))
        Assert.Equal(Cup.Name.Pot, MyCup.Partner)
        Assert.Equal(Pot.StatusNo.Taiki, MyPot.Status)
        Assert.Equal(New Point(154, 173), MyPot.Position)
    End Sub

    <Fact>
    Public Sub ThePotFilledAndHeatedPoursUntilTheCupIsFullAndThenGoesAway()
        CupToTheMiddle()
        Dim Cycles As Integer = 0
        Do Until MySoup.Quantity.Percent > 99
            Pointer = PressureGauge
            Tick(2)
            CommonInfo.MouseData.Delta(True) = -Mouse.WHEEL_DELTA * 16
            Tick()
            Pointer = HotWaterGauge
            Tick()
            For Press As Integer = 1 To 4
                Button(True) : Tick(4) : Button(False)
                Button(True, True) : Tick(4) : Button(False, True)
            Next
            Cycles += 1
            Assert.True(Cycles < 100)
        Loop
        Assert.True(MyPot.Complete)
        Assert.Equal(0, MySoup.myFloorcloth.Overflow)

        ' Once it stops pouring, dragged up by its handle and let go high, the full pot goes and the
        ' timer comes.
        Tick(70)
        Drag(PotHandle, New Point(PotHandle.X, 20))
        Tick(40)
        Assert.Equal(Pot.StatusNo.Nothing, MyPot.Status)
        Assert.Equal(Cup.Name.Timer, MyCup.Partner)
        Assert.Equal(Timer_3min.StatusNo.Taiki, MyTimer.Status)
    End Sub

    <Fact>
    Public Sub SixSwingsOfTheTimerSoftenTheNoodlesAndTheClockPutAwayBringsTheFace()
        PotByShortcut()
        Assert.Equal(Timer_3min.StatusNo.Taiki, MyTimer.Status)
        SixSwings()
        Assert.Equal(1.0!, MyTimer.Progress)
        Assert.Equal(1.0!, MySoup.UnFreezeDryProgress)
        Assert.Equal(1.0!, MyCup.myNaruto.UnFreezeDryProgress)

        Drag(ClockCenter, New Point(ClockCenter.X, 20))
        Tick(30)
        Assert.Equal(Timer_3min.StatusNo.Nothing, MyTimer.Status)
        Assert.Equal(Cup.Name.Mouth, MyCup.Partner)
        Assert.Equal(HumanBody.StatusNo.Susuru, MyEater.myHuman.Status)
    End Sub

    <Fact>
    Public Sub TheNoodlesAndTheNarutoEatenAndTheEmptyCupThrownAwayGiveTheResult()
        PotByShortcut()
        SixSwings()
        Drag(ClockCenter, New Point(ClockCenter.X, 20))
        Tick(30)

        ' Noodles let go at the teeth enter the mouth; circling sucks them in, a click in the mouth
        ' bites them off and a click in an empty mouth swallows.
        Dim Bites As Integer = 0
        Do While MySoup.Quantity.Value > 0
            ' The face sucks only while it breathes in.
            Do While FormHarness.GetField(MyEater.myHuman, "LungSubSystem").BreathStatus = HumanBody.LungParameter.BreathStatusNo.Out
                Tick()
            Loop
            ' Caught, lifted and waved high to cool below the hot level, then let go at the teeth.
            Pointer = New Point(170, 409)
            Button(True)
            For Wave As Integer = 1 To 3
                MoveTo(New Point(170, 128))
                If Wave < 3 Then MoveTo(New Point(170, 258))
            Next
            Button(False)
            For Turn As Integer = 18 To 18 + 96
                Pointer = Mouth + New Size(CInt(80 * Math.Cos(Turn * Math.PI / 12)), CInt(80 * Math.Sin(Turn * Math.PI / 12)))
                Tick()
            Next
            Pointer = Mouth
            Button(True) : Button(False)
            Tick(3)
            Button(True) : Button(False)
            Tick(60)
            Bites += 1
            Assert.True(Bites < 30)
        Loop

        ' The naruto let go in the open mouth is eaten.
        Drag(New Point(170, 398), Mouth)
        Tick(3)
        Assert.Equal(Naruto.StatusNo.Nothing, MyCup.myNaruto.Status)

        ' The empty cup dragged to the left edge tumbles away and the result comes.
        Drag(New Point(170, 350), New Point(40, 350))
        Tick(20)
        Assert.Equal(Cup.CupStatus.Nothing, MyCup.Status)
        Assert.Equal("Ending", FormHarness.Status(Game))
        FormHarness.Run(Game, "Ending")
        Assert.Equal("Result1", FormHarness.Status(Game))
    End Sub
    <Fact>
    Public Sub TheF5ShortcutsFillAndPourThePotAndFinishOrAddToTheTimer()
        PotByShortcut()
        Assert.Equal(100, MySoup.Quantity.Value)
        Assert.Equal(Pot.StatusNo.Nothing, MyPot.Status)

        ' Right presses on the crown add a count a tick; a left press finishes the three minutes.
        CommonInfo.ShortCut = True
        Pointer = ClockCenter - New Size(0, 57)
        Tick()
        Button(True, True) : Tick(4) : Button(False, True)
        Assert.True(MyTimer.Progress > 0 AndAlso MyTimer.Progress < 0.01)
        Button(True) : Button(False)
        Assert.Equal(1.0!, MyTimer.Progress)
    End Sub
End Class
