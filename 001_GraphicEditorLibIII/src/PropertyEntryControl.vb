''' <summary>
''' Property row whose value is a borderless TextBox filling panelValue. Edits are committed when
''' the box loses focus.
''' </summary>
Public Class PropertyTextEntry
    Inherits PropertyEntryControl

    Public Sub New()
        MyBase.New()

        createAll()
    End Sub
    Public Sub New(ByVal content As PropertyContent)
        ' Uses the parameterless base constructor, then assigns PropertyContent.
        MyBase.new()
        Me.PropertyContent = content
        createAll()
    End Sub
    Public Sub New(ByVal content As PropertyContent, ByVal description As String, ByVal value As Object)
        MyBase.New(content, description, value)
        createAll()

    End Sub

    ''' <summary>
    ''' _textProperty is Nothing until this runs, so TextPropertyEnabled, Value and LostFocus
    ''' handling all require it first.
    ''' </summary>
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
    ''' Commits on every focus loss, even if the text is unchanged. OnAttachNewValue fills newValue
    ''' first, AttachNewValue handlers can then alter evt, and only then is the change fired.
    ''' </summary>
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

    ''' <summary>
    ''' Always reads back a String. Nothing is stored as "", and 12 reads back as "12".
    ''' </summary>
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

''' <summary>
''' Text row with an action button from PropertyActionEntry. Edits are committed on focus loss, as
''' in PropertyTextEntry.
''' </summary>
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
        ' The text box is added before the base call. The tab indexes below touch _actionButton
        ' only after that call.
        With Me.panelValue.Controls
            .Add(_textProperty)

        End With

        MyBase.initializeValueComponents()
        ' Puts the text box first in tab order and the button second.
        Me._actionButton.TabIndex = 1
        Me._textProperty.TabIndex = 0

    End Sub

    Private Sub createAll()

    End Sub

    Public Overrides Function preferredHeight() As Integer
        ' Fixed height in pixels, whatever the content.
        Dim ret As Integer = 16

        Return ret
    End Function

    Friend WithEvents _textProperty As TextBox

    Public ReadOnly Property TextProperty() As TextBox
        Get
            Return _textProperty
        End Get
    End Property

    ''' <summary>
    ''' Same commit order as PropertyTextEntry: fill newValue, let handlers adjust it, then fire.
    ''' </summary>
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
