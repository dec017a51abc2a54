Partial Public Class Timer_3min
    Partial Private Structure PendulumParameter
        Partial Structure IntelligentPoint
            Public Property Number As Integer
                Get
                    Return _Number
                End Get
                Set(ByVal Value As Integer)
                    _Number = Value
                End Set
            End Property
        End Structure
    End Structure
End Class
