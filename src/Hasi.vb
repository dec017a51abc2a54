'
'　ハシ
'
Imports System.Drawing.Drawing2D
Imports System

Public Class Hasi
    '座標
    Dim _Position As Point

    'Status
    Enum StatusNo As Byte
        Show = 1
        Hide = 2
        Preview = 0
    End Enum
    Dim _Status As StatusNo

    'グラフィック
    Dim GrpPage As GraphicPage
    Private Structure GraphicPage
        Public Bmp As System.Drawing.Bitmap
        Public Grp As Graphics
    End Structure

    '動き
    Enum PartNo As Byte
        Upper = 1
        Lower = 0
    End Enum
    Public Structure LimitParameter
        Public Property Top() As Integer
        Public Property Bottom() As Integer
    End Structure
    ''' <summary>
    ''' Behaving clamps Position.Y to Top and then to Bottom, so Bottom wins if Top exceeds it; both
    ''' default to 0, which pins Y at 0.
    ''' </summary>
    Public Limit As LimitParameter
    Dim _MoveValue As Integer

    '-----------
    'プライベート
    '-----------
    Private Sub Make()
        ' The stick is drawn once into a 176 by 8 bitmap, which Draw and Preview_ToClipboard
        ' reuse.
        GrpPage.Bmp = New Bitmap(176, 8)
        GrpPage.Grp = Graphics.FromImage(GrpPage.Bmp)

        '全体
        Dim Path As New GraphicsPath
        With Path
            ' A 3 px arc at the left end and a 7 px arc at the right, joined by CloseFigure, fill
            ' a body that tapers toward the left.
            .AddArc(0, 2, 3, 3, 90, 180)
            .AddArc(168, 0, 7, 7, 270, 180)
            .CloseFigure()
            GrpPage.Grp.FillPath(New SolidBrush(Color.FromArgb(255, 255, 209, 120)), Path)
            GrpPage.Grp.DrawPath(New Pen(Color.FromArgb(255, 255, 209, 120)), Path)

            '裏面
            .Reset()
            ' An open figure running from the left end along the top gives a pale upper edge; the
            ' block below traces the lower edge in dark brown, from right to left.
            .AddArc(0, 2, 3, 3, 180, 90)
            .AddArc(168, 0, 7, 7, 270, 45)
            .StartFigure()
            GrpPage.Grp.DrawPath(New Pen(Color.FromArgb(255, 255, 248, 230)), Path)

            '表面
            .Reset()
            .AddArc(168, 0, 7, 7, 0, 90)
            .AddArc(0, 2, 3, 3, 90, 45)
            .StartFigure()
            GrpPage.Grp.DrawPath(New Pen(Color.FromArgb(255, 73, 36, 0)), Path)
        End With
        Path.Dispose()
    End Sub

    '-----------
    'プロパティ
    '-----------
    Property Status() As StatusNo
        Get
            Return _Status
        End Get
        Set(ByVal value As StatusNo)
            _Status = value
        End Set
    End Property
    Property Position() As Point
        Get
            Return _Position
        End Get
        Set(ByVal value As Point)
            _Position = value
        End Set
    End Property
    ReadOnly Property MoveValue() As Integer
        Get
            Return _MoveValue
        End Get
    End Property

    '-------------
    'パブリック関数
    '-------------
    Public Sub New()
        Make()
        ' Starts hidden, so Behaving and Draw do nothing until Status becomes Show or Preview.
        _Status = StatusNo.Hide
    End Sub
    Public Sub Behaving()
        ' Static keeps the pointer's last Y between ticks. Following is False while hidden, so the
        ' first shown tick only takes the pointer's Y and moves nothing.
        Static BeforeY As Integer, Following As Boolean
        _MoveValue = 0
        If _Status = StatusNo.Show Then
            Dim MouseY As Integer = CommonInfo.MouseData(Mouse.PositionKey.Master).Y
            If Following Then
                ' Position.Y 100 with the pointer moving from 50 to 45 gives Y 95 and MoveValue 5.
                Dim Y As Integer = _Position.Y + (MouseY - BeforeY)
                If Y < Limit.Top Then Y = Limit.Top
                If Y > Limit.Bottom Then Y = Limit.Bottom
                ' Up is positive, since screen Y grows downward.
                _MoveValue = _Position.Y - Y
                _Position.Y = Y
            End If
            BeforeY = MouseY
            Following = True
        Else
            Following = False
        End If
    End Sub
    Public Sub Draw(ByVal Grp As Graphics)
        ' Static, so the choice persists per instance across calls, and only Show frames advance
        ' it.
        Static Next_PartNo As PartNo = PartNo.Lower
        Select Case _Status
            Case StatusNo.Show
                Dim LR As Single = IIf(Next_PartNo = PartNo.Lower, 0.6, -0.6)
                ' The origin sits at the image's right end so the rotation pivots there; drawing
                ' at minus the width puts the left end back near Position.X.
                Grp.TranslateTransform(_Position.X + GrpPage.Bmp.Size.Width, _Position.Y)
                Grp.RotateTransform(LR)
                ' Lower tilts +0.6 degrees and sits one pixel below Position.Y; Upper tilts -0.6
                ' degrees and sits its 8 px height above it, so successive frames alternate
                ' between the two.
                Dim TouchePointer As New Point(-GrpPage.Bmp.Size.Width, IIf(Next_PartNo = PartNo.Lower, 1, -8))  '手前
                Grp.DrawImage(GrpPage.Bmp, TouchePointer)
                ' Grp leaves with the identity transform, whatever it held before.
                Grp.ResetTransform()
                ' 1 - Lower(0) gives Upper(1), and 1 - Upper gives Lower.
                Next_PartNo = 1 - Next_PartNo
            Case StatusNo.Preview
                Grp.DrawImage(GrpPage.Bmp, _Position)
        End Select
    End Sub
    Public Sub Preview_ToClipboard()
        ' Passing True keeps the bitmap on the clipboard after the program exits.
        If (GrpPage.Bmp IsNot Nothing) Then Clipboard.SetDataObject(GrpPage.Bmp, True)
    End Sub
End Class
