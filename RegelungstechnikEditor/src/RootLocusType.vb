''' <summary>
''' Enumerates the root-locus views: normal, 3D plots and contour plots.
''' </summary>
Public Enum RootLocusType
    NORMAL
    AMPLITUDE3D
    PHASE3D
    CONTOURAMPLITUDE
    CONTOURPHASE
End Enum
