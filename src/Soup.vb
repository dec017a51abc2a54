''' <summary>
''' Models the liquid in a cup: how much water it holds, its color as it turns from hot water into
''' soup, and a mouse press that grabs noodles at some depth. Callers set InHotWater, and Behaving
''' pours it into the cup. Any excess, or all of it when the cup is not shown, is added to
''' myFloorcloth's Overflow. Behaving also raises the one-shot SteamFlag and recomputes the fill
''' color when needed. Initialize sets ProgressChange so that the next Behaving computes NowColor.
''' Action turns a press inside the liquid into Hasamu and the release into Hanasu, and Draw fills
''' the liquid shape that GetHalfWidth defines.
''' </summary>
Public Class Soup
    Public myFloorcloth As Floorcloth

    ''' <summary>
    ''' The amount is counted in units, and Soup1LineValue units make one pixel of depth. Percent is
    ''' that depth rounded up, and Max is the highest amount ever reached.
    ''' </summary>
    Public Structure QuantityParameter
        Private _Value As Integer
        ''' <summary>
        ''' Returns the part above QuantityMax, or 0 otherwise, since Return Nothing gives 0 for an
        ''' Integer. Example: at 7400, flowing 100 leaves 7424 and returns 76.
        ''' </summary>
        Public Function flow(ByVal fValue As Integer) As Integer
            _Value += fValue
            If _Value > QuantityMax Then
                Dim OvValue As Integer = _Value - QuantityMax
                _Value = QuantityMax
                DataSet()
                Return OvValue
            End If

            DataSet()
            Return Nothing
        End Function

        Public Property Value() As Integer
            Get
                Return _Value
            End Get

            Set(ByVal value As Integer)
                ' Only the upper bound is clamped here.
                _Value = value
                If _Value > QuantityMax Then _Value = QuantityMax
                DataSet()
            End Set
        End Property

        Private _Percent As Byte
        Public ReadOnly Property Percent() As Byte
            Get
                Return _Percent
            End Get
        End Property
        Private Sub DataSet()
            ' Adding 0.99 before Int rounds up all but tiny fractions: 64 gives 1, 65 gives 2, and
            ' 7424 gives 116.
            _Percent = Int(_Value / Soup1LineValue + 0.99)
            ' Max is never lowered, not even when Initialize sets Value to 0.
            If _Max < _Value Then _Max = _Value
        End Sub

        Private _Max As Integer
        Public ReadOnly Property Max() As Integer
            Get
                Return _Max
            End Get
        End Property
    End Structure

    Public Structure CatchParameter
        Public Line As Byte
        Public Position As Point
    End Structure

    ''' <summary>
    ''' Draw paints only in Show, Hasamu and Hanasu, and Action reacts only to Show and Hasamu.
    ''' </summary>
    Public Enum StatusNo As Byte
        [Nothing] = 0
        Hide = 1
        Show = 2
        Hasamu = 3
        Hanasu = 4
    End Enum
    Private _Status As StatusNo
    Private _Position As Point
    Private _Quantity As QuantityParameter
    ''' <summary>
    ''' A pending amount that Behaving consumes and resets to 0.
    ''' </summary>
    Private _InHotWater As Integer
    ''' <summary>
    ''' The blend fraction used by Behaving: 0 gives HotWaterColor and 1 gives SoupColor.
    ''' </summary>
    Private _UnFreezeDry As Single
    Private _Catching As CatchParameter
    Private _SteamFlag As Boolean

    ''' <summary>
    ''' Marks NowColor as stale so that Behaving recomputes it.
    ''' </summary>
    Private ProgressChange As Boolean
    Private NowColor As Color

    Public Const Soup1LineValue As Integer = 64
    ''' <summary>
    ''' 7424 is 116 × 64, so a full cup reaches Percent 116, which matches the 116 px from
    ''' Position.Y down to the cup bottom used by Action and Draw.
    ''' </summary>
    Public Const QuantityMax As Integer = 7424
    Public Const HotWaterColor As Integer = -1358888961
    Private Const SoupColor As Integer = -7319296

    Public Sub New()
        myFloorcloth = New Floorcloth
    End Sub

    Public Sub Initialize()
        _Status = StatusNo.[Nothing]
        _UnFreezeDry = 0
        _Quantity.Value = 0
        ProgressChange = True

        myFloorcloth.Initialize()
    End Sub

    Public Property Status() As StatusNo
        Get
            Return _Status
        End Get
        Set(ByVal value As StatusNo)
            _Status = value
        End Set
    End Property

    Public Property Position() As Point
        Get
            Return _Position
        End Get
        Set(ByVal value As Point)
            _Position = value
        End Set
    End Property

    Public WriteOnly Property InHotWater() As Integer
        Set(ByVal value As Integer)
            _InHotWater = value
        End Set
    End Property

    ''' <summary>
    ''' QuantityParameter is a structure, so the getter hands out a copy. Changes made on that copy
    ''' reach this soup only if written back through the setter.
    ''' </summary>
    Public Property Quantity() As QuantityParameter
        Get
            Return _Quantity
        End Get
        Set(ByVal value As QuantityParameter)
            _Quantity = value
        End Set
    End Property

    Public Property UnFreezeDryProgress() As Single
        Get
            Return _UnFreezeDry
        End Get
        Set(ByVal value As Single)
            ' An unchanged value leaves ProgressChange alone, so no color recompute is triggered.
            If _UnFreezeDry = value Then Exit Property

            _UnFreezeDry = value
            ProgressChange = True
        End Set
    End Property

    Public ReadOnly Property NoodleCatching() As CatchParameter
        Get
            Return _Catching
        End Get
    End Property

    ''' <summary>
    ''' Reading clears the flag, so each raise is reported once.
    ''' </summary>
    Public ReadOnly Property SteamFlag() As Boolean
        Get
            Dim Buf As Boolean = _SteamFlag
            _SteamFlag = False
            Return Buf
        End Get
    End Property

    Public Sub Behaving()
        If _InHotWater > 0 Then
            Dim BackUpBuf As Byte
            If _Status = StatusNo.Show Then
                BackUpBuf = _Quantity.Percent
                ' BackUpBuf is the depth before the pour. Steam is raised when liquid first
                ' appears (0 to above 0) or when the depth reaches 100 px from below.
                myFloorcloth.Overflow += _Quantity.flow(_InHotWater)
                If (BackUpBuf = 0 AndAlso _Quantity.Percent > 0) OrElse _
                    (BackUpBuf < 100 AndAlso _Quantity.Percent > 99) Then _
                        _SteamFlag = True
            ElseIf _InHotWater > 0 Then
                ' When the cup is not shown, the whole pour counts as spill.
                myFloorcloth.Overflow += _InHotWater
            End If
            ' Reset so that each amount is poured only once.
            _InHotWater = 0
        End If

        If ProgressChange Then
            NowColor = Color.FromArgb(HotWaterColor)
            ' A per-channel linear blend: channel = hot − (hot − soup) × fraction. So 0 gives
            ' HotWaterColor, 1 gives SoupColor, and 0.5 lands midway.
            NowColor = Color.FromArgb(NowColor.A - (CInt(NowColor.A) - Color.FromArgb(SoupColor).A) * _UnFreezeDry, _
                                                   NowColor.R - (CInt(NowColor.R) - Color.FromArgb(SoupColor).R) * _UnFreezeDry, _
                                                   NowColor.G - (CInt(NowColor.G) - Color.FromArgb(SoupColor).G) * _UnFreezeDry, _
                                                   NowColor.B - (CInt(NowColor.B) - Color.FromArgb(SoupColor).B) * _UnFreezeDry)
            ProgressChange = False
        End If

        ' The floorcloth is advanced on every call, whether or not water was poured.
        myFloorcloth.Behaving()
    End Sub

    Public Sub Action()
        Select Case _Status
            Case StatusNo.Show
                If CommonInfo.MouseData.LeftButton(Mouse.ButtomKey.Noodle) Then
                    Dim MousePos As Point = CommonInfo.MouseData(Mouse.PositionKey.Noodle)
                    ' A press counts only while there is soup, between its surface and the cup
                    ' bottom, and within the cup's half width of the screen center.
                    If _Quantity.Percent > 0 AndAlso MousePos.Y >= _Position.Y + 116 - _Quantity.Percent AndAlso _
                        MousePos.Y <= _Position.Y + 116 Then
                        ' The cup's half width at the press height above the bottom.
                        Dim X As Byte = GetHalfWidth(_Position.Y + 116 - MousePos.Y)
                        If Math.Abs(MousePos.X - CommonInfo.ScreenData.Client.Width \ 2) <= X Then
                            _Status = StatusNo.Hasamu
                            With CommonInfo.MouseData
                                .Locked(Mouse.PositionKey.Noodle)
                                .Locked(Mouse.ButtomKey.Noodle)
                                .Cursor = Cursors.NoMoveVert
                            End With
                            CommonInfo.OpHint.Enabled = False
                            _Catching.Line = 8 - Int((MousePos.Y - (_Position.Y + 116 - _Quantity.Percent)) / (_Quantity.Percent / 7) + 0.9)
                            ' The catch point is fixed at the cup bottom, 22 px right of Position,
                            ' whatever the X of the press.
                            _Catching.Position = _Position + New Size(22, 116)
                        End If
                    End If
                End If
            Case StatusNo.Hasamu
                ' Releasing the button ends the grab.
                If Not CommonInfo.MouseData.LeftButton(Mouse.ButtomKey.Noodle) Then
                    _Status = StatusNo.Hanasu
                    CommonInfo.MouseData.Locked(Mouse.PositionKey.Noodle)
                    CommonInfo.MouseData.Cursor = Cursors.Default
                End If
        End Select
    End Sub

    ''' <summary>
    ''' The liquid rises Percent px from the inner bottom, Position.Y + 116, GetHalfWidth wide on
    ''' each side of the screen center, the X that Action measures presses from.
    ''' </summary>
    Public Sub Draw(ByVal Grp As Graphics)
        Select Case _Status
            Case StatusNo.Show, StatusNo.Hasamu, StatusNo.Hanasu
                ' Uses the same bottom and center as Action's hit test, so the drawn liquid
                ' matches the pressable area.
                Dim Bottom As Integer = _Position.Y + 116
                Dim CenterX As Integer = CommonInfo.ScreenData.Client.Width \ 2
                ' The sides widen up to depth 100 and rise straight above it, so the outline
                ' bends there.
                Dim Bend As Integer = Math.Min(_Quantity.Percent, 100)
                ' When Percent is 100 or less, Bend equals Percent, the second and third points
                ' coincide on each side, and the shape is a trapezoid.
                Dim Outline() As Point = {New Point(CenterX - GetHalfWidth(0), Bottom), _
                                          New Point(CenterX - GetHalfWidth(Bend), Bottom - Bend), _
                                          New Point(CenterX - GetHalfWidth(_Quantity.Percent), Bottom - _Quantity.Percent), _
                                          New Point(CenterX + GetHalfWidth(_Quantity.Percent), Bottom - _Quantity.Percent), _
                                          New Point(CenterX + GetHalfWidth(Bend), Bottom - Bend), _
                                          New Point(CenterX + GetHalfWidth(0), Bottom)}
                Grp.FillPolygon(New SolidBrush(NowColor), Outline)
        End Select
    End Sub

    ''' <summary>
    ''' A Boolean converts to −1 for True, so the first line clamps Hi: 0 or less becomes 0, 1 to
    ''' 100 is kept, and above 100 becomes 100. The half width is then 32 to 48. Example: 60 gives
    ''' 42, and 116 gives 48.
    ''' </summary>
    Public Function GetHalfWidth(ByVal Hi As Integer) As Byte
        Hi = (0 - Hi) * (Hi > 0) + (Hi > 100) * (Hi - 100)
        Return 32 + Hi \ 6
    End Function
End Class
