' Shows the editable properties of a GraphicElement and turns user edits into PropertyChangedEvent
' notifications. PropertySwitchPanel fills a hidden PropertyContent with the element's entry
' controls, then swaps it with the visible one, so the user sees the finished layout in one step.
' Each entry class wraps a standard WinForms control behind a common Value property that converts
' to and from a type such as Decimal, Integer, Size, Rectangle, Point, String or Image.
' Out-of-range or unreadable input falls back to clamped or default values. Each entry builds a
' PropertyChangedEvent and passes it to firePropertyChangedEvent, mostly on LostFocus, but also on
' slider moves, list selection changes and a confirmed file dialog.
Imports System.Windows
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports System


''' <summary>
''' Two PropertyContent panels are stacked in the same place: TopPanel is the one shown, and
''' BackupPanel stays hidden behind it. Content for a newly selected element is always built in
''' BackupPanel and then swapped to the front by switchPanel.
''' </summary>
Public Class PropertySwitchPanel
    Inherits System.Windows.Forms.Panel

    ''' <summary>
    ''' Owner whose Document records the selected element; createAndShowPropertiesFrom reads and
    ''' updates that selection and tolerates a Document of Nothing.
    ''' </summary>
    Friend _propertyControl As PropertyControl
    ''' <summary>
    ''' Both panels are created once here and are never replaced; switchPanel only swaps which field
    ''' refers to which panel, so both stay children of this control.
    ''' </summary>
    Friend _backupPanel As PropertyContent = New PropertyContent
    Friend _topPanel As PropertyContent = New PropertyContent

    Public Sub New(ByVal propertyCtrl As PropertyControl)
        _propertyControl = propertyCtrl
        createAll()
    End Sub

    ''' <summary>
    ''' Setting UserPaint, AllPaintingInWmPaint and DoubleBuffer makes the panel paint off-screen,
    ''' which cuts flicker while the entries are swapped.
    ''' </summary>
    Public Sub createAll()
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)
        ' Width and Height include the single-pixel FixedSingle border on each side, so
        ' subtracting 2 fits the children inside it; for example, a 200x100 panel gives 198x98.
        ' The Resize handler repeats this calculation whenever the size changes.
        BackupPanel.Bounds = New Rectangle(0, 0, Me.Width - 2, Me.Height - 2)
        TopPanel.Bounds = New Rectangle(0, 0, Me.Width - 2, Me.Height - 2)
        BackupPanel.BackColor = Color.White
        TopPanel.BackColor = Color.White
        Me.Controls.Add(BackupPanel)
        Me.Controls.Add(TopPanel)
        ' Both panels are added to Controls, so the hidden one must be sent behind and made
        ' invisible; otherwise it would cover TopPanel.
        BackupPanel.SendToBack()
        BackupPanel.Visible = False
    End Sub

    Public ReadOnly Property BackupPanel() As PropertyContent
        Get
            Return _backupPanel
        End Get
    End Property

    Public ReadOnly Property TopPanel() As PropertyContent
        Get
            Return _topPanel
        End Get
    End Property

    ''' <summary>
    ''' The new top panel is made visible before the old one is hidden, so at no moment is neither
    ''' panel showing. The old top then becomes the backup and is pushed behind and hidden.
    ''' </summary>
    Public Sub switchPanel()
        Dim oldTop As PropertyContent = TopPanel
        BackupPanel.Visible = True
        _topPanel = BackupPanel
        _backupPanel = oldTop
        BackupPanel.SendToBack()
        BackupPanel.Visible = False
    End Sub

    ''' <summary>
    ''' Rebuilds the entries only when the element differs from the Document's current selection, or
    ''' when forceCreation is True. For example, selecting the same element twice does nothing the
    ''' second time. With no Document, it always rebuilds and does not record a selection. If ge is
    ''' Nothing, an empty panel is swapped in.
    ''' </summary>
    Public Sub createAndShowPropertiesFrom(ByVal ge As GraphicElement, Optional ByVal forceCreation As Boolean = False)
        Dim idx As Integer
        Dim element As IPropertyElement
        ' The empty Then branch is the skip case: not forced, a Document exists, and ge is already
        ' selected.
        If Not forceCreation AndAlso Not _propertyControl.Document Is Nothing AndAlso _propertyControl.Document.SelectedElement Is ge Then
        Else
            ' Clears any leftover controls so that only ge's entries end up in the panel that is
            ' about to be shown.
            BackupPanel.Controls.Clear()
            If Not _propertyControl.Document Is Nothing Then _propertyControl.Document.SelectedElement = ge
            If Not ge Is Nothing Then
                idx = 0
                ' Only property elements that are also Controls are shown. Other elements are
                ' skipped and do not advance idx.
                For Each element In ge.PropertyList
                    If TypeOf element Is Control Then
                        ' The entry is pointed at BackupPanel, which becomes TopPanel after the
                        ' swap below, so each entry ends up referring to the panel it is shown in.
                        element.PropertyContent = BackupPanel
                        CType(element, Control).Dock = DockStyle.Top
                        BackupPanel.Controls.Add(CType(element, Control))
                        ' Tab indices count down from PropertyList.Count - 1. For example, with 3
                        ' elements the first added control gets 2, the second 1 and the third 0.
                        ' Because Count includes skipped non-Control elements, those indices can
                        ' start higher.
                        CType(element, Control).TabIndex = ge.PropertyList.Count - 1 - idx
                        element.applyLayout()
                        idx += 1
                    End If
                Next
                ' Runs after every entry has applied its own layout, so the panel lays out
                ' controls that are already sized.
                BackupPanel.applyLayout()
            End If
            ' After the swap, BackupPanel refers to the previous element's panel. Clearing it
            ' takes the old entries off the now-hidden panel, ready for the next build.
            switchPanel()
            BackupPanel.Controls.Clear()
            ' Repaints immediately, so the swapped content appears without waiting for the next
            ' paint message.
            Me.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Both panels are resized, because either one may become TopPanel on the next swap.
    ''' </summary>
    Private Sub PropertySwitchPanel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        BackupPanel.Size = New Size(Me.Width - 2, Me.Height - 2)
        TopPanel.Size = New Size(Me.Width - 2, Me.Height - 2)
    End Sub

End Class

#Region "Property Entries"

''' <summary>
''' Edits a number with a NumericUpDown placed in PanelValue and reports the spinner's value when it
''' loses focus.
''' </summary>
Public Class PropertySpinnerEntry
    Inherits PropertyEntryControl

    Friend WithEvents _spinner As NumericUpDown

    Public Sub New()
        createAll()
    End Sub

    Public Sub New(ByVal content As PropertyContent)
        MyBase.PropertyContent = content
        createAll()
    End Sub

    Public Sub New(ByVal content As PropertyContent, ByVal description As String, ByVal value As Object)
        MyBase.New(content, description, value)
        createAll()
    End Sub

    Public Overloads Overrides Sub initializeValueComponents()
        _spinner = New NumericUpDown
        With _spinner
            .Dock = DockStyle.Fill
            .BorderStyle = BorderStyle.None
        End With
        PanelValue.Controls.Add(_spinner)
    End Sub

    Private Sub createAll()
    End Sub

    Public ReadOnly Property Spinner() As NumericUpDown
        Get
            Return _spinner
        End Get
    End Property

    ''' <summary>
    ''' NumericUpDown.Value is a Decimal, so listeners receive a Decimal, not an Integer.
    ''' </summary>
    Private Sub _spinner_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _spinner.LostFocus
        Dim event_PropertyChangedEvent As New PropertyChangedEvent
        event_PropertyChangedEvent.newValue = _spinner.Value
        firePropertyChangedEvent(event_PropertyChangedEvent)
    End Sub

    Public Property SpinnerEnabled() As Boolean
        Get
            Return _spinner.Enabled
        End Get
        Set(ByVal Value As Boolean)
            _spinner.Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter treats Nothing as Minimum and clamps every other value into range, because
    ''' NumericUpDown throws ArgumentOutOfRangeException outside Minimum..Maximum. With the default
    ''' range of 0..100, 150 becomes 100 and -5 becomes 0.
    ''' </summary>
    Public Overloads Overrides Property Value() As Object
        Get
            Return _spinner.Value
        End Get
        Set(ByVal Value As Object)
            If Value Is Nothing Then
                _spinner.Value = _spinner.Minimum
            Else
                ' Uses VB's implicit conversion to Decimal: numeric values and numeric strings
                ' convert, while anything else raises InvalidCastException.
                Dim v As Decimal = Value
                If v < _spinner.Minimum Then v = _spinner.Minimum
                If v > _spinner.Maximum Then v = _spinner.Maximum
                _spinner.Value = v
            End If
        End Set
    End Property

End Class

''' <summary>
''' Pairs a TrackBar with a small text box that shows its number. Moving the slider writes the text
''' and fires an event immediately. Leaving the text box fires the parsed text value. Value reads
''' the text box, not the slider.
''' </summary>
Public Class PropertySliderEntry
    Inherits PropertyEntryControl

    Friend WithEvents _textProperty As TextBox
    Friend WithEvents _slider As TrackBar
    Friend _sliderPanel As Panel

    Public Sub New()
        createAll()
    End Sub

    Public Sub New(ByVal content As PropertyContent)
        MyBase.PropertyContent = content
        createAll()
    End Sub

    Public Sub New(ByVal content As PropertyContent, ByVal description As String, ByVal value As Object)
        MyBase.New(content, description, value)
        createAll()
    End Sub

    Public Overloads Overrides Sub initializeValueComponents()
        _sliderPanel = New Panel
        With _sliderPanel
            .Dock = DockStyle.Fill
        End With

        _slider = New TrackBar()
        With _slider
            .BackColor = Color.White
            ' The range is -100..100, and one tick every 10 gives 21 tick marks. The midpoint used
            ' as the default below is 0.
            .Minimum = -100
            .Maximum = 100
            .TickFrequency = 10
            .Dock = DockStyle.Fill
        End With
        _sliderPanel.Controls.Add(_slider)

        _textProperty = New TextBox()
        With _textProperty
            .BorderStyle = BorderStyle.None
            .Dock = DockStyle.Left
            .TextAlign = HorizontalAlignment.Center
            .Width = 30
        End With

        _sliderPanel.Controls.Add(_textProperty)

        PanelValue.Controls.Add(_sliderPanel)

        ' Puts the text box first in the tab order, ahead of the slider.
        _textProperty.TabIndex = 0
        _slider.TabIndex = 1
    End Sub

    Private Sub createAll()
    End Sub

    ''' <summary>
    ''' Fixed row height of 21 pixels, whatever the content.
    ''' </summary>
    Public Overloads Overrides Function preferredHeight() As Integer
        Dim h As Integer = 21
        Return h
    End Function

    Public ReadOnly Property Slider() As TrackBar
        Get
            Return _slider
        End Get
    End Property

    ''' <summary>
    ''' Fires on every change of the slider value, so a drag reports each intermediate position.
    ''' Setting Value also lands here when it changes the slider.
    ''' </summary>
    Private Sub _slider_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _slider.ValueChanged
        _textProperty.Text = "" & _slider.Value
        Dim event_PropertyChangedEvent As New PropertyChangedEvent
        event_PropertyChangedEvent.newValue = _slider.Value
        firePropertyChangedEvent(event_PropertyChangedEvent)
    End Sub

    Public ReadOnly Property TextProperty() As TextBox
        Get
            Return _textProperty
        End Get
    End Property

    Private Sub _textProperty_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _textProperty.LostFocus
        Dim event_PropertyChangedEvent As New PropertyChangedEvent
        event_PropertyChangedEvent.newValue = Me.Value
        firePropertyChangedEvent(event_PropertyChangedEvent)
    End Sub

    Public Property TextPropertyEnabled() As Boolean
        Get
            Return _textProperty.Enabled
        End Get
        Set(ByVal Value As Boolean)
            _textProperty.Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts from the midpoint, -100 + CInt(200 / 2) = 0, and replaces it with the trimmed text if
    ''' that parses. Empty or non-numeric text therefore yields 0, while a parsed number is returned
    ''' as typed; for example, "500" gives 500.
    ''' </summary>
    Public Overloads Overrides Property Value() As Object
        Get
            Dim i As Integer = _slider.Minimum + CInt(((_slider.Maximum - _slider.Minimum) / 2))
            Try
                i = Integer.Parse(_textProperty.Text.Trim)
            Catch ex As System.Exception
            End Try
            Return i
        End Get
        Set(ByVal Value As Object)
            ' Only a boxed Integer is accepted; it is clamped to -100..100, so 250 becomes 100.
            ' Any other type, including Nothing or a Double, resets both controls to the midpoint
            ' 0.
            If TypeOf Value Is Integer Then
                Dim v As Integer = Value
                If v < _slider.Minimum Then v = _slider.Minimum
                If v > _slider.Maximum Then v = _slider.Maximum
                _textProperty.Text = "" & v
                _slider.Value = v
            Else
                _textProperty.Text = "" & (_slider.Minimum + CInt(((_slider.Maximum - _slider.Minimum) / 2)))
                _slider.Value = _slider.Minimum + CInt(((_slider.Maximum - _slider.Minimum) / 2))
            End If

        End Set
    End Property

End Class

''' <summary>
''' Edits a Size as "width;height" text in the inherited text box. It overrides OnAttachNewValue so
''' that the event carries the parsed Size rather than the raw string.
''' </summary>
Public Class PropertySizeEntry
    Inherits PropertyTextEntry

    Public Sub New()
        createAll()
    End Sub

    Public Sub New(ByVal content As PropertyContent)
        MyBase.PropertyContent = content
        createAll()
    End Sub

    Public Sub New(ByVal content As PropertyContent, ByVal description As String, ByVal value As Object)
        MyBase.New(content, description, value)
        createAll()
    End Sub

    Public Overloads Overrides Sub initializeValueComponents()
        MyBase.initializeValueComponents()

    End Sub

    Private Sub createAll()
    End Sub

    ''' <summary>
    ''' Replaces the attached value with the parsed structure from Value.
    ''' </summary>
    Public Overloads Overrides Sub OnAttachNewValue(ByVal sender As Object, ByVal e As PropertyChangedEvent)
        e.newValue = Value
    End Sub

    ''' <summary>
    ''' Fields are parsed in order, and the first failure stops parsing, leaving that field and
    ''' later ones at 0. For example, "40; x" gives Size(40, 0), "abc;5" gives Size(0, 0), and empty
    ''' text gives Size(0, 0). Fields after the second are ignored.
    ''' </summary>
    Public Overloads Overrides Property Value() As Object
        Get
            Dim w As Integer = 0
            Dim h As Integer = 0
            Dim values() As String = _textProperty.Text.Split(";".ToCharArray())
            Try
                If values.Length > 0 Then w = Integer.Parse("" & values(0).Trim)
                If values.Length > 1 Then h = Integer.Parse("" & values(1).Trim)
            Catch ex As System.Exception
            End Try
            Dim event_Return As New Size(w, h)
            Return event_Return
        End Get
        Set(ByVal Value As Object)
            ' Anything that is not a Size, including Nothing, shows "0;0".
            If Not TypeOf Value Is Size Then
                _textProperty.Text = "0;0"
            Else
                Dim d As Size
                d = Value
                _textProperty.Text = "" & d.Width & ";" & d.Height
            End If
        End Set
    End Property

End Class

''' <summary>
''' Edits a Rectangle as "x;y;width;height" text and attaches the parsed Rectangle to change events.
''' </summary>
Public Class PropertyRectangleEntry
    Inherits PropertyTextEntry

    Public Sub New()
        createAll()
    End Sub

    Public Sub New(ByVal content As PropertyContent)
        MyBase.PropertyContent = content
        createAll()
    End Sub

    Public Sub New(ByVal content As PropertyContent, ByVal description As String, ByVal value As Object)
        MyBase.New(content, description, value)
        createAll()
    End Sub

    Public Overloads Overrides Sub initializeValueComponents()
        MyBase.initializeValueComponents()

    End Sub

    Private Sub createAll()
    End Sub

    Public Overloads Overrides Sub OnAttachNewValue(ByVal sender As Object, ByVal e As PropertyChangedEvent)
        e.newValue = Value
    End Sub

    ''' <summary>
    ''' Missing or unparsable fields stay 0, and parsing stops at the first bad field. For example,
    ''' "10;20;30;40" gives Rectangle(10, 20, 30, 40), and "10;20" gives Rectangle(10, 20, 0, 0).
    ''' </summary>
    Public Overloads Overrides Property Value() As Object
        Get
            Dim x As Integer = 0
            Dim y As Integer = 0
            Dim w As Integer = 0
            Dim h As Integer = 0
            Dim values() As String = _textProperty.Text.Split(";".ToCharArray())
            Try
                If values.Length > 0 Then x = Integer.Parse("" & values(0).Trim)
                If values.Length > 1 Then y = Integer.Parse("" & values(1).Trim)
                If values.Length > 2 Then w = Integer.Parse("" & values(2).Trim)
                If values.Length > 3 Then h = Integer.Parse("" & values(3).Trim)
            Catch ex As System.Exception
            End Try
            Dim event_Return As New Rectangle(x, y, w, h)
            Return event_Return
        End Get
        Set(ByVal Value As Object)
            If Not TypeOf Value Is Rectangle Then
                _textProperty.Text = "0;0;0;0"
            Else
                Dim d As Rectangle
                d = Value
                _textProperty.Text = "" & d.X & ";" & d.Y & ";" & d.Width & ";" & d.Height
            End If
        End Set
    End Property

End Class

''' <summary>
''' Edits a Point as "x;y" text and attaches the parsed Point to change events.
''' </summary>
Public Class PropertyPointEntry
    Inherits PropertyTextEntry

    Public Sub New()
        createAll()
    End Sub

    Public Sub New(ByVal content As PropertyContent)
        MyBase.PropertyContent = content
        createAll()
    End Sub

    Public Sub New(ByVal content As PropertyContent, ByVal description As String, ByVal value As Object)
        MyBase.New(content, description, value)
        createAll()
    End Sub

    Public Overloads Overrides Sub initializeValueComponents()
        MyBase.initializeValueComponents()

    End Sub

    Private Sub createAll()
    End Sub

    Public Overloads Overrides Sub OnAttachNewValue(ByVal sender As Object, ByVal e As PropertyChangedEvent)
        e.newValue = Value
    End Sub

    ''' <summary>
    ''' Same parsing rule as the size entry: "7;-3" gives Point(7, -3), and "7" gives Point(7, 0).
    ''' </summary>
    Public Overloads Overrides Property Value() As Object
        Get
            Dim x As Integer = 0
            Dim y As Integer = 0
            Dim values() As String = _textProperty.Text.Split(";".ToCharArray())
            Try
                If values.Length > 0 Then x = Integer.Parse("" & values(0).Trim)
                If values.Length > 1 Then y = Integer.Parse("" & values(1).Trim)
            Catch ex As System.Exception
            End Try
            Dim event_Return As New Point(x, y)
            Return event_Return
        End Get
        Set(ByVal Value As Object)
            If Not TypeOf Value Is Point Then
                _textProperty.Text = "0;0"
            Else
                Dim d As Point
                d = Value
                _textProperty.Text = "" & d.X & ";" & d.Y
            End If
        End Set
    End Property

End Class

''' <summary>
''' Adds a file picker to the text-with-action entry: the inherited ActionClick opens the dialog.
''' </summary>
Public Class PropertyOpenFileEntry
    Inherits PropertyTextActionEntry

    Public Sub New()
        createAll()
    End Sub

    Public Sub New(ByVal content As PropertyContent)
        MyBase.PropertyContent = content
        createAll()
    End Sub

    Public Sub New(ByVal content As PropertyContent, ByVal description As String, ByVal value As Object)
        MyBase.New(content, description, value)
        createAll()
    End Sub

    Private Sub createAll()
    End Sub

    ''' <summary>
    ''' Overridable, so a subclass can configure or replace the dialog. Only an OK result fires an
    ''' event, carrying the chosen path. Cancel leaves everything unchanged, and this method does
    ''' not write the path into the text itself.
    ''' </summary>
    Public Overridable Sub OpenFileDialog()
        Dim dialog As New System.Windows.Forms.OpenFileDialog
        With dialog
        End With

        Dim qr As DialogResult
        ' Passing Me as the owner makes the dialog modal over the window that holds this entry.
        qr = dialog.ShowDialog(Me)
        If qr = DialogResult.OK Then
            Dim event_PropertyChangedEvent As New PropertyChangedEvent
            event_PropertyChangedEvent.newValue = dialog.FileName
            Me.firePropertyChangedEvent(event_PropertyChangedEvent)
        End If
    End Sub

    Private Sub PropertyFileEntry_ActionClick(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ActionClick
        OpenFileDialog()
    End Sub

End Class

''' <summary>
''' Multi-line text entry whose height follows Lines. On LostFocus, it first lets OnAttachNewValue
''' fill the new value, then lets AttachNewValue handlers adjust it, and only then fires the change.
''' </summary>
Public Class PropertyMultiLineTextEntry
    Inherits PropertyEntryControl

    Public Event AttachNewValue(ByVal sender As Object, ByVal e As PropertyChangedEvent)
    Friend WithEvents _textProperty As TextBox

    ''' <summary>
    ''' Default of 3 visible lines, which drives preferredHeight.
    ''' </summary>
    Friend _lines As Integer = 3
    Public Property Lines() As Integer
        Get
            Return _lines
        End Get
        Set(ByVal Value As Integer)
            _lines = Value
        End Set
    End Property

    Public Sub New()
        createAll()
    End Sub

    Public Sub New(ByVal content As PropertyContent)
        MyBase.PropertyContent = content
        createAll()
    End Sub

    ''' <summary>
    ''' Lines is assigned only after MyBase.New returns, so anything the base constructor reads from
    ''' Lines sees the default of 3.
    ''' </summary>
    Public Sub New(ByVal content As PropertyContent, ByVal description As String, ByVal value As Object, Optional ByVal lines As Integer = 3)
        MyBase.New(content, description, value)
        Me.Lines = lines
        createAll()
    End Sub

    Public Overloads Overrides Sub initializeValueComponents()
        _textProperty = New TextBox
        With _textProperty
            .Multiline = True
            ' With WordWrap off, only explicit line breaks start new lines; long lines scroll
            ' horizontally instead.
            .WordWrap = False
            .Dock = DockStyle.Fill
            .BorderStyle = BorderStyle.None
        End With
        PanelValue.Controls.Add(_textProperty)
    End Sub

    Private Sub createAll()
    End Sub

    ''' <summary>
    ''' Uses 15 pixels per line plus 1 pixel; for example, 3 lines give 46 and 5 lines give 76.
    ''' </summary>
    Public Overloads Overrides Function preferredHeight() As Integer
        Dim h As Integer = 15
        h *= Lines
        h += 1
        Return h
    End Function

    Public ReadOnly Property TextProperty() As TextBox
        Get
            Return _textProperty
        End Get
    End Property

    ''' <summary>
    ''' The order matters: subclasses set the default value first, external handlers may then
    ''' overwrite e.newValue, and listeners receive the result.
    ''' </summary>
    Private Sub _textProperty_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _textProperty.LostFocus
        Dim event_PropertyChangedEvent As New PropertyChangedEvent
        OnAttachNewValue(sender, event_PropertyChangedEvent)
        RaiseEvent AttachNewValue(sender, event_PropertyChangedEvent)
        firePropertyChangedEvent(event_PropertyChangedEvent)
    End Sub

    Public Overridable Sub OnAttachNewValue(ByVal sender As Object, ByVal e As PropertyChangedEvent)
        e.newValue = _textProperty.Text
    End Sub

    Public Property TextPropertyEnabled() As Boolean
        Get
            Return _textProperty.Enabled
        End Get
        Set(ByVal Value As Boolean)
            _textProperty.Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter shows Nothing as empty text and any other object through its ToString.
    ''' </summary>
    Public Overloads Overrides Property Value() As Object
        Get
            Return _textProperty.Text
        End Get
        Set(ByVal Value As Object)
            If Value Is Nothing Then
                _textProperty.Text = ""
            Else
                _textProperty.Text = "" & Value.ToString
            End If
        End Set
    End Property

End Class

''' <summary>
''' Drop-down list entry. It reports on both SelectedIndexChanged and LostFocus, so picking an item
''' and then leaving the box reports the same value twice.
''' </summary>
Public Class PropertyListEntry
    Inherits PropertyEntryControl

    Friend WithEvents _listProperty As ComboBox

    Public Sub New()
        createAll()
    End Sub

    Public Sub New(ByVal content As PropertyContent)
        MyBase.PropertyContent = content
        createAll()
    End Sub

    Public Sub New(ByVal content As PropertyContent, ByVal description As String, ByVal value As Object)
        MyBase.New(content, description, value)
        createAll()
    End Sub

    Public Overloads Overrides Sub initializeValueComponents()
        _listProperty = New ComboBox()
        With _listProperty
            .Dock = DockStyle.Fill
        End With
        PanelValue.Controls.Add(_listProperty)
    End Sub

    Private Sub createAll()
    End Sub

    ''' <summary>
    ''' Fixed row height of 21 pixels.
    ''' </summary>
    Public Overloads Overrides Function preferredHeight() As Integer
        Dim h As Integer = 21
        Return h
    End Function

    Public ReadOnly Property ListProperty() As ComboBox
        Get
            Return _listProperty
        End Get
    End Property

    Private Sub _listProperty_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _listProperty.LostFocus
        Dim event_PropertyChangedEvent As New PropertyChangedEvent
        event_PropertyChangedEvent.newValue = Me.Value
        firePropertyChangedEvent(event_PropertyChangedEvent)
    End Sub

    Public Sub clear()
        _listProperty.Items.Clear()
    End Sub

    Public Sub addEntry(ByVal str As String)
        _listProperty.Items.Add(str)
    End Sub

    ''' <summary>
    ''' Items.Insert throws if idx is outside 0..Count.
    ''' </summary>
    Public Sub insertEntry(ByVal idx As Integer, ByVal str As String)
        _listProperty.Items.Insert(idx, str)
    End Sub

    ''' <summary>
    ''' Items.Remove drops only the first matching item, so the loop repeats until every duplicate
    ''' of str is gone.
    ''' </summary>
    Public Sub removeEntry(ByVal str As String)
        While _listProperty.Items.Contains(str)
            _listProperty.Items.Remove(str)
        End While
    End Sub

    ''' <summary>
    ''' Returns the selected item, or Nothing when SelectedIndex is -1, so text typed into the box
    ''' that is not selected from the list is not returned.
    ''' </summary>
    Public Overloads Overrides Property Value() As Object
        Get
            If _listProperty.SelectedIndex >= 0 Then
                Return _listProperty.Items(_listProperty.SelectedIndex)
            End If
            Return Nothing
        End Get
        Set(ByVal Value As Object)
            ' Nothing, or a value not found by IndexOf, selects the first item. For example, with
            ' items {"a","b"}, setting "c" selects "a". With an empty list, the selection is left
            ' unchanged.
            If Value Is Nothing Then
                If _listProperty.Items.Count > 0 Then
                    _listProperty.SelectedIndex = 0
                End If
            Else
                Dim idx As Integer = _listProperty.Items.IndexOf(Value)
                If idx >= 0 Then
                    _listProperty.SelectedIndex = idx
                Else
                    If _listProperty.Items.Count > 0 Then
                        _listProperty.SelectedIndex = 0
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Also raised when the Value setter changes the index, so programmatic selection fires a
    ''' property change as well.
    ''' </summary>
    Private Sub _listProperty_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _listProperty.SelectedIndexChanged
        Dim event_PropertyChangedEvent As New PropertyChangedEvent
        event_PropertyChangedEvent.newValue = Me.Value
        firePropertyChangedEvent(event_PropertyChangedEvent)
    End Sub

End Class

''' <summary>
''' Shows an Image in a PictureBox and sizes its row to the image height.
''' </summary>
Public Class PropertyImageEntry
    Inherits PropertyEntryControl

    Friend WithEvents _imageProperty As PictureBox
    Public Event AttachNewValue(ByVal sender As Object, ByVal e As PropertyChangedEvent)

    Public Sub New()
        createAll()
    End Sub

    Public Sub New(ByVal content As PropertyContent)
        MyBase.PropertyContent = content
        createAll()
    End Sub

    Public Sub New(ByVal content As PropertyContent, ByVal description As String, ByVal value As Object)
        MyBase.New(content, description, value)
        createAll()
    End Sub

    Public Overloads Overrides Sub initializeValueComponents()
        _imageProperty = New PictureBox
        With _imageProperty
            .Dock = DockStyle.Fill
            .BorderStyle = BorderStyle.None
        End With
        PanelValue.Controls.Add(_imageProperty)
    End Sub

    Private Sub createAll()
    End Sub

    ''' <summary>
    ''' With no image, the row falls back to the base height; otherwise it uses the image's pixel
    ''' height, so a 64-pixel-tall image gives a 64-pixel row.
    ''' </summary>
    Public Overloads Overrides Function preferredHeight() As Integer
        If Value Is Nothing Then Return MyBase.preferredHeight()
        Return CType(Value, Image).Height
    End Function

    Public ReadOnly Property ImageProperty() As PictureBox
        Get
            Return _imageProperty
        End Get
    End Property

    ''' <summary>
    ''' Follows the same sequence as the multi-line text entry: OnAttachNewValue sets the current
    ''' image, AttachNewValue handlers may replace it, and then the change fires.
    ''' </summary>
    Private Sub _imageProperty_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _imageProperty.LostFocus
        Dim event_PropertyChangedEvent As New PropertyChangedEvent
        OnAttachNewValue(sender, event_PropertyChangedEvent)
        RaiseEvent AttachNewValue(sender, event_PropertyChangedEvent)
        firePropertyChangedEvent(event_PropertyChangedEvent)
    End Sub

    Public Overridable Sub OnAttachNewValue(ByVal sender As Object, ByVal e As PropertyChangedEvent)
        e.newValue = _imageProperty.Image
    End Sub

    Public Overloads Overrides Property Value() As Object
        Get
            Return _imageProperty.Image
        End Get
        Set(ByVal Value As Object)
            ' A non-Image value fails the implicit conversion to Image with InvalidCastException.
            If Value Is Nothing Then
                _imageProperty.Image = Nothing
            Else
                _imageProperty.Image = Value
            End If
        End Set
    End Property

End Class

#End Region
