''' <summary>
''' Sample-count levels; BodeFunctionControl divides the picture width by 100, 50, 10 or 1.
''' </summary>
Public Enum ResolutionEnum
    VERYLOW
    LOW
    NORMAL
    HIGH
End Enum
