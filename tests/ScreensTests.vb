''' <summary>
''' The screens as a player goes through them: the program runs on its own thread and the test clicks.
''' </summary>
Public Class ScreensTests

    <Fact>
    Public Sub OpeningTitleCountdownPlayEscapeAndQuit()
        Dim ui As Thread = Nothing
        ' FormHarness.Running returns the form and sets ui to the thread it runs on, so the test
        ' can later join that thread to see the program end.
        Dim f As Form_Main = FormHarness.Running(ui)

        ' The opening plays until a click skips it to the title, which shows its decoration and hint.
        Assert.True(WaitFor(f, "Opening", 5))
        ClickOn(f, MouseButtons.Left)
        Assert.True(WaitFor(f, "Title", 5))
        ' The form updates on its own thread, so the title is polled for up to 5 s until the
        ' KaminariMon decoration has items and the hint is enabled.
        Assert.True(Eventually(Function() CType(FormHarness.GetField(f, "myKaminariMon"), KaminariMon).Count() > 0 AndAlso CommonInfo.OpHint.Enabled, 5))

        ' A left click counts down into play, where the time runs over the table.
        ClickOn(f, MouseButtons.Left)
        Assert.True(WaitFor(f, "Starting", 5))
        ' Starting is awaited within 5 s and Playing within 8 s, which leaves room for the
        ' countdown between them.
        Assert.True(WaitFor(f, "Playing", 8))
        ' The tests below set NowTime as Date.MinValue plus the elapsed play time, so any value
        ' above MinValue shows that the clock has run.
        Assert.True(Eventually(Function() CType(FormHarness.GetField(f, "NowTime"), Date) > Date.MinValue, 5))
        Assert.NotNull(FormHarness.Screen(f).BackgroundImage)

        ' Escape in play returns to the title; a right click there quits after the QUIT screen.
        KeyOn(f, Keys.Escape)
        Assert.True(WaitFor(f, "Title", 5))
        ClickOn(f, MouseButtons.Right)
        Assert.True(WaitFor(f, "Stop", 5))
        ' Join returns False if the UI thread is still alive after 8000 ms, so this proves the
        ' program really exits before its final Status is read.
        Assert.True(ui.Join(8000))
        Assert.Equal("Quit", FormHarness.Status(f))
    End Sub

    <Fact>
    Public Sub ClearedGameSavesTheBestTimeAndTheNextStartReadsIt()
        Dim path As String = FormHarness.SavePath()
        ' The form then starts with no record, and the Finally block deletes the file again so no
        ' test sees a leftover.
        If IO.File.Exists(path) Then IO.File.Delete(path)
        Try
            Dim first As Form_Main = FormHarness.LoadedForm()
            ' With no save file the best time starts at the ten-minute limit.
            Assert.Equal(New TimeSpan(0, 10, 0), FormHarness.GetField(first, "BestTime"))
            Dim myCup As Cup = FormHarness.GetField(first, "myCup")
            myCup.Initialize()
            ' The empty cup has gone away 83.456 s into the game.
            myCup.Status = Cup.CupStatus.Nothing
            myCup.myNaruto.Status = Naruto.StatusNo.Nothing
            FormHarness.SetField(first, "NowTime", Date.MinValue + New TimeSpan(0, 0, 0, 83, 456))
            FormHarness.Run(first, "Ending")
            Assert.Equal("Result1", FormHarness.Status(first))
            Dim result As PML_Engine.Pack = CType(FormHarness.GetField(first, "myPmlGame"), PML_Engine.Core)("RESULT")
            Assert.Equal("00:01:23.456", result.Text(1))
            Assert.Equal("00:01:23.456", result.Text(3))
            ' Text(1) is this game's time and Text(3) the best; 83.456 s beats the ten-minute
            ' start, so both match and Text(4) marks the record.
            Assert.Equal("NEW RECORD", result.Text(4))
            ' The record is written on closing, so OnFormClosed is raised directly instead of
            ' closing a shown form.
            FormHarness.Raise(first, "OnFormClosed", New FormClosedEventArgs(CloseReason.UserClosing))
            Assert.True(IO.File.Exists(path))

            ' The next start reads it back; a slower clear keeps it and is not marked new.
            Dim second As Form_Main = FormHarness.LoadedForm()
            Assert.Equal(New TimeSpan(0, 0, 0, 83, 456), FormHarness.GetField(second, "BestTime"))
            myCup = FormHarness.GetField(second, "myCup")
            myCup.Initialize()
            myCup.Status = Cup.CupStatus.Nothing
            myCup.myNaruto.Status = Naruto.StatusNo.Nothing
            ' Two minutes is slower than the stored 83.456 s, so Text(3) keeps the old best and
            ' Text(4) stays empty.
            FormHarness.SetField(second, "NowTime", Date.MinValue + New TimeSpan(0, 0, 2, 0))
            FormHarness.Run(second, "Ending")
            result = CType(FormHarness.GetField(second, "myPmlGame"), PML_Engine.Core)("RESULT")
            Assert.Equal("00:01:23.456", result.Text(3))
            Assert.Equal("", result.Text(4))

            ' A click on the result screen returns to the title.
            FormHarness.Raise(FormHarness.Screen(second), "OnMouseDown", FormHarness.Click(MouseButtons.Left))
            FormHarness.Raise(FormHarness.Screen(second), "OnMouseUp", FormHarness.Click(MouseButtons.Left))
            Assert.Equal("Title", FormHarness.Status(second))
            second.Dispose()
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub GameOverWhenTheCupGoesWithFoodOrTheTimeIsUp()
        Dim f As Form_Main = FormHarness.LoadedForm()
        Dim myCup As Cup = FormHarness.GetField(f, "myCup")
        Dim message As PML_Engine.Pack = CType(FormHarness.GetField(f, "myPmlGame"), PML_Engine.Core)("MESSAGE")
        myCup.Initialize()
        ' Only the cup is marked gone here, so food is left in it and Ending picks GameOver1.
        myCup.Status = Cup.CupStatus.Nothing
        FormHarness.SetField(f, "NowTime", Date.MinValue + New TimeSpan(0, 1, 0))
        FormHarness.Run(f, "Ending")
        Assert.Equal("GameOver1", FormHarness.Status(f))
        Assert.Equal("the cup went away with food in it", message.Text(1))

        FormHarness.NewGame(f)
        FormHarness.SetField(f, "Status", "Playing")
        ' Starting 10 min 1 s ago with the limit 1 s ago puts play past its limit, so one
        ' Game_Behaving is enough to reach Ending.
        FormHarness.SetField(f, "StartTime", Now - New TimeSpan(0, 10, 1))
        FormHarness.SetField(f, "LimitTime", Now - New TimeSpan(0, 0, 1))
        FormHarness.Run(f, "Game_Behaving")
        Assert.Equal("Ending", FormHarness.Status(f))
        FormHarness.Run(f, "Ending")
        Assert.Equal("the time is up", message.Text(1))
        ' A game over leaves the best time at its ten-minute start.
        Assert.Equal(New TimeSpan(0, 10, 0), FormHarness.GetField(f, "BestTime"))
        f.Dispose()
    End Sub

    <Fact>
    Public Sub UnreadableSaveFileIsReportedAndTheBestTimeStartsAtTheLimit()
        Dim path As String = FormHarness.SavePath()
        IO.File.WriteAllText(path, "not a time")
        Try
            Dim f As Form_Main = Nothing
            ' ClosingMessageBoxes runs the load and counts the message boxes it closes; the
            ' unreadable file must give exactly one.
            Dim reports As Integer = FormHarness.ClosingMessageBoxes(Sub() f = FormHarness.LoadedForm())
            Assert.Equal(1, reports)
            Assert.Equal(New TimeSpan(0, 10, 0), FormHarness.GetField(f, "BestTime"))
            f.Dispose()
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub AScreenPackIsDeletedByItsNameInAnyCase()
        Dim f As Form_Main = FormHarness.LoadedForm()
        Dim Engine As PML_Engine.Core = FormHarness.GetField(f, "myPmlGame")
        ' Deleting by the lower-case name and looking up by the upper-case one passes only if
        ' names match without regard to case.
        Engine.Delete("opening")
        Assert.Null(Engine("OPENING"))
        f.Dispose()
    End Sub

    <Fact>
    Public Sub FrameCounterReportsARateAbove255()
        Dim Counter As New FrameRateController
        Counter.FrameRate_initialize()
        ' 300 frames are counted at once, then after a one-second pause one more, so the reported
        ' rate is 300 + 1 = 301, more than 255.
        For Frame As Integer = 1 To 300
            Counter.FrameRate_Counter()
        Next
        Thread.Sleep(1000)
        Counter.FrameRate_Counter()
        Assert.Equal(301, CInt(Counter.Status.FrameRate))
    End Sub
End Class
