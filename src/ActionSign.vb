''' <summary>
''' Keeps a keyed set of screen markers, outlined squares or circles and straight arrows, and draws
''' the enabled ones each frame. Each marker is a structure stored in a Hashtable under a string
''' key. Enabled and Blink read and change a marker through late binding, then store the changed
''' value back under its key. Draw walks the table and hands each enabled marker to SubDraw_Rect or
''' SubDraw_Arrow_Straight; for a blinking marker these return it with BlinkCounter advanced, and
''' Draw stores those returned values after the walk. GetDarkColor supplies the darker shades used
''' by blink pulses and arrow shadows.
''' </summary>
Public Class ActionSign
    Private DataList As Hashtable

    ''' <summary>
    ''' An outlined square or circle. While blinking, a smaller and darker copy is also drawn inside
    ''' the outline, and it steps with BlinkCounter.
    ''' </summary>
    Public Structure DataCapsule_Area
        Public Type As TypeNo
        Public Rect As Rectangle
        Public Color As Color
        Public Enabled As Boolean
        Public Blink As Boolean
        ''' <summary>
        ''' Kept in 0 to 15 by the Mod 16 in SubDraw_Rect. The constructors leave it at 0.
        ''' </summary>
        Public BlinkCounter As Byte

        ''' <summary>
        ''' Both constructors start the marker disabled and not blinking, so it draws nothing until
        ''' Enabled is set for its key.
        ''' </summary>
        Public Sub New(ByVal TypeValue As TypeNo, _
                         ByVal RectValue As Rectangle, _
                         ByVal ColorValue As Color)
            Type = TypeValue
            Rect = RectValue
            Color = ColorValue
            Me.Enabled = False
            Me.Blink = False
        End Sub

        Public Sub New(ByVal RectValue As Rectangle, _
                         ByVal ColorValue As Color)
            Rect = RectValue
            Color = ColorValue
            Type = TypeNo.Square
            Me.Enabled = False
            Me.Blink = False
        End Sub

        Public Enum TypeNo As Byte
            Square = 0
            Circle = 1
        End Enum
    End Structure

    ''' <summary>
    ''' A line from Anchor to Cap drawn with UserPen. While blinking, each end slides by its own
    ''' BlinkMove times BlinkCounter, and ShadowFlag adds a dark copy offset by 4 px.
    ''' </summary>
    Public Structure DataCapsule_Arrow_Straight
        Public Anchor As PointParameter
        Public Cap As PointParameter
        Public UserPen As Pen
        Public Enabled As Boolean
        Public Blink As Boolean
        Public BlinkCounter As Byte
        Public ShadowFlag As Boolean

        Public Sub New( _
            ByVal AncParam As PointParameter, _
            ByVal CapParam As PointParameter, _
            ByVal Color As Color, _
            ByVal Width As Integer, _
            ByVal AnchorType As Drawing2D.LineCap, _
            ByVal CapType As Drawing2D.LineCap, _
            ByVal Shadow As Boolean)
            Anchor = AncParam
            Cap = CapParam
            ' The pen's start and end caps decide which end of the line shows an arrow head.
            UserPen = New Pen(Color, Width)
            UserPen.StartCap = AnchorType
            UserPen.EndCap = CapType
            ShadowFlag = Shadow
            Me.Enabled = False
            Me.Blink = False
        End Sub

        ''' <summary>
        ''' With this form there is no head at the Anchor end and an arrow head at the Cap end.
        ''' </summary>
        Public Sub New(ByVal AncParam As PointParameter, _
            ByVal CapParam As PointParameter, _
            ByVal Color As Color, _
            ByVal Width As Integer, _
            ByVal Shadow As Boolean)
            Anchor = AncParam
            Cap = CapParam
            UserPen = New Pen(Color, Width)
            ShadowFlag = Shadow
            UserPen.StartCap = Drawing2D.LineCap.NoAnchor
            UserPen.EndCap = Drawing2D.LineCap.ArrowAnchor
            Me.Enabled = False
            Me.Blink = False
        End Sub

        ''' <summary>
        ''' Position is the resting point; BlinkMove is the per-step offset that
        ''' SubDraw_Arrow_Straight multiplies by the counter.
        ''' </summary>
        Public Structure PointParameter
            Public Position As Point
            Public BlinkMove As Point

            Public Sub New(ByVal Pos As Point, _
                                ByVal Move As Point)
                Position = Pos
                BlinkMove = Move
            End Sub
        End Structure
    End Structure

    Public Sub New()
        DataList = New Hashtable
    End Sub

    ''' <summary>
    ''' Hashtable.Add throws ArgumentException for a key already present, so each key holds one
    ''' marker of either kind.
    ''' </summary>
    Public Sub Add(ByVal Key As String, _
                        ByVal Item As DataCapsule_Area)
        DataList.Add(Key, Item)
    End Sub

    Public Sub Add(ByVal Key As String, _
                        ByVal Item As DataCapsule_Arrow_Straight)
        DataList.Add(Key, Item)
    End Sub

    Public Function Count() As Integer
        Return DataList.Count
    End Function

    Public Sub Clear()
        DataList.Clear()
    End Sub

    ''' <summary>
    ''' As the default property, a caller can write signs("key") = True. For a missing key the
    ''' Hashtable returns Nothing, and the late-bound member access then throws.
    ''' </summary>
    Default Public Property Enabled(ByVal Key As String) As Boolean
        Get
            Return DataList(Key).enabled
        End Get

        Set(ByVal value As Boolean)
            ' The marker is a structure, so the change made through data has to be stored back
            ' under the key below before the table sees it.
            Dim data As Object = DataList(Key)
            data.enabled = value
            ' Enabling a marker that is already blinking restarts its animation from counter 0.
            If value AndAlso data.blink Then
                data.BlinkCounter = 0
            End If
            DataList(Key) = data
        End Set
    End Property

    Public Property Blink(ByVal key As String) As Boolean
        Get
            Return DataList(key).blink
        End Get
        Set(ByVal value As Boolean)
            Dim data As Object = DataList(key)

            data.blink = value
            ' Turning blink on restarts the counter. Turning it off leaves the counter as it is,
            ' and the draw methods stop advancing it.
            If value Then data.BlinkCounter = 0
            DataList(key) = data
        End Set
    End Property

    Public Sub Draw(ByVal Grp As Graphics)
        ' Updated markers are collected in buf and written after the loop. Assigning into DataList
        ' inside the For Each would change the Hashtable during enumeration, and the enumerator
        ' would then throw.
        Dim buf As New Hashtable
        Dim Item As DictionaryEntry
        Dim ItemKey As String
        Dim ItemValue As Object
        For Each Item In DataList
            ' Disabled markers are skipped entirely, so their counters do not advance either.
            If Item.Value.Enabled Then
                ItemKey = Item.Key
                ItemValue = Nothing
                If TypeOf Item.Value Is DataCapsule_Area Then
                    ItemValue = SubDraw_Rect(Grp, Item.Value)
                ElseIf TypeOf Item.Value Is DataCapsule_Arrow_Straight Then
                    ItemValue = SubDraw_Arrow_Straight(Grp, Item.Value)
                End If
                ' Non-blinking markers come back as Nothing because they have nothing to store.
                If Not (ItemValue Is Nothing) Then buf.Add(ItemKey, ItemValue)
            End If
        Next

        For Each Item In buf
            DataList(Item.Key) = Item.Value
        Next
    End Sub

    ''' <summary>
    ''' The counter is advanced before use, so the pulse steps through 1 to 15 and then 0. Example:
    ''' at counter 3 the rectangle shrinks by 3 px on every side and the pulse color is darkened by
    ''' 48 per channel. At 0 the pulse lies on the outline in full color.
    ''' </summary>
    Private Function SubDraw_Rect(ByVal Grp As Graphics, _
                                           ByVal Item As DataCapsule_Area) As Object
        If Item.Blink Then
            Item.BlinkCounter = (Item.BlinkCounter + 1) Mod 16
            Dim RectBuf As Rectangle = Rectangle.Inflate(Item.Rect, _
                                                                                -Item.BlinkCounter, _
                                                                                -Item.BlinkCounter)
            Dim PulsePen As New Pen(GetDarkColor(Item.Color, (Item.BlinkCounter * 16)))
            Select Case Item.Type
                Case DataCapsule_Area.TypeNo.Square
                    Grp.DrawRectangle(PulsePen, RectBuf)
                Case DataCapsule_Area.TypeNo.Circle
                    Grp.DrawEllipse(PulsePen, RectBuf)
            End Select
            PulsePen.Dispose()
            ' Assigning to the function name sets the result without leaving, so the outline below
            ' is drawn in both branches.
            SubDraw_Rect = Item
        Else
            SubDraw_Rect = Nothing
        End If

        ' The full-size outline is drawn after the pulse so it stays on top wherever the two
        ' overlap.
        Dim OutlinePen As New Pen(Item.Color)
        Select Case Item.Type
            Case DataCapsule_Area.TypeNo.Square
                Grp.DrawRectangle(OutlinePen, Item.Rect)
            Case DataCapsule_Area.TypeNo.Circle
                Grp.DrawEllipse(OutlinePen, Item.Rect)
        End Select
        OutlinePen.Dispose()
    End Function

    ''' <summary>
    ''' Unlike SubDraw_Rect, this uses the counter before advancing it, so the offsets run 0 to 15
    ''' times BlinkMove. Example: with Anchor.BlinkMove (2,0) and counter 5, the anchor is drawn 10
    ''' px right of its Position.
    ''' </summary>
    Private Function SubDraw_Arrow_Straight(ByVal Grp As Graphics, _
                                            ByVal Item As DataCapsule_Arrow_Straight) As Object
        Dim anchor, cap As Point
        anchor = Item.Anchor.Position
        cap = Item.Cap.Position
        If Item.Blink Then
            anchor += New Point(Item.Anchor.BlinkMove.X * Item.BlinkCounter, _
                                      Item.Anchor.BlinkMove.Y * Item.BlinkCounter)
            cap += New Point(Item.Cap.BlinkMove.X * Item.BlinkCounter, _
                                  Item.Cap.BlinkMove.Y * Item.BlinkCounter)
            Item.BlinkCounter = (Item.BlinkCounter + 1) Mod 16

            SubDraw_Arrow_Straight = Item
        Else
            SubDraw_Arrow_Straight = Nothing
        End If

        If Item.ShadowFlag Then
            ' The shadow is drawn with a cloned pen so that recoloring it leaves UserPen
            ' unchanged. It is drawn first, 4 px right and down, so the main line covers it where
            ' they overlap.
            Dim shadowPen As Pen = Item.UserPen.Clone
            shadowPen.Color = GetDarkColor(Item.UserPen.Color, 128)
            Grp.DrawLine(shadowPen, _
                         anchor + New Point(4, 4), _
                         cap + New Point(4, 4))
            shadowPen.Dispose()
        End If

        Grp.DrawLine(Item.UserPen, anchor, cap)
    End Function

    ''' <summary>
    ''' Subtracts Value from each of R, G and B and clamps at 0. The result is built from three
    ''' channels only, so it is opaque whatever Source's alpha is. Example: (200,100,30) with 128
    ''' gives (72,0,0).
    ''' </summary>
    Private Function GetDarkColor(ByVal Source As Color, ByVal Value As Byte) As Color
        Dim buf(2) As Integer
        For bnr As Byte = 0 To 2
            ' Choose picks R, G or B by the 1-based index 1 + bnr.
            buf(bnr) = Choose(1 + bnr, Source.R, Source.G, Source.B) - Value
            If buf(bnr) < 0 Then buf(bnr) = 0
        Next

        Return Color.FromArgb(buf(0), buf(1), buf(2))
    End Function
End Class
