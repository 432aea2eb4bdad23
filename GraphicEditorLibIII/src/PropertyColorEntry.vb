''' <summary>
''' Row that shows a colour as a swatch with its name; the "..." button opens a ColorDialog and
''' reports the chosen Color. Color.Empty shows as "(geerbt)".
''' </summary>
Public Class PropertyColorEntry
    Inherits PropertyActionEntry

    Friend _colorLabel As Label
    ''' <summary>
    ''' Holds the value that Value returns. The label only displays it.
    ''' </summary>
    Friend _color As Color

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal content As PropertyContent, ByVal description As String, ByVal value As Object)
        MyBase.New(content, description, value)
    End Sub

    Public Overrides Sub initializeValueComponents()
        _colorLabel = New Label
        With _colorLabel
            .Dock = DockStyle.Fill
            .TextAlign = ContentAlignment.MiddleLeft
        End With
        PanelValue.Controls.Add(_colorLabel)
        MyBase.initializeValueComponents()
    End Sub

    Public Overrides Property Value() As Object
        Get
            Return _color
        End Get
        Set(ByVal Value As Object)
            ' Any value that is not a Color, Nothing included, becomes Color.Empty and shows as
            ' inherited.
            If TypeOf Value Is Color Then _color = CType(Value, Color) Else _color = Color.Empty
            If _color.IsEmpty Then
                _colorLabel.BackColor = Color.White
                _colorLabel.ForeColor = Color.Black
                _colorLabel.Text = "(geerbt)"
            Else
                _colorLabel.BackColor = _color
                ' Text colour follows the swatch brightness: Navy (about 0.25) gets white text,
                ' while Yellow (exactly 0.5) gets black.
                If _color.GetBrightness() < 0.5 Then _colorLabel.ForeColor = Color.White Else _colorLabel.ForeColor = Color.Black
                _colorLabel.Text = _color.Name
            End If
        End Set
    End Property

    Public Overrides Sub OnActionClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dialog As New ColorDialog
        ' An empty colour leaves the dialog's own default selection in place.
        If Not _color.IsEmpty Then dialog.Color = _color
        If dialog.ShowDialog(Me) = DialogResult.OK Then
            Dim evt As New PropertyChangedEvent
            evt.newValue = dialog.Color
            Me.firePropertyChangedEvent(evt)
            ' A handler that clears success keeps the old colour shown. A substitute that is not a
            ' Color shows as "(geerbt)".
            If evt.success Then Me.Value = evt.newValue
        End If
    End Sub

End Class
