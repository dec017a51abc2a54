' Animates one steam wisp that rises and fades, and shows a still copy for preview. The
' constructor paints the sprite once, and Position takes the wisp's centre point. Launch resets
' the height and opacity. Each Behaving call then grows the drawn height and lowers the alpha in
' the ColorMatrix that Draw applies through ImageAttributes, until the wisp switches itself off.
Imports System.Drawing.Imaging

Public Class Steam
    ''' <summary>
    ''' M holds the alpha factor and Attr carries it into Draw; Behaving copies M into Attr after
    ''' each change.
    ''' </summary>
    Private Structure GraphicPage
        Public Bmp As Bitmap
        Public Grp As Graphics
        Public Attr As ImageAttributes
        Public M As ColorMatrix
    End Structure
    Public Enum StatusNo As Byte
        [Nothing]
        Preview
        Active
    End Enum

    Private GrpPage As GraphicPage
    Private _Status As StatusNo
    Private _Position As Point
    ''' <summary>
    ''' Height is the wisp's current drawn height; HalfWidth is 24 for the 48 px bitmap.
    ''' </summary>
    Private Height As Integer, HalfWidth As Integer

    Public Sub New()
        ' A plain wisp: two wavy white strands in a faint blue haze, fading toward the top. Draw stretches it to Height, up
        ' to 256 px, so it rises tall and thin.
        GrpPage.Bmp = New Bitmap(48, 128)
        GrpPage.Grp = Graphics.FromImage(GrpPage.Bmp)
        With GrpPage.Grp
            .SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            Dim Wisp As New Drawing2D.GraphicsPath
            Wisp.AddBezier(New Point(18, 127), New Point(6, 100), New Point(30, 80), New Point(18, 60))
            Wisp.AddBezier(New Point(18, 60), New Point(8, 42), New Point(26, 22), New Point(16, 2))
            ' StartFigure keeps the second strand separate, so no line joins it to the first.
            Wisp.StartFigure()
            Wisp.AddBezier(New Point(30, 127), New Point(42, 100), New Point(20, 80), New Point(32, 60))
            Wisp.AddBezier(New Point(32, 60), New Point(42, 42), New Point(24, 22), New Point(34, 2))
            ' A wide faint haze stroke is drawn first and a narrow bright core over it; both
            ' gradients run from the bottom (y 128) to the top, fading out upward.
            .DrawPath(New Pen(New Drawing2D.LinearGradientBrush(New Point(0, 128), New Point(0, 0), _
                                                                Color.FromArgb(96, Color.LightSteelBlue), Color.FromArgb(0, Color.LightSteelBlue)), 11.0!), Wisp)
            .DrawPath(New Pen(New Drawing2D.LinearGradientBrush(New Point(0, 128), New Point(0, 0), _
                                                                Color.FromArgb(224, Color.White), Color.FromArgb(32, Color.White)), 4.0!), Wisp)
            Wisp.Dispose()
        End With

        ' Matrix33 scales alpha; Launch and Behaving set it.
        GrpPage.M = New ColorMatrix
        GrpPage.Attr = New ImageAttributes
        HalfWidth = GrpPage.Bmp.Width \ 2
    End Sub

    Public Sub Initialize()
        _Status = StatusNo.Nothing
    End Sub

    Public Property Status() As StatusNo
        Get
            Return _Status
        End Get
        Set(ByVal Value As StatusNo)
            _Status = Value
        End Set
    End Property
    Public Property Position() As Point
        Get
            Return _Position
        End Get
        Set(ByVal Value As Point)
            _Position = Value
            ' Stores the left edge, so callers pass the wisp's centre.
            _Position.X -= HalfWidth
        End Set
    End Property

    Public Sub Launch()
        _Status = StatusNo.Active
        ' Starting from Height 0 and alpha 0.8, each Behaving adds 8 and subtracts 0.025, so after
        ' 32 ticks Height is 256 and alpha has reached 0; the tick after that ends the wisp.
        Height = 0
        GrpPage.M.Matrix33 = 0.8F
    End Sub
    Public Sub Behaving()
        If _Status = StatusNo.Active Then
            If Height < 256 Then
                ' The base rises 1 px per tick while the top climbs 8.
                _Position.Y -= 1
                Height += 8
                With GrpPage
                    .M.Matrix33 -= 0.025
                    .Attr.SetColorMatrix(.M)
                End With
            Else
                _Status = StatusNo.Nothing
            End If
        End If
    End Sub
    Public Sub Draw(ByVal Grp As Graphics)
        Select Case _Status
            Case StatusNo.Active
                ' The destination's bottom is at Position.Y and its top Height px above, so the
                ' 128 px source starts out squashed and ends stretched to twice its size at 256.
                Grp.DrawImage(GrpPage.Bmp, New Rectangle(New Point(_Position.X, _Position.Y - Height), _
                                                         New Size(GrpPage.Bmp.Size.Width, Height)), 0, 0, GrpPage.Bmp.Size.Width, GrpPage.Bmp.Size.Height, GraphicsUnit.Pixel, GrpPage.Attr)
            Case StatusNo.Preview
                ' Adds HalfWidth back, so the preview's left edge is the X that was passed in; it
                ' is drawn unscaled and without fading.
                Grp.DrawImage(GrpPage.Bmp, _Position.X + HalfWidth, _Position.Y)
        End Select
    End Sub
    Public Sub Preview_ToClipboard()
        If GrpPage.Bmp IsNot Nothing Then
            Clipboard.SetDataObject(GrpPage.Bmp, True)
        End If
    End Sub
End Class
