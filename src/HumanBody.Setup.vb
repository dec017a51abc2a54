Partial Public Class HumanBody
    Public Sub New()
        ReDim GrpPage(PageIndex.Length - 1)
        Make()
        mySteam = New Steam
    End Sub

    Public Sub Initialize()
        Status = StatusNo.Nothing
        Position = New Point(170, 138)
        ' The black overlay starts nearly opaque and Dasu lowers it by 16 a tick. 255 would skip
        ' the overlay in Draw, so a frame drawn before the first Dasu tick would flash the face.
        AppearCounter = &HF0
        MouthSubSystem = New MouthPalameter(0, 0)
        ' Empty lungs, breathing in.
        LungSubSystem = New LungParameter
        ToothStatus = ToothStatusNo.Open
        CloseCounter = 0
        AtitiFlag = False
        mySteam.Initialize()
        _Force = 0
    End Sub

    ''' <summary>
    ''' What is in front of the teeth goes behind them, so a strand can't pull it back out.
    ''' </summary>
    Private Sub Cut()
        MouthSubSystem = New MouthPalameter(0, MouthSubSystem.GetTotal)
    End Sub

    ''' <summary>
    ''' The naruto is eaten when it is let go inside the mouth (HoverJudge's Mouth area) with the
    ''' teeth open.
    ''' </summary>
    Public Function NarutoJudge(ByVal Point As Point) As Boolean
        Dim Range As Integer = CInt(Math.Sqrt((Point.X - Position.X) ^ 2 + (Point.Y - Position.Y) ^ 2))
        Return HoverJudge(Range) = AreaNo.Mouth AndAlso ToothStatus = ToothStatusNo.Open
    End Function
End Class
