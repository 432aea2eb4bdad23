''' <summary>
''' Event data naming a source, a DirtyChangeAction, a dirty flag and arbitrary user data.
''' </summary>
Public Class DirtyChangeEventArgs
	Public source As Object = Nothing
	Public action As DirtyChangeAction = DirtyChangeAction.None
	Public dirty As Boolean = False
	Public userData As Object = Nothing
End Class
