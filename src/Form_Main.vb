''' <summary>
''' Runs a small cup-noodle time-attack game inside one form. The Status field drives a state
''' machine whose blocking loops cover the opening curtain, the title, the countdown, play, the
''' result and game-over screens, and a preview mode that lays out every part's graphics. Manager is
''' entered from the Shown handler and keeps dispatching on Status until it becomes Quit. Each state
''' method loops until something changes Status, while the key and mouse handlers switch states and
''' feed button and wheel input into MouseData. During play, Game_Behaving passes hot water, timer
''' progress and turn order between the cup, pot, timer and eater, and Game_Draw layers them over
''' the BackPage bitmap. PicScreen_Paint dispatches drawing on the same Status, and the best time is
''' read from Save.dat on Load and written back on close after a new record.
''' </summary>
Public Class Form_Main

    ''' <summary>プレビューページの数</summary>
    Private Const PreviewMaxPage As Byte = 6

    ''' <summary>カップオブジェクト</summary>
    Private myCup As Cup

    ''' <summary>ポットオブジェクト</summary>
    Private myPot As Pot

    ''' <summary>タイマーオブジェクト</summary>
    Private myTimer As Timer_3min

    ''' <summary>食べる人オブジェクト</summary>
    Private myEater As Eater

    ''' <summary>雷門オブジェクト</summary>
    Private myKaminariMon As KaminariMon

    ''' <summary>FPS制御オブジェクト</summary>
    Private myFRC As FrameRateController

    ''' <summary>PMLエンジン核</summary>
    Private myPmlGame As PML_Engine.Core

    ''' <summary>現在のゲーム状態</summary>
    Private Status As GameStatusNo

    ''' <summary>白紙ページ</summary>
    Private BackPage As GraphicPage

    ''' <summary>ゲーム開始時刻</summary>
    Private StartTime As DateTime

    ''' <summary>現在の時間</summary>
    Private NowTime As DateTime

    ''' <summary>制限時間</summary>
    Private LimitTime As DateTime

    ''' <summary>制限時間延長</summary>
    Private Postponement As TimeSpan

    ''' <summary>ベストタイム記録</summary>
    Private BestTime As TimeSpan

    ''' <summary>新記録達成時 True</summary>
    Private NewRecord As Boolean

    ''' <summary>開始時スクロールカウンタ</summary>
    Private OpeningCounter As Integer

    ''' <summary>プレビューページ番号 GamesStatusNo = Preview の間使用する</summary>
    Private PreviewPage As Integer = 0

    ''' <summary>デバッグフォーム</summary>
    Private FormDebug As Form_Debug

    ''' <summary>ゲーム状態</summary>
    Private Enum GameStatusNo As Byte

        ''' <summary>プレビュー時の初期化中（一応外部エントリー用）</summary>
        PreviewInit

        ''' <summary>画像プレビュー状態</summary>
        Preview

        ''' <summary>OP表示中</summary>
        Opening

        ''' <summary>タイトル表示中</summary>
        Title

        ''' <summary>開始直後のメモリロード中</summary>
        Starting

        ''' <summary>プレイ中</summary>
        Playing

        ''' <summary>ゲーム終了</summary>
        Ending

        ''' <summary>結果表示中（マウスダウン待ち）</summary>
        Result1

        ''' <summary>結果表示中（マウスアップで Title へ戻す）</summary>
        Result2

        ''' <summary>ゲームオーバー表示中（マウスダウン待ち）</summary>
        GameOver1

        ''' <summary>ゲームオーバー表示中（マウスアップで Title へ戻す）</summary>
        GameOver2

        ''' <summary>終了処理中</summary>
        [Stop]

        ''' <summary>終了中</summary>
        Quit
    End Enum

    ''' <summary>
    ''' グラフィックスデータ
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure GraphicPage
        ''' <summary>グラフィックスマップ</summary>
        Public Bmp As Bitmap

        ''' <summary>描画オブジェクト</summary>
        Public Grp As Graphics

    End Structure


    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        InitializeComponent()
        ' Load is wired by hand because Form_Main_Load has no Handles clause. It runs before
        ' Shown, so every part, the PML packs and the best time exist before Manager starts.
        AddHandler Load, AddressOf Form_Main_Load
    End Sub

    ''' <summary>
    ''' フォーム表示時に実行される
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    ''' <remarks></remarks>
    Private Sub Form_Main_Shown(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles Me.Shown

        'フレームが表示され表面フレームが生成されたタイミングにマネージャを呼ぶ

        'プレビューモード分岐
        Dim PreviewMode As Boolean = False
        ' PreviewMode is a local fixed at False, so startup goes to Opening. The other branch
        ' starts in the preview layout at page 5 without running Opening, and BackPage then has no
        ' bitmap. Manager is called from inside this handler and does not return until Status is
        ' Quit, so the whole game runs within the Shown event.
        If Not PreviewMode Then
            'Opening
            Status = GameStatusNo.Opening
        Else
            'プレビューページの番号を指定
            PreviewPage = 5
            'Preview
            Status = GameStatusNo.PreviewInit
        End If

        'マネージャ呼び出し
        Call Manager()
    End Sub

    ''' <summary>
    ''' フォームを閉じる時に発生する
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    ''' <remarks></remarks>
    Private Sub Form_Main_FormClosed(ByVal sender As System.Object, _
                                     ByVal e As System.Windows.Forms.FormClosedEventArgs) _
                                     Handles Me.FormClosed
        ' Setting Quit ends the Manager loop and also lets the waiting loop in Quit stop early
        ' when the window is closed another way. The save comes after, so a record set in this
        ' session is written whichever way the form closes.
        Status = GameStatusNo.Quit

        'セーブデータの書き込み
        Call FileWriter()
    End Sub

    ''' <summary>画面メニュー選択時のイベント 新規画面を生成してクリップボードに描画</summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub MainToolStripMenuItem_Click(ByVal sender As System.Object, _
                                            ByVal e As System.EventArgs) _
                                            Handles MainToolStripMenuItem.Click

        ' Renders the current screen into an off-screen bitmap the size of PicScreen's client area
        ' and puts it on the clipboard. It uses the same draw methods as PicScreen_Paint, so the
        ' copy matches what is shown.
        Dim shot As GraphicPage
        'スクリーンショット用に描画域と描画オブジェクトを生成
        shot.Bmp = New Bitmap(PicScreen.ClientSize.Width, PicScreen.ClientSize.Height)
        shot.Grp = Graphics.FromImage(shot.Bmp)
        'バックカラーに塗りつぶし
        shot.Grp.Clear(PicScreen.BackColor)

        'ゲーム状態分岐 描画内容の選択と描画
        Select Case Status
            Case GameStatusNo.Preview
                'プレビュー描画
                Call Preview_Draw(shot.Grp)
            ' Opening copies only BackPage, so the sliding black curtain drawn by Opening_Draw is
            ' not in the shot.
            Case GameStatusNo.Opening
                'タイトル開始時はOP描画
                shot.Grp.DrawImage(BackPage.Bmp, 0, 0)
            Case GameStatusNo.Title
                'タイトル描画
                Call Title_Draw(shot.Grp)
            Case GameStatusNo.Starting
                'タイトルからのメモリロード中は空画面
                Call Start_Draw(shot.Grp)
            ' During play the background sits in PicScreen.BackgroundImage and Game_Draw paints
            ' only the parts, so the shot has to draw BackPage first to match the screen.
            Case GameStatusNo.Playing
                'ゲーム背景を描画
                shot.Grp.DrawImage(BackPage.Bmp, 0, 0)
                'ゲーム描画
                Call Game_Draw(shot.Grp)
            Case GameStatusNo.Result1, GameStatusNo.Result2
                '結果描画
                Call Result_Draw(shot.Grp)
            Case GameStatusNo.GameOver1, GameStatusNo.GameOver2
                'ゲームオーバー描画
                Call GameOver_Draw(shot.Grp)
        End Select

        '描画が終わったらクリップボードに転送　オブジェクトを破棄
        If shot.Bmp IsNot Nothing Then
            ' States with no case above, such as Ending, Stop or PreviewInit, leave only the back
            ' color in the image. Grp is disposed before Bmp because it draws into that bitmap.
            Clipboard.SetImage(shot.Bmp)
            shot.Grp.Dispose()
            shot.Bmp.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' デバッグ用判定　クリップボードへ各種画面を描画
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    ''' <remarks></remarks>
    Private Sub PageToolStripMenuItem_Click(ByVal sender As System.Object, _
                                            ByVal e As System.EventArgs) _
                                            Handles BackToolStripMenuItem.Click, _
                                            CupToolStripMenuItem.Click, _
                                            LidToolStripMenuItem.Click, _
                                            SteamToolStripMenuItem.Click, _
                                            PotToolStripMenuItem.Click, _
                                            PushButtonToolStripMenuItem.Click, _
                                            HandleToolStripMenuItem.Click, _
                                            HotWaterToolStripMenuItem.Click, _
                                            TimerToolStripMenuItem.Click, _
                                            RailToolStripMenuItem.Click, _
                                            RingToolStripMenuItem.Click, _
                                            GearLToolStripMenuItem.Click, _
                                            GearSToolStripMenuItem.Click, _
                                            LipToolStripMenuItem.Click, _
                                            ToothToolStripMenuItem.Click, _
                                            TongueToolStripMenuItem.Click, _
                                            NoodleToolStripMenuItem.Click, _
                                            NarutoToolStripMenuItem.Click, _
                                            ThermometerToolStripMenuItem.Click, _
                                            FloorclothToolStripMenuItem.Click, _
                                            StainToolStripMenuItem.Click, _
                                            Drop1ToolStripMenuItem.Click, _
                                            Drop2ToolStripMenuItem.Click, _
                                            HasiToolStripMenuItem.Click, _
                                            KaminariMonPieceToolStripMenuItem.Click, _
                                            KaminariMonRingToolStripMenuItem.Click, _
                                            MouseToolStripMenuItem.Click, _
                                            MouseGrindToolStripMenuItem.Click, _
                                            MouseLPushToolStripMenuItem.Click, _
                                            MouseRPushToolStripMenuItem.Click, _
                                            MouseRoolToolStripMenuItem.Click

        'タグから描画パーツを特定（'/'区切りで先頭が部品オブジェクト名，末尾がパーツ番号）
        Dim Parts As String = Split(CType(sender, ToolStripMenuItem).Tag, "/")(0)
        ' Each menu item's Tag is read as "name/page". Both parts come from the same Tag, and the
        ' second must convert to a Byte. For example, a Tag of "Cup/2" gives Parts "Cup" and Page
        ' 2, and parts whose preview takes no page ignore Page.
        Dim Page As Byte = CByte(Split(CType(sender, ToolStripMenuItem).Tag, "/")(1))

        '各パーツに対する描画メソッドを呼び出す
        Select Case Parts
            Case "Back"
                'バック
                If BackPage.Bmp IsNot Nothing Then
                    ' BackPage gets a bitmap only when Opening runs, so this check keeps the item
                    ' harmless after a start in preview mode.
                    Clipboard.SetImage(BackPage.Bmp)
                End If

            Case "Cup"
                'カップ
                myCup.Preview_ToClipboard(Page)

            Case "Steam"
                'スチーム
                myCup.mySteam.Preview_ToClipboard()

            Case "Pot"
                'ポット
                myPot.Preview_ToClipboard(Page)

            Case "Timer"
                'タイマー
                myTimer.Preview_ToClipboard(Page)

            Case "Mouth"
                '食べる人口
                myEater.myHuman.Preview_ToClipboard(Page)

            Case "Noodle"
                '麺一括
                myCup.myNoodles.Preview_ToClipboard()

            Case "Naruto"
                'なると
                myCup.myNaruto.Preview_ToClipboard()

            Case "Thermometer"
                '温度計
                myCup.myNoodles.myThermometer.Preview_ToClipboard()

            Case "Floorcloth"
                '雑巾
                myCup.myNoodles.mySoup.myFloorcloth.Preview_ToClipboard(Page)

            Case "Hasi"
                'お箸
                myEater.myHasi.Preview_ToClipboard()

            Case "KaminariMon"
                '雷門
                myKaminariMon.Preview_ToClipboard(Page)

            ' OpHint is declared outside this class and created in Load. A name with no case here
            ' falls through and copies nothing.
            Case "Hint"
                'マウス
                OpHint.Preview_ToClipboard(Page)

        End Select


    End Sub

    ''' <summary>
    ''' フォームキーアップイベント
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    ''' <remarks></remarks>
    Private Sub Form_Main_KeyUp(ByVal sender As System.Object, _
                                ByVal e As System.Windows.Forms.KeyEventArgs) _
                                    Handles Me.KeyUp

        ' Escape leaves play for the title without passing through Ending, so no result or record
        ' is produced. From any other state, the title included, it starts the Stop shutdown.
        If e.KeyCode = Keys.Escape Then
            '状態遷移
            Select Case Status
                Case GameStatusNo.Playing
                    'プレイ中はタイトルへ
                    Status = GameStatusNo.Title
                Case Else
                    'それ以外は終了処理へ
                    Status = GameStatusNo.Stop
            End Select

        ElseIf e.KeyCode = Keys.F4 Then
            ' F4 toggles between the title and preview. Going through PreviewInit lets Manager run
            ' Preview_Mode, which lays out the parts and then sets Preview itself. F4 does nothing
            ' in other states.
            Select Case Status
                Case GameStatusNo.Title
                    Status = GameStatusNo.PreviewInit
                Case GameStatusNo.Preview
                    Status = GameStatusNo.Title
            End Select

        ElseIf e.KeyCode = Keys.F5 Then

            MenuStrip1.Visible = Not MenuStrip1.Visible
            FormDebug.Visible = Not FormDebug.Visible
            ' PicScreen fills the client area below the menu. The window grows by the menu height
            ' when the menu appears and shrinks by it when the menu hides, so the game surface
            ' keeps the same size.
            Height += MenuStrip1.Height * IIf(MenuStrip1.Visible, 1, -1)

            CommonInfo.ShortCut = Not ShortCut

        End If
    End Sub

    ''' <summary>
    ''' フォームマウスダウンイベント
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    ''' <remarks></remarks>
    Private Sub PicScreen_MouseDown(ByVal sender As System.Object, _
                                    ByVal e As System.Windows.Forms.MouseEventArgs) _
                                        Handles PicScreen.MouseDown

        'ゲーム状態分岐
        Select Case Status
            Case GameStatusNo.Playing
                'ゲームプレイ中
                If e.Button = Windows.Forms.MouseButtons.Left Then  '左ボタンイベント
                    ' During play a press is only recorded in the master entry of MouseData.
                    ' Nothing else happens on the click itself.
                    MouseData.LeftButton(Mouse.ButtomKey.Master) = True
                End If

                If e.Button = Windows.Forms.MouseButtons.Right Then '右ボタンイベント
                    MouseData.RightButton(Mouse.ButtomKey.Master) = True
                End If


            ' Result and game over need a press here and a release in MouseUp. A release with no
            ' press first, such as a button still held when the game ended, leaves the screen up.
            Case GameStatusNo.Result1
                '結果表示中
                Status = GameStatusNo.Result2
            Case GameStatusNo.GameOver1
                'ゲームオーバー表示中
                Status = GameStatusNo.GameOver2
        End Select
    End Sub

    ''' <summary>
    ''' フォームマウスアップイベント
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    ''' <remarks></remarks>
    Private Sub PicScreen_MouseUp(ByVal sender As System.Object, _
                                  ByVal e As System.Windows.Forms.MouseEventArgs) _
                                  Handles PicScreen.MouseUp


        'ゲーム状態分岐
        Select Case Status

            Case GameStatusNo.Playing
                'ゲームプレイ中
                If e.Button = Windows.Forms.MouseButtons.Left Then  '左ボタンイベント
                    MouseData.LeftButton(Mouse.ButtomKey.Master) = False
                End If

                If e.Button = Windows.Forms.MouseButtons.Right Then '右ボタンイベント
                    MouseData.RightButton(Mouse.ButtomKey.Master) = False
                End If

            ' Any button release skips the opening curtain. The Opening loop sees the new state,
            ' removes its text pack and builds the game background.
            Case GameStatusNo.Opening
                'オープニング表示中
                Status = GameStatusNo.Title

            ' On the title, only the left and right buttons act; other buttons are ignored.
            Case GameStatusNo.Title
                'タイトル表示中
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    '左ボタンでゲーム開始
                    Status = GameStatusNo.Starting
                ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                    'RButton=ゲーム終了
                    Status = GameStatusNo.Stop
                End If

            Case GameStatusNo.Result2, GameStatusNo.GameOver2
                '結果表示中 or ゲームオーバー表示中
                Status = GameStatusNo.Title

            Case GameStatusNo.Preview
                'プレビュー表示中
                PreviewPage += IIf(e.Button = Windows.Forms.MouseButtons.Left, -1, 1)
                PreviewPage = (PreviewPage + PreviewMaxPage) Mod PreviewMaxPage

                '再描画
                PicScreen.Refresh()
        End Select
    End Sub

    ''' <summary>
    ''' マウスイベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Form_Main_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel

        ' Wheel movement is added rather than replaced, so several notches between frames add up.
        ' For example, two notches of 120 add 240 to the Delta(True) entry, while the debug text
        ' shows Delta(False).
        MouseData.Delta(True) += e.Delta
    End Sub

    ''' <summary>
    ''' ゲームマネージャ
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Manager()

        'ゲームが終了状態になるまで繰り返し
        Do Until Status = GameStatusNo.Quit

            '分岐
            Select Case Status
                ' Each state method blocks in its own loop until Status changes, then returns
                ' here, and the next pass dispatches on the new value.
                Case GameStatusNo.Opening
                    'OP描画
                    Call Opening()
                Case GameStatusNo.Title
                    'タイトル
                    Call Title()
                Case GameStatusNo.Starting
                    'ゲーム開始
                    Call Start()
                Case GameStatusNo.Playing
                    'ゲームプレイ中
                    Call Game_Play()
                ' Ending runs once per game. It sets Result1 or GameOver1 at once, and those
                ' states have no method here, so Manager idles until a click moves on.
                Case GameStatusNo.Ending
                    'ゲーム終了
                    Call Ending()
                ' Quit ends with Close, whose FormClosed handler sets Quit and so ends this loop.
                Case GameStatusNo.Stop
                    '終了処理
                    Call Quit()
                Case GameStatusNo.PreviewInit
                    Call Preview_Mode()
                ' Preview, Result1, Result2, GameOver1 and GameOver2 only wait here, pausing 10 on
                ' each pass, while the input handlers change Status and Paint draws the screen.
                Case Else
                    FrameRateController.Pause(10)
            End Select

        Loop

    End Sub

    ''' <summary>
    ''' ゲームオープニング
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Opening()

        'PML背景生成
        BackPage.Bmp = New Bitmap(PicScreen.ClientSize.Width, PicScreen.ClientSize.Height)
        ' BackPage is created here and kept for the rest of the session. Its bitmap is shown as
        ' PicScreen.Image for the opening and later reused as the play background.
        BackPage.Grp = Graphics.FromImage(BackPage.Bmp)
        PicScreen.Image = BackPage.Bmp

        myPmlGame.Target = BackPage.Grp
        ' The opening text is drawn once into the bitmap rather than every frame. The loop below
        ' only repaints the curtain over it.
        myPmlGame.Run("OPENING")


        OpeningCounter = 0

        'FPS制御初期化
        myFRC.Wait_Initialize(15)
        myFRC.FrameRate_initialize()
        Do Until Status <> GameStatusNo.Opening

            PicScreen.Refresh()

            OpeningCounter += 1

            ' OpeningCounter is the row of the curtain's edge, moving down one pixel per frame, so
            ' the picture is uncovered from the top. With the 480-pixel client area the curtain
            ' ends on the 481st frame, unless a mouse release ends it first.
            If OpeningCounter > PicScreen.ClientSize.Height Then
                Status = GameStatusNo.Title
            End If


            myFRC.FrameRate_Counter()
            myFRC.Wait()
        Loop
        ' The image is detached before BackGraphics_Make clears and repaints the same bitmap with
        ' the table bars, so the opening text is gone from BackPage when play begins.
        PicScreen.Image = Nothing

        'PML背景削除
        myPmlGame.Delete("OPENING")
        'ゲーム背景生成
        Call BackGraphics_Make()
    End Sub

    ''' <summary>
    ''' フォーム読み込み時に実行される　ハンドラと最初のフレームが使うものを作る
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    ''' <remarks></remarks>
    Private Sub Form_Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

        '画面の大きさとテーブルの位置
        ScreenData.Client = New Size(340, 480)
        ' Table is the corner from which BackGraphics_Make lays out the table bars. Client is the
        ' size given to the client area, which the preview caption compares with the real size.
        ScreenData.Table = New Point(64, 416)

        'メニューは F5 まで隠す　PicScreen はメニューの下を埋める
        MenuStrip1.Visible = False
        PicScreen.Dock = DockStyle.Fill
        ' With the menu hidden and PicScreen docked to fill, setting ClientSize makes the game
        ' surface exactly ScreenData.Client.
        ClientSize = ScreenData.Client

        '共通情報
        MouseData = New Mouse
        MouseData.Initialize()
        OpHint = New OperationHint

        'FPS制御
        myFRC = New FrameRateController

        'PML
        myPmlGame = New PML_Engine.Core
        With myPmlGame
            ' Each pack is drawn later by Run with its name onto the current Target. Several notes
            ' are rewritten later: COUNTDOWN's macro changes every frame in Start, TIME's
            ' nine-character text and FPS's text change every play frame, and Ending fills RESULT
            ' entries 1, 3 and 4 and both MESSAGE entries.
            .Add(New PML_Engine.Pack("OPENING", "f/n=,16,b:c/rgb=255,69,0:a=center,center:l=170,200:p=0:f/n=,9:c/rgb=64,64,64:l=170,236:p=1", _
                                     New PML_Engine.Note("selridor", "a cup-noodle time attack"), PML_Engine.DirectMask.MaskOff, False))
            .Add(New PML_Engine.Pack("TITLE", "f/n=,16,b:c/rgb=255,69,0:a=center,top:l=170,212:p=0:f/n=,9:c/rgb=64,64,64:l=170,240:p=1:l=170,290:p=2", _
                                     New PML_Engine.Note("selridor", "a cup-noodle time attack", "left button: start / right button: quit"), PML_Engine.DirectMask.MaskOff, False))
            .Add(New PML_Engine.Pack("START", "f/n=,,b:c/rgb=255,69,0:a=center,center:l=170,240:call=COUNTDOWN", _
                                     New PML_Engine.Note(""), PML_Engine.DirectMask.MaskOff, False))
            .Add(New PML_Engine.Pack("COUNTDOWN", "f=,3:p/n=0", _
                                     New PML_Engine.Note("3", "2", "1"), PML_Engine.DirectMask.MaskOff, False))
            .Add(New PML_Engine.Pack("TIME", "f/n=,12,b:c/rgb=32,32,32:a=:l=226,4:p/nr=0,1,2:p/nr=1:p/nr=0,3,2:p/nr=1:p/nr=0,5,2:p/nr=2:p/nr=0,7,3", _
                                     New PML_Engine.Note("000000000", ":", "."), PML_Engine.DirectMask.MaskOff, False))
            .Add(New PML_Engine.Pack("FPS", "f/n=:c/rgb=128,128,128:a=right,bottom:l=338,478:p=0", _
                                     New PML_Engine.Note("0fps"), PML_Engine.DirectMask.MaskOff, False))
            .Add(New PML_Engine.Pack("RESULT", "f/n=,10:c/rgb=64,64,64:a=:l=48,144:p=0:l=48,192:p=2:f/n=,16,b:c/rgb=32,32,32:a=right:l=322,146:p=1:l=322,194:p=3:f/n=,9,b:c/rgb=255,69,0:a=:l=48,208:p=4", _
                                     New PML_Engine.Note("TIME", "", "BEST", "", ""), PML_Engine.DirectMask.MaskOff, False))
            .Add(New PML_Engine.Pack("MESSAGE", "f/n=,16,b:c/rgb=255,69,0:a=center,top:l=170,64:p=0:f/n=,9:c/rgb=64,64,64:l=170,100:p=1", _
                                     New PML_Engine.Note("", ""), PML_Engine.DirectMask.MaskOff, False))
            .Add(New PML_Engine.Pack("FOOTER2", "f/n=,9:c/rgb=64,64,64:a=center,top:l=170,232:p=0", _
                                     New PML_Engine.Note("click to return to the title"), PML_Engine.DirectMask.MaskOff, False))
            .Add(New PML_Engine.Pack("QUIT", "f/n=,16,b:c/rgb=64,64,64:a=center,center:l=170,240:p=0", _
                                     New PML_Engine.Note("see you again"), PML_Engine.DirectMask.MaskOff, False))
        End With

        'ゲームの部品
        myCup = New Cup
        ' Eater takes the cup, so the cup must be created first.
        myEater = New Eater(myCup)
        myPot = New Pot
        myTimer = New Timer_3min
        myKaminariMon = New KaminariMon

        'デバッグフォーム（F5 まで隠す）
        FormDebug = New Form_Debug
        FormDebug.Owner = Me

        '制限時間を決めてからベストタイムを読む
        Postponement = New TimeSpan(0, 10, 0)
        ' Postponement, ten minutes, must be set before FileReader because it is the best time
        ' used when no save file exists or it cannot be read. It is also the play time limit.
        Call FileReader()
    End Sub

    ''' <summary>
    ''' タイトル
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Title()

        '雷門
        With myKaminariMon
            ' Clear also drops the ring that Ending added for the result or game-over screen, so
            ' each return to the title starts from just these three items.
            .Clear()
            .Add(New KaminariMon.DataCapsule(KaminariMon.TypeIndex.Ring, New Point(170, 124), 0.62, 0.7, 0.002, 1, True))
            .Add(New KaminariMon.DataCapsule(KaminariMon.TypeIndex.Piece, New Point(40, 420), 0.5, 1.5, 0.02, -4, True))
            .Add(New KaminariMon.DataCapsule(KaminariMon.TypeIndex.Piece, New Point(300, 420), 0.5, 1.5, 0.02, 4, True))
        End With

        'OpHint 左押しで開始，右押しで終了
        With OpHint
            .HintWithCursor = False
            .HintLocate = New Point(154, 310)
            .ActionShow.Clear()
            ' The hint queue is rebuilt for this screen, left press then right press, matching the
            ' start and quit actions handled in MouseUp.
            .ActionShow.Enqueue(OperationHint.ActionBit.LPush)
            .ActionShow.Enqueue(OperationHint.ActionBit.RPush)
            .Interval = 15
            .Enabled = True
        End With

        'FPS制御初期化
        myFRC.Wait_Initialize(30)
        myFRC.FrameRate_initialize()
        Do Until Status <> GameStatusNo.Title
            PicScreen.Refresh()

            myFRC.FrameRate_Counter()
            myFRC.Wait()
        Loop

        ' Leaving the title removes its decorations and hint, so the countdown draws on an empty
        ' surface.
        myKaminariMon.Clear()
        OpHint.Enabled = False
    End Sub

    ''' <summary>
    ''' ゲームプレイ
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Game_Play()

        '新しいゲーム
        MouseData.Initialize()
        ' Every part and the mouse state are reset for each new game, so nothing carries over from
        ' a game left with Escape.
        myCup.Initialize()
        myEater.Initialize()
        myPot.Initialize()
        myTimer.Initialize()
        With OpHint
            .Enabled = False
            .HintWithCursor = True
            .HintLocate = New Point(16, 8)
        End With
        StartTime = Now
        ' LimitTime is an absolute clock time. For example, a start at 12:00:00 ends play on the
        ' first frame after 12:10:00.
        LimitTime = StartTime + Postponement

        'ゲーム背景
        PicScreen.BackgroundImage = BackPage.Bmp

        'FPS制御初期化
        myFRC.Wait_Initialize(30)
        myFRC.FrameRate_initialize()
        ' BackPage was set as the background image just above, so each Refresh repaints only the
        ' parts, through Game_Draw, over it.
        Do Until Status <> GameStatusNo.Playing
            'マウス位置
            MouseData(Mouse.PositionKey.Master) = PicScreen.PointToClient(MousePosition)

            ' The mouse position is taken from the screen cursor each frame before the parts act,
            ' so Game_Behaving sees this frame's position.
            Call Game_Behaving()

            'カーソル
            If MouseData.GetCursorChangeFlag Then PicScreen.Cursor = MouseData.Cursor

            PicScreen.Refresh()

            myFRC.FrameRate_Counter()
            myFRC.Wait()
        Loop

        ' This cleanup runs however the loop ends: through Ending, through Escape to the title, or
        ' through Stop.
        PicScreen.BackgroundImage = Nothing
        PicScreen.Cursor = Cursors.Default
        OpHint.Enabled = False
    End Sub

    ''' <summary>
    ''' ゲームプレイ中の 1 フレーム　部品を動かして受け渡す
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Game_Behaving()

        ' The parts act in this order, and the block below then passes values between them. The
        ' cup's Partner field records whose turn it is, moving from Nothing to Pot to Timer and
        ' back to Nothing.
        myCup.Action()
        myCup.Behaving()
        myEater.Behaving()
        myPot.Behaving()
        myTimer.Behaving()

        With myCup.myNoodles.mySoup
            'カップが中央に着いたらポットを呼ぶ
            If myCup.Status = Cup.CupStatus.Taiki AndAlso myCup.Partner = Cup.Name.Nothing AndAlso Not myPot.Complete Then
                myCup.Partner = Cup.Name.Pot
                myPot.Status = Pot.StatusNo.Slide
            End If

            'お湯の受け渡し
            .InHotWater = myPot.OutHotWater
            ' Hot water from the pot feeds the soup every frame, and the soup's fill percent goes
            ' back to the pot. Once the percent passes 99, that is at 100, the pot is marked
            ' complete.
            myPot.SoupHeight = .Quantity.Percent
            If .Quantity.Percent > 99 Then myPot.Complete = True

            'ポットが去ったらタイマーを呼ぶ
            If myPot.Status = Pot.StatusNo.Nothing AndAlso myCup.Partner = Cup.Name.Pot Then
                myCup.Partner = Cup.Name.Timer
                myTimer.Status = Timer_3min.StatusNo.Slide
            End If

            '3分間
            .UnFreezeDryProgress = myTimer.Progress
            myCup.myNaruto.UnFreezeDryProgress = myTimer.Progress

            'タイマーが去ったら食べる人が出る
            If myTimer.Status = Timer_3min.StatusNo.Nothing AndAlso myCup.Partner = Cup.Name.Timer Then
                myCup.Partner = Cup.Name.Nothing
                myEater.myHuman.Status = HumanBody.StatusNo.Dasu
            End If
        End With

        '時間
        NowTime = Date.MinValue + (Now - StartTime)
        ' Play ends at the time limit or when the cup itself has gone (status Nothing). Ending
        ' decides which result that is.
        If Now > LimitTime OrElse myCup.Status = Cup.CupStatus.Nothing Then
            Status = GameStatusNo.Ending
        End If
    End Sub

    ''' <summary>
    ''' ゲーム終了　クリアかゲームオーバーかを決める
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Ending()
        ' Subtracting MinValue turns NowTime back into the elapsed TimeSpan.
        Dim PlayTime As TimeSpan = NowTime - Date.MinValue

        With myCup
            ' A clear needs the cup gone, no soup left, the naruto gone and a time within the
            ' limit. Anything else is a game over.
            If .Status = Cup.CupStatus.Nothing AndAlso .myNoodles.mySoup.Quantity.Value = 0 AndAlso _
               .myNaruto.Status = Naruto.StatusNo.Nothing AndAlso PlayTime <= Postponement Then
                'クリア
                With myPmlGame("RESULT")
                    ' The time is written as hours, minutes, seconds and milliseconds, for example
                    ' 00:01:23.456.
                    .Text(1) = PlayTime.ToString("hh\:mm\:ss\.fff")
                    ' The NEW RECORD text is chosen before BestTime is updated, and a time equal
                    ' to the best is not a record. With no save file, BestTime starts at ten
                    ' minutes, so a clear under ten minutes is a record. NewRecord is never reset,
                    ' so one record in a session makes the close write the best time.
                    .Text(4) = IIf(PlayTime < BestTime, "NEW RECORD", "")
                    If PlayTime < BestTime Then
                        BestTime = PlayTime
                        NewRecord = True
                    End If
                    .Text(3) = BestTime.ToString("hh\:mm\:ss\.fff")
                End With
                myPmlGame("MESSAGE").Text(0) = "Thank you for the meal!"
                myPmlGame("MESSAGE").Text(1) = "the cup went away empty"
                Status = GameStatusNo.Result1
            Else
                'ゲームオーバー
                myPmlGame("MESSAGE").Text(0) = "GAME OVER"
                ' In this branch a cup that has gone left with food in it, since the clear test
                ' failed. Otherwise the clock ran out.
                myPmlGame("MESSAGE").Text(1) = IIf(.Status = Cup.CupStatus.Nothing, "the cup went away with food in it", "the time is up")
                Status = GameStatusNo.GameOver1
            End If
        End With

        '雷門とクリックの案内
        myKaminariMon.Add(New KaminariMon.DataCapsule(KaminariMon.TypeIndex.Ring, New Point(170, 380), 0.3, 0.4, 0.01, 2, True))
        With OpHint
            .HintWithCursor = False
            .HintLocate = New Point(154, 260)
            .ActionShow.Clear()
            .ActionShow.Enqueue(OperationHint.ActionBit.LPush)
            .Enabled = True
        End With

        ' One repaint draws the result or game-over screen now that Status has moved on. Manager
        ' then only waits.
        PicScreen.Refresh()
    End Sub

    ''' <summary>
    ''' プレビューの準備　各部品をプレビュー状態にしてページ全体に並べる
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Preview_Mode()

        'カップ，蓋，なると，スチーム，雑巾
        With myCup
            ' Every part is put into its Preview status at a fixed position. The parts sit on
            ' different pages of Preview_Draw, so coordinates that overlap across pages do not
            ' clash.
            .Status = Cup.CupStatus.Preview
            .Position(Cup.PageIndex.Cup) = New Point(0, 0)
            .Position(Cup.PageIndex.Lid) = New Point(0, 130)
            .myNaruto.Status = Naruto.StatusNo.Preview
            .myNaruto.Position = New Point(130, 130)
            .mySteam.Status = Steam.StatusNo.Preview
            .mySteam.Position = New Point(230, 0)
            .myNoodles.mySoup.myFloorcloth.Status = Floorcloth.StatusNo.Preview
            .myNoodles.mySoup.myFloorcloth.NewDrop()
        End With

        'ポット
        myPot.Status = Pot.StatusNo.Preview
        myPot.Position = New Point(0, 16)

        'タイマー
        myTimer.Status = Timer_3min.StatusNo.Preview
        myTimer.Position = New Point(0, 0)

        '唇　歯　舌　お箸
        myEater.myHuman.Status = HumanBody.StatusNo.Preview
        myEater.myHuman.Position = New Point(0, 0)
        myEater.myHasi.Status = Hasi.StatusNo.Preview
        myEater.myHasi.Position = New Point(0, 360)

        '麺と温度計
        myCup.myNoodles.Preview()
        myCup.myNoodles.myThermometer.Status = Thermometer.StatusNo.Preview
        myCup.myNoodles.myThermometer.Position = New Point(140, 0)

        '雷門と案内
        myKaminariMon.Status = KaminariMon.StatusNo.Preview
        OpHint.HintWithCursor = False
        OpHint.HintLocate = New Point(0, 252)
        OpHint.Enabled = True

        ' Status becomes Preview only after the layout is done, so Paint never draws a
        ' half-prepared page.
        Status = GameStatusNo.Preview
        PicScreen.Refresh()
    End Sub

    ''' <summary>
    ''' ゲーム開始準備
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Start()

        'フレームカウンタ
        Dim Count As Byte = 0

        ' Second is both the frame-rate setting and the number of frames per countdown number, so
        ' the three numbers take 90 frames.
        Dim Second As Byte = 30

        'FrameRateControllerタイマーの初期化
        myFRC.Wait_Initialize(Second)
        myFRC.FrameRate_initialize()

        Do Until Status <> GameStatusNo.Starting

            'カウントダウン表示 pmlObject
            myPmlGame("COUNTDOWN").Macro = String.Format("f=,{0}:p/n={1}", (1 + Count Mod Second) * 3, Count \ Second)
            Count += 1

            ' At Count 90 play starts without drawing that frame. Count stays well inside the Byte
            ' range.
            If Count = 3 * Second Then
                Status = GameStatusNo.Playing
            Else
                '再描画
                PicScreen.Refresh()
                myFRC.Wait()
            End If
        Loop

    End Sub

    ''' <summary>
    ''' 終了処理
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Quit()

        '画像を外す
        PicScreen.Image = Nothing
        'グラフィックス消去
        PicScreen.Refresh()

        ' The shutdown screen stays up for at most 200 pauses of 10. If the window is closed
        ' meanwhile, FormClosed sets Quit and the wait ends at once.
        For i As Integer = 0 To 199
            FrameRateController.Pause(10)

            If Status = GameStatusNo.Quit Then
                Exit For
            End If
        Next
        ' Close raises FormClosed, which sets Quit and saves, and that ends Manager.
        Close()
    End Sub

    ''' <summary>
    ''' ゲーム背景作成
    ''' </summary>
    ''' <remarks>仮仕様　何でもあり暫定版</remarks>
    Private Sub BackGraphics_Make()

        ' BackPage is reused from Opening and cleared to transparent, so PicScreen's back color
        ' shows wherever no bar is drawn.
        With BackPage.Grp
            'バックをクリア
            .Clear(Color.Transparent)

            '仮仕様---------------------------------------------------------
            Dim X As Integer = ScreenData.Table.X
            Dim Y As Integer = ScreenData.Table.Y

            '上部バー
            Dim PenBrush As New Drawing2D.LinearGradientBrush(New Point(X, Y), New Point(BackPage.Bmp.Width, BackPage.Bmp.Height), Color.FromArgb(&HFFFFD178), Color.FromArgb(&HFFBA7422))
            ' The bars are laid out from the table corner (64, 416). A 24-pixel top bar runs to
            ' the right edge, and a 16-pixel bar below it is shifted 16 to the right. A 32-wide
            ' post runs from y 456 to the bottom, which is 24 pixels on a 480 surface.
            .FillRectangle(PenBrush, X, Y, BackPage.Bmp.Width - X, 24)

            'カーブbar
            .FillRectangle(PenBrush, X + 16, Y + 24, BackPage.Bmp.Width - X, 16)

            '縦Bar
            .FillRectangle(PenBrush, X + 16 + 16, Y + 24 + 16, 32, BackPage.Bmp.Height - (Y + 24 + 16))

            '上部　影
            PenBrush = New Drawing2D.LinearGradientBrush(New Point(BackPage.Bmp.Width, Y + 24), New Point(X + 16, Y + 24), Color.FromArgb(&H20000000), Color.FromArgb(&H10000000))
            ' The shadows are semi-transparent gradient fills over the same rectangles as the
            ' bars.
            .FillRectangle(PenBrush, X + 16, Y + 24, BackPage.Bmp.Width - X, 16)

            '縦bar 右影
            PenBrush = New Drawing2D.LinearGradientBrush(New Point(X + 16 + 16 + 32, Y + 24 + 16), New Point(X + 16 + 16, BackPage.Bmp.Height), Color.FromArgb(&H70000000), Color.FromArgb(&H0))
            .FillRectangle(PenBrush, X + 16 + 16, Y + 24 + 16, 32, BackPage.Bmp.Height - (Y + 24 + 16))

            '仮仕様---------------------------------------------------------
        End With

    End Sub


    ''' <summary>
    ''' デフォルトの描画イベントハンドラ　内部バッファが生成されていないときに呼ばれる
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    ''' <remarks></remarks>
    Private Sub PicScreen_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PicScreen.Paint

        '状態分岐
        Select Case Status
            ' Paint chooses the screen from Status, so every Refresh in the state loops redraws
            ' the matching screen. States with no case, such as Ending or PreviewInit, draw
            ' nothing over the background.
            Case GameStatusNo.Playing
                'ゲームプレイ中
                Call Game_Draw(e.Graphics)
            Case GameStatusNo.Opening
                'ゲームオープニング中
                Call Opening_Draw(e.Graphics)
            Case GameStatusNo.Title
                'タイトル画面
                Call Title_Draw(e.Graphics)
            Case GameStatusNo.Starting
                'ゲームスタート画面
                Call Start_Draw(e.Graphics)
            Case GameStatusNo.Result1, GameStatusNo.Result2
                'ゲーム結果表示中
                Call Result_Draw(e.Graphics)
            Case GameStatusNo.GameOver1, GameStatusNo.GameOver2
                'ゲームオーバー
                Call GameOver_Draw(e.Graphics)
            Case GameStatusNo.Preview
                'プレビュー
                Call Preview_Draw(e.Graphics)
            ' Stop shows the QUIT message for the length of Quit's wait.
            Case GameStatusNo.Stop
                '終了
                With myPmlGame
                    .Target = e.Graphics
                    .Run("QUIT")
                End With
        End Select

    End Sub


    ''' <summary>
    ''' オープニング（バックイベント）
    ''' </summary>
    ''' <param name="g">描画オブジェクト</param>
    ''' <remarks></remarks>
    Private Sub Opening_Draw(ByVal g As Graphics)
        Dim PenBrush As Drawing2D.LinearGradientBrush

        With PicScreen.ClientSize
            ' The gradient runs from transparent just above OpeningCounter to black 18 pixels
            ' lower, giving a soft edge. Everything from OpeningCounter + 16 down is filled solid
            ' black.
            PenBrush = New Drawing2D.LinearGradientBrush(New Point(.Width \ 2, OpeningCounter - 1), New Point(.Width \ 2, OpeningCounter + 17), Color.Transparent, Color.Black)
            g.FillRectangle(PenBrush, 0, OpeningCounter, PicScreen.ClientSize.Width, OpeningCounter + 16)
            g.FillRectangle(Brushes.Black, 0, OpeningCounter + 16, PicScreen.ClientSize.Width, PicScreen.ClientSize.Height)
            PenBrush.Dispose()
        End With


    End Sub

    ''' <summary>
    ''' タイトル表示
    ''' </summary>
    ''' <param name="g">描画オブジェクト</param>
    ''' <remarks></remarks>
    Private Sub Title_Draw(ByVal g As Graphics)

        '雷門
        myKaminariMon.Draw(g)
        'OpHint
        OpHint.Draw(g)

        ' Target must be set before Run because the same engine draws onto BackPage, onto
        ' PicScreen's Graphics and onto screenshot bitmaps.
        With myPmlGame
            .Target = g
            .Run("TITLE")
        End With


        '仮仕様　マーク-------------------------------------------------
        With g
            Dim Home As Point = New Point(96, 50)

            '奥枠
            .DrawRectangle(Pens.OrangeRed, New Rectangle(Home + New Point(11, 11), New Size(125, 125)))
            .DrawRectangle(Pens.Tomato, New Rectangle(Home + New Point(10, 10), New Size(127, 127)))
            .DrawPolygon(Pens.OrangeRed, _
                         New Point() {Home, _
                                      Home + New Point(0, 7), _
                                      Home + New Point(147, 7), _
                                      Home + New Point(147, 0), _
                                      Home + New Point(140, 0), _
                                      Home + New Point(140, 147), _
                                      Home + New Point(147, 147), _
                                      Home + New Point(147, 140), _
                                      Home + New Point(0, 140), _
                                      Home + New Point(0, 147), _
                                      Home + New Point(7, 147), _
                                      Home + New Point(7, 0)})

        End With
        '仮仕様　マーク-------------------------------------------------

    End Sub


    ''' <summary>
    ''' ゲーム開始ステートが呼ばれた際の画像出力
    ''' </summary>
    ''' <param name="g">描画オブジェクト</param>
    ''' <remarks></remarks>
    Private Sub Start_Draw(ByVal g As Graphics)
        With myPmlGame
            .Target = g
            .Run("START")
        End With
    End Sub

    ''' <summary>
    ''' ゲーム結果表示時の描画
    ''' </summary>
    ''' <param name="g">描画オブジェクト</param>
    ''' <remarks></remarks>
    Private Sub Result_Draw(ByVal g As Graphics)

        '雷門
        myKaminariMon.Draw(g)

        'OpHint
        OpHint.Draw(g)

        With myPmlGame
            .Target = g
            ' One call draws three packs: the result times, the message and the prompt to return.
            .Run("RESULT", "MESSAGE", "FOOTER2")
        End With


        With g
            'ベース
            Dim gp As New Drawing2D.GraphicsPath
            With gp
                .AddArc(39, 143, 4, 4, 270, -90)
                .AddArc(36, 140, 6, 6, 90, 90)
                .AddArc(36, 145, 6, 6, 180, -90)
                .AddArc(39, 163, 4, 4, 180, -90)
            End With

            '縁
            For iY As Byte = 0 To 1
                .DrawPath(Pens.LightGray, gp)
                ' Each pass draws the path and then moves the origin down 48. That is the spacing
                ' between the rows placed at 144 and 192 in the RESULT pack.
                .TranslateTransform(0, 48)
            Next
            ' ResetTransform undoes the 96-pixel shift, so the separator line and later drawing on
            ' g are not offset.
            .ResetTransform()
            .DrawLine(Pens.LightGray, 19, 220, 322, 220)
            gp.Dispose()

        End With

    End Sub

    ''' <summary>
    ''' ゲームオーバー時の描画
    ''' </summary>
    ''' <param name="g">描画オブジェクト</param>
    ''' <remarks></remarks>
    Private Sub GameOver_Draw(ByVal g As Graphics)

        '雷門
        myKaminariMon.Draw(g)

        'OpHint
        OpHint.Draw(g)

        With myPmlGame
            .Target = g
            .Run("MESSAGE", "FOOTER2")
        End With

    End Sub


    ''' <summary>
    ''' ゲームプレイ中の描画
    ''' </summary>
    ''' <param name="g">描画オブジェクト</param>
    ''' <remarks></remarks>
    Private Sub Game_Draw(ByVal g As Graphics)

        ' The drawing order decides what covers what: each call paints over the earlier ones, from
        ' the mouth at the back to the hint and the time on top.
        myEater.myHuman.Draw(g)

        '---ポットその他-----------------------------------------------------------

        'ポット
        myPot.Draw(g)

        '箸の先っぽ（下半分）
        myEater.myHasi.Draw(g)


        ' With the debug form hidden, the naruto is drawn here, before the noodles and the soup.
        If Not FormDebug.Visible Then

            'なると
            myCup.myNaruto.Draw(g)
        End If

        '箸の先っぽ（上半分）
        myEater.myHasi.Draw(g)

        '温度計
        myCup.myNoodles.myThermometer.Draw(g)

        ' With the debug form visible, the soup is drawn before the naruto and the noodles instead
        ' of after them, so it no longer covers them.
        If FormDebug.Visible Then

            'スープ
            myCup.myNoodles.mySoup.Draw(g)
        End If


        If FormDebug.Visible Then

            'なると
            myCup.myNaruto.Draw(g)
        End If

        '麺
        myCup.myNoodles.Draw(g)

        If Not FormDebug.Visible Then

            'スープ
            myCup.myNoodles.mySoup.Draw(g)
        End If

        ' The jaw shadow is drawn only while CheckKuwaeru is true, between the soup and the cup.
        If myCup.myNoodles.CheckKuwaeru Then
            'アゴ（下側）
            myEater.myHuman.ShadowDraw(g)
        End If

        '---カップその他-----------------------------------------------------------

        'カップ
        myCup.Draw(g)

        'タイマー
        myTimer.Draw(g)

        '雑巾
        myCup.myNoodles.mySoup.myFloorcloth.Draw(g)

        'スチーム
        myCup.mySteam.Draw(g)

        '唇
        myEater.myHuman.mySteam.Draw(g)

        'OpHint
        OpHint.Draw(g)

        '-----------------------------------------------------------------------------

        myPmlGame.Target = g
        '時刻出力
        myPmlGame("TIME").Text(0) = Format(NowTime, "HHmmss") & Format(NowTime.Millisecond, "000")

        ' TIME's first note was just replaced by nine digits, six from HHmmss and three
        ' milliseconds, matching the nine-character placeholder set up in Load.
        With myPmlGame
            .Target = g
            .Run("TIME")
        End With

        'デバッグパラメータ出力
        Call DebugParameter(g)

    End Sub

    ''' <summary>
    ''' デバッグ用バラメータ
    ''' </summary>
    ''' <param name="g">描画オブジェクト</param>
    ''' <remarks></remarks>
    Private Sub DebugParameter(ByVal g As Graphics)

        'FPS
        With myFRC.Status
            '右寄せ2桁
            myPmlGame("FPS").Text(0) = String.Format("{0}fps", RSet(.FrameRate.ToString, 2))
            ' Run draws on the Target left by Game_Draw, the only caller, so the FPS text lands on
            ' the same surface. RSet pads the rate to two characters, so 7 becomes " 7fps".
            Call myPmlGame.Run("FPS")
        End With

        'デバッグフォームが表示されていなければFPSのみ
        If Not FormDebug.Visible Then Exit Sub


        Dim Parameter As String

        'Mouse
        With MouseData
            ' Button states print as On or Off padded to three characters, and the wheel value is
            ' right-aligned in four.
            Parameter = String.Format("MOUSE (X{0,4}, Y{1,4})", MouseData(Mouse.PositionKey.Master).X, MouseData(Mouse.PositionKey.Master).Y) & _
                                       " [" & LSet(Format(.LeftButton(Mouse.ButtomKey.Master), "On/Off"), 3) & "|" & _
                                              RSet(.Delta(False).ToString, 4) & "|" & _
                                              LSet(Format(.RightButton(Mouse.ButtomKey.Master), "On/Off"), 3) & "]" & _
                                       ControlChars.NewLine & "      施錠者 = " & .GetLockersName & _
                                       ControlChars.NewLine & ControlChars.NewLine

        End With

        '唇
        With myEater.myHuman
            ' The spare room is HumanBody.CapacityMax minus the current front and rear total.
            Parameter += "口 " & LSet(.Status.ToString, 8) & ControlChars.NewLine & _
                         String.Format("   Front={0,4} / Rear={1,4} (余裕={2,4})", _
                                                   .Quantity.Front, _
                                                   .Quantity.Rear, _
                                                   HumanBody.CapacityMax - .Quantity.GetTotal) & _
                         ControlChars.NewLine & _
                         "   Foce=" & RSet(.Force.ToString, 4) & ", " & .OutputParameter & ControlChars.NewLine & _
                         ControlChars.NewLine
        End With

        'お箸
        With myEater.myHasi
            Parameter += "お箸 " & LSet(.Status.ToString, 8) & String.Format(" / Y={0,3}(移動量={1,4})", .Position.Y, .MoveValue) & _
                         ControlChars.NewLine & ControlChars.NewLine
        End With


        'カップ
        With myCup
            Parameter += "カップ " & LSet(.Status.ToString, 8) & ControlChars.NewLine
            'めん一括
            Parameter += "  麺 " & LSet(.myNoodles.Status.ToString, 8) & ControlChars.NewLine
            ' One line per noodle, numbered from 0.
            For iY As Byte = 0 To .myNoodles.GetNoodles.Length - 1
                Parameter += "   #" & iY.ToString & " " & .myNoodles(iY).OutputParameter() & ControlChars.NewLine
            Next
            'スープ
            Parameter += "  スープ " & LSet(.myNoodles.mySoup.Status.ToString, 8) & String.Format("{0,4}({1,3}%)  最大注入量={2,4}", .myNoodles.mySoup.Quantity.Value, .myNoodles.mySoup.Quantity.Percent, .myNoodles.mySoup.Quantity.Max) & ControlChars.NewLine

            'ぞうきん
            Parameter += "    雑巾 " & LSet(.myNoodles.mySoup.myFloorcloth.Status.ToString, 8) & String.Format("溢れ={0,4} / MAX{1,4}", .myNoodles.mySoup.myFloorcloth.Overflow, 8192) & ControlChars.NewLine

            'なると
            Parameter += "  なると " & .myNaruto.Status.ToString & ControlChars.NewLine

            '温度計
            Parameter += "  温度計 " & LSet(.myNoodles.myThermometer.Status.ToString, 8) & String.Format(" {0,4}℃", .myNoodles.myThermometer.Thermo) & ControlChars.NewLine & ControlChars.NewLine

        End With

        'ポット
        If myCup.Partner = Cup.Name.Pot Then
            ' The pot's status is listed only while the pot is the cup's partner.
            With myPot
                Parameter += "ポット" & LSet(.Status.ToString, 8) & ControlChars.NewLine
            End With
        End If

        '仮想コンソール出力
        FormDebug.ReDraw(Parameter)

    End Sub


    ''' <summary>
    ''' プレビュー
    ''' </summary>
    ''' <param name="g">描画オブジェクト</param>
    ''' <remarks></remarks>
    Private Sub Preview_Draw(ByVal g As Graphics)

        'フォント
        Dim DebugFont As New Font("ＭＳ ゴシック", 9)

        'オフセット算出
        Dim Offset As Integer = PicScreen.ClientSize.Height - DebugFont.Height * 2


        ' The caption sits two font lines above the bottom. It shows the configured client size
        ' next to the actual one, as in X:340=340, so any mismatch is visible.
        g.DrawString(">Preview Page / #" & PreviewPage & " (-=L, +=R, Title=F4)" & ControlChars.NewLine & _
                     ">Client Size  / X:" & ScreenData.Client.Width & "=" & PicScreen.ClientSize.Width & ",Y:" & ScreenData.Client.Height & "=" & PicScreen.ClientSize.Height, DebugFont, Brushes.White, 0, Offset)

        'ページ分岐
        Select Case PreviewPage
            ' The page numbers match PreviewPage, which the MouseUp handler keeps in 0 to 5.
            Case 0
                'カップ
                myCup.Draw(g)
                myCup.myNaruto.Draw(g)  '(カブるので)
                myCup.mySteam.Draw(g)
                myCup.myNoodles.mySoup.myFloorcloth.Draw(g)    '(ずれるので)

            Case 1
                'ポット
                myPot.Draw(g)

            Case 2
                'タイマー
                myTimer.Draw(g)

            Case 3
                '唇　歯
                myEater.myHuman.Draw(g)
                myEater.myHasi.Draw(g)

            Case 4

                '麺
                For Each n As Noodle In myCup.myNoodles.GetNoodles
                    n.Draw(g)
                Next

                'Temp
                myCup.myNoodles.myThermometer.Draw(g)

            Case 5
                '雷門
                myKaminariMon.Draw(g)

                'OperationHint
                g.FillRectangle(Brushes.White, 13, 252, 24, 65)
                ' The shared hint is reconfigured on every paint of page 5 as four single-action
                ' queues drawn 64 pixels apart, at X 0, 64, 128 and 192, with Choose picking entry
                ' i + 1. OpHint keeps the last queue and position; Title and Ending set both
                ' again.
                For i As Byte = 0 To 3
                    With OpHint
                        .ActionShow.Clear()

                        .ActionShow.Enqueue(Choose(1 + i, OperationHint.ActionBit.Nothing, OperationHint.ActionBit.Grind, CByte(6), OperationHint.ActionBit.Roll))
                        .HintLocate.X = 64 * i

                        .Draw(g)
                    End With

                Next

        End Select

        'フォント破棄
        DebugFont.Dispose()


    End Sub

    ''' <summary>
    ''' ベストタイムなどのセーブデータ書き込み
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FileWriter()
        'セーブ
        If NewRecord Then
            '保存先
            Dim FName As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "Save.dat")

            ' Only a session with a new record writes. The file in the application folder is
            ' overwritten with one line, the TimeSpan text such as 00:01:23.4560000, which
            ' FileReader parses back.
            Dim myWriter As IO.StreamWriter = Nothing

            Try

                'ストリームオブジェクト生成
                myWriter = New IO.StreamWriter(FName, False, System.Text.Encoding.GetEncoding("shift_jis"))

                'データを書き込む
                myWriter.WriteLine(BestTime.ToString)

            Catch ex As Exception
                ' A failed write is reported in a message box and not retried, and closing goes
                ' on.
                MsgBox("セーブデータ作成時にエラーが発生しました。" & ControlChars.NewLine _
                               & ControlChars.NewLine & ex.Message, MsgBoxStyle.Exclamation, "エラー")

            Finally

                '後始末
                If myWriter IsNot Nothing Then myWriter.Close()

            End Try
        End If

    End Sub

    ''' <summary>
    ''' ベストタイムなどデータ読み込み
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FileReader()
        '確認読み込み
        Dim FName As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "Save.dat")

        ' No file means no record yet, so the best time starts at the ten-minute limit, which any
        ' clear faster than that beats.
        If Not IO.File.Exists(FName) Then
            '記録無し
            BestTime = Postponement
        Else
            Dim myReader As IO.StreamReader = Nothing

            Try
                'ストリームオブジェクト生成
                myReader = New IO.StreamReader(FName, System.Text.Encoding.GetEncoding("shift_jis"))

                'データを取り出す
                BestTime = TimeSpan.Parse(myReader.ReadLine)

            Catch ex As Exception
                MsgBox("セーブデータ読み込み時にエラーが発生しました。" & ControlChars.NewLine _
                               & ControlChars.NewLine & ex.Message, MsgBoxStyle.Exclamation, "エラー")

                ' An unreadable or unparsable file falls back to the same default after the
                ' message. The file stays on disk until a new record overwrites it.
                BestTime = Postponement
            Finally

                '後始末
                If myReader IsNot Nothing Then myReader.Close()

            End Try
        End If
    End Sub

End Class
