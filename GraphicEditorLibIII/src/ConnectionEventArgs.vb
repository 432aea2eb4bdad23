''' <summary>
''' Proposed link between a connection point and a path point; handlers clear canConnect to veto it.
''' </summary>
Public Class ConnectionEventArgs
	Inherits EventArgs

	Public canConnect As Boolean = True
	Public cp As ConnectionPoint
	Public pp As PathPoint

End Class
