Namespace PML_Engine
''' <summary>
''' Определяет, как программа будет использовать нажатия клавиш
''' </summary>
Public Enum DirectMask As Byte
    ''' <summary>
    ''' Нажатия клавиш не воспринимаются
    ''' </summary>
    MaskOff = 0
    ''' <summary>
    ''' Нажатия клавиш используются для вызова макросов
    ''' </summary>
    MaskOnMacro
    ''' <summary>
    ''' Нажатия клавиш используются для ввода символов с клавиатуры
    ''' </summary>
    MaskOnText
End Enum
End Namespace
