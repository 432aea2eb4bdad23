''' <summary>
''' One curve kept in a plot's history: its Mathematica function text and its style.
''' </summary>
Public Class FunctionHistory
    Implements ICloneable

    Public funcStr As String = ""
    Public funcStyle As FunctionStyle = Nothing

    ''' <summary>
    ''' A copy with its own style, so the control's list and the stored list share no entries.
    ''' </summary>
    Public Function clone() As Object Implements ICloneable.Clone
        Dim res As New FunctionHistory
        res.funcStr = funcStr
        If funcStyle IsNot Nothing Then
            res.funcStyle = New FunctionStyle
            res.funcStyle.color = funcStyle.color
            res.funcStyle.dashing = CType(funcStyle.dashing.Clone(), Double())
            res.funcStyle.thickness = funcStyle.thickness
        End If
        Return res
    End Function
End Class
