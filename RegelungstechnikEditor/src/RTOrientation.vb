''' <summary>
''' Horizontal or vertical layout orientation, as used by RT elements.
''' </summary>
Public Enum RTOrientation
    RT_HORIZONTAL
    RT_VERTICAL
End Enum
