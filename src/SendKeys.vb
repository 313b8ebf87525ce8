''' <summary>
''' Nests one enum in SendKeys with twelve key codes, matching the keypad's twelve buttons, whose
''' Tags the tests require to be of this type.
''' </summary>
Public Class SendKeys
    ' Windows virtual-key codes of the keypad's keys.
    Public Enum wVk
        VK_CLEAR = &HC
        VK_RETURN = &HD
        VK_NUMPAD0 = &H60
        VK_NUMPAD1 = &H61
        VK_NUMPAD2 = &H62
        VK_NUMPAD3 = &H63
        VK_NUMPAD4 = &H64
        VK_NUMPAD5 = &H65
        VK_NUMPAD6 = &H66
        VK_NUMPAD7 = &H67
        VK_NUMPAD8 = &H68
        VK_NUMPAD9 = &H69
    End Enum
End Class
