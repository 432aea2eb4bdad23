''' <summary>
''' A yes/no property row built on a drop-down list restricted to two entries, where index 0 stands
''' for True and index 1 for False; Value converts between that selection and a Boolean.
''' </summary>
Public Class PropertyBooleanEntry
    Inherits PropertyListEntry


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
        MyBase.New(content)
        ' The list entries are added before Value is set, since selecting an index on an empty
        ' list would fail.
        createAll()
        Me.Description = description
        Me.Value = value
    End Sub

    Private Sub createAll()
        With Me.ListProperty
            .DropDownStyle = ComboBoxStyle.DropDownList
            addEntry("Ja")
            addEntry("Nein")
        End With
    End Sub


    Public Overrides Property Value() As Object
        Get
            ' Any index but 0, including -1 for no selection, reads as False.
            If Me.ListProperty.SelectedIndex = 0 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Object)
            ' Nothing leaves the current selection unchanged; any other value goes through CBool.
            If Value Is Nothing Then
            Else
                If CBool(Value) Then
                    Me.ListProperty.SelectedIndex = 0
                Else
                    Me.ListProperty.SelectedIndex = 1
                End If
            End If
        End Set
    End Property
End Class
