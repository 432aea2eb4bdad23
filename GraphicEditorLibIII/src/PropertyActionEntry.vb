''' <summary>
''' A property-grid row whose value area holds a small "..." button. A click first runs the
''' overridable OnActionClick hook and then raises ActionClick, so subclasses react before outside
''' subscribers. The row reports a fixed preferred height of 21.
''' </summary>
Public Class PropertyActionEntry
    Inherits PropertyEntryControl

    Public Event ActionClick(ByVal sender As Object, ByVal e As System.EventArgs)


    Public Sub New()
        MyBase.New()
        createAll()
    End Sub

    Public Sub New(ByVal content As PropertyContent)
        MyBase.New()
        Me.PropertyContent = content
        createAll()
    End Sub

    Public Sub New(ByVal content As PropertyContent, ByVal description As String, ByVal value As Object)
        MyBase.New(content, description, value)
        createAll()
    End Sub

    ''' <summary>
    ''' Creates the button and docks it to the right edge of PanelValue, 18 pixels wide;
    ''' ActionButton stays Nothing until this runs.
    ''' </summary>
    Public Overrides Sub initializeValueComponents()
        _actionButton = New Button

        With _actionButton
            .Text = "..."
            .Font = New Font("Arial", 6, FontStyle.Regular)
            .FlatStyle = FlatStyle.Popup
            .Dock = DockStyle.Right
            .BackColor = Color.LightGray
            .Width = 18
        End With

        PanelValue.Controls.Add(_actionButton)
    End Sub

    Private Sub createAll()

    End Sub


    Public Overrides Function preferredHeight() As Integer
        Dim height As Integer = 21
        Return height
    End Function

    Friend WithEvents _actionButton As Button
    Public ReadOnly Property ActionButton() As Button
        Get
            Return _actionButton
        End Get
    End Property

    ''' <summary>
    ''' The hook runs before the event, so an override of OnActionClick sees the click before any
    ''' ActionClick handler does.
    ''' </summary>
    Private Sub _actionButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _actionButton.Click
        OnActionClick(sender, e)
        RaiseEvent ActionClick(sender, e)
    End Sub

    Public Overridable Sub OnActionClick(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

End Class
