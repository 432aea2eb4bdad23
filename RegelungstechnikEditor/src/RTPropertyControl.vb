' Hosts one RTPropertySwitchPanel that fills this control and gives that panel the simulator it
' reads its selection from. Setting Document to a different document rebuilds the shown properties
' from that document's selected element, or empties the panel when the document is Nothing. After
' the rebuild the overridable OnDocumentChanged hook runs, and then DocumentChanged is raised.
Imports GraphicEditorLibIII

Public Class RTPropertyControl
    Public Event DocumentChanged(ByVal sender As RTPropertyControl, ByVal e As EventArgs)

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        createAll()
    End Sub

    Public Sub New(ByVal simulator As SimulatorForm)
        MyBase.New()
        InitializeComponent()
        Me.Simulator = simulator
        createAll()
    End Sub

    ''' <summary>
    ''' The panel reads Simulator through this control each time it is needed, so the second
    ''' constructor can set Simulator before or after the panel exists.
    ''' </summary>
    Public Sub createAll()
        _switch = New RTPropertySwitchPanel(Me)
        With _switch
            .Dock = DockStyle.Fill
        End With
        Me.Controls.Add(_switch)
    End Sub

    Friend _simulator As SimulatorForm
    Public Property Simulator() As SimulatorForm
        Get
            Return _simulator
        End Get
        Set(ByVal value As SimulatorForm)
            _simulator = value
        End Set
    End Property

    Friend WithEvents _switch As RTPropertySwitchPanel
    Public ReadOnly Property SwitchPanel() As RTPropertySwitchPanel
        Get
            Return _switch
        End Get
    End Property

    Protected WithEvents doc As GraphicEditorLibIII.GraphicDocument
    Public Property Document() As GraphicEditorLibIII.GraphicDocument
        Get
            Return doc
        End Get
        Set(ByVal value As GraphicEditorLibIII.GraphicDocument)
            Dim oldVal As GraphicEditorLibIII.GraphicDocument
            oldVal = Me.doc
            Me.doc = value

            ' Assigning the document already held does nothing: no rebuild, no hook and no event.
            If oldVal IsNot value Then
                If Not (value Is Nothing) Then
                    ' forceCreation is True so the controls are rebuilt even when the simulator's
                    ' selection already is this element.
                    SwitchPanel.createAndShowPropertiesFrom(value.SelectedElement, True)
                Else
                    SwitchPanel.createAndShowPropertiesFrom(Nothing, True)
                End If
                ' The hook runs before any DocumentChanged subscriber.
                Me.OnDocumentChanged(Me, New EventArgs)
                RaiseEvent DocumentChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Overridable Sub OnDocumentChanged(ByVal sender As RTPropertyControl, ByVal e As EventArgs)

    End Sub

    Public Sub createAndShowPropertiesFrom(ByVal ge As GraphicEditorLibIII.GraphicElement, Optional ByVal forceCreation As Boolean = False)
        Me.SwitchPanel.createAndShowPropertiesFrom(ge, forceCreation)

    End Sub

End Class
