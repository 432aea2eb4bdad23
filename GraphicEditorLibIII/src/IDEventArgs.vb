''' <summary>
''' gibt an, zu welchem element, 
''' </summary>
''' <remarks></remarks>
Public Class IDEventArgs : Inherits System.EventArgs
    ''' <summary>
    ''' This pairs an ID string with an element; both start as Nothing.
    ''' </summary>
    Public id As String
    Public element As GraphicElement
    Public Sub New()
        MyBase.New()
    End Sub
End Class
