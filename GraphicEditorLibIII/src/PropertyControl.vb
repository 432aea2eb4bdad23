''' <summary>
''' Property pane of a document: shows the settings of the element selected in it through a swap
''' panel, and follows the document's selection.
''' </summary>
Public Class PropertyControl
    Inherits System.Windows.Forms.UserControl

    Public Event DocumentChanged(ByVal sender As PropertyControl, ByVal e As EventArgs)

    Public Sub New()
        MyBase.New()
        createAll()
    End Sub

    Public Sub createAll()
        _switch = New PropertySwitchPanel(Me)
        _switch.Dock = DockStyle.Fill
        Me.Controls.Add(_switch)
    End Sub

    Friend _switch As PropertySwitchPanel
    Public ReadOnly Property SwitchPanel() As PropertySwitchPanel
        Get
            Return _switch
        End Get
    End Property

    ''' <summary>
    ''' The pane registers itself as the document's PropertyControl, and the old document's slot is
    ''' cleared, so only the current document refreshes it.
    ''' </summary>
    Protected WithEvents doc As GraphicDocument
    Public Property Document() As GraphicDocument
        Get
            Return doc
        End Get
        Set(ByVal Value As GraphicDocument)
            Dim oldVal As GraphicDocument = Me.doc
            Me.doc = Value
            If oldVal IsNot Value Then
                If oldVal IsNot Nothing AndAlso oldVal.PropertyControl Is Me Then oldVal.PropertyControl = Nothing
                If Value IsNot Nothing Then
                    Value.PropertyControl = Me
                    SwitchPanel.createAndShowPropertiesFrom(Value.SelectedElement, True)
                Else
                    SwitchPanel.createAndShowPropertiesFrom(Nothing, True)
                End If
                RaiseEvent DocumentChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Sub createAndShowPropertiesFrom(ByVal ge As GraphicElement, Optional ByVal forceCreation As Boolean = False)
        Me.SwitchPanel.createAndShowPropertiesFrom(ge, forceCreation)
    End Sub

    Private Sub doc_SelectionChanged(ByVal sender As GraphicDocument, ByVal e As SelectionChangedEventArgs) Handles doc.SelectionChanged
        createAndShowPropertiesFrom(e.element)
    End Sub

End Class
