''' <summary>
''' Shared enumerations for dirtying change kinds, path arrow ends, ruler orientation and units, and
''' resize handles, where TOPLEFT through BOTTOMRIGHT are implicitly numbered 1 to 8.
''' </summary>
Public Enum DirtyChangeAction
	NONE = 0
	MOVE = 1
	ZSERIECHANGE = 2
	RESIZE = 3
	PROPERTYCHANGE = 4
	STRUCTURECHANGE = 5
	METADATACHANGE = 6

End Enum

Public Enum ArrowType
	NONE = 0
	SINGLE_ARROW = 1
	DOUBLE_ARROW = 2

End Enum

Public Enum RulerOrientation
	HORIZONTAL = 0
	VERTICAL = 1

End Enum

Public Enum RulerUnits
	CM = 0
	PIXEL = 1

End Enum

Public Enum ResizeDirection
	NONE = 0
	TOPLEFT
	TOP
	TOPRIGHT
	LEFT
	RIGHT
	BOTTOMLEFT
	BOTTOM
	BOTTOMRIGHT

End Enum
