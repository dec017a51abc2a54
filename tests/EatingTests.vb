''' <summary>
''' Eating, through the classes as Form_Main joins them: a Cup with its Noodles, Soup and Naruto,
''' an Eater on it, and the Mouse driving them one game tick at a time.
''' </summary>
Public Class EatingTests
    Private ReadOnly MyCup As Cup
    Private ReadOnly MyEater As Eater
    Private Pointer As Point

    Public Sub New()
        FormHarness.FreshCommonInfo()
        MyCup = New Cup
        MyEater = New Eater(MyCup)
        MyCup.Initialize()
        MyEater.Initialize()
    End Sub

    ''' <summary>One game tick, in Game_Play's order.</summary>
    Private Sub Tick(Optional ByVal Count As Integer = 1)
        For n As Integer = 1 To Count
            CommonInfo.MouseData(Mouse.PositionKey.Master) = Pointer
            MyCup.Action()
            MyCup.Behaving()
            MyEater.Behaving()
        Next
    End Sub

    Private Sub Press(ByVal Down As Boolean)
        CommonInfo.MouseData.LeftButton(Mouse.ButtomKey.Master) = Down
        Tick()
    End Sub

    ''' <summary>Moves the pointer by (dx, dy) in 20 px steps, a tick each.</summary>
    Private Sub Drag(ByVal dx As Integer, ByVal dy As Integer)
        Dim Steps As Integer = Math.Max(Math.Abs(dx), Math.Abs(dy)) \ 20 + 1
        Dim Start As Point = Pointer
        For n As Integer = 1 To Steps
            Pointer = Start + New Size(dx * n \ Steps, dy * n \ Steps)
            Tick()
        Next
    End Sub

    ''' <summary>The cup at the centre holding SoupValue, and the face shown: the mouth is the partner.</summary>
    Private Sub ToTheMouth(ByVal SoupValue As Integer)
        MyCup(Cup.PageIndex.Cup) = New Point(117, 294)
        MyCup.Status = Cup.CupStatus.Slide
        Dim Q As Soup.QuantityParameter = MyCup.myNoodles.mySoup.Quantity
        Q.Value = SoupValue
        MyCup.myNoodles.mySoup.Quantity = Q
        MyCup.myNaruto.UnFreezeDryProgress = 1.0!
        MyEater.myHuman.Status = HumanBody.StatusNo.Dasu
        Tick(20)
        Assert.Equal(Cup.Name.Mouth, MyCup.Partner)
    End Sub

    ''' <summary>Catches noodles near the surface, lifts them by Rise and lets go at (X, 300 - Rise).</summary>
    Private Sub LiftAndRelease(ByVal Rise As Integer, ByVal X As Integer)
        Pointer = New Point(170, 300)
        Press(True)
        Assert.Equal(Noodles.StatusNo.Hasamu, MyCup.myNoodles.Status)
        Drag(X - 170, -Rise)
        Assert.Equal(Rise, MyCup.myNoodles(0).GetTop)
        Press(False)
    End Sub

    Private Function Caught() As IEnumerable(Of Noodle)
        Return MyCup.myNoodles.GetNoodles.Where(Function(n) n.Status <> Noodle.StatusNo.Nothing)
    End Function

    <Fact>
    Public Sub StrandLetGoBetweenTheTeethEntersTheMouthElseFallsBack()
        ToTheMouth(Soup.QuantityMax)

        LiftAndRelease(150, 170)
        Assert.NotEmpty(Caught)
        Assert.All(Caught, Sub(n) Assert.Equal(Noodle.StatusNo.Modoru, n.Status))
        Tick(30)
        Assert.Empty(Caught)
        Assert.Equal(Soup.StatusNo.Show, MyCup.myNoodles.mySoup.Status)

        LiftAndRelease(260, 170)
        Assert.All(Caught, Sub(n) Assert.Equal(Noodle.StatusNo.Kuwaeru, n.Status))
        ' Nothing pulling them in, they slide back out.
        Tick(40)
        Assert.Empty(Caught)
    End Sub

    <Fact>
    Public Sub DeeperPressesCatchFewerStrandsAndAnEmptyCupCatchesNone()
        ToTheMouth(70 * Soup.Soup1LineValue)
        ' The surface is at 410 - 70 = 340: the press's depth below it picks the strands.
        Dim PressY() As Integer = {341, 365, 409}, Strands() As Integer = {7, 5, 1}
        For n As Integer = 0 To 2
            Pointer = New Point(170, PressY(n))
            Press(True)
            Assert.Equal(Strands(n), Caught.Count)
            Drag(0, -40)
            Press(False)
            Tick(30)
            Assert.Empty(Caught)
        Next

        ' All the soup eaten: presses on the cup's bottom row catch nothing, and the naruto can still be grabbed.
        Dim Q As Soup.QuantityParameter = MyCup.myNoodles.mySoup.Quantity
        Q.Value = 0
        MyCup.myNoodles.mySoup.Quantity = Q
        For X As Integer = 140 To 200 Step 10
            Pointer = New Point(X, 410)
            Press(True)
            Assert.Empty(Caught)
            Press(False)
        Next
        Pointer = MyCup.myNaruto.Position
        Press(True)
        Assert.Equal(Naruto.StatusNo.Hasamu, MyCup.myNaruto.Status)
    End Sub

    <Fact>
    Public Sub CirclingSucksBitingCutsAndAnEmptyMouthSwallows()
        ToTheMouth(Soup.QuantityMax)
        LiftAndRelease(260, 250)
        ' Cooled, so the mouth takes them without a start.
        MyCup.myNoodles.myThermometer.Thermo = 0

        ' Clockwise round the mouth in the gauge ring, radius 80.
        Dim Forces As New List(Of Integer)
        For Degree As Integer = 30 To 360 Step 30
            Pointer = New Point(170 + CInt(80 * Math.Cos(Degree * Math.PI / 180)), 138 + CInt(80 * Math.Sin(Degree * Math.PI / 180)))
            Tick()
            Forces.Add(MyEater.myHuman.Force)
        Next
        Assert.All(Forces, Sub(f) Assert.True(f > 0))
        Dim Sucked As HumanBody.MouthPalameter = MyEater.myHuman.Quantity
        Assert.True(Sucked.Front > 0)

        ' A click in the mouth bites: Front goes behind the teeth, and stays there as the strands slide out.
        Pointer = New Point(170, 138)
        Press(True)
        Press(False)
        Tick(10)
        Assert.Equal(0, MyEater.myHuman.Quantity.Front)
        Assert.Equal(Sucked.GetTotal, MyEater.myHuman.Quantity.Rear)

        ' A click in an empty mouth swallows a fifth of the capacity on release.
        MyEater.myHuman.Quantity = New HumanBody.MouthPalameter(0, 1000)
        Press(True)
        Assert.Equal(1000, MyEater.myHuman.Quantity.Rear)
        Press(False)
        Assert.Equal(CInt(1000 - HumanBody.CapacityMax / 5), MyEater.myHuman.Quantity.Rear)
    End Sub

    <Fact>
    Public Sub NarutoLetGoInTheOpenMouthIsEatenElseFallsBack()
        ToTheMouth(0)
        Dim Rest As Point = MyCup.myNaruto.Position

        Pointer = Rest
        Press(True)
        Assert.Equal(Naruto.StatusNo.Hasamu, MyCup.myNaruto.Status)
        ' Let go just under the mouth, in the gauge ring.
        Drag(0, -200)
        Assert.Equal(Rest.Y - 200, MyCup.myNaruto.Position.Y)
        Press(False)
        Assert.Equal(Naruto.StatusNo.Otiru, MyCup.myNaruto.Status)
        Tick(15)
        Assert.Equal(Naruto.StatusNo.Show, MyCup.myNaruto.Status)
        Assert.Equal(Rest, MyCup.myNaruto.Position)

        ' The teeth shut while the mouth is clicked: not eaten then.
        Pointer = MyEater.myHuman.Position
        Press(True)
        Assert.False(MyEater.myHuman.NarutoJudge(MyEater.myHuman.Position))
        Press(False)

        Pointer = Rest
        Press(True)
        Drag(0, MyEater.myHuman.Position.Y - Rest.Y)
        Press(False)
        Assert.Equal(Naruto.StatusNo.Nothing, MyCup.myNaruto.Status)
    End Sub

    <Fact>
    Public Sub ChopsticksMoveByThePointerWithinLimitsAndDoNotJumpWhenShown()
        Dim Sticks As New Hasi
        Dim MoveBy = Function(dy As Integer) As Integer
                         CommonInfo.MouseData(Mouse.PositionKey.Master) += New Size(0, dy)
                         Sticks.Behaving()
                         Return Sticks.MoveValue
                     End Function
        CommonInfo.MouseData(Mouse.PositionKey.Master) = New Point(100, 300)
        Assert.Equal(0, MoveBy(-40))

        Sticks.Status = Hasi.StatusNo.Show
        Sticks.Position = New Point(131, 200)
        Sticks.Limit.Top = 100
        Sticks.Limit.Bottom = 250
        Assert.Equal(0, MoveBy(-70))
        Assert.Equal(30, MoveBy(-30))
        Assert.Equal(-80, MoveBy(120))
        Assert.Equal(250, Sticks.Position.Y)
        Assert.Equal(150, MoveBy(-500))
        Assert.Equal(100, Sticks.Position.Y)

        Sticks.Status = Hasi.StatusNo.Hide
        Assert.Equal(0, MoveBy(50))
        Sticks.Status = Hasi.StatusNo.Show
        Assert.Equal(0, MoveBy(50))
        Assert.Equal(-10, MoveBy(10))
    End Sub
End Class
