Partial Public Class HumanBody
    Public Sub New()
        ReDim GrpPage(PageIndex.Length - 1)
        Make()
        mySteam = New Steam
    End Sub

    Public Sub Initialize()
    End Sub

    Private Sub Cut()
    End Sub

    Public Function NarutoJudge(ByVal Point As Point) As Boolean
        Return False
    End Function
End Class
