' Simulates a set of seven noodle strands that are grabbed, released and taken in, and draws each
' as a scrolling strip of its own wavy bitmap. Noodles owns the strands plus a Soup and a
' Thermometer. Its Behaving advances a Nothing/Hasamu/Otiru cycle from the soup's status. Its Move
' passes one shared force to every Noodle, whose own Move trades length with the soup quantity and
' the mouth quantity passed by reference. Each Noodle tracks a visible span from Under up to Top,
' and when the two meet it returns to Nothing, which is what lets PutAway end the cycle.
Imports System.Drawing.Drawing2D

Public Class Noodles
    'Noodlesクラス
    Public Enum StatusNo As Byte
        'ラーメン全体の状態を分ける
        [Nothing]
        Hasamu
        Otiru
    End Enum

    ''' <summary>
    ''' Seven slots, indices 0 to 6; Catched, LaneShuffle, the wrapping indexer and the 7-wide strip
    ''' in Preview_ToClipboard all rely on this length.
    ''' </summary>
    Public Elements(6) As Noodle
    Public mySoup As Soup
    Public myThermometer As Thermometer
    Private _Status As Noodles.StatusNo

    Public Sub New()
        For n As Byte = 0 To Elements.Length - 1
            Elements(n) = New Noodle
            ' Lanes start equal to the array index, so together they are a permutation of 0..6;
            ' LaneShuffle only swaps lanes, which keeps that true.
            Elements(n).Lane = n
        Next
        mySoup = New Soup
        myThermometer = New Thermometer
    End Sub

    Public Sub Initialize()
        For n As Byte = 0 To Elements.Length - 1
            Elements(n).Status = Noodle.StatusNo.Nothing
        Next
        mySoup.Initialize()
        myThermometer.Initialize()
    End Sub

    Public Property Status() As Noodles.StatusNo
        Get
            Return Me._Status
        End Get
        Set(ByVal Value As Noodles.StatusNo)
            Me._Status = Value
        End Set
    End Property

    Public ReadOnly Property GetNoodles() As Noodle()
        Get
            Return Me.Elements
        End Get
    End Property

    Default Public Property GetElement(ByVal Index As Byte) As Noodle
        Get
            ' The index wraps modulo the element count, so index 9 reads element 2 instead of
            ' throwing.
            Return Me.Elements(Index Mod Me.Elements.Length)
        End Get
        Set(ByVal Value As Noodle)
            Me.Elements(Index Mod Me.Elements.Length) = Value
        End Set
    End Property

    ''' <summary>
    ''' At most one transition happens per call. Nothing becomes Hasamu when the soup reports
    ''' Hasamu: the soup's chosen count of strands is grabbed and the thermometer is set to Dasu.
    ''' Hasamu becomes Otiru when the soup reports Hanasu. Otiru returns to Nothing only once
    ''' PutAway sees every strand at Nothing; that also sets the soup to Show and moves a Taiki or
    ''' Dasu thermometer to Simau. The soup and thermometer are stepped on every call regardless.
    ''' </summary>
    Public Sub Behaving()
        If mySoup.Status = Soup.StatusNo.Hasamu AndAlso Me._Status = Noodles.StatusNo.Nothing Then
            Me._Status = Noodles.StatusNo.Hasamu
            With mySoup.NoodleCatching
                Me.Catched(.Line, .Position)
            End With
            myThermometer.Status = Thermometer.StatusNo.Dasu
        ElseIf mySoup.Status = Soup.StatusNo.Hanasu AndAlso Me._Status = Noodles.StatusNo.Hasamu Then
            Me._Status = Noodles.StatusNo.Otiru
        ElseIf Me._Status = Noodles.StatusNo.Otiru AndAlso Me.PutAway Then
            Me._Status = Noodles.StatusNo.Nothing
            mySoup.Status = Soup.StatusNo.Show
            Select Case myThermometer.Status
                Case Thermometer.StatusNo.Taiki, Thermometer.StatusNo.Dasu
                    myThermometer.Status = Thermometer.StatusNo.Simau
            End Select
        End If
        mySoup.Behaving()
        myThermometer.Behaving()
    End Sub

    ''' <summary>
    ''' True only during Otiru, and only if at least one strand is currently Kuwaeru.
    ''' </summary>
    Public Function CheckKuwaeru() As Boolean
        Dim Result As Boolean = False

        If Me._Status = Noodles.StatusNo.Otiru Then
            For Each myNoodle In Me.Elements
                If myNoodle.Status = Noodle.StatusNo.Kuwaeru Then
                    Result = True
                    Exit For
                End If
            Next
        End If

        Return (Result)
    End Function

    ''' <summary>
    ''' Never succeeds while Hasamu; otherwise it is true only when every strand is at Nothing, as
    ''' it is right after Initialize.
    ''' </summary>
    Public Function PutAway() As Boolean
        If Me._Status = Noodles.StatusNo.Hasamu Then
            Return (False)
        End If

        Dim Result As Boolean = True
        For Each myNoodle In Me.Elements
            If Not (myNoodle.Status = Noodle.StatusNo.Nothing) Then
                Result = False
                Exit For
            End If
        Next
        Return (Result)
    End Function

    ''' <summary>
    ''' Lanes are shuffled first, then the first Value strands by array index are set to Tukamu at
    ''' Position, so which lanes appear grabbed varies from grab to grab. A Value of 0 grabs none, 7
    ''' or more grabs all, and strands past Value keep their status.
    ''' </summary>
    Public Sub Catched(ByVal Value As Byte, ByVal Position As Point)
        Me.LaneShuffle()
        For n As Byte = 0 To Me.Elements.Length - 1
            With Me.Elements(n)
                If n < Value Then
                    .Status = Noodle.StatusNo.Tukamu
                    .Position = Position
                End If
            End With
        Next
    End Sub

    Private Sub LaneShuffle()
        Dim n, m As Byte
        For n = 0 To Me.Elements.Length - 1
' Int(Rnd() * 7) gives 0..6. A draw equal to n is repeated because the XOR swap below would zero
' the lane when both sides are the same element (x Xor x = 0).
Another_Rnd:    m = Int(Rnd() * Me.Elements.Length)
            '被っているなら再抽選(自分自身をさしているなら再抽選)
            If n = m Then GoTo Another_Rnd
            'XOR使っちゃうぜ！
            Me.Elements(n).Lane = Me.Elements(n).Lane Xor (Me.Elements(m).Lane)
            ' After the first XOR, slot n holds a Xor b, so this line gives m the original a and
            ' the next line gives n the original b.
            Me.Elements(m).Lane = Me.Elements(n).Lane Xor (Me.Elements(m).Lane)
            Me.Elements(n).Lane = Me.Elements(n).Lane Xor (Me.Elements(m).Lane)
        Next

    End Sub

    ''' <summary>
    ''' During Otiru a Tukamu strand is first switched to Hanasu, then moved against the soup and
    ''' mouth quantities, then its Behaving picks the next status from its new Top. MouthQuantity is
    ''' shared by reference across all strands, so room used by one strand limits the strands after
    ''' it.
    ''' </summary>
    Public Sub Move(ByVal MoveForce As Integer, ByRef MouthQuantity As HumanBody.MouthPalameter)
        '全麺を平等に動かすので迂回
        For Each myNoodle In Me.Elements
            With myNoodle
                '利き麺判定
                If .Status = Noodle.StatusNo.Tukamu AndAlso Me._Status = Noodles.StatusNo.Otiru Then
                    .Status = Noodle.StatusNo.Hanasu
                End If

                '落下状態を維持
                With Me.mySoup
                    myNoodle.Move(MoveForce, .Quantity, MouthQuantity)
                End With

                '行動決定
                .Behaving()
            End With
        Next

        '温度の変化
        If Me._Status = Noodles.StatusNo.Hasamu AndAlso Me.Elements(0).GetTop() > 116 Then
            ' While Hasamu and strand 0's Top is above 116, Thermo drops by the force's size in
            ' either direction; for example, a force of -6 lowers it by 6.
            Me.myThermometer.Thermo -= Math.Abs(MoveForce)
        End If

    End Sub

    Public Sub Draw(ByVal Grp As Graphics)
        For n As Byte = 0 To Me.Elements.Length - 1
            Me.Elements(n).Draw(Grp)
        Next
    End Sub

    Public Sub Preview()
        '短縮系（絵になってれば問題なぁし）
        Dim n As Byte

        ' Strands sit side by side 16 pixels apart in Preview status, where Draw paints the whole
        ' bitmap at Position.
        For n = 0 To Me.Elements.Length - 1
            With Me.Elements(n)
                .Status = Noodle.StatusNo.Preview
                .Position = New Point(n * 16, 0)
            End With
        Next
    End Sub

    ''' <summary>
    ''' Each strand's bitmap is round-tripped through the clipboard and pasted into one strip at
    ''' 15-pixel steps, which matches the bitmap width of 15, so the strips abut. At the end the
    ''' finished strip replaces the clipboard contents.
    ''' </summary>
    Public Sub Preview_ToClipboard()
        'ラインFFが空っぽという前提
        Elements(0).Preview_ToClipboard()

        Dim Clip As Bitmap = CType(Clipboard.GetImage, Bitmap)
        ' The width assumes seven strands.
        Dim ClipBox As New Bitmap(Clip.Width * 7, Clip.Height)
        Dim gra As Graphics = Graphics.FromImage(ClipBox)

        '麺を描画
        For n As Byte = 0 To Elements.Length - 1
            If n > 0 Then
                Elements(n).Preview_ToClipboard()
                Clip = CType(Clipboard.GetImage, Bitmap)
            End If
            gra.DrawImage(Clip, n * 15, 0)
            ' Each fetched image, including the one read before the loop, is disposed once it has
            ' been drawn.
            Clip.Dispose()
        Next

        Clipboard.SetImage(ClipBox)
        gra.Dispose()
        ClipBox.Dispose()
    End Sub

End Class


''' <summary>
''' One strand: a random wavy bitmap, a status, a lane offset, and a visible span between Under and
''' Top in pixels, whose difference is how many bitmap rows are drawn.
''' </summary>
Public Class Noodle
    '座標計算に整数を使う変数はInteger
    Public Const Gravity As Integer = -8
    Public Const MouthTop As Integer = 288		'歯の根本から麺が切れます
    ''' <summary>
    ''' A released strand's Top must fall within MouthUnder..MouthTop (240..288) for Behaving to
    ''' pick Kuwaeru.
    ''' </summary>
    Public Const MouthUnder As Integer = 240	'歯の先端まで麺が来ます

    Public Enum StatusNo As Byte
        [Nothing]   '表示なし
        Preview     'プレビューモード
        Tukamu      '掴まれている状態
        Hanasu      '開放された状態
        Kuwaeru     '口に入る状態
        Modoru      '元居たラインに戻る状態
    End Enum

    Private Structure GraphicPage
        '絵を持たせる
        Public Bmp As Bitmap
        Public Grp As Graphics
    End Structure

    Private _Status As Noodle.StatusNo
    Private _Position As Point			'左上の座標
    Private _Lane As Byte				'レーン位置
    Private Parent As Noodles			'親オブジェクトを記録しておく
    Private GrpPage As Noodle.GraphicPage

    Private Top, Under As Integer		'絵が見える位置(最上位と最下位)
    Private ScrollPosition As Integer	'下に余分とっておく(timesの結果の4倍)
    Private Connect As Boolean			'シープの下と繋がっているか

    Public Sub New()
        Me.Make()
    End Sub

    ''' <summary>
    ''' Each of the 632 rows holds a 5-pixel band starting at column 5 + X, with X = 5·sin((base +
    ''' row) × period / 180 × π) rounded into -5..5, so the band spans columns 0 to 14 at most and
    ''' stays inside the 15-pixel width. For each strand, base is a multiple of 10 from 0 to 350 and
    ''' period is an even number from 2 to 12.
    ''' </summary>
    Private Sub Make()
        Randomize()
        GrpPage.Bmp = New Bitmap(15, 632)
        GrpPage.Grp = Graphics.FromImage(GrpPage.Bmp)

        '太さをランダムに設定する
        Dim myNoodleBase As Integer = Int(Rnd() * 36) * 10
        Dim NoodleTime As Integer = Int(Rnd() * 6 + 1) * 2

        Dim X As Integer
        Dim n As Byte
        For Term = 0 To GrpPage.Bmp.Height - 1
            X = 5 * Math.Sin((myNoodleBase + Term) * NoodleTime / 180 * Math.PI)
            For n = 0 To 4
                GrpPage.Bmp.SetPixel(5 + X + n, Term, Color.FromArgb(Choose(1 + n, -35, -128, -2368622, -2368622, -2368732)))
            Next n
        Next Term
    End Sub

    '関連付けたオブジェクトと特性記録

    '状態変更には副作用を加えるのです。
    '状態変化に応じて伴う出来事というものが人にはあるのです。

    Public Property Status() As Noodle.StatusNo
        Get
            Return Me._Status
        End Get
        Set(ByVal Value As Noodle.StatusNo)
            ' Only this setter resets state: entering Tukamu collapses the span to Top 0, Under 0
            ' and sets Connect. Behaving and Move write _Status directly and skip this reset.
            Me._Status = Value

            '掴まれた時の初期化
            If Me._Status = Noodle.StatusNo.Tukamu Then
                Me.Top = 0
                Me.Under = 0
                Me.Connect = True
            End If
        End Set
    End Property

    Public Property Position() As Point
        Get
            Return Me._Position
        End Get
        Set(ByVal Value As Point)
            Me._Position = Value
        End Set
    End Property

    Public Property Lane() As Byte
        Get
            Return Me._Lane
        End Get
        Set(ByVal Value As Byte)
            Me._Lane = Value
        End Set
    End Property

    Public Function GetTop() As Integer
        Return (Me.Top)
    End Function

    ''' <summary>
    ''' Hanasu resolves at once: a Top within 240..288 inclusive gives Kuwaeru, anything else gives
    ''' Modoru (Top 260 gives Kuwaeru, Top 300 gives Modoru). Kuwaeru lasts until Top drops below
    ''' 240. Only Move sets Nothing.
    ''' </summary>
    Public Sub Behaving()
        '行動決定です
        Select Case Me._Status
            Case Noodle.StatusNo.Tukamu
            Case Noodle.StatusNo.Hanasu
                Me._Status = If(Me.Top > Noodle.MouthTop OrElse Me.Top < Noodle.MouthUnder, Noodle.StatusNo.Modoru, Noodle.StatusNo.Kuwaeru)
            Case Noodle.StatusNo.Kuwaeru
                '入り切ったかどうか
                If Me.Top < Noodle.MouthUnder Then
                    Me._Status = Noodle.StatusNo.Modoru
                End If
            Case Noodle.StatusNo.Modoru
            Case Noodle.StatusNo.Nothing, Noodle.StatusNo.Preview
        End Select
    End Sub

    ''' <summary>
    ''' A step size is chosen from the status, and the whole span shifts by it. The span is then
    ''' trimmed at the mouth (only while Kuwaeru) and at Under, moving the trimmed length into
    ''' MouthQuantity.Front or in and out of SoupQuantity.Value.
    ''' </summary>
    Public Sub Move(ByVal MoveForce As Integer, ByRef SoupQuantity As Soup.QuantityParameter, _
        ByRef MouthQuantity As HumanBody.MouthPalameter)
        '移動量を決める
        Dim Power As Integer
        Select Case Me._Status
            Case Noodle.StatusNo.Tukamu	'掴まれている時は移動量のまま動かせます
                Power = MoveForce
            Case Noodle.StatusNo.Kuwaeru	'口に入る時は一定で
                ' A forward force is capped by the room left, CapacityMax minus GetTotal; for
                ' example, room 3 and force 10 give 3. A backward force passes through unchanged,
                ' and zero force still pulls by -4.
                If MoveForce > 0 Then
                    '一杯制限をつける
                    Dim amari As Integer = HumanBody.CapacityMax - MouthQuantity.GetTotal()
                    Power = CInt(IIf(MoveForce < amari, MoveForce, amari))
                ElseIf MoveForce < 0 Then
                    Power = MoveForce
                Else
                    Power = -4
                End If
            Case Noodle.StatusNo.Modoru	'入り切ったら戻る
                ' The span falls by Gravity (8 per step) while Top is above SoupQuantity.Percent;
                ' otherwise it moves by -Top to land exactly on 0.
                Power = CInt(IIf(Me.Top > SoupQuantity.Percent, Gravity, -Me.Top))
            Case Else
                Power = 0
        End Select
        ' A zero step, such as any other status or a capped push with no room left, skips all
        ' trimming below.
        If Power = 0 Then Exit Sub

        '動かそう
        Me.Top += Power
        Me.Under += Power

        '口に入る時は容量を減らす
        If Me._Status = Noodle.StatusNo.Kuwaeru AndAlso Me.Top <> Noodle.MouthTop Then
            Dim Amount As Integer
            ' Above MouthTop, the part over 288 goes into the mouth, and only the part still above
            ' Under counts: Top 300 with Under 100 gives 12, and Top returns to 288. Below it, the
            ' shortfall is taken back out of Front but never more than Front holds: Top 280 with
            ' Front 5 gives -5, leaving Front 0 and Top 285.
            If Me.Top > Noodle.MouthTop Then
                Amount = Me.Top - (IIf(Me.Under > Noodle.MouthTop, Me.Under, Noodle.MouthTop))
            Else
                Amount = Me.Top - Noodle.MouthTop
                Amount = CInt(IIf(Amount > -MouthQuantity.Front, Amount, -MouthQuantity.Front))
            End If

            MouthQuantity.Front += Amount
            Me.Top -= Amount
            ' The texture offset moves by the same amount so the strand appears to slide; adding
            ' 360 before Mod keeps the offset in 0..359 for amounts down to -360.
            Me.ScrollPosition = (Me.ScrollPosition + Amount + 360) Mod 360

        End If

        ' A positive Under is pulled toward 0 only while Connect, by at most SoupQuantity.Value,
        ' and Value drops by the same amount. A negative Under is raised to 0, or to Top if Top is
        ' negative, and the difference is added back to Value; for example, Under -8 with Top 20
        ' adds 8 to Value and leaves Under 0.
        If Me.Under <> 0 Then
            Dim Amount As Integer
            If Me.Under > 0 Then
                If Me.Connect Then
                    Amount = CInt(IIf(Me.Under < SoupQuantity.Value, Me.Under, SoupQuantity.Value))
                Else
                    Amount = 0
                End If
            Else
                Amount = Me.Under - (IIf(Me.Top < 0, Me.Top, 0))
            End If

            SoupQuantity.Value -= Amount
            Me.Under -= Amount
        End If

        ' Connect clears once Under is still above 0 after trimming, so later steps take nothing
        ' from the soup until Under is back at or below 0.
        If Me.Under > 0 AndAlso Me.Connect = True Then
            Me.Connect = False
        ElseIf Me.Under <= 0 AndAlso Me.Connect = False Then
            Me.Connect = True
        End If

        ' Equal Top and Under means zero visible length, and this Nothing is the state
        ' Noodles.PutAway waits for.
        If Me.Top = Me.Under Then
            Me._Status = Noodle.StatusNo.Nothing
        End If
    End Sub

    ''' <summary>
    ''' Draws bitmap rows ScrollPosition to ScrollPosition + (Top − Under) with their top edge Top
    ''' pixels above Position.Y, shifted right 8 pixels per lane.
    ''' </summary>
    Public Sub Draw(ByVal Grp As Graphics)
        '麺を描画
        Select Case Me._Status
            Case Noodle.StatusNo.Tukamu, Noodle.StatusNo.Kuwaeru, Noodle.StatusNo.Modoru
                Grp.DrawImage(GrpPage.Bmp, _
                    Me._Position.X + Me._Lane * 8, _
                    Me._Position.Y - Me.Top, _
                    New Rectangle(0, Me.ScrollPosition, GrpPage.Bmp.Size.Width, Me.Top - Me.Under), _
                    GraphicsUnit.Pixel)
            Case Noodle.StatusNo.Preview
                Grp.DrawImage(GrpPage.Bmp, Me._Position)
        End Select
    End Sub

    Public Sub Preview_ToClipboard()
        '麺を描画してクリップボードへ
        If Me.GrpPage.Bmp Is Nothing Then Exit Sub
        ' Passing True keeps the bitmap on the clipboard after the application exits.
        Clipboard.SetDataObject(Me.GrpPage.Bmp, True)
    End Sub

    ''' <summary>
    ''' Builds a fixed-width one-line debug string with status padded or cut to 7 characters and
    ''' Top, span length and Under right-aligned in 3, for example "Kuwaeru:L3 / T260&lt;
    ''' 60&gt;U200=True  / SP= 12".
    ''' </summary>
    Public Function OutputParameter() As String
        '状態を返す
        'ヘッダーの文字列作成
        Return (LSet(Me._Status.ToString, 7) & _
                    ":L" & Me._Lane.ToString & _
                    " / T" & RSet(Me.Top.ToString, 3) & _
                    "<" & RSet(CStr(Me.Top - Me.Under), 3) & _
                    ">U" & RSet(Me.Under.ToString, 3) & "=" & LSet(Me.Connect.ToString, 5) & _
                    " / SP=" & RSet(Me.ScrollPosition.ToString, 3))
    End Function
End Class
