''' <summary>
''' Contract for elements that list their connections, find a connection point at an x,y position
''' while excluding one element, and decide whether a connection point may join a path point.
''' </summary>
Public Interface IConnectable
	Function Connections(Optional ByVal targetArr As ArrayList = Nothing) As ArrayList
	Function getConnectionPointAt(ByVal x As Integer, ByVal y As Integer, ByVal exclude As GraphicElement) As ConnectionPoint
	Function canConnect(ByVal cp As ConnectionPoint, ByVal pp As PathPoint) As Boolean

End Interface
