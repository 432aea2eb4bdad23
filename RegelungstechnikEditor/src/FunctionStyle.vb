Imports System.Globalization

''' <summary>
''' Style of one plotted curve: colour, dash pattern (empty for a solid line) and line thickness in
''' printer's points.
''' </summary>
Public Class FunctionStyle
    Public color As System.Drawing.Color = System.Drawing.Color.Black
    Public dashing As Double() = New Double() {}
    Public thickness As Double = 1

    ''' <summary>
    ''' The Mathematica graphics directives of this style, separated by commas, for PlotStyle.
    ''' Pure red with thickness 1 gives "RGBColor[1,0,0], AbsoluteThickness[1]".
    ''' </summary>
    Public Function getMathematicaStyleString() As String
        Dim res As String = "RGBColor[" & num(color.R / 255.0) & "," & num(color.G / 255.0) & "," & num(color.B / 255.0) & "]"
        If dashing IsNot Nothing AndAlso dashing.Length > 0 Then
            Dim parts As New ArrayList
            For Each d As Double In dashing
                parts.Add(num(d))
            Next
            res &= ", Dashing[{" & String.Join(",", CType(parts.ToArray(GetType(String)), String())) & "}]"
        End If
        res &= ", AbsoluteThickness[" & num(thickness) & "]"
        Return res
    End Function

    Private Shared Function num(ByVal d As Double) As String
        Return Math.Round(d, 4).ToString(CultureInfo.InvariantCulture)
    End Function
End Class
