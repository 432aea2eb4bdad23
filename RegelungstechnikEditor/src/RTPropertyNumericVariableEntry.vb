' Edits a number in one row made of a text box, a zero button, a wheel and an exponent list. Each
' wheel step adds 10 raised to the chosen exponent to the number in the text box. Each change, and
' leaving the text box, builds a PropertyChangedEvent: OnAttachNewValue fills it, AttachNewValue
' is raised, and the base class fires it. If Ctrl is held while the wheel turns, or the zero
' button is clicked with Ctrl, only the stored wheel position is updated and the value stays the
' same.
Imports GraphicEditorLibIII

Public Class RTPropertyNumericVariableEntry
    Inherits GraphicEditorLibIII.PropertyEntryControl
    ''''''''''''''''''''''''''''''''
    '.—Neue Ereignisse hinzufügen – Neue Ereignisse für das Objekt PropertyNumericEntry
    Public Event AttachNewValue(ByVal sender As Object, ByVal e As PropertyChangedEvent)
    '.—Ende - Neue Ereignisse hinzufügen
    ''''''''''''''''''''''''''''''''

    ''' <summary>
    ''' wird bei ValueChanged des Sliders gesetzt, verhindert Event - verwendung direkt nach change of Value
    ''' </summary>
    ''' <remarks></remarks>
    Public _suppressSliderValueChanged As Boolean = False

    Public Sub New()
        createAll()
    End Sub

    Public Sub New(ByVal content As PropertyContent)
        PropertyContent = content
        createAll()
    End Sub

#Region "Values"
    Public Sub New(ByVal content As PropertyContent, ByVal description As String, ByVal value As Object)
        MyBase.New(content, description, value)
        createAll()
    End Sub

    ''' <summary>
    ''' The wheel is added first with Dock Fill, so it takes the space left over by the combo,
    ''' button and text box docked around it.
    ''' </summary>
    Public Overrides Sub initializeValueComponents()
        _sliderProperty = New PositionWheel
        With _sliderProperty
            .Dock = DockStyle.Fill
            .Minimum = -100
            .Maximum = 100
            .TickFrequency = 10
            .SmallChange = 1
            .LargeChange = 10
        End With
        Me.PanelValue.Controls.Add(_sliderProperty)

        _dimensionProperty = New System.Windows.Forms.ComboBox
        With _dimensionProperty
            .Dock = System.Windows.Forms.DockStyle.Right
            .Width = 70
            .DropDownStyle = ComboBoxStyle.DropDownList
            ' The list position maps to the exponent as index minus 6, so index 0 is -6 and index
            ' 12 is +6; Dimension and the SelectedIndexChanged handler both depend on this order.
            .Items.Add("E10^ -6")
            .Items.Add("E10^ -5")
            .Items.Add("E10^ -4")
            .Items.Add("E10^ -3")
            .Items.Add("E10^ -2")
            .Items.Add("E10^ -1")
            .Items.Add("E10^  0")
            .Items.Add("E10^ +1")
            .Items.Add("E10^ +2")
            .Items.Add("E10^ +3")
            .Items.Add("E10^ +4")
            .Items.Add("E10^ +5")
            .Items.Add("E10^ +6")
            ' This must match the index 6 item exactly, including both spaces.
            .SelectedItem = "E10^  0"
        End With
        Me.PanelValue.Controls.Add(_dimensionProperty)

        _buttonZero = New System.Windows.Forms.Button
        With _buttonZero
            .Dock = System.Windows.Forms.DockStyle.Left
            ' Button width equals the row height of 21, which makes the button square.
            .Width = preferredHeight()
            .Text = "0"
            .BackColor = System.Drawing.Color.LightGray
            .FlatStyle = FlatStyle.Flat
        End With
        Me.PanelValue.Controls.Add(_buttonZero)

        _textProperty = New System.Windows.Forms.TextBox
        With _textProperty
            .Width = 100
            .Dock = DockStyle.Left
            .BorderStyle = BorderStyle.None
        End With
        Me.PanelValue.Controls.Add(_textProperty)

        _textProperty.TabIndex = 0
        _buttonZero.TabIndex = 1
        _sliderProperty.TabIndex = 2
        _dimensionProperty.TabIndex = 3

    End Sub

    Private Sub createAll()
    End Sub

    Public Overrides Function preferredHeight() As Integer
        Return 21
    End Function

    Friend WithEvents _sliderProperty As PositionWheel
    Public ReadOnly Property SliderProperty() As PositionWheel
        Get
            Return _sliderProperty
        End Get
    End Property
    ''' <summary>
    ''' The wheel position already counted into the value; each step is measured from here, so it
    ''' must be updated on every exit path.
    ''' </summary>
    Friend _lastSliderValue As Long = 0
    Private Sub _sliderProperty_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _sliderProperty.ValueChanged
        ' The flag is set once by a Ctrl zero click and cleared here; this change only records the
        ' new wheel position.
        If Me._suppressSliderValueChanged Then
            Me._suppressSliderValueChanged = False
            Me._lastSliderValue = Me._sliderProperty.Value
            Exit Sub
        End If

        ' Holding Ctrl lets the wheel be moved back without altering the value, because the new
        ' position becomes the base for later steps.
        If Control.ModifierKeys = Keys.Control Then
            Me._lastSliderValue = Me._sliderProperty.Value
            Exit Sub
        End If

        Dim origVal As Double
        ' Text that is not a number in the current culture takes no step; leaving the field
        ' shows the kept value again.
        If Not Double.TryParse(_textProperty.Text, origVal) Then
            Me._lastSliderValue = Me._sliderProperty.Value
            Exit Sub
        End If

        Dim delta As Long
        Dim sliderVal As Long
        sliderVal = _sliderProperty.Value
        delta = sliderVal - _lastSliderValue
        ' Example: text 12, last position 3, wheel now 7, exponent 2 gives delta 4 and 12 + 4 ×
        ' 100 = 412.
        origVal = origVal + delta * System.Math.Pow(10, _dimension)
        _lastSliderValue = sliderVal

        ' ToString uses the current culture, which is the same culture that TryParse read the text
        ' with.
        _textProperty.Text = origVal.ToString

        Dim pce As PropertyChangedEvent

        ''''''''''''''''''''''''''''''''
        '.—Neue Ereigniaufrufe hinzufügen – Neue Ereigniaufrufe einfügen
        pce = New PropertyChangedEvent
        ' The hook puts the text into newValue before subscribers and firePropertyChangedEvent see
        ' the event.
        OnAttachNewValue(sender, pce)
        RaiseEvent AttachNewValue(sender, pce)
        '.—Ende - Neue Ereigniaufrufe hinzufügen
        ''''''''''''''''''''''''''''''''

        firePropertyChangedEvent(pce)
    End Sub

    ''' <summary>
    ''' The exponent used for each wheel step, kept in step with the combo's index.
    ''' </summary>
    Friend _dimension As Integer = 0
    Friend WithEvents _dimensionProperty As System.Windows.Forms.ComboBox
    Public Property Dimension() As Integer
        Get
            Return _dimension
        End Get
        Set(ByVal value As Integer)
            ' The raw value is stored first and only the combo index is clamped. Setting 9 stores
            ' 9 and selects index 12; if that changes the selection, the handler below rewrites
            ' _dimension to 6.
            _dimension = value
            Dim tempVal As Integer = value
            If tempVal < -6 Then
                tempVal = -6
            End If
            If tempVal > 6 Then
                tempVal = 6
            End If
            _dimensionProperty.SelectedIndex = tempVal + 6
        End Set
    End Property
    Public ReadOnly Property DimensionProperty() As System.Windows.Forms.ComboBox
        Get
            Return _dimensionProperty
        End Get
    End Property
    Private Sub _dimensionProperty_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _dimensionProperty.SelectedIndexChanged
        ' An index of -1 means no selection, and the exponent is kept.
        If _dimensionProperty.SelectedIndex < 0 Then
            Exit Sub
        End If

        ' Example: index 9 gives exponent 3.
        _dimension = _dimensionProperty.SelectedIndex - 6
    End Sub

    Friend WithEvents _textProperty As System.Windows.Forms.TextBox
    Public ReadOnly Property TextProperty() As System.Windows.Forms.TextBox
        Get
            Return _textProperty
        End Get
    End Property
    ''' <summary>
    ''' Leaving the box commits what was typed, through the same notification path as a wheel step.
    ''' </summary>
    Private Sub _textProperty_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles _textProperty.LostFocus
        Dim pce As New PropertyChangedEvent

        ''''''''''''''''''''''''''''''''
        '.—Neue Ereigniaufrufe hinzufügen – Neue Ereigniaufrufe einfügen
        Me.OnAttachNewValue(sender, pce)
        RaiseEvent AttachNewValue(sender, pce)
        '.—Ende - Neue Ereigniaufrufe hinzufügen
        ''''''''''''''''''''''''''''''''

        firePropertyChangedEvent(pce)
    End Sub
    ''' <summary>
    ''' Subclasses can put something else in newValue; this base puts the raw text string, not a
    ''' parsed number.
    ''' </summary>
    Public Overridable Sub OnAttachNewValue( _
        ByVal sender As Object, ByVal e As PropertyChangedEvent)
        e.newValue = _textProperty.Text
    End Sub
    Public Property TextPropertyEnabled() As Boolean
        Get
            Return _textProperty.Enabled
        End Get
        Set(ByVal value As Boolean)
            ' One switch enables or disables all four parts of the row together.
            _textProperty.Enabled = value
            _sliderProperty.Enabled = value
            _dimensionProperty.Enabled = value
            _buttonZero.Enabled = value
        End Set
    End Property


    Public Overrides Property Value() As Object
        Get
            ' Returns the text as a string, even for numeric content.
            Return _textProperty.Text
        End Get
        Set(ByVal value As Object)
            If value Is Nothing Then
                _textProperty.Text = ""
            Else
                _textProperty.Text = value.ToString
            End If
        End Set
    End Property

    Friend WithEvents _buttonZero As System.Windows.Forms.Button
    Public ReadOnly Property ButtonZero() As System.Windows.Forms.Button
        Get
            Return _buttonZero
        End Get
    End Property
    ''' <summary>
    ''' Setting the wheel to 0 goes through the ValueChanged handler, which removes the steps
    ''' counted since the last base position. With Ctrl held, the flag makes that handler only
    ''' record position 0 as the new base.
    ''' </summary>
    Private Sub _buttonZero_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _buttonZero.Click
        If Control.ModifierKeys = Keys.Control Then
            _suppressSliderValueChanged = True
        End If
        _sliderProperty.Value = 0
    End Sub
#End Region
End Class
