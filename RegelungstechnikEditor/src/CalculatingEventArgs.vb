''' <summary>
''' Event data that carries a formula's head and expression out to handlers and takes their result
''' back.
''' </summary>
Public Class CalculatingEventArgs
    Inherits System.EventArgs

    Public errors As Boolean = False
    Public formula As RTFormula
    Public head As String = ""
    Public expr As String = ""
    Public result As String = ""
End Class
