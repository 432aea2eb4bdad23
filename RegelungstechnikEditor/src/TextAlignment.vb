''' <summary>
''' Text placement relative to its owner: none, or one of four sides.
''' </summary>
Public Enum TextAlignment
    None
    Top
    Bottom
    Left
    Right
End Enum
