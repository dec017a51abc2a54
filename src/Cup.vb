' Runs one cup of noodles on the table. It owns the noodles, naruto and steam objects, moves the
' cup through its states as the player drags it, and peels and throws away its lid. New builds the
' cup and lid images through Make and sets up the hint signs; Initialize then places the cup at
' its Right stop with the lid on. Behaving advances the children, the cup's motion by Status and
' the lid by SubStatusLid, while Action reads the shared CommonInfo mouse data to grab and release
' the cup. Draw paints the signs, cup and lid from that state, with Position(Cup) and
' Position(Lid) holding their top-left corners.
Option Strict On

Public Class Cup
    '類型とプロパティ
#Region "型定義と、そのプロパティ"
    ''' <summary>
    ''' Cup states as the code moves between them: Oku and Taiki stand still and can be grabbed,
    ''' Idou follows the mouse, Slide runs to the goal stop, Taiki stands at the Center stop with
    ''' the soup shown, Suteru falls off the bottom of the screen and Nothing is no longer drawn.
    ''' </summary>
    Public Enum CupStatus As Byte
        [Nothing]
        Preview
        Oku
        Slide
        Taiki
        Idou
        Suteru
    End Enum '容器の状態
    ''' <summary>
    ''' Lid states: Futa rides on the cup, Mekuru plays four peel poses, Suteru flies the lid up and
    ''' left while it fades, and Nothing leaves it undrawn until a Timer partner puts it back.
    ''' </summary>
    Public Enum LidStatus As Byte
        [Nothing]
        Preview
        Futa
        Mekuru
        Suteru
    End Enum '蓋の状態
    ''' <summary>
    ''' Counter picks the peel pose during Mekuru and, counting down from 9, the fade during Suteru;
    ''' MoveValue is that step's shift and Angle the extra tilt of the lid's first piece.
    ''' </summary>
    Private Structure LidParameter
        Dim Counter As Byte
        Dim MoveValue As Byte
        Dim Angle As Integer
    End Structure
    ''' <summary>
    ''' Partner values: Pot or Mouth makes a lidded cup peel its lid, Timer brings a thrown lid
    ''' back, and Mouth also lets Action pass the pointer to the soup and naruto.
    ''' </summary>
    Public Enum Name As Byte
        [Nothing]
        Pot '鍋
        Timer
        Mouth  '口
    End Enum
    ''' <summary>
    ''' Indexes both GrpPage and the two-entry Position array; Length is the count, used only to
    ''' size GrpPage.
    ''' </summary>
    Public Enum PageIndex As Byte
        Cup
        Lid
        Length
    End Enum
    Private Structure CupParameter
        Dim Size As Size '大きさ
        Dim Center As Point '中心座標（スライドリミッター）
        Dim Angle As Integer
        ''' <summary>
        ''' Cup X minus mouse X at the grab, so the grabbed point stays under the pointer while
        ''' dragging.
        ''' </summary>
        Dim CatchX As Integer
        ''' <summary>
        ''' Once set, Draw spins the falling cup by Angle about Center.
        ''' </summary>
        Dim Empty As Boolean '廃棄されると空の中身が出てくるかこぼれるから
        Enum PointNo
            Right
            Center
            Left
            Length
        End Enum
        ''' <summary>
        ''' Which StopX entry Slide heads for; Behaving resets it to Center each time a slide ends.
        ''' </summary>
        Dim GoalNo As PointNo
        Dim StopX() As Integer
        ReadOnly Property GetStopPoint() As Integer
            Get
                Return Me.StopX(Me.GoalNo)
            End Get
        End Property
    End Structure
    ''' <summary>
    ''' One drawing surface with its Graphics; Mtrx and Attr are set only for the Lid page, where
    ''' they carry the fade alpha.
    ''' </summary>
    Private Structure GraphicPage
        Dim Bmp As Bitmap
        Dim Grp As Graphics
        Dim Mtrx As Imaging.ColorMatrix
        Dim Attr As Imaging.ImageAttributes
    End Structure
#End Region

    ''麺の国パーティクラス
    Public myNoodles As Noodles
    Public myNaruto As Naruto
    Public mySteam As Steam
    Private mySign As ActionSign
    Private myPML As PML_Engine.Core
    Private GrpPage() As GraphicPage

    Private _StatusCup As CupStatus
    Private _Partner As Name
    Private _Position() As Point

    'ラジングカップ時専用のフラグ
    Private SubStatusLid As LidStatus
    Private CupData As CupParameter
    Private LidData As LidParameter

    'プロパティの格納
#Region "プロパティ"
    ''' <summary>
    ''' Setting Preview also puts the lid in Preview so both images show whole; Initialize writes
    ''' _StatusCup directly and so skips this.
    ''' </summary>
    Public Property Status() As CupStatus
        Get
            Return _StatusCup
        End Get
        Set(ByVal Value As CupStatus)
            _StatusCup = Value
            Select Case _StatusCup
                Case CupStatus.Preview
                    Me.SubStatusLid = LidStatus.Preview
            End Select
        End Set
    End Property
    Public Property Partner() As Name
        Get
            Return _Partner
        End Get
        Set(ByVal Value As Name)
            _Partner = Value
        End Set
    End Property
    ''' <summary>
    ''' Default indexer over _Position: PageIndex.Cup gives the cup's top-left and PageIndex.Lid the
    ''' lid's; PageIndex.Length lies past the two entries and throws.
    ''' </summary>
    Default Public Property Position(ByVal Index As PageIndex) As Point
        Get
            Return _Position(Index)
        End Get
        Set(ByVal Value As Point)
            _Position(Index) = Value
        End Set
    End Property
#End Region

    Public Sub New()
        Me.myNoodles = New Noodles
        Me.myNaruto = New Naruto
        Me.mySteam = New Steam
        ' Two entries, one for each of PageIndex.Cup and PageIndex.Lid.
        ReDim Me._Position(1)

        ' The cup is 122 px tall, the grab zone in Action. Its center X, 53, lies under the noodles
        ' (seven 15 px strands 8 px apart from Soup.Position + 22), so the Center stop puts the cup
        ' in the middle of the screen. StopX follows PointNo: Right, where the cup waits, Center,
        ' the goal, and Left, the first place short of the dust area (X < 9).
        With Me.CupData
            .Size = New Size(106, 122)
            .Center = New Point(53, 61)
            ' With a 640 px wide client the stops come out at 640 - 106 - 10 = 524, 320 - 53 = 267
            ' and 9.
            .StopX = New Integer() {CommonInfo.ScreenData.Client.Width - .Size.Width - 10, _
                                    CommonInfo.ScreenData.Client.Width \ 2 - .Center.X, _
                                    9}
        End With

        Me.mySign = New ActionSign
        With Me.mySign
            ' The Stop area frames the Center stop 8 px wider than the cup on each side, so its
            ' outline shows around the cup drawn over it.
            .Add("Stop", New ActionSign.DataCapsule_Area( _
                         New Rectangle(Me.CupData.StopX(CupParameter.PointNo.Center) - 8, _
                                       CommonInfo.ScreenData.Table.Y - Me.CupData.Size.Height - 8, _
                                       Me.CupData.Size.Width + 16, Me.CupData.Size.Height + 7), _
                         Color.Yellow))
            ' The arrow runs above the lifted cup toward the left edge and creeps left while it
            ' blinks.
            .Add("DustArrow", New ActionSign.DataCapsule_Arrow_Straight( _
                              New ActionSign.DataCapsule_Arrow_Straight.PointParameter( _
                                  New Point(CommonInfo.ScreenData.Table.X + 8, CommonInfo.ScreenData.Table.Y - Me.CupData.Size.Height - 16), _
                                  New Point(-1, 0)), _
                              New ActionSign.DataCapsule_Arrow_Straight.PointParameter( _
                                  New Point(16, CommonInfo.ScreenData.Table.Y - Me.CupData.Size.Height - 16), _
                                  New Point(-1, 0)), _
                              Color.Red, 6, True))
            ' The throw-away place is the left edge of the cup's row, where a cup let go at X < 9
            ' falls.
            .Add("DustArea", New ActionSign.DataCapsule_Area( _
                             New Rectangle(0, CommonInfo.ScreenData.Table.Y - Me.CupData.Size.Height, 40, Me.CupData.Size.Height - 1), _
                             Color.Red))
        End With

        ' One page for each of Cup and Lid; Make fills both.
        ReDim Me.GrpPage(PageIndex.Length - 1)
        Me.Make()
    End Sub

    ''' <summary>
    ''' Page Cup holds two frames side by side, each CupData.Size. Frame 0 is the back: walls, base
    ''' and rim ends around a clear inside, so the soup and noodles drawn before the cup show
    ''' through. Frame 1 is the front, the opaque outside that covers them. Page Lid is the lid
    ''' seen edge-on, 116 px wide: the 107 px cover and the 9 px tab that the peel folds up first.
    ''' </summary>
    Private Sub Make()
        Dim W As Integer = Me.CupData.Size.Width, H As Integer = Me.CupData.Size.Height
        Dim CX As Integer = Me.CupData.Center.X
        ' The inside follows Soup.GetHalfWidth: 32 px each side at the inner bottom (y 116),
        ' widening to 48 at y 16 and straight above. The wall is 3 px, with a 6 px base below and
        ' a rim band on top.
        Dim Outer() As Point = {New Point(CX - 52, 0), New Point(CX + 52, 0), New Point(CX + 52, 5), _
                                New Point(CX + 51, 16), New Point(CX + 35, 116), New Point(CX + 34, H - 1), _
                                New Point(CX - 34, H - 1), New Point(CX - 35, 116), New Point(CX - 51, 16), _
                                New Point(CX - 52, 5)}
        ' The inside sits 3 px in from Outer along the slanted walls and reaches the top edge, so
        ' the back frame is open from above.
        Dim Inner() As Point = {New Point(CX - 48, 0), New Point(CX + 48, 0), New Point(CX + 48, 16), _
                                New Point(CX + 32, 116), New Point(CX - 32, 116), New Point(CX - 48, 16)}
        ' Outer moved right by W, the copy that lands in frame 1.
        Dim Front(Outer.Length - 1) As Point
        Dim Path As New Drawing2D.GraphicsPath
        Dim Shade As Drawing2D.LinearGradientBrush

        With Me.GrpPage(PageIndex.Cup)
            ' Twice the cup width: frame 0 at x 0 and frame 1 at x W.
            .Bmp = New Bitmap(W * 2, H)
            .Grp = Graphics.FromImage(.Bmp)

            '奥側
            ' The two figures fill as a ring. The inside's top edge stays as a faint far rim.
            Path.AddPolygon(Outer)
            Path.AddPolygon(Inner)
            .Grp.FillPath(New SolidBrush(Color.FromArgb(&HFFF4EEDC)), Path)
            .Grp.DrawPolygon(Pens.Gray, Outer)
            .Grp.DrawPolygon(New Pen(Color.FromArgb(96, Color.Gray)), Inner)

            '手前側
            For n As Integer = 0 To Outer.Length - 1
                Front(n) = Outer(n) + New Size(W, 0)
            Next
            ' The end colors given here are overridden: InterpolationColors spreads a Gainsboro,
            ' White, Silver blend across frame 1, lightest 35% of the way in from its left edge.
            Shade = New Drawing2D.LinearGradientBrush(New Point(W, 0), New Point(W * 2, 0), Color.White, Color.White)
            Dim Blend As New Drawing2D.ColorBlend
            Blend.Colors = New Color() {Color.Gainsboro, Color.White, Color.Silver}
            Blend.Positions = New Single() {0.0!, 0.35!, 1.0!}
            Shade.InterpolationColors = Blend
            .Grp.FillPolygon(Shade, Front)

            ' The path is reused to clip the label and rim band to the front's outline, so
            ' rectangles drawn the full frame width stay inside the slanted walls.
            Path.Reset()
            Path.AddPolygon(Front)
            .Grp.SetClip(Path)
            ' A red label with a white wave, and a grey rim band.
            .Grp.FillRectangle(New SolidBrush(Color.FromArgb(&HFFD02020)), W, 36, W, 40)
            .Grp.DrawBezier(New Pen(Color.White, 3.0!), New Point(W, 58), New Point(W + 36, 44), _
                            New Point(W + 70, 70), New Point(W * 2, 54))
            .Grp.FillRectangle(Brushes.LightGray, W, 0, W, 6)
            .Grp.ResetClip()
            ' Front(2) and Front(9) are the outline's two points at y 5, so this line closes the
            ' rim band's lower edge.
            .Grp.DrawLine(Pens.DarkGray, Front(2), Front(9))
            .Grp.DrawPolygon(Pens.Gray, Front)
        End With

        '蓋
        With Me.GrpPage(PageIndex.Lid)
            ' 116 by 10: the cover spans x 0 to 106 and the tab x 107 to 115, both starting one
            ' pixel below the top.
            .Bmp = New Bitmap(116, 10)
            .Grp = Graphics.FromImage(.Bmp)
            .Grp.FillRectangle(New Drawing2D.LinearGradientBrush(New Point(0, 1), New Point(0, 9), Color.White, Color.Silver), 0, 1, 107, 8)
            .Grp.FillRectangle(Brushes.Red, 1, 2, 105, 2)
            .Grp.DrawRectangle(Pens.Gray, 0, 1, 106, 7)
            ' The tab, the last 9 px strip.
            .Grp.FillRectangle(Brushes.Silver, 107, 3, 8, 4)
            .Grp.DrawRectangle(Pens.Gray, 107, 3, 8, 4)

            ' Matrix33 is the alpha scale that the lid's fade lowers.
            .Mtrx = New Imaging.ColorMatrix
            ' A new ColorMatrix is the identity, so the lid starts fully opaque.
            .Attr = New Imaging.ImageAttributes
            .Attr.SetColorMatrix(.Mtrx)
        End With

        Path.Dispose()
    End Sub

    ''' <summary>
    ''' Sets the cup up for a new game: waiting at the Right stop on the table with its lid on, no
    ''' partner, the Center stop as its goal and no sign shown.
    ''' </summary>
    Public Sub Initialize()
        Me._StatusCup = CupStatus.Oku
        Me._Partner = Name.Nothing
        Me._Position(0) = New Point(Me.CupData.StopX(CupParameter.PointNo.Right), CommonInfo.ScreenData.Table.Y - Me.CupData.Size.Height)
        ' The lid starts 1 px above the cup, the same offset Behaving keeps while the lid is on.
        Me._Position(1) = Me._Position(0) - New Size(0, 1)
        Me.SubStatusLid = LidStatus.Futa
        With Me.CupData
            .GoalNo = CupParameter.PointNo.Center
            .Angle = 0
            .Empty = False
        End With
        ' Hides every sign and stops its blink, so nothing shown in the last game carries over.
        For Each Key As String In New String() {"Stop", "DustArrow", "DustArea"}
            Me.mySign(Key) = False
            Me.mySign.Blink(Key) = False
        Next

        Me.myNoodles.Initialize()
        Me.myNaruto.Initialize()
        Me.mySteam.Initialize()
    End Sub

    ''' <summary>
    ''' Advances one step: the noodles first, then the cup's motion by Status, then the lid by
    ''' SubStatusLid, and the steam last so a puff launched in this step has already moved.
    ''' </summary>
    Public Sub Behaving()
        Me.myNoodles.Behaving()

        '湯気が立ってたら更新
        If Me.myNoodles.mySoup.SteamFlag Then
            With Me.mySteam
                ' Steam rises from the cup's center, 4 px above its top edge.
                .Position = Me._Position(0) + New Size(Me.CupData.Center.X, -4)
                .Launch()
            End With
        End If

        '持っている場合カップとお汁粉の移動
        Select Case Me._StatusCup
            Case CupStatus.Idou
                With Me._Position(0)
                    ' For a grab inside the cup CatchX is negative, so the cup's left edge sits
                    ' that far left of the pointer.
                    .X = CommonInfo.MouseData(Mouse.PositionKey.Cup).X + Me.CupData.CatchX
                End With
                ' Clamps X to between -70 and client width - 35, using VB's True = -1: with a 106
                ' px cup MinSlideLimit is 35, then -70. For X = -80 the first term is -1 * (-80 +
                ' 70) = 10, giving -70; inside the range both terms are 0. About two thirds of the
                ' cup can leave either edge.
                Dim MinSlideLimit As Integer = Me.CupData.Size.Width \ 3
                Dim LimitX As Integer = CommonInfo.ScreenData.Client.Width - MinSlideLimit
                MinSlideLimit *= -2
                Me._Position(0).X += _
                     (CInt(Me._Position(0).X < MinSlideLimit) * (Me._Position(0).X - MinSlideLimit)) + _
                     (CInt(Me._Position(0).X > LimitX) * (Me._Position(0).X - LimitX))

                ' Within 16 px of the goal stop the Stop sign blinks; letting go while it blinks
                ' slides the cup there.
                If System.Math.Abs(Me._Position(0).X - Me.CupData.GetStopPoint) < 17 Then
                    If Not Me.mySign.Blink("Stop") Then
                        Me.mySign.Blink("Stop") = True
                    End If
                Else
                    If Me.mySign.Blink("Stop") Then
                        Me.mySign.Blink("Stop") = False
                    End If
                End If

                ' DustArea is shown only when the cup was grabbed empty; X < 9 is the same test
                ' release uses to throw the cup away.
                If Me.mySign("DustArea") Then
                    If Me._Position(0).X < 9 Then
                        If Not Me.mySign.Blink("DustArrow") Then
                            Me.mySign.Blink("DustArrow") = True
                            Me.mySign.Blink("DustArea") = True
                        End If
                    Else
                        If Me.mySign.Blink("DustArrow") Then
                            Me.mySign.Blink("DustArrow") = False
                            Me.mySign.Blink("DustArea") = False
                        End If
                    End If
                End If

            Case CupStatus.Slide
                ' Moves 16 px a step toward the goal and snaps once within 16: from X 300 to a
                ' stop at 267 it goes 284, 268, then 267.
                If System.Math.Abs(Me._Position(0).X - Me.CupData.GetStopPoint) > 16 Then
                    Me._Position(0).X += 16 * System.Math.Sign(Me.CupData.GetStopPoint - Me._Position(0).X)
                Else
                    Me._Position(0).X = Me.CupData.GetStopPoint
                    ' Reaching Center puts the soup at the cup's corner and shows it; any other
                    ' stop leaves the cup resting as Oku.
                    If Me.CupData.GoalNo = CupParameter.PointNo.Center Then
                        Me._StatusCup = CupStatus.Taiki
                        With Me.myNoodles
                            .mySoup.Position = Me._Position(0)
                            .mySoup.Status = Soup.StatusNo.Show
                            If Me.myNaruto.Status = Naruto.StatusNo.Hide Then Me.myNaruto.Status = Naruto.StatusNo.Show
                        End With
                    Else
                        Me._StatusCup = CupStatus.Oku
                    End If

                    ' The next slide aims at Center again unless a release picks Left.
                    Me.CupData.GoalNo = CupParameter.PointNo.Center
                End If

            Case CupStatus.Suteru
                ' Falls 16 px a step until its top passes the client's bottom, then is no longer
                ' drawn.
                If Me._Position(0).Y > CommonInfo.ScreenData.Client.Height Then
                    Me._StatusCup = CupStatus.Nothing
                Else
                    Me._Position(0).Y += 16
                    ' Only an empty cup with no naruto left tips over, turning 20 degrees each
                    ' step.
                    If (Me.myNoodles.mySoup.Quantity.Value = 0) AndAlso (Me.myNaruto.Status = Naruto.StatusNo.Nothing) Then
                        Me.CupData.Empty = True
                        Me.CupData.Angle += 20
                    End If
                End If

        End Select

        ' A Timer partner puts the lid back on once it has been thrown away, without replaying the
        ' peel.
        If Me._Partner = Name.Timer AndAlso Me.SubStatusLid = LidStatus.Nothing Then
            Me.SubStatusLid = LidStatus.Futa
        End If

        Select Case Me.SubStatusLid
            Case LidStatus.Futa
                ' Keeps the lid riding 1 px above the cup as it moves.
                If Me._Position(1) <> Me._Position(0) Then
                    Me._Position(1) = Me._Position(0) - New Size(0, 1)
                End If

                Select Case Me._Partner
                    ' Pot or Mouth starts the peel from pose 0 at full opacity, clearing what the
                    ' last throw left in LidData and the alpha.
                    Case Name.Pot, Name.Mouth
                        Me.SubStatusLid = LidStatus.Mekuru
                        With Me.LidData
                            .Counter = 0
                            .MoveValue = 0
                            .Angle = 0
                        End With
                        With Me.GrpPage(PageIndex.Lid)
                            .Mtrx.Matrix33 = 1
                            .Attr.SetColorMatrix(.Mtrx)
                        End With

                        ' Steam escapes only when there is soup in the cup.
                        If Me.myNoodles.mySoup.Quantity.Value > 0 Then
                            With Me.mySteam
                                .Position = Me._Position(0) + New Size(Me.CupData.Center.X + 8, -16)
                                .Launch()
                            End With
                        End If
                End Select

            Case LidStatus.Mekuru
                ' Counter 0 to 3 are the four peel poses in Draw; at 4 the lid switches to the
                ' throw with nine steps left.
                Me.LidData.Counter += CByte(1)
                If Me.LidData.Counter = 4 Then
                    Me.SubStatusLid = LidStatus.Suteru
                    Me.LidData.Counter = 9
                    Me.LidData.MoveValue = 9
                    Me.LidData.Angle = 0
                End If

            Case LidStatus.Suteru
                ' Each step shifts the lid up and left by MoveValue, then counts both down: moves
                ' of 9, 8 down to 1 add up to 45 px per axis. Angle gains -1, -2 or -3 as Counter
                ' drops below 6 and then 3, totalling -18 degrees.
                Me._Position(1) -= New Size(Me.LidData.MoveValue, Me.LidData.MoveValue)
                Me.LidData.Counter -= CByte(1)
                Me.LidData.MoveValue -= CByte(1)
                Me.LidData.Angle += -1 + CInt(Me.LidData.Counter < 6) + CInt(Me.LidData.Counter < 3)

                ' At Counter 0 the lid vanishes; until then its alpha is Counter / 10, from 0.8
                ' down to 0.1.
                If Me.LidData.Counter = 0 Then
                    Me.SubStatusLid = LidStatus.Nothing
                Else
                    With Me.GrpPage(PageIndex.Lid)
                        .Mtrx.Matrix33 = CSng(Me.LidData.Counter / 10)
                        .Attr.SetColorMatrix(.Mtrx)
                    End With
                End If
        End Select

        Me.mySteam.Behaving()
    End Sub

    ''' <summary>
    ''' While the cup stands (Oku or Taiki) this decides whether the pointer is over it and starts a
    ''' drag on the left button; while it is dragged (Idou) it decides on release where the cup
    ''' goes.
    ''' </summary>
    Public Sub Action()
        Select Case Me._StatusCup
            Case CupStatus.Oku, CupStatus.Taiki
                ' With Mouth as partner the soup and naruto get the pointer first, and while
                ' noodles or naruto are in their Otiru state the cup can't be grabbed.
                If Me._Partner = Name.Mouth Then
                    Me.myNoodles.mySoup.Action()
                    If Me.myNoodles.mySoup.Status = Soup.StatusNo.Show Then
                        Me.myNaruto.Action()
                    End If

                    If Me.myNoodles.Status = Noodles.StatusNo.Otiru OrElse Me.myNaruto.Status = Naruto.StatusNo.Otiru Then Exit Select
                End If

                Dim flgGrabbable As Boolean = False
                With CommonInfo.MouseData(Mouse.PositionKey.Cup)
                    ' The grab zone is the inside plus its 3 px wall: GetHalfWidth gets the
                    ' pointer's height above the inner bottom at y 116, so at that depth the zone
                    ' is 32 + 3 = 35 px each side of the center, matching Outer's walls there.
                    If (.Y >= Me._Position(0).Y) AndAlso (.Y <= Me._Position(0).Y + Me.CupData.Size.Height) Then
                        Dim SoupHalfSize As Byte = CByte(Me.myNoodles.mySoup.GetHalfWidth(Me._Position(0).Y + 116 - .Y) + 3)
                        If System.Math.Abs(.X - (Me._Position(0).X + CupData.Center.X)) <= SoupHalfSize Then
                            flgGrabbable = True
                        End If
                    End If
                End With

                ' The hand cursor and the cup hint show over the grab zone when GetLockersName is
                ' false for the cup or the cursor is still the default.
                If ((Not CommonInfo.MouseData.GetLockersName(Mouse.PositionKey.Cup)) OrElse (CommonInfo.MouseData.Cursor = Cursors.Default)) AndAlso flgGrabbable Then
                    With CommonInfo.MouseData
                        If Not .GetLockersName(Mouse.PositionKey.Cup) Then .Locked(Mouse.PositionKey.Cup)
                        .Cursor = Cursors.Hand
                    End With

                    With CommonInfo.OpHint
                        .ActionShow.Clear()
                        .ActionShow.Enqueue(OperationHint.ActionBit.Cup)
                        .Enabled = True
                    End With
                ElseIf CommonInfo.MouseData.GetLockersName(Mouse.PositionKey.Cup) AndAlso (Not flgGrabbable) Then
                    With CommonInfo.MouseData
                        .Locked(Mouse.PositionKey.Cup)
                        .Cursor = Cursors.Default
                    End With

                    CommonInfo.OpHint.Enabled = False

                End If

                '持った時に原点移動
                If flgGrabbable Then
                    If CommonInfo.MouseData.LeftButton(Mouse.ButtomKey.Cup) Then
                        Me._StatusCup = CupStatus.Idou

                        ' Kept so Behaving can place the cup relative to the pointer; the 4 px
                        ' lift is undone on release.
                        Me.CupData.CatchX = Me._Position(0).X - CommonInfo.MouseData(Mouse.PositionKey.Cup).X
                        Me._Position(0).Y -= 4

                        CommonInfo.MouseData.Locked(Mouse.ButtomKey.Cup)
                        CommonInfo.MouseData.Cursor = Cursors.NoMoveHoriz
                        CommonInfo.OpHint.Enabled = False

                        ' The soup and naruto are hidden while the cup is carried and shown again
                        ' when a slide ends at Center.
                        Me.myNoodles.mySoup.Status = Soup.StatusNo.Hide
                        If Me.myNaruto.Status = Naruto.StatusNo.Show Then Me.myNaruto.Status = Naruto.StatusNo.Hide
                        ' A cup with soup or naruto left gets the Stop sign to guide it home; an
                        ' empty one gets the dust signs instead.
                        If (Me.myNoodles.mySoup.Quantity.Value > 0) OrElse _
                           (Not (Me.myNaruto.Status = Naruto.StatusNo.Nothing)) Then
                            Me.mySign("Stop") = True
                        Else
                            Me.mySign("DustArrow") = True
                            Me.mySign("DustArea") = True
                        End If
                    End If
                End If

            Case CupStatus.Idou
                If Not CommonInfo.MouseData.LeftButton(Mouse.ButtomKey.Cup) Then
                    Me._Position(0).Y += 4
                    ' X of 8 or less throws the cup away; a blinking Stop sign slides it to the
                    ' goal; past Table.X - 42 it stays where dropped; anywhere else it slides to
                    ' the Left stop.
                    If Me._Position(0).X > 8 Then
                        If Me.mySign.Blink("Stop") Then
                            Me._StatusCup = CupStatus.Slide
                        Else
                            If Me._Position(0).X > CommonInfo.ScreenData.Table.X - 42 Then
                                Me._StatusCup = CupStatus.Oku
                            Else
                                Me._StatusCup = CupStatus.Slide
                                Me.CupData.GoalNo = CupParameter.PointNo.Left
                            End If
                        End If
                    Else
                        Me._StatusCup = CupStatus.Suteru
                    End If

                    ' Undoes the drag's lock and cursor and turns off any sign shown for the drag.
                    CommonInfo.MouseData.Locked(Mouse.PositionKey.Cup)
                    CommonInfo.MouseData.Cursor = Cursors.Default
                    If Me.mySign("Stop") Then Me.mySign("Stop") = False
                    If Me.mySign("DustArrow") Then
                        Me.mySign("DustArrow") = False
                        Me.mySign("DustArea") = False
                    End If
                End If
        End Select
    End Sub

    '描画 
    Public Sub Draw(ByVal Grp As Graphics)
        '常時表示オブジェは先に描画
        Me.mySign.Draw(Grp)

        ' Drawing both frames at the same spot gives a whole cup; frame 0 alone leaves the inside
        ' open.
        Select Case Me._StatusCup
            'カップ本体の描画 
            Case CupStatus.Oku, CupStatus.Slide, CupStatus.Idou
                Grp.DrawImage(Me.GrpPage(PageIndex.Cup).Bmp, Me._Position(0).X, Me._Position(0).Y, _
                              New Rectangle(0, 0, Me.CupData.Size.Width, Me.CupData.Size.Height), _
                              GraphicsUnit.Pixel)
                Grp.DrawImage(Me.GrpPage(PageIndex.Cup).Bmp, Me._Position(0).X, Me._Position(0).Y, _
                              New Rectangle(Me.CupData.Size.Width, 0, Me.CupData.Size.Width, Me.CupData.Size.Height), _
                              GraphicsUnit.Pixel)

                '待機中
            Case CupStatus.Taiki
                Grp.DrawImage(Me.GrpPage(PageIndex.Cup).Bmp, Me._Position(0).X, Me._Position(0).Y, _
                              New Rectangle(0, 0, Me.CupData.Size.Width, Me.CupData.Size.Height), _
                              GraphicsUnit.Pixel)

                ' In Taiki only part of the front is drawn so the soup shows: 106 \ (2 +
                ' CInt(...)) is 106 \ 1 = 106, the whole front, with no partner, and 106 \ 2 = 53,
                ' the left half, with Pot or Timer; with Mouth no front is drawn.
                Dim plusX As Integer
                If Me._Partner <> Name.Mouth Then
                    'ラーメン鍋とタイマーにかかるから
                    plusX = Me.CupData.Size.Width \ (2 + CInt(Me._Partner = Name.Nothing))
                    Grp.DrawImage(Me.GrpPage(PageIndex.Cup).Bmp, Me._Position(0).X, Me._Position(0).Y, _
                                  New Rectangle(Me.CupData.Size.Width, 0, plusX, Me.CupData.Size.Height), _
                                  GraphicsUnit.Pixel)
                End If

                '捨てる。
            Case CupStatus.Suteru 'Drawに入った時点でYはずれちゃってるはず
                If Me.CupData.Empty Then
                    ' Rotates about the cup's center at (X + 53, Y + 61) and draws both frames
                    ' centered on that origin; ResetTransform then clears the rotation before the
                    ' lid is drawn.
                    Grp.TranslateTransform(CSng(Me._Position(0).X + Me.CupData.Center.X), CSng(Me._Position(0).Y + Me.CupData.Center.Y))
                    Grp.RotateTransform(Me.CupData.Angle)
                    Grp.DrawImage(Me.GrpPage(PageIndex.Cup).Bmp, 0 - Me.CupData.Center.X, 0 - Me.CupData.Center.Y, _
                                  New Rectangle(0, 0, Me.CupData.Size.Width, Me.CupData.Size.Height), _
                                  GraphicsUnit.Pixel)
                    Grp.DrawImage(Me.GrpPage(PageIndex.Cup).Bmp, 0 - Me.CupData.Center.X, 0 - Me.CupData.Center.Y, _
                                  New Rectangle(Me.CupData.Size.Width, 0, Me.CupData.Size.Width, Me.CupData.Size.Height), _
                                  GraphicsUnit.Pixel)
                    Grp.ResetTransform()
                Else
                    Grp.DrawImage(Me.GrpPage(PageIndex.Cup).Bmp, Me._Position(0).X, Me._Position(0).Y, _
                                  New Rectangle(0, 0, Me.CupData.Size.Width, Me.CupData.Size.Height), _
                                  GraphicsUnit.Pixel)
                    Grp.DrawImage(Me.GrpPage(PageIndex.Cup).Bmp, Me._Position(0).X, Me._Position(0).Y, _
                                  New Rectangle(Me.CupData.Size.Width, 0, Me.CupData.Size.Width, Me.CupData.Size.Height), _
                                  GraphicsUnit.Pixel)
                End If

            Case CupStatus.Preview
                ' Draws the whole page, back and front frames side by side.
                Grp.DrawImage(Me.GrpPage(PageIndex.Cup).Bmp, Me._Position(0))
        End Select

        Select Case Me.SubStatusLid
            Case LidStatus.Futa
                ' Uses the Status property, so a cup in Nothing doesn't draw its lid.
                If Me.Status <> CupStatus.Nothing Then
                    Grp.DrawImage(Me.GrpPage(PageIndex.Lid).Bmp, Me._Position(1) - New Size(0, 1))
                End If

            ' The lid is drawn as four pieces, 53, 27, 27 and 9 px wide, together its 116 px. Each
            ' piece is moved along by the previous piece's width and rotated by its Revolve angle
            ' on top of the earlier rotations, so the angles add up along a chain: in pose 0 only
            ' the 9 px tab turns a quarter turn.
            Case LidStatus.Mekuru, LidStatus.Suteru
                Dim SkewIndex As Integer = PageIndex.Lid
                Dim Revolve(3) As Integer
                Dim XOffset As Integer = 0
                Dim WidthOffset As Integer = 0

                Grp.TranslateTransform(CSng(Me._Position(1).X), CSng(Me._Position(1).Y))

                If Me.SubStatusLid = LidStatus.Mekuru Then
                    Select Case Me.LidData.Counter
                        Case 0
                            Revolve = New Integer() {0, 0, 0, -90}
                        Case 1
                            Revolve = New Integer() {0, 0, -40, -45}
                        Case 2
                            Revolve = New Integer() {0, -40, 0, -45}
                        Case 3
                            Revolve = New Integer() {-20, -10, -10, -45}
                    End Select
                Else
                    ' In the throw the first piece adds LidData.Angle, so the whole chain tips
                    ' further as the lid flies off.
                    Revolve = New Integer() {-20 + Me.LidData.Angle, -10, -10, -45}
                End If

                For PartNo As Byte = 0 To 3
                    Grp.TranslateTransform(CSng(WidthOffset), 0)
                    Grp.RotateTransform(Revolve(PartNo))
                    ' Choose is 1-based, hence 1 + PartNo; WidthOffset now holds this piece's
                    ' width and becomes the next piece's translation.
                    WidthOffset = CInt(Choose(1 + PartNo, 53, 27, 27, 9))

                    ' XOffset slices the bitmap left to right; Attr applies the fade alpha set in
                    ' Behaving.
                    Grp.DrawImage(Me.GrpPage(SkewIndex).Bmp, _
                                  New Rectangle(0, -1, WidthOffset, Me.GrpPage(SkewIndex).Bmp.Size.Height), _
                                  XOffset, 0, WidthOffset, Me.GrpPage(SkewIndex).Bmp.Size.Height, _
                                  GraphicsUnit.Pixel, Me.GrpPage(SkewIndex).Attr)
                    XOffset += WidthOffset
                Next

                Grp.ResetTransform()

            Case LidStatus.Preview
                Grp.DrawImage(Me.GrpPage(PageIndex.Lid).Bmp, Me._Position(1))
        End Select
    End Sub

    ''' <summary>
    ''' Copies the chosen page's bitmap to the clipboard when it has been built.
    ''' </summary>
    Public Sub Preview_ToClipboard(ByVal Index As PageIndex)
        If Me.GrpPage(Index).Bmp IsNot Nothing Then
            Clipboard.SetImage(Me.GrpPage(Index).Bmp)
        End If
    End Sub
End Class
