''' <summary>
''' Defines integer-valued choices for a calculation method and an ENG/RUS setting.
''' </summary>
Enum CalculationMethodEnum
    Triangles = 0
    MinSquare = 1
End Enum
Enum lngenum
    ENG = 0
    RUS = 1
End Enum
