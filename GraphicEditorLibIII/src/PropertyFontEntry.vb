''' <summary>
''' Row that shows a font by name and size; the "..." button opens a FontDialog and reports the
''' chosen Font. Nothing shows as "(geerbt)".
''' </summary>
Public Class PropertyFontEntry
    Inherits PropertyActionEntry

    Friend _fontLabel As Label
    Friend _font As Font

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal content As PropertyContent, ByVal description As String, ByVal value As Object)
        MyBase.New(content, description, value)
    End Sub

    Public Overrides Sub initializeValueComponents()
        ' The Value setter writes to this label, so this method must run before Value is first
        ' set.
        _fontLabel = New Label
        With _fontLabel
            .Dock = DockStyle.Fill
            .TextAlign = ContentAlignment.MiddleLeft
        End With
        PanelValue.Controls.Add(_fontLabel)
        MyBase.initializeValueComponents()
    End Sub

    Public Overrides Property Value() As Object
        Get
            Return _font
        End Get
        Set(ByVal Value As Object)
            ' TryCast turns any value that is not a Font into Nothing, so such a value is shown
            ' and returned like an empty one.
            _font = TryCast(Value, Font)
            If _font Is Nothing Then
                _fontLabel.Text = "(geerbt)"
            Else
                ' A 10 pt Arial font shows as "Arial, 10 pt".
                _fontLabel.Text = _font.Name & ", " & _font.SizeInPoints & " pt"
            End If
        End Set
    End Property

    Public Overrides Sub OnActionClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dialog As New FontDialog
        ' With no current font, the dialog opens on its own default.
        If Not _font Is Nothing Then dialog.Font = _font
        If dialog.ShowDialog(Me) = DialogResult.OK Then
            Dim evt As New PropertyChangedEvent
            evt.newValue = dialog.Font
            Me.firePropertyChangedEvent(evt)
            ' The row changes only if success is True after the listeners run, and it shows
            ' evt.newValue as they left it.
            If evt.success Then Me.Value = evt.newValue
        End If
    End Sub

End Class
