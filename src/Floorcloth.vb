' Draws and animates a cloth sprite that swings near the table point, the puddle beside it and the
' drops falling from it. Make paints every sprite into GrpPage once, at construction. Overflow,
' NewDrop, Behaving and Draw then share FCloth and DropList. Raising Overflow spawns a drop and
' starts a swing, and Behaving advances the cloth, the swing and the drops once per tick. Draw
' then lays the stain over a fresh copy of the cloth on the Working page and rotates that onto the
' target. Only Regular status animates; Preview draws fixed sprites and needs NewDrop to have
' filled DropList first.
Imports System.Drawing.Drawing2D
Imports System.Math

Partial Public Class Floorcloth
    ''' <summary>
    ''' Cloth state read and written by Overflow, Behaving and Draw: Position is the point Draw
    ''' rotates about, StopPos.Y is the height the cloth slides to, Water sets how low the stain
    ''' reaches, and Swing counts through one swing cycle while SwingFlag is set.
    ''' </summary>
    Private Structure ClothParameter
        Public Position As Point
        Public SwingFlag As Boolean
        Public Swing As Integer
        Public Water As Integer
        Public StopPos As Point
    End Structure
    Partial Private Structure DropParameter
        Public Position As Point
        Public Type As PartsNo
        Public Speed As Integer
    End Structure
    ''' <summary>
    ''' A bitmap and the Graphics bound to it, so a sprite is painted once and reused every frame.
    ''' </summary>
    Private Structure GraphicPage
        Public Bmp As Bitmap
        Public Grp As Graphics
    End Structure
    ''' <summary>
    ''' Used as indexes into GrpPage; Length only sets the array bound, so its slot never gets a
    ''' bitmap.
    ''' </summary>
    Private Enum PartsNo As Byte
        Floorcloth
        Stain
        Drop1
        Drop2
        Working
        [Length]
    End Enum
    Public Enum StatusNo As Byte
        [Nothing]
        Preview
        Regular
        Full
    End Enum

    ''' <summary>
    ''' Space is both the height of the cloth's white fill and the gap Draw leaves between the cloth
    ''' and its pivot; the swing covers SwingAngle degrees in total over SwingCount steps each way.
    ''' </summary>
    Private Const Space As Integer = 64, SwingAngle As Integer = 40, SwingCount As Byte = 8

    ''' <summary>
    ''' An upper bound of PartsNo.Length gives six slots, one for each enum value.
    ''' </summary>
    Private GrpPage(PartsNo.Length) As GraphicPage
    Private _Status As StatusNo
    Private FCloth As ClothParameter
    ''' <summary>
    ''' In Preview status NewDrop replaces the whole list; in Regular status NewDrop adds to it and
    ''' Behaving removes drops.
    ''' </summary>
    Private DropList As New List(Of DropParameter)

    Public Sub New()
        Make()
        _Status = StatusNo.Nothing
    End Sub
    ''' <summary>
    ''' Stain and Working take their sizes from the Floorcloth bitmap, so that page has to be
    ''' painted first.
    ''' </summary>
    Private Sub Make()
        Dim Path As New GraphicsPath, Pen As Pen, TextFormat As StringFormat, Route As GraphicsPath, Bezier() As Point

        With GrpPage(PartsNo.Floorcloth)
            .Bmp = New Bitmap(34, 66)
            .Grp = Graphics.FromImage(.Bmp)
            ' Two overlapping rectangles give the outline notched corners: one is 3 px shorter at
            ' each end, the other 3 px narrower at each side.
            .Grp.DrawRectangle(Pens.Gray, 0, 3, 33, 59)
            .Grp.DrawRectangle(Pens.Gray, 3, 0, 27, 65)

            .Grp.FillRectangle(Brushes.White, 1, 1, 32, Space)

            Pen = New Pen(Color.LightGray) : Pen.DashStyle = DashStyle.Dash
            .Grp.DrawRectangle(Pen, 3, 3, 27, 59)
            .Grp.DrawRectangle(Pen, 8, 8, 17, 49)
            .Grp.DrawLine(Pen, 1, 1, 32, Space)
            .Grp.DrawLine(Pen, 32, 1, 1, Space)

            TextFormat = New StringFormat(StringFormatFlags.DirectionVertical) With {
                .Alignment = StringAlignment.Far,
                .LineAlignment = StringAlignment.Far
            }
            .Grp.DrawString("ぞうきん",
                            New Font("ＭＳ ゴシック", 6.0!, FontStyle.Bold),
                            New SolidBrush(Color.FromArgb(160, Color.Black)), 31, 63, TextFormat)
        End With

        ' 32 by 68: the cloth interior plus 4 px, so the 3 px wave below Space fits.
        With GrpPage(PartsNo.Stain)
            .Bmp = New Bitmap(GrpPage(PartsNo.Floorcloth).Bmp.Width - 2, _
                              GrpPage(PartsNo.Floorcloth).Bmp.Height - 2 + 4)
            .Grp = Graphics.FromImage(.Bmp)

            ' A closed shape: a straight top edge, then a curve through five points alternating
            ' between Space and Space+3, which makes a wavy lower wet edge.
            Route = New GraphicsPath
            Bezier = New Point() {New Point(0, Space), New Point(7, Space + 3), New Point(15, Space), _
                                  New Point(23, Space + 3), New Point(31, Space)}
            With Route
                .AddLine(31, 0, 0, 0)
                .AddCurve(Bezier, 1.0!)
                .CloseFigure()
            End With
            .Grp.FillPath(New Drawing2D.LinearGradientBrush(New Point(0, 0), _
                                                            New Point(.Bmp.Size), _
                                                            Color.FromArgb(80, Color.LightBlue), _
                                                            Color.FromArgb(80, Color.Aqua)), _
                          Route)
            .Grp.DrawPath(New Pen(Color.FromArgb(80, Color.Blue)), Route)
        End With

        ' Scratch page for Draw: a copy of the clean cloth, clipped to its interior inset by 1 px
        ' (32 by 64), so the stain drawn over it never covers the outline.
        With GrpPage(PartsNo.Working)
            .Bmp = CType(GrpPage(PartsNo.Floorcloth).Bmp.Clone(), Bitmap)
            .Grp = Graphics.FromImage(.Bmp)
            .Grp.SetClip(New Rectangle(New Point(1, 1), _
                                       GrpPage(PartsNo.Floorcloth).Bmp.Size - New Size(2, 2)))
        End With

        ' Drop1 is a teardrop whose tip reaches the top row; Drop2 begins its outline 6 px lower
        ' with a rounded top, and Behaving switches a drop to it once it falls faster.
        For PartsIdx As PartsNo = PartsNo.Drop1 To PartsNo.Drop2
            With GrpPage(PartsIdx)
                .Bmp = New Bitmap(15, 23)
                .Grp = Graphics.FromImage(.Bmp)
                With Path
                    .Reset()
                    If PartsIdx = PartsNo.Drop1 Then
                        .AddBezier(New Point(7, 0), New Point(7, 9 - 3), New Point(0, 12 - 3), New Point(0, 18 - 3))
                    Else
                        .AddBezier(New Point(7, 9 - 3), New Point(5, 9 - 3), New Point(0, 12 - 3), New Point(0, 18 - 3))
                    End If
                    .AddBezier(New Point(0, 18 - 3), New Point(0, 22 - 3), New Point(3, 25 - 3), New Point(7, 25 - 3))
                    .AddBezier(New Point(7, 25 - 3), New Point(11, 25 - 3), New Point(14, 22 - 3), New Point(14, 18 - 3))
                    If PartsIdx = PartsNo.Drop1 Then
                        .AddBezier(New Point(14, 18 - 3), New Point(14, 12 - 3), New Point(7, 9 - 3), New Point(7, 3 - 3))
                    Else
                        .AddBezier(New Point(14, 18 - 3), New Point(14, 12 - 3), New Point(9, 9 - 3), New Point(7, 9 - 3))
                    End If
                End With

                .Grp.FillPath(New SolidBrush(Color.FromArgb(Soup.HotWaterColor)), Path)
                .Grp.DrawPath(New Pen(Color.LightBlue), Path)
                .Grp.DrawArc(New Pen(Color.White, 3.0!), 3, 12 - 3, 10, 12, 180, 70)              'Fig．01
            End With
        Next PartsIdx

        Path.Dispose()
    End Sub

    Public Property Status() As StatusNo
        Get
            Return _Status
        End Get
        Set(ByVal Value As StatusNo)
            _Status = Value
        End Set
    End Property
    ''' <summary>
    ''' A value larger than the current Water spawns a drop through NewDrop before it is stored; any
    ''' set, even an equal or smaller value, restarts the swing.
    ''' </summary>
    Public Property Overflow As Integer
        Get
            Return FCloth.Water
        End Get
        Set(ByVal Value As Integer)
            If FCloth.Water < Value Then NewDrop()
            FCloth.Water = Value
            FCloth.SwingFlag = True
        End Set
    End Property

    ''' <summary>
    ''' In Regular status a Drop1 is added only when the list is empty or the newest drop has
    ''' already become Drop2, so new drops never pile up at the start point. The drop is centred on
    ''' ScreenData.Table.X (15 px sprite, so offset 7). Preview status replaces the list with the
    ''' two fixed drops that Draw's Preview case reads, and any other status does nothing.
    ''' </summary>
    Public Sub NewDrop()
        Dim Flag As Boolean

        Select Case _Status
            Case StatusNo.Regular
                If DropList.Count = 0 Then
                    Flag = True
                Else
                    With DropList(DropList.Count - 1)
                        If .Type = PartsNo.Drop2 Then Flag = True
                    End With
                End If

                If Flag = True Then DropList.Add(New DropParameter(ScreenData.Table.X - GrpPage(PartsNo.Drop1).Bmp.Width \ 2, ScreenData.Table.Y, PartsNo.Drop1))
            Case StatusNo.Preview
                With DropList
                    .Clear()
                    .Add(New DropParameter(34, 233, PartsNo.Drop1))
                    .Add(New DropParameter(49, 233, PartsNo.Drop2))
                End With
        End Select
    End Sub
    Public Sub Drop_Clear()
        DropList.Clear()
    End Sub
    Public Sub Behaving()
        ' Runs once per tick, and only in Regular status.
        If _Status = StatusNo.Regular Then
            If FCloth.Water > 0 Then
                ' Moves 2 px per tick toward StopPos.Y and snaps once 2 px or less remain, so it
                ' never overshoots; a gap of 7 px takes three 2 px moves and then a 1 px snap.
                If Abs(FCloth.Position.Y - FCloth.StopPos.Y) > 2 Then
                    FCloth.Position.Y += 2 * Sign(FCloth.StopPos.Y - FCloth.Position.Y)
                Else
                    FCloth.Position.Y = FCloth.StopPos.Y
                End If
            End If

            If FCloth.SwingFlag Then
                ' Swing cycles from 0 to 15 and stops on 4, where Draw's angle is 0, so the cloth
                ' comes to rest upright. The first swing from 0 is only 1, 2, 3, 4; later swings
                ' run a full 16-tick cycle from 4 back to 4.
                FCloth.Swing = (FCloth.Swing + 1) Mod (SwingCount * 2)
                If FCloth.Swing = 4 Then FCloth.SwingFlag = False
            End If

            ' Walks backward so that RemoveAt does not shift drops that have not been visited yet.
            For DropIdx As Integer = DropList.Count - 1 To 0 Step -1
                ' Items in the list are structure copies, so the drop is changed in a local and
                ' then written back.
                Dim Drop As DropParameter = DropList(DropIdx)
                With Drop
                    ' Speed grows by 2 each tick, so successive falls are s, s+2, s+4 and so on;
                    ' once Speed passes 4, a Drop1 switches to the Drop2 sprite.
                    .Position.Y += .Speed : .Speed += 2
                    If .Speed > 4 AndAlso .Type = PartsNo.Drop1 Then .Type = PartsNo.Drop2
                End With
                DropList(DropIdx) = Drop
                With DropList(DropIdx)
                    ' A drop is removed once its top edge passes the bottom of the client area.
                    If .Position.Y > ScreenData.Client.Height Then DropList.RemoveAt(DropIdx)
                End With
            Next DropIdx
        End If
    End Sub

    ''' <summary>
    ''' In Regular status the puddle and the rotated cloth are drawn only while Water is above 0,
    ''' but the drops are drawn either way.
    ''' </summary>
    Public Sub Draw(ByVal Grp As Graphics)
        Dim Angle As Integer, Path As GraphicsPath

        Select Case _Status
            Case StatusNo.Regular
                If FCloth.Water > 0 Then
                    Path = New GraphicsPath
                    With Path
                        ' The puddle: an arc near the table point, a line out to the client's
                        ' right edge, then closed back to the arc.
                        .AddArc(ScreenData.Table.X - 2, ScreenData.Table.Y - 8, 15 - 3, 10 - 2, 135, 135)
                        .AddLine(ScreenData.Client.Width, ScreenData.Table.Y - 8, ScreenData.Client.Width, ScreenData.Table.Y - 1)
                        .CloseFigure()
                    End With
                    Dim PuddleBrush As New SolidBrush(Color.FromArgb(Soup.HotWaterColor))
                    With Grp
                        .FillPath(PuddleBrush, Path)
                        .DrawPath(Pens.LightBlue, Path)
                    End With
                    PuddleBrush.Dispose()
                    Path.Dispose()

                    With GrpPage(PartsNo.Working).Grp
                        ' The clean cloth is repainted first each frame so that the previous
                        ' frame's stain does not stay on the page.
                        .DrawImage(GrpPage(PartsNo.Floorcloth).Bmp, 0, 0)
                        ' The wavy wet edge starts at row 1 and moves down 1 px per 128 of Water;
                        ' Water 1024 puts the stain at y -55, 8 px lower.
                        .DrawImage(GrpPage(PartsNo.Stain).Bmp, 1, -Space + 1 + FCloth.Water \ 128)

                        ' Swing 0..15 folds into Angle 0..8..1, and the rotation is -20 + 5*Angle
                        ' degrees: Swing 0 gives -20, 4 gives 0 and 8 gives +20.
                        If FCloth.Swing < SwingCount Then Angle = FCloth.Swing Else Angle = SwingCount * 2 - FCloth.Swing
                        ' The cloth is rotated about FCloth.Position and drawn centred on it
                        ' horizontally, with its bottom edge Space px above that point;
                        ' ResetTransform then gives the caller's Graphics back untransformed.
                        Grp.TranslateTransform(FCloth.Position.X, FCloth.Position.Y)
                        Grp.RotateTransform(-SwingAngle \ 2 + (SwingAngle \ SwingCount) * Angle)
                        Grp.DrawImage(GrpPage(PartsNo.Working).Bmp, -GrpPage(PartsNo.Floorcloth).Bmp.Width \ 2, -GrpPage(PartsNo.Floorcloth).Bmp.Height - Floorcloth.Space)
                        Grp.ResetTransform()
                    End With
                End If

                For DropIdx As Integer = 0 To DropList.Count - 1
                    With DropList(DropIdx)
                        Grp.DrawImage(GrpPage(.Type).Bmp, .Position)
                    End With
                Next DropIdx
            Case StatusNo.Preview
                ' Draws fixed sprites at y 233 and reads DropList(0) and DropList(1), so NewDrop
                ' must have run in Preview status first.
                Grp.DrawImage(GrpPage(PartsNo.Floorcloth).Bmp, 0, 233)
                Grp.DrawImage(GrpPage(PartsNo.Stain).Bmp, 1, 233 + 1)
                Grp.DrawImage(GrpPage(DropList(0).Type).Bmp, DropList(0).Position)
                Grp.DrawImage(GrpPage(DropList(1).Type).Bmp, DropList(1).Position)
        End Select
    End Sub
    ''' <summary>
    ''' Index is a PartsNo value; the Length slot has no bitmap and is skipped. Passing True keeps
    ''' the image on the clipboard after the program exits.
    ''' </summary>
    Public Sub Preview_ToClipboard(ByVal Index As Byte)
        If GrpPage(Index).Bmp IsNot Nothing Then
            Clipboard.SetDataObject(GrpPage(Index).Bmp, True)
        End If
    End Sub
End Class
