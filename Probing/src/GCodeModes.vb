''' <summary>
''' The modal states that Modals reads from the host's active modal text; -1 there means none.
''' </summary>
Friend Enum eGCodePlane
    XY = 0  ' G17
    ZX = 1  ' G18
    YZ = 2  ' G19
End Enum

Friend Enum eGCodeCRCmp
    OFF = 0  ' G40
    LEFT = 1  ' G41
    RIGHT = 2  ' G42
End Enum

Friend Enum eGCodeTLOff
    OFF = 0  ' G49
    SINGLEAXIS = 1  ' G43
    TRIGONOMETRICS = 2  ' G44
End Enum

Friend Enum eGCodeScale
    OFF = 0  ' G50
    [ON] = 1  ' G51
End Enum

Friend Enum eGCodeROT
    CANCEL = 0  ' G69
    ROTATE = 1  ' G68
End Enum

Friend Enum eGCodeFMode
    MMMIN = 0  ' G94
    INVTIME = 1  ' G93
End Enum
