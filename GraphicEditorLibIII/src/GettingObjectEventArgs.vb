''' <summary>
''' key starts as an empty string and value starts as Nothing.
''' </summary>
Public Class GettingObjectEventArgs : Inherits System.EventArgs
    ''' <summary>
    ''' user-defined key
    ''' </summary>
    ''' <remarks></remarks>
    Public key As String = ""
    ''' <summary>
    ''' the corresponding value to re
    ''' </summary>
    ''' <remarks></remarks>
    Public value As Object
End Class
