''' <summary>
''' The tools: the graphics preview (F4) and the debug window (F5), through Form_Main's own keys
''' and clicks. Its shortcuts are in PlayTests. Mono's clipboard does not hand images back, so the
''' screenshot menu has no test here.
''' </summary>
Public Class ToolsTests
    Private ReadOnly Game As Form_Main

    Public Sub New()
        Game = FormHarness.LoadedForm()
        CommonInfo.ShortCut = False
    End Sub

    Private Sub Key(ByVal Code As Keys)
        FormHarness.Raise(Game, "OnKeyUp", New KeyEventArgs(Code))
    End Sub

    Private Sub ClickScreen(ByVal Button As MouseButtons)
        FormHarness.Raise(FormHarness.Screen(Game), "OnMouseDown", FormHarness.Click(Button))
        FormHarness.Raise(FormHarness.Screen(Game), "OnMouseUp", FormHarness.Click(Button))
    End Sub

    ''' <summary>How many pixels of the page Draw paints differ from the bare background.</summary>
    Private Function Painted(ByVal Draw As String) As Integer
        Using Page As New Bitmap(340, 480), G As Graphics = Graphics.FromImage(Page)
            G.Clear(Color.Black)
            FormHarness.Run(Game, Draw, G)
            Dim Count As Integer = 0
            For Y As Integer = 0 To Page.Height - 1 Step 2
                For X As Integer = 0 To Page.Width - 1 Step 2
                    If Page.GetPixel(X, Y).ToArgb <> Color.Black.ToArgb Then Count += 1
                Next
            Next
            Return Count
        End Using
    End Function

    <Fact>
    Public Sub F4PreviewsEveryPageWrappingBothWaysAndAGameAfterItStartsAfresh()
        FormHarness.SetField(Game, "Status", "Title")
        Key(Keys.F4)
        Assert.Equal("PreviewInit", FormHarness.Status(Game))
        FormHarness.Run(Game, "Preview_Mode")
        Assert.Equal("Preview", FormHarness.Status(Game))

        ' Left from page 0 wraps to the last page, right from there wraps back to 0; every page
        ' draws its parts beyond the two text lines.
        Dim TextOnly As Integer = -1
        ClickScreen(MouseButtons.Left)
        Assert.Equal(5, FormHarness.GetField(Game, "PreviewPage"))
        For Page As Integer = 0 To 5
            ClickScreen(MouseButtons.Right)
            Assert.Equal(Page, FormHarness.GetField(Game, "PreviewPage"))
            Assert.True(Painted("Preview_Draw") > 500, "page " & Page)
        Next

        Key(Keys.F4)
        Assert.Equal("Title", FormHarness.Status(Game))
        FormHarness.NewGame(Game)
        Dim MyCup As Cup = FormHarness.GetField(Game, "myCup")
        Assert.Equal(Cup.CupStatus.Oku, MyCup.Status)
        Assert.Equal(New Point(224, 294), MyCup(Cup.PageIndex.Cup))
        Assert.All(MyCup.myNoodles.GetNoodles, Sub(n) Assert.Equal(Noodle.StatusNo.Nothing, n.Status))
        Assert.Equal(Pot.StatusNo.Nothing, CType(FormHarness.GetField(Game, "myPot"), Pot).Status)
    End Sub

    <Fact>
    Public Sub F5ShowsTheMenuAndTheDebugWindowWithTheLiveParameters()
        Game.Dispose()
        Dim UI As Thread = Nothing
        Dim Running As Form_Main = FormHarness.Running(UI)
        Assert.True(WaitFor(Running, "Opening", 5))
        ClickOn(Running, MouseButtons.Left)
        Assert.True(WaitFor(Running, "Title", 5))
        Dim Menu As MenuStrip = FormHarness.GetField(Running, "_MenuStrip1")
        Dim Debug As Form_Debug = FormHarness.GetField(Running, "FormDebug")
        Dim Height As Integer = Running.Height

        KeyOn(Running, Keys.F5)
        Assert.True(Menu.Visible AndAlso Debug.Visible AndAlso CommonInfo.ShortCut)
        Assert.Equal(Height + Menu.Height, Running.Height)
        Assert.Equal(New Size(340, 480), FormHarness.Screen(Running).ClientSize)
        ' The keys stay with the game.
        Assert.True(Eventually(Function() CBool(Running.Invoke(Function() Running.Focused)), 2))

        ' While playing, the debug window lists the live parameters.
        ClickOn(Running, MouseButtons.Left)
        Assert.True(WaitFor(Running, "Playing", 8))
        Assert.True(Eventually(Function() CStr(FormHarness.GetField(Debug, "DrawText")) Like "MOUSE*", 5))

        KeyOn(Running, Keys.F5)
        Assert.False(Menu.Visible OrElse Debug.Visible OrElse CommonInfo.ShortCut)
        Assert.Equal(Height, Running.Height)
        KeyOn(Running, Keys.Escape)
        KeyOn(Running, Keys.Escape)
        Assert.True(UI.Join(8000))
    End Sub
End Class
