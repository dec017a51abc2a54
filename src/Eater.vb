' Ties a HumanBody and chopsticks to the Cup passed in and drives that cup's noodles and naruto
' from them. Behaving steps the body, makes Mouth the cup's partner once the body reaches Susuru,
' shows the chopsticks while noodles or naruto are in Hasamu, then feeds forces to the noodles and
' naruto.
Option Strict On

Public Class Eater
    '人間
    Private BrosCup As Cup
    Public myHasi As Hasi
    Public myHuman As HumanBody

    Private Enum StatusNo As Byte
        [Nothing]
    End Enum
    Private _Status As StatusNo

    ''' <summary>
    ''' Cup is a class, so the same object is shared with its other users; ByRef doesn't change
    ''' that.
    ''' </summary>
    Public Sub New(ByRef ClassCup As Cup)
        Me.myHasi = New Hasi()
        Me.myHuman = New HumanBody()

        Me.BrosCup = ClassCup
        Me._Status = StatusNo.Nothing
    End Sub

    Public Sub Initialize()
        Me._Status = StatusNo.Nothing
        Me.myHuman.Initialize()
        Me.myHasi.Status = Hasi.StatusNo.Hide
    End Sub

    Public Sub Behaving()
        Me.myHuman.Behaving()

        'リーダーフラグに手は絡まない
        If (Me.BrosCup.Partner = Cup.Name.Nothing) AndAlso (Me.myHuman.Status = HumanBody.StatusNo.Susuru) Then
            Me.BrosCup.Partner = Cup.Name.Mouth
        End If

        '箸をあげる仕事
        With Me.BrosCup
            If .myNoodles.Status = Noodles.StatusNo.Hasamu Then
                With Me.myHasi
                    If .Status = Hasi.StatusNo.Hide Then
                        .Status = Hasi.StatusNo.Show
                        ' For noodles the chopsticks start at (131, 410), moving between y 32 and
                        ' 409; for the naruto they start at its catch height, which is also their
                        ' lowest point.
                        .Position = New Point(131, 410)
                        .Limit.Top = 32
                        .Limit.Bottom = 409
                    End If
                End With
            ElseIf .myNaruto.Status = Naruto.StatusNo.Hasamu Then
                With Me.myHasi
                    If .Status = Hasi.StatusNo.Hide Then
                        .Status = Hasi.StatusNo.Show
                        .Position = New Point(131, Me.BrosCup.myNaruto.GetCatchY)
                        .Limit.Top = 0
                        .Limit.Bottom = Me.BrosCup.myNaruto.GetCatchY
                    End If
                End With
            Else
                If Me.myHasi.Status = Hasi.StatusNo.Show Then
                    Me.myHasi.Status = Hasi.StatusNo.Hide
                End If
            End If
        End With

        Me.myHasi.Behaving()

        '食べる仕事
        With Me.BrosCup
            .myNoodles.Move(Me.GetForce(), Me.myHuman.Quantity)
            .myNaruto.Move = Me.myHasi.MoveValue '常にMoveをたたけ(まだ掴んでなくても)
            .myNaruto.Behaving()
            If .myNaruto.Status = Naruto.StatusNo.Taberu Then
                .myNaruto.Judged(Me.myHuman.NarutoJudge(.myNaruto.Position))
            End If
        End With
    End Sub

    ''' <summary>
    ''' While noodles are held the chopsticks' move is the force; otherwise it is the body's force,
    ''' cut to 70% when CheckKuwaeru is true and the thermometer is Low, e.g. CInt(15 * 0.7) =
    ''' CInt(10.5) = 10 by banker's rounding. At Height the body gets HotSurprise and the force is
    ''' unchanged.
    ''' </summary>
    Private Function GetForce() As Integer
        If Me.BrosCup.myNoodles.Status = Noodles.StatusNo.Hasamu Then
            Return Me.myHasi.MoveValue
        Else
            Dim plusforce As Integer = Me.myHuman.Force

            With Me.BrosCup.myNoodles
                If .CheckKuwaeru() Then
                    Select Case .myThermometer.GetThermoLevel()
                        Case Thermometer.ThermoLevelNo.Height
                            Me.myHuman.HotSurprise()
                        Case Thermometer.ThermoLevelNo.Low
                            plusforce = CInt(plusforce * 0.7)
                        Case Else

                    End Select
                End If
            End With

            Return plusforce
        End If
    End Function

End Class
