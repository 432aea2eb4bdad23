''' <summary>
''' Base row of the property list: a description label on the left and a value panel that the
''' subclasses fill in initializeValueComponents. Edits are reported through PropertyChanged; when
''' a handler puts another value into e.newValue, or refuses the edit by clearing e.success, the
''' row then shows e.newValue.
''' </summary>
Public Class PropertyEntryControl
    Inherits System.Windows.Forms.UserControl
    Implements IPropertyElement

    Public Event PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent)

    Friend _content As PropertyContent
    ''' <summary>
    ''' Starts as an empty list, so Elements is not Nothing unless a caller assigns Nothing through
    ''' the setter.
    ''' </summary>
    Friend _elements As ArrayList = New ArrayList
    Friend _value As Object
    Friend _descriptionLabel As Label
    Friend _panelValue As Panel

    Public Sub New()
        MyBase.New()
        createAll()
    End Sub

    Public Sub New(ByVal content As PropertyContent, ByVal description As String, ByVal value As Object)
        MyBase.New()
        createAll()
        Me.PropertyContent = content
        Me.Description = description
        ' Value is assigned last, after createAll has built the value controls, so an overriding
        ' setter such as the text entries' can write into its TextBox.
        Me.Value = value
    End Sub

    Private Sub createAll()
        _panelValue = New Panel
        _panelValue.Dock = DockStyle.Fill
        _descriptionLabel = New Label
        With _descriptionLabel
            .Dock = DockStyle.Left
            .Width = 100
            .TextAlign = ContentAlignment.MiddleLeft
        End With
        Me.BackColor = Color.White
        ' Order matters for docking: controls added later sit further back in the z-order and are
        ' docked first, so the label claims its 100 pixels on the left before the Fill panel takes
        ' the rest; swapping the two Adds would let the panel cover the label.
        Me.Controls.Add(_panelValue)
        Me.Controls.Add(_descriptionLabel)
        ' Runs inside the base constructor, before a subclass constructor body and its field
        ' initializers, so overrides must create their controls here and those fields must have no
        ' initializer, or they would be reset afterwards.
        initializeValueComponents()
        ' Height is read after the value controls exist, so an override of preferredHeight can
        ' depend on them.
        Me.Height = preferredHeight()
    End Sub

    Public Overridable Sub initializeValueComponents()
    End Sub

    Public ReadOnly Property PanelValue() As Panel
        Get
            Return _panelValue
        End Get
    End Property

    Public ReadOnly Property DescriptionLabel() As Label
        Get
            Return _descriptionLabel
        End Get
    End Property

    Public Property Description() As String
        Get
            Return _descriptionLabel.Text
        End Get
        Set(ByVal Value As String)
            _descriptionLabel.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' The base keeps the value in _value; the text entries override this to keep it in their
    ''' TextBox without touching _value.
    ''' </summary>
    Public Overridable Property Value() As Object
        Get
            Return _value
        End Get
        Set(ByVal Value As Object)
            _value = Value
        End Set
    End Property

    Public Property PropertyContent() As PropertyContent Implements IPropertyElement.PropertyContent
        Get
            Return _content
        End Get
        Set(ByVal Value As PropertyContent)
            _content = Value
        End Set
    End Property

    Public Property Elements() As ArrayList Implements IPropertyElement.Elements
        Get
            Return _elements
        End Get
        Set(ByVal Value As ArrayList)
            _elements = Value
        End Set
    End Property

    Public Overridable Function preferredHeight() As Integer Implements IPropertyElement.preferredHeight
        Return 16
    End Function

    Public Sub applyLayout() Implements IPropertyElement.applyLayout
        Me.Height = preferredHeight()
    End Sub

    Public Sub firePropertyChangedEvent(ByVal e As PropertyChangedEvent)
        ' The proposed value is captured before handlers run so a replacement can be detected
        ' afterwards; Object.Equals also copes with Nothing on either side. E.g. "12" is typed and
        ' a handler sets newValue to 10: the values differ, so Value becomes 10 and the box shows
        ' "10".
        Dim proposed As Object = e.newValue
        RaiseEvent PropertyChanged(Me, e)
        If Not e.success OrElse Not Object.Equals(proposed, e.newValue) Then Me.Value = e.newValue
    End Sub

End Class

Public Class PropertyTextEntry
    Inherits PropertyEntryControl

    Public Sub New()
        MyBase.New()

        createAll()
    End Sub
    ''' <summary>
    ''' The content is assigned after the base constructor has already built the row, because the
    ''' base parameterless constructor does not take one.
    ''' </summary>
    Public Sub New(ByVal content As PropertyContent)
        MyBase.new()
        Me.PropertyContent = content
        createAll()
    End Sub
    Public Sub New(ByVal content As PropertyContent, ByVal description As String, ByVal value As Object)
        MyBase.New(content, description, value)
        createAll()

    End Sub

    Public Overrides Sub initializeValueComponents()
        _textProperty = New TextBox
        With _textProperty
            .Dock = DockStyle.Fill
            .BorderStyle = BorderStyle.None
        End With
        Me.panelValue.Controls.Add(_textProperty)
    End Sub

    Private Sub createAll()

    End Sub

    Friend WithEvents _textProperty As TextBox
    Public ReadOnly Property TextProperty() As TextBox
        Get
            Return _textProperty
        End Get
    End Property
    ''' <summary>
    ''' Edits are reported only when the box loses focus, not per keystroke. The steps run in order:
    ''' OnAttachNewValue fills newValue with the text, AttachNewValue handlers may replace it, then
    ''' PropertyChanged handlers run and may write back; the sender passed on is the TextBox, not
    ''' this entry.
    ''' </summary>
    Private Sub _textProperty_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _textProperty.LostFocus
        Dim evt As New PropertyChangedEvent
        Me.OnAttachNewValue(sender, evt)
        RaiseEvent AttachNewValue(sender, evt)
        Me.firePropertyChangedEvent(evt)
    End Sub
    Public Event AttachNewValue(ByVal sender As Object, ByVal e As PropertyChangedEvent)

    ''' <summary>
    ''' Overriding this changes what is reported: whatever is put in e.newValue here is what
    ''' AttachNewValue and PropertyChanged handlers receive.
    ''' </summary>
    Public Overridable Sub OnAttachNewValue(ByVal sender As Object, ByVal e As PropertyChangedEvent)

        e.newValue = _textProperty.Text
    End Sub

    Public Property TextPropertyEnabled() As Boolean
        Get

            Return Me._textProperty.Enabled
        End Get
        Set(ByVal Value As Boolean)
            Me._textProperty.Enabled = value
        End Set
    End Property

    Public Overrides Property Value() As Object
        Get
            ' Always returns the box's text as a String; after Value is set to Nothing it reads
            ' back as an empty string, not Nothing.
            Return _textProperty.Text
        End Get
        Set(ByVal Value As Object)
            If value Is Nothing Then
                _textProperty.Text = ""
            Else
                _textProperty.Text = value.ToString
            End If
        End Set
    End Property

End Class

Public Class PropertyTextActionEntry
    Inherits PropertyActionEntry

    Public Sub New()
        MyBase.New()

        createAll()
    End Sub

    Public Sub New(ByVal content As PropertyContent)
        MyBase.new()
        Me.PropertyContent = content
        createAll()
    End Sub

    Public Sub New(ByVal content As PropertyContent, ByVal description As String, ByVal value As Object)
        MyBase.New(content, description, value)
        createAll()

    End Sub

    Public Overrides Sub initializeValueComponents()
        _textProperty = New TextBox
        With _textProperty
            .BorderStyle = BorderStyle.None
            .Dock = DockStyle.Fill
        End With
        With Me.panelValue.Controls
            .Add(_textProperty)

        End With

        ' _actionButton is used right after this call, so the base initialization has to run
        ' first.
        MyBase.initializeValueComponents()
        ' Tab order puts the text box first (0) and the button second (1).
        Me._actionButton.TabIndex = 1
        Me._textProperty.TabIndex = 0

    End Sub

    Private Sub createAll()

    End Sub

    ''' <summary>
    ''' Fixed at 16 pixels, the same height as the base row.
    ''' </summary>
    Public Overrides Function preferredHeight() As Integer
        Dim ret As Integer = 16

        Return ret
    End Function

    Friend WithEvents _textProperty As TextBox

    Public ReadOnly Property TextProperty() As TextBox
        Get
            Return _textProperty
        End Get
    End Property

    Private Sub _textProperty_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _textProperty.LostFocus
        Dim evt As New PropertyChangedEvent
        Me.OnAttachNewValue(sender, evt)
        RaiseEvent AttachNewValue(sender, evt)
        Me.firePropertyChangedEvent(evt)
    End Sub
    Public Event AttachNewValue(ByVal sender As Object, ByVal e As PropertyChangedEvent)
    Public Overridable Sub OnAttachNewValue(ByVal sender As Object, ByVal e As PropertyChangedEvent)

        e.newValue = _textProperty.Text
    End Sub
    Public Property TextPropertyEnabled() As Boolean
        Get
            Return Me._textProperty.Enabled
        End Get
        Set(ByVal Value As Boolean)
            Me._textProperty.Enabled = value
        End Set
    End Property
    Public Overrides Property Value() As Object
        Get
            Return _textProperty.Text
        End Get
        Set(ByVal Value As Object)
            If value Is Nothing Then
                _textProperty.Text = ""
            Else
                _textProperty.Text = value.ToString
            End If
        End Set
    End Property


End Class
