''' <summary>
''' Shared state that every part reads: the mouse, the screen layout, the operation hint and the
''' debug shortcut switch. Form_Main makes them in its Load.
''' </summary>
Public Module CommonInfo
    Public MouseData As Mouse
    Public ScreenData As ScreenParameter
    Public OpHint As OperationHint
    Public ShortCut As Boolean

    Public Structure ScreenParameter
        ''' <summary>The play area's size.</summary>
        Public Client As Size
        ''' <summary>The table's top-left corner.</summary>
        Public Table As Point
    End Structure
End Module
