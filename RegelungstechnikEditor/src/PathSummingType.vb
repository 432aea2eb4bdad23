''' <summary>
''' Three-valued sign marker for summing paths: none, positive or negative.
''' </summary>
Public Enum PathSummingType
    NONE
    POSITIVE
    NEGATIVE
End Enum
