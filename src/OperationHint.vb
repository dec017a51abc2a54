''' <summary>
''' Draws an on-screen hint: a mouse picture with markers showing which mouse action to perform. The
''' constructor paints one small bitmap per PageIndex entry once. Each Draw call then paints the
''' mouse and overlays the markers of the current ActionBit. Callers fill ActionShow, set Interval
''' and then Enabled. With two or more entries, Draw rotates the queue so the entries take turns,
''' and an ActionBit.Nothing entry draws the bare mouse, so alternating it with another entry makes
''' that entry blink; when HintWithCursor is true the hint follows the cursor, offset by HintLocate.
''' </summary>
Public Class OperationHint
    ''' <summary>
    ''' Indexes GrpPage; Length is not a picture but the entry count, used to size the arrays
    ''' declared below.
    ''' </summary>
    Enum PageIndex As Byte
        Mouse
        Grind
        LPush
        RPush
        Roll
        Length
    End Enum
    ''' <summary>
    ''' Bit flags tested with HasFlag in Draw, so one value can combine markers; Grind Or LPush (3)
    ''' draws both the circling arrow and the left-button mark.
    ''' </summary>
    Enum ActionBit As Byte
        [Nothing] = &H0
        Grind = &H1
        LPush = &H2
        RPush = &H4
        ''' <summary>
        ''' The named aliases below reuse these values, so Draw cannot tell Cup, MouthOpen and
        ''' Operation apart; each draws the left-button mark, while None and Light draw no marker.
        ''' </summary>
        Roll = &H8
        ''' <summary>Grabbing and dragging the cup.</summary>
        Cup = LPush
        ''' <summary>Circling round the mouth.</summary>
        LungSlope = Grind
        ''' <summary>A click in the mouth.</summary>
        MouthOpen = LPush
        ''' <summary>The empty beat that makes the other entry blink.</summary>
        None = [Nothing]
        ''' <summary>Dragging the timer's pendulum or body.</summary>
        Operation = LPush
        ''' <summary>The empty beat that makes the pendulum's mark blink.</summary>
        Light = [Nothing]
    End Enum
    ''' <summary>
    ''' Where the hint's top-left corner goes: used as is, or added to the cursor position when
    ''' HintWithCursor is true.
    ''' </summary>
    Public HintLocate As Point
    ''' <summary>
    ''' The head of the queue is the entry drawn; with two or more entries, Draw moves the head to
    ''' the back after each display period.
    ''' </summary>
    Public ActionShow As New Generic.Queue(Of ActionBit)
    Private Structure GraphicPage
        Public Bmp As Bitmap
        Public Grp As Graphics
    End Structure
    ''' <summary>
    ''' One picture per PageIndex value below Length, each rendered once by Make and never redrawn.
    ''' </summary>
    Private GrpPage(PageIndex.Length - 1) As GraphicPage
    Private InducePoint(PageIndex.Length - 1) As Point
    ''' <summary>
    ''' The pictures are built first; the hint then starts disabled with a zero Interval, so Draw
    ''' paints nothing until a caller enables it.
    ''' </summary>
    Public Sub New()
        Call Me.Make()
        _HintWithCursor = False
        _Enabled = False
        _Interval = 0
    End Sub
    ''' <summary>
    ''' Renders every page with GDI+ paths and pens; the right-button page is made by mirroring the
    ''' left-button page, so the LPush region must run before the RPush region.
    ''' </summary>
    Private Sub Make()
        Dim WorkIndex As PageIndex
        Dim WorkPoints As Point()
        Dim OffsetY As Integer
        Dim FillColor As Color
        Dim WorkGH As New Drawing2D.GraphicsPath
        Dim WorkPen As Pen

#Region "マウス玉の作成"
        WorkIndex = PageIndex.Mouse
        With GrpPage(WorkIndex)
            ' 33 x 57: the cord occupies rows 0 to OffsetY and the body starts below it.
            .Bmp = New Bitmap(33, 57)
            .Grp = Graphics.FromImage(.Bmp)
            OffsetY = 8
            With WorkGH
                .AddArc(1, OffsetY, 15, 15, 180, 90)
                .AddArc(16, OffsetY, 15, 15, 270, 90)
                .AddArc(1, OffsetY + 17, 30, 30, 340, 220)
                .CloseFigure()
                .AddLines(New Point() {New Point(15, 0), _
                                       New Point(15, OffsetY), _
                                       New Point(17, OffsetY), _
                                       New Point(17, 0)})
                ' The fill below covers only the body and cord added so far; the wheel and seam
                ' lines added afterwards are outlined but not filled.
                .StartFigure()
                '塗る
                GrpPage(WorkIndex).Grp.FillPath(Brushes.LightGray, WorkGH)
                'ホイール
                .AddArc(12, OffsetY + 5, 8, 8, 180, 180)
                .AddArc(12, OffsetY + 11, 8, 8, 0, 180)
                .CloseFigure()
                .AddLine(16, OffsetY + 1, 16, OffsetY + 4)
                ' The two short lines at OffsetY + 16..17 mark the left and right buttons, leaving
                ' a gap at x 11..21 for the wheel.
                .StartFigure()
                '枠
                .AddLine(2, OffsetY + 17, 11, OffsetY + 16)
                .StartFigure()
                .AddLine(21, OffsetY + 16, 30, OffsetY + 17)
            End With '描画パスの作成
            With .Grp
                ' A 3-px black stroke and then a 1-px white stroke on the same path leave white
                ' lines with a black rim.
                .DrawPath(New Pen(Color.Black, 3), WorkGH)
                .DrawPath(Pens.White, WorkGH)
            End With '描画パスの描画
        End With 'GrpPage(WorkIndex)
#End Region

        FillColor = Color.FromArgb(&HFFE02A00)

#Region "平模様の作成"
        WorkIndex = PageIndex.Grind
        With GrpPage(WorkIndex)
            .Bmp = New Bitmap(49, 49)
            .Grp = Graphics.FromImage(.Bmp)
            .Grp.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            '外側の矢印
            WorkPen = New Pen(FillColor, 7)
            WorkPen.StartCap = Drawing2D.LineCap.ArrowAnchor
            WorkPen.EndCap = Drawing2D.LineCap.ArrowAnchor
            ' The arc's box is 3 px in from the edge and Width - 7 = 42 px square, leaving room
            ' for the 7-px pen and its arrow caps; the 352-degree sweep leaves a gap between the
            ' heads.
            .Grp.DrawArc(WorkPen, 3, 3, .Bmp.Width - 7, .Bmp.Width - 7, 94, 352)
            '内側の矢印
            WorkPen.Color = Color.Orange
            WorkPen.Width = 5
            ' The narrower orange arc sweeps only 340 degrees from 100, so it sits inside the
            ' outer stroke, which shows as a rim around it.
            .Grp.DrawArc(WorkPen, 3, 3, .Bmp.Width - 7, .Bmp.Width - 7, 100, 340)
            '後始末
            Call WorkPen.Dispose()
        End With 'GrpPage(WorkIndex)
#End Region

#Region "左押し模様の作成"
        WorkIndex = PageIndex.LPush
        With GrpPage(WorkIndex)
            '左押し模様
            .Bmp = New Bitmap(12, 14)
            .Grp = Graphics.FromImage(.Bmp)
            WorkPoints = New Point() {New Point(3, 2), _
                                      New Point(5, 1), _
                                      New Point(10, 1), _
                                      New Point(8, 2), _
                                      New Point(6, 5), _
                                      New Point(6, 11), _
                                      New Point(1, 12), _
                                      New Point(1, 5), _
                                      New Point(2, 3)}
            With .Grp
                .SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                ' A 3-px FillColor stroke, then an orange fill and 1-px orange outline over it,
                ' leave a thin FillColor rim outside the shape.
                .DrawPolygon(New Pen(FillColor, 3), WorkPoints)
                .FillPolygon(Brushes.Orange, WorkPoints)
                .DrawPolygon(Pens.Orange, WorkPoints)

            End With
        End With 'GrpPage(WorkIndex)

#End Region

#Region "右押し模様の作成"
        WorkIndex = PageIndex.RPush
        With GrpPage(WorkIndex)
            '右押し模様
            '左押しを左右反転させたもの
            .Bmp = New Bitmap(12, 14)
            .Grp = Graphics.FromImage(.Bmp)
            ' Cloning keeps the flip off the left-button page; the page's first bitmap and
            ' Graphics are disposed and replaced by a copy of the flipped image.
            Dim InverseLPush As Image = CType(GrpPage(PageIndex.LPush).Bmp.Clone, Image) '左押し模様を複製
            InverseLPush.RotateFlip(RotateFlipType.RotateNoneFlipX)
            '   左右反転
            .Grp.Dispose()
            .Bmp.Dispose()
            .Bmp = CType(InverseLPush.Clone, Bitmap)
            .Grp = Graphics.FromImage(.Bmp)
            InverseLPush.Dispose()
        End With 'GrpPage(WorkIndex)
#End Region

#Region "ころころ模様"
        WorkIndex = PageIndex.Roll
        With GrpPage(WorkIndex)
            .Bmp = New Bitmap(19, 33)
            .Grp = Graphics.FromImage(.Bmp)
        End With 'GrpPage(WorkIndex)
        With WorkGH
            .Reset()
            ' Upper arrow: two arcs of the same 18 x 24 ellipse, 4 px apart vertically, closed by
            ' the arrowhead lines at y 0..8.
            .AddArc(0, 2, 18, 24, 0, -90)
            .AddLines(New Point() {New Point(9, 0), _
                                   New Point(0, 4), _
                                   New Point(9, 8)})
            .AddArc(0, 6, 18, 24, 270, 90)
            .CloseFigure()
            With GrpPage(WorkIndex).Grp
                .SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                .FillPath(New SolidBrush(FillColor), WorkGH)
                .DrawPath(Pens.Orange, WorkGH)
            End With

            .Reset()
            ' The lower arrow mirrors the upper one, with its head at y 24..32, and swaps fill and
            ' outline colors so the two halves differ.
            .AddArc(0, 2, 18, 24, 0, 90)
            .AddLines(New Point() {New Point(9, 24), _
                                   New Point(0, 28), _
                                   New Point(9, 32)})
            .AddArc(0, 6, 18, 24, 90, -90)
            .CloseFigure()
            '下側の矢印と中心
            With GrpPage(WorkIndex).Grp
                .FillPath(Brushes.Orange, WorkGH)
                .DrawPath(New Pen(FillColor), WorkGH)
                ' A 4-px dot centered at (9, 16), the middle of the 19 x 33 page.
                .FillEllipse(Brushes.Orange, 7, 14, 4, 4)
                .DrawEllipse(New Pen(FillColor), 7, 14, 4, 4)
            End With
        End With 'WorkGH
#End Region

        WorkGH.Dispose()
    End Sub
    Private _Enabled As Boolean, _Interval As Byte, IntervalCounter As Byte
    Public Property HintWithCursor As Boolean
    Public Property Enabled() As Boolean
        Get
            Return _Enabled
        End Get
        Set(ByVal Value As Boolean)
            _Enabled = Value
            ' Restarting the counter gives the first entry a full display period after each
            ' enable.
            If _Enabled Then
                Me.IntervalCounter = 0
            End If


        End Set
    End Property
    Public Property Interval() As Byte
        Get
            Return Me._Interval
        End Get
        Set(ByVal Value As Byte)
            _Interval = Value
            ' A zero Interval also turns the hint off, so callers set Interval before Enabled;
            ' enabling afterwards with Interval 0 rotates the queue on every Draw.
            If Me._Interval = 0 Then
                Me._Enabled = False
            End If

        End Set
    End Property
    ''' <summary>
    ''' Always paints the mouse picture when enabled, then the markers of the ActionBit chosen from
    ''' ActionShow; an empty queue leaves just the mouse.
    ''' </summary>
    Public Sub Draw(ByVal Grp As Graphics)
        Dim HintPoint As Point, WorkAB As ActionBit
        If Not _Enabled Then Exit Sub
        HintPoint = Me.HintLocate
        If _HintWithCursor Then
            With CommonInfo.MouseData
                HintPoint += New Size(.Position(Mouse.PositionKey.Master))
            End With
        End If
        Grp.DrawImage(GrpPage(PageIndex.Mouse).Bmp, HintPoint)
        With ActionShow
            Select Case .Count
                Case 0
                    Exit Sub
                Case 1
                    ' A single entry stays at the head and shows every frame without counting.
                    WorkAB = .Peek
                Case Else
                    ' With Interval 15 the head is peeked while the counter runs 0 to 14; on the
                    ' next call it is dequeued, drawn once more and re-enqueued, so each entry
                    ' shows for 16 frames.
                    If IntervalCounter >= 0 AndAlso IntervalCounter < _Interval Then
                        WorkAB = .Peek
                        IntervalCounter += 1
                    Else
                        WorkAB = .Dequeue
                        .Enqueue(WorkAB)
                        IntervalCounter = 0
                    End If

            End Select
        End With 'ActionShow
        With WorkAB
            ' Nothing draws only the bare mouse, which makes the other entries blink.
            If .Equals(ActionBit.Nothing) Then Exit Sub

            '挽く
            If .HasFlag(ActionBit.Grind) Then
                ' Each marker has a fixed offset from the mouse picture's corner; several set
                ' flags overlay in the order tested.
                Grp.DrawImage(GrpPage(PageIndex.Grind).Bmp, HintPoint + New Size(-8, 16))
            End If

            '左押す
            If .HasFlag(ActionBit.LPush) Then
                Grp.DrawImage(GrpPage(PageIndex.LPush).Bmp, HintPoint + New Size(3, 10))
            End If


            '右押す
            If .HasFlag(ActionBit.RPush) Then
                Grp.DrawImage(GrpPage(PageIndex.RPush).Bmp, HintPoint + New Size(18, 10))
            End If

            '回してる
            If .HasFlag(ActionBit.Roll) Then
                Grp.DrawImage(GrpPage(PageIndex.Roll).Bmp, HintPoint + New Size(7, 4))
            End If

        End With 'ActionBit
    End Sub
    ''' <summary>
    ''' Copies a page bitmap to the clipboard, which keeps it after exit because the copy argument
    ''' is True; Index is a PageIndex value and must be below PageIndex.Length.
    ''' </summary>
    Public Sub Preview_ToClipboard(ByVal Index As Byte)
        If GrpPage(Index).Bmp Is Nothing Then Exit Sub
        Clipboard.SetDataObject(GrpPage(Index).Bmp, True)
    End Sub

End Class
