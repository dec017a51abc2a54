' Builds two red sprites when constructed: a small double-spiral piece, and a ring of twelve
' rotated copies of that piece. It then animates any number of added instances of either sprite on
' a caller's Graphics. Add wraps each DataCapsule in a DataPack that carries its running angle and
' scale. Each Draw call advances every pack by one step, draws it, and drops packs whose shrinking
' has ended. Status selects what Draw does, and Add and Draw switch it between Regular and Nothing
' as the list fills and empties.
Imports System.Drawing.Drawing2D

Public Class KaminariMon

    ''' <summary>
    ''' The bound comes from the Length member, so indexes run 0 to 1, one page per sprite type.
    ''' </summary>
    Private GrpPage(TypeIndex.Length - 1) As GraphicPage
    Private _Status As StatusNo
    Private DataList As New List(Of DataPack)

    Public Enum StatusNo As Byte
        [Nothing] = 0
        Preview = 1
        Regular = 2
    End Enum

    Public Enum TypeIndex As Byte
        Piece = 0
        Ring = 1
        Length = 2
    End Enum

    ''' <summary>
    ''' Caller-supplied settings for one animated sprite. Scale moves between Minimum and Maximum by
    ''' ChangeSpeed per Draw, and the angle turns by RollSpeed degrees per Draw. LoopFlag decides
    ''' whether the sprite keeps pulsing or is removed after shrinking back to Minimum.
    ''' </summary>
    Structure DataCapsule
        Public Type As TypeIndex
        Public Position As Point
        Public Minimum, Maximum As Single
        Public ChangeSpeed As Single
        Public RollSpeed As Integer
        Public LoopFlag As Boolean
        Public Sub New(ByVal TypeNo As TypeIndex, ByVal Pos As Point, ByVal Mini As Single, ByVal Max As Single, ByVal ChangeSp As Single, ByVal RollSp As Integer, ByVal LoopFlg As Boolean)
            Me.Type = TypeNo
            Me.Position = Pos
            Me.Minimum = Mini
            Me.Maximum = Max
            Me.ChangeSpeed = ChangeSp
            Me.RollSpeed = RollSp
            Me.LoopFlag = LoopFlg
        End Sub
    End Structure

    ''' <summary>
    ''' Running state for one instance. Because this is a structure, a copy read from DataList must
    ''' be written back for its changes to last.
    ''' </summary>
    Private Structure DataPack
        Public BaseData As DataCapsule
        Public Angle As Integer
        Public CopyScale As Single
        Public Sub New(ByVal Data As DataCapsule)
            Me.BaseData = Data
            Me.Angle = 0
            Me.CopyScale = BaseData.Minimum
        End Sub
    End Structure

    Private Structure GraphicPage
        Public Bmp As Bitmap
        Public Grp As Graphics
        Public Center As Point
    End Structure

    Public Sub New()
        Make()
    End Sub

    Private Sub Make()

        Const Scale As Byte = 3

        ' Each point after the first is an offset from the one before it. The loop below turns
        ' them into absolute corners: (4,4), (2,4), (2,2), (6,2) ... (16,0), (10,0), (10,4),
        ' (14,4), (14,2), (12,2). That gives two squared spirals that fit inside 17 by 7 pixels.
        Dim Points(15) As Point
        Points(0) = New Point(4, 4)
        Points(1) = New Point(-2, 0)
        Points(2) = New Point(0, -2)
        Points(3) = New Point(4, 0)
        Points(4) = New Point(0, 4)
        Points(5) = New Point(-6, 0)
        Points(6) = New Point(0, -6)
        Points(7) = New Point(8, 0)
        Points(8) = New Point(0, 6)
        Points(9) = New Point(8, 0)
        Points(10) = New Point(0, -6)
        Points(11) = New Point(-6, 0)
        Points(12) = New Point(0, 4)
        Points(13) = New Point(4, 0)
        Points(14) = New Point(0, -2)
        Points(15) = New Point(-2, 0)

        Dim Pixel As Byte
        Dim TmpPage As GraphicPage

        With TmpPage
            .Bmp = New Bitmap(17, 7)
            .Grp = Graphics.FromImage(.Bmp)

            For Pixel = 1 To Points.Length - 1
                Points(Pixel) += Points(Pixel - 1)
            Next

            .Grp.DrawLines(Pens.Red, Points)

            With GrpPage(TypeIndex.Piece)

                ' Each red pixel of the 17 by 7 drawing becomes a 3 by 3 block inside a 1 pixel
                ' margin. The piece is therefore 53 by 23 pixels, and its Center is (26, 11).
                .Bmp = New Bitmap((TmpPage.Bmp.Size.Width * Scale) + 2, (TmpPage.Bmp.Size.Height * Scale) + 2)
                .Grp = Graphics.FromImage(.Bmp)
                .Center = New Size(.Bmp.Size.Width \ 2, .Bmp.Size.Height \ 2)

                Dim Y, X As Byte

                For Y = 0 To TmpPage.Bmp.Size.Height - 1
                    For X = 0 To TmpPage.Bmp.Size.Width - 1
                        ' Only pixels the polyline set exactly to red are copied. X*Scale peaks at
                        ' 48, so the Byte conversions stay in range.
                        If (TmpPage.Bmp.GetPixel(X, Y).ToArgb = Color.Red.ToArgb) Then
                            .Grp.FillRectangle(Brushes.Red, 1 + CByte(X * Scale), 1 + CByte(Y * Scale), Scale, Scale)
                        End If
                    Next
                Next

            End With

            With GrpPage(TypeIndex.Ring)

                .Bmp = New Bitmap(255, 255)
                .Grp = Graphics.FromImage(.Bmp)
                .Center = New Size(.Bmp.Size.Width \ 2, .Bmp.Size.Height \ 2)

                ' Drawing is done around the bitmap's middle, (127, 127). The vertical offset uses
                ' the ring's own Center.Y, so each copy sits with its top at the upper edge. The
                ' twelve 30 degree turns then spread the copies around the rim.
                .Grp.TranslateTransform(.Center.X, .Center.Y)
                For Pixel = 0 To 11
                    .Grp.DrawImage(GrpPage(TypeIndex.Piece).Bmp, -GrpPage(TypeIndex.Piece).Center.X, -GrpPage(TypeIndex.Ring).Center.Y)
                    .Grp.RotateTransform(30.0F)
                Next
                .Grp.ResetTransform()

            End With

            ' The temporary 17 by 7 page is needed only while the piece is built.
            .Grp.Dispose()
            .Bmp.Dispose()
        End With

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
    ''' Status becomes Regular only when the list goes from empty to one item. Later adds leave any
    ''' Status set through the property unchanged.
    ''' </summary>
    Public Sub Add(ByVal Item As DataCapsule)
        DataList.Add(New DataPack(Item))
        If (DataList.Count = 1) Then
            _Status = StatusNo.Regular
        End If
    End Sub

    ''' <summary>
    ''' Status is not reset here, so a Regular object stays Regular and draws nothing until more
    ''' items arrive.
    ''' </summary>
    Public Sub Clear()
        DataList.Clear()
    End Sub


    Public Function Count() As Integer
        Return DataList.Count
    End Function

    Public Sub Draw(ByVal Grp As Graphics)

        Dim Index As Integer
        Dim Canceled As Boolean
        Dim tmp As DataPack

        Select Case _Status

            Case Is = StatusNo.Regular

                ' Walking backwards lets RemoveAt drop the current item without skipping the next
                ' one.
                For Index = DataList.Count - 1 To 0 Step -1
                    tmp = DataList(Index)

                    Canceled = False

                    ' Adding 360 keeps the angle in 0 to 359 for negative RollSpeed, as long as
                    ' RollSpeed is not below -360.
                    tmp.Angle = (tmp.Angle + tmp.BaseData.RollSpeed + 360) Mod 360
                    ' The scale bounces between its bounds. With Minimum 0, Maximum 1 and
                    ' ChangeSpeed 0.25 it goes 0.25, 0.5, 0.75, 1.0 (speed flips), 0.75 ... 0.0,
                    ' then flips again or is cancelled. It can overshoot a bound by up to one
                    ' step. A ChangeSpeed of 0 lands in the shrinking branch at once, so a
                    ' non-looping item is removed on its first Draw. The flipped speed is stored
                    ' only in the pack's copy of the capsule.
                    tmp.CopyScale += tmp.BaseData.ChangeSpeed
                    If (tmp.BaseData.ChangeSpeed > 0) Then
                        If (tmp.CopyScale >= tmp.BaseData.Maximum) Then
                            tmp.BaseData.ChangeSpeed *= -1
                        End If
                    Else
                        If (tmp.CopyScale <= tmp.BaseData.Minimum) Then
                            If (tmp.BaseData.LoopFlag) Then
                                tmp.BaseData.ChangeSpeed *= -1
                            Else
                                Canceled = True
                            End If
                        End If
                    End If

                    If (Canceled = False) Then
                        DataList(Index) = tmp

                        ' Scales under 0.001 are skipped rather than drawn.
                        If (tmp.CopyScale >= 0.001) Then
                            With Grp
                                ' The transforms run translate, then rotate, then scale, so the
                                ' sprite turns and grows about its Center placed at Position.
                                ' ResetTransform afterwards also discards any transform the caller
                                ' had set on Grp.
                                .TranslateTransform(tmp.BaseData.Position.X, tmp.BaseData.Position.Y)
                                .RotateTransform(tmp.Angle)
                                .ScaleTransform(tmp.CopyScale, tmp.CopyScale)
                                .DrawImage(GrpPage(tmp.BaseData.Type).Bmp, New Point(-GrpPage(tmp.BaseData.Type).Center.X, -GrpPage(tmp.BaseData.Type).Center.Y))
                                .ResetTransform()
                            End With
                        End If
                    Else
                        DataList.RemoveAt(Index)
                        ' Removing the last item switches Status to Nothing, so Draw does nothing
                        ' until Add sets Regular again.
                        If (DataList.Count = 0) Then
                            _Status = StatusNo.Nothing
                        End If
                    End If
                Next

            Case Is = StatusNo.Preview

                ' Both sprites are drawn unscaled at the origin, with the ring painted over the
                ' piece.
                Grp.DrawImage(GrpPage(TypeIndex.Piece).Bmp, New Point(0, 0))
                Grp.DrawImage(GrpPage(TypeIndex.Ring).Bmp, New Point(0, 0))

        End Select

    End Sub

    Public Sub Preview_ToClipboard(ByVal Index As Byte)
        ' Index must be 0 or 1; any higher value falls outside GrpPage. Passing True keeps the
        ' bitmap on the clipboard after the program exits.
        If (GrpPage(Index).Bmp IsNot Nothing) Then Clipboard.SetDataObject(GrpPage(Index).Bmp, True)
    End Sub

End Class
