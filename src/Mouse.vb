' Holds the latest mouse state for several screen objects, and lets one object claim the position
' or the buttons so the others stop seeing them. Setters store position, button, wheel and cursor
' values. Readers pass their own key, and Position, LeftButton and RightButton return the real
' value only to the lock holder, to Master, or to everyone while unlocked. Locked takes a lock.
' Calling Locked again with the same key releases the position lock, and setting either button to
' False releases the button lock.
Option Strict On
Option Explicit On

Public Class Mouse

    Public Enum ButtomKey As Byte

        [Nothing] = 0

        Master = [Nothing] + 1

        Pot = Master + 1
        HotWater = Pot + 1
        Timer = HotWater + 1
        Pendulum = Timer + 1
        Cup = Pendulum + 1
        Mouth = Cup + 1
        Noodle = Mouth + 1
        Naruto = Noodle + 1

    End Enum

    ''' <summary>
    ''' Order matters here. Position and Locked compare these values with &lt; and &lt;=, so a
    ''' higher key, with Master highest, outranks the keys below it.
    ''' </summary>
    Public Enum PositionKey As Byte

        [Nothing] = 0
        Mouth = [Nothing] + 1
        Pot = Mouth + 1
        Cup = Pot + 1
        Timer = Cup + 1
        Naruto = Timer + 1
        Noodle = Naruto + 1
        Master = Noodle + 1

    End Enum

    ''' <summary>
    ''' One wheel notch in the standard Windows wheel convention.
    ''' </summary>
    Public Const WHEEL_DELTA As Integer = 120
    Private _Position As Point
    Private _LeftButton, _RightButton As Boolean
    Private _Delta As Integer
    Private _Cursor As Cursor
    Private _CursorChange As Boolean
    Private PositionLocker As PositionKey
    Private ButtonLocker As ButtomKey

    ''' <summary>
    ''' Raising the change flag makes the next poll apply the default cursor.
    ''' </summary>
    Public Sub Initialize()
        _LeftButton = False
        _RightButton = False
        _Delta = 0
        _Cursor = Cursors.Default
        _CursorChange = True
        PositionLocker = PositionKey.Nothing
        ButtonLocker = ButtomKey.Nothing
    End Sub

    ''' <summary>
    ''' With no button lock, a reader sees the position when its key is at least the locker's key.
    ''' For example, with the position locked by Naruto (5), Noodle and Master still see it, but Cup
    ''' (3) gets (-1, -1). Under a button lock, only the position locker's own key and Master see
    ''' it. (-1, -1) marks a hidden position.
    ''' </summary>
    Default Public Property Position(ByVal Name As PositionKey) As Point
        Get
            If (Me.ButtonLocker = ButtomKey.Nothing) Then
                If (Me.PositionLocker <= Name) Then
                    Return _Position
                Else
                    Return New Point(-1, -1)
                End If
            Else
                If (Me.PositionLocker = Name) OrElse (Name = PositionKey.Master) Then
                    Return _Position
                Else
                    Return New Point(-1, -1)
                End If
            End If
        End Get
        Set(ByVal Value As Point)
            _Position = Value
        End Set
    End Property

    Public Property LeftButton(ByVal Name As ButtomKey) As Boolean
        Get
            Return Me.GetButton(_LeftButton, Name)
        End Get
        Set(ByVal Value As Boolean)
            Me.SetButton(_LeftButton, Value)
        End Set
    End Property

    Public Property RightButton(ByVal Name As ButtomKey) As Boolean
        Get
            Return Me.GetButton(_RightButton, Name)
        End Get
        Set(ByVal Value As Boolean)
            Me.SetButton(_RightButton, Value)
        End Set
    End Property

    Private Function GetButton(ByVal Button As Boolean, ByVal Name As ButtomKey) As Boolean
        ' Master always reads the real state.
        If (Me.ButtonLocker = ButtomKey.Nothing) OrElse (Me.ButtonLocker = Name) OrElse (Name = ButtomKey.Master) Then
            Return Button
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' ByRef writes straight into the backing field. Releasing either button while a button lock is
    ''' held clears that lock; apart from Initialize, this is the only place a button lock ends.
    ''' </summary>
    Private Sub SetButton(ByRef Button As Boolean, ByVal Value As Boolean)
        Button = Value
        If (Me.ButtonLocker <> ButtomKey.Nothing) Then
            If (Value = False) Then
                Me.ButtonLocker = ButtomKey.Nothing
            End If
        End If
    End Sub


    ''' <summary>
    ''' Works as a toggle. A free lock, or one held by a lower key, is taken; the holder's own key
    ''' releases it; a key lower than the holder's is refused. True means the lock state changed.
    ''' </summary>
    Public Function Locked(ByVal Name As PositionKey) As Boolean
        Select Case Me.PositionLocker
            Case Is = PositionKey.Nothing, Is < Name
                Me.PositionLocker = Name
                Return True
            Case Is = Name
                Me.PositionLocker = PositionKey.Nothing
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Takes the button lock only when it is free. A second claim, even by the holder, returns
    ''' False and releases nothing.
    ''' </summary>
    Public Function Locked(ByVal Name As ButtomKey) As Boolean
        If (Me.ButtonLocker = ButtomKey.Nothing) Then
            Me.ButtonLocker = Name
            Return True
        Else
            Return False
        End If
    End Function

    Public Function GetLockersName(ByVal name As PositionKey) As Boolean
        Return (Me.PositionLocker = name)
    End Function

    Public Function GetLockersName(ByVal name As ButtomKey) As Boolean
        Return (Me.ButtonLocker = name)
    End Function

    Public Function GetLockersName() As String
        ' LSet pads or cuts each name to 8 characters so the two fields line up.
        Return "Pos:" & LSet(Me.PositionLocker.ToString, 8) & " / But:" & LSet(Me.ButtonLocker.ToString, 8)
    End Function

    ''' <summary>
    ''' Reading clears the stored wheel movement by default, so each amount is consumed once. Pass
    ''' False to look without clearing.
    ''' </summary>
    Public Property Delta(Optional ByVal Clear As Boolean = True) As Integer
        Get
            Dim Tmp As Integer = _Delta
            If (Clear) Then _Delta = 0
            Return Tmp
        End Get
        Set(ByVal Value As Integer)
            _Delta = Value
        End Set
    End Property

    ''' <summary>
    ''' Reading the cursor clears the change flag, so a consumer should check GetCursorChangeFlag
    ''' first and then read Cursor to apply it. The setter compares by reference and raises the flag
    ''' only for a different Cursor object.
    ''' </summary>
    Public Property Cursor() As Cursor
        Get
            _CursorChange = False
            Return _Cursor
        End Get
        Set(ByVal Value As Cursor)
            If (_Cursor IsNot Value) Then
                _Cursor = Value
                _CursorChange = True
            End If
        End Set
    End Property

    Public ReadOnly Property GetCursorChangeFlag() As Boolean
        Get
            Return _CursorChange
        End Get
    End Property

End Class
