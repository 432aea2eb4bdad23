''' <summary>
''' Carries a path element and point; addPathPoint reads pp after firing the create-point event.
''' </summary>
Public Class PathEventArgs : Inherits System.EventArgs
    Public path As PathElement
    Public pp As PathPoint

    Public Sub New()
        MyBase.New()
    End Sub
End Class
