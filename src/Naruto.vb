' Runs a sprite that rests above the table line, can be pulled upward with the mouse, and after a
' verdict either stops being drawn or falls back. Status is a small state machine: grabbing turns
' Show into Hasamu, and letting go turns it into Taberu. Judged then sets Nothing or Otiru, and
' Otiru returns to Show once the fall ends. Each tick, Action reads the shared mouse data to
' change state, Behaving moves the sprite for the current state, and Draw renders it.
' IntelligentPosition keeps the drawn rectangle in step with the center.
Option Strict On
Option Explicit On

Imports System.Drawing.Drawing2D

Partial Public Class Naruto

    Public Enum StatusNo As Byte
        [Nothing] = 0
        Preview = 1
        Show = 2
        Hide = 3
        Hasamu = 4
        Taberu = 5
        Otiru = 6
    End Enum

    Private Structure GraphicPage
        Public Bmp As Bitmap
        Public Grp As Graphics
    End Structure

    ''' <summary>
    ''' Keeps a center point and a draw size, and caches the top-left corner of the rectangle
    ''' centered there. Every change through Center, Y, StopPoint or DrawSize recomputes that
    ''' corner, so TopLeft stays current.
    ''' </summary>
    Private Structure IntelligentPosition

        Private _Center As Point
        Private _DrawSize As Size
        Private _TopLeft As Point
        Private _StopPoint As Point

        Public Property Center() As Point
            Get
                Return _Center
            End Get
            Set(ByVal Value As Point)
                _Center = Value
                SetTopLeft()
            End Set
        End Property

        Public Property Y() As Integer
            Get
                Return _Center.Y
            End Get
            Set(ByVal Value As Integer)
                Center = New Point(_Center.X, Value)
            End Set
        End Property

        Public Property DrawSize() As Size
            Get
                Return _DrawSize
            End Get
            Set(ByVal Value As Size)
                _DrawSize = Value
                SetTopLeft()
            End Set
        End Property

        Public ReadOnly Property TopLeft() As Point
            Get
                Return _TopLeft
            End Get
        End Property

        ''' <summary>
        ''' Setting the resting point also moves the sprite there at once.
        ''' </summary>
        Public Property StopPoint() As Point
            Get
                Return _StopPoint
            End Get
            Set(ByVal Value As Point)
                _StopPoint = Value
                Me.Center = _StopPoint
            End Set
        End Property

        Public Sub Move(ByVal Value As Integer)
            Y = Y + Value
        End Sub

        ''' <summary>
        ''' Steps 16 pixels per call toward StopPoint, snaps onto it once within 16, and returns
        ''' True on arrival. For example, from Y 100 toward a stop at 140 it goes 116, 132, then 140
        ''' with True. Only Y changes.
        ''' </summary>
        Public Function Fall() As Boolean

            If (Math.Abs(Y - StopPoint.Y) > 16) Then

                Y = Y + (16 * Math.Sign(StopPoint.Y - Y))

                Return False
            Else

                Y = StopPoint.Y

                Return True
            End If
        End Function

        Private Sub SetTopLeft()
            ' Uses integer halving: a 31 by 20 size puts TopLeft at Center minus (15, 10).
            _TopLeft = _Center - New Size(_DrawSize.Width \ 2, _DrawSize.Height \ 2)
        End Sub

    End Structure

    Private GrpPage As GraphicPage
    Private _Status As StatusNo
    Private _Position As IntelligentPosition
    Private _UnFreezeDry As Single
    Private _Move As Integer
    Private _CatchY As Integer

    Public Sub New()
        Make()

        _Status = StatusNo.Hide
        _Position.Center = New Point(0, 0)
    End Sub

    ''' <summary>
    ''' Resets state and progress, but the position and draw size stay as they were until the next
    ''' Show or a progress of 1.0.
    ''' </summary>
    Public Sub Initialize()
        _Status = StatusNo.Hide
        _UnFreezeDry = 0.0!
    End Sub

    Public Property Status() As StatusNo
        Get
            Return _Status
        End Get
        Set(ByVal Value As StatusNo)
            _Status = Value
            ' Entering Show recomputes the size and stop point, which also snaps the sprite to its
            ' resting place.
            Select Case Value
                Case Is = StatusNo.Show
                    ControlPosition()
            End Select
        End Set
    End Property


    Public Property Position() As Point
        Get
            Return _Position.Center
        End Get
        Set(ByVal Value As Point)
            _Position.Center = Value
        End Set
    End Property


    ''' <summary>
    ''' Position is recomputed only when the progress changes to exactly 1.0, which switches the
    ''' sprite from its reduced size to full size. Any other value is only stored.
    ''' </summary>
    Public Property UnFreezeDryProgress() As Single
        Get
            Return _UnFreezeDry
        End Get
        Set(ByVal Value As Single)
            If (_UnFreezeDry <> Value) Then
                _UnFreezeDry = Value
                If (_UnFreezeDry = 1.0!) Then ControlPosition()
            End If
        End Set
    End Property

    Public ReadOnly Property GetCatchY() As Integer
        Get
            Return _CatchY
        End Get
    End Property

    ''' <summary>
    ''' Behaving uses this in the Hasamu state. A positive value lifts the sprite, because Y
    ''' decreases.
    ''' </summary>
    Public WriteOnly Property Move() As Integer
        Set(ByVal value As Integer)
            _Move = value
        End Set
    End Property

    Public Sub Behaving()

        Select Case _Status

            Case Is = StatusNo.Hasamu
                ' Each tick the sprite rises by _Move pixels, or falls if the value is negative,
                ' with no limit.
                _Position.Move(-_Move)

            Case Is = StatusNo.Otiru
                ' Once Fall reports arrival the sprite is at rest again and can be grabbed.
                If (_Position.Fall()) Then
                    _Status = StatusNo.Show
                End If

        End Select

    End Sub


    Public Sub Action()

        Select Case _Status

            Case Is = StatusNo.Show
                If (CommonInfo.MouseData.LeftButton(Mouse.ButtomKey.Naruto)) Then

                    Dim MousePos As Point = CommonInfo.MouseData.Position(Mouse.PositionKey.Naruto)
                    ' The hit test needs the mouse within half the bitmap's full width of the
                    ' center, even while the sprite is drawn at the reduced size. A hidden
                    ' position arrives as (-1, -1) and is tested like any other point.
                    If (Math.Sqrt((_Position.Center.X - MousePos.X) ^ 2 + (_Position.Center.Y - MousePos.Y) ^ 2) < GrpPage.Bmp.Size.Width \ 2) Then
                        _Status = StatusNo.Hasamu

                        With CommonInfo.MouseData
                            ' The position lock is a toggle, matched by the second Locked call on
                            ' release. Mouse itself clears the button lock when the left button is
                            ' set to False.
                            .Locked(Mouse.PositionKey.Naruto)
                            .Locked(Mouse.ButtomKey.Naruto)
                            .Cursor = Cursors.PanNorth
                        End With

                        CommonInfo.OpHint.Enabled = False

                        ' The grab height is kept for GetCatchY readers.
                        _CatchY = MousePos.Y
                    End If

                End If

            Case Is = StatusNo.Hasamu

                ' Letting go ends the drag and moves the sprite to Taberu, a state in which it is
                ' not drawn.
                If (CommonInfo.MouseData.LeftButton(Mouse.ButtomKey.Naruto) = False) Then
                    _Status = StatusNo.Taberu
                    CommonInfo.MouseData.Locked(Mouse.PositionKey.Naruto)
                    CommonInfo.MouseData.Cursor = Cursors.Default
                End If

        End Select

    End Sub

    Public Sub Judged(ByVal Answer As Boolean)
        ' A right answer leaves the sprite undrawn as Nothing; a wrong one drops it back to its
        ' stop point through Otiru.
        _Status = If(Answer, StatusNo.Nothing, StatusNo.Otiru)
    End Sub


    Private Sub ControlPosition()
        If (_UnFreezeDry < 1.0!) Then
            ' Before the progress reaches 1 the sprite is drawn at half width and quarter height;
            ' from then on it is drawn at full bitmap size.
            _Position.DrawSize = New Size(GrpPage.Bmp.Size.Width \ 2, GrpPage.Bmp.Size.Height \ 4)
        Else
            _Position.DrawSize = New Size(GrpPage.Bmp.Size.Width, GrpPage.Bmp.Size.Height)
        End If
        ' The sprite is centered horizontally in the client area, with its vertical center placed
        ' so the bottom edge sits about 6 pixels above Table.Y. Setting StopPoint moves the sprite
        ' there at once, and Fall later uses the same point as its target.
        _Position.StopPoint = New Point(CommonInfo.ScreenData.Client.Width \ 2, _
                                       CommonInfo.ScreenData.Table.Y - 6 - (_Position.DrawSize.Height \ 2))
    End Sub

    Public Sub Draw(ByVal Grp As Graphics)
        Select Case _Status
            Case Is = StatusNo.Show, StatusNo.Hasamu, StatusNo.Otiru
                ' Show, Hasamu and Otiru draw the bitmap stretched into the current draw
                ' rectangle. Preview draws it unscaled with its corner at Center. Every other
                ' state draws nothing.
                Grp.DrawImage(GrpPage.Bmp, New Rectangle(_Position.TopLeft, _Position.DrawSize))

            Case Is = StatusNo.Preview
                Grp.DrawImage(GrpPage.Bmp, _Position.Center)

        End Select

    End Sub

    Public Sub Preview_ToClipboard()
        If (GrpPage.Bmp IsNot Nothing) Then Clipboard.SetDataObject(GrpPage.Bmp, True)
    End Sub

End Class
