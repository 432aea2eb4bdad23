''' <summary>
''' Shows a preferences dialog with two category panels and switches between them from a tree view.
''' Setting EditorForm or Properties stores the value and passes the same reference to both panels.
''' setPropertiesToDialog and getPropertiesFromDialog forward to the Allgemein panel first, then the
''' Mathematica panel. Selecting a tree node clears the content area, adds the matching panel and
''' records its name in selectedCategory.
''' </summary>
Public Class PreferencesForm

    Sub New()
        MyBase.New()
        InitializeComponent()
        createAll()
    End Sub
    Friend edForm As EditorForm
    Friend _props As PropertiesManager
    Friend selectedCategory As String = ""
    Friend _catAllgemein As New PreferenceCategoryAllgemein
    Friend _catMathematica As New PreferenceCategoryMathematica
    Sub createAll()
        _catAllgemein.Dock = DockStyle.Fill
        _catMathematica.Dock = DockStyle.Fill

        ' Selecting Nodes(0) runs through TreeView1_AfterSelect, so the panel shown depends on
        ' that node's text. Nodes(0) must exist, or this call throws.
        TreeView1.SelectedNode = TreeView1.Nodes(0)
    End Sub

    Public Property EditorForm() As EditorForm
        Get
            Return edForm
        End Get
        Set(ByVal Value As EditorForm)
            edForm = Value
            _catAllgemein.EditorForm = Value
            _catMathematica.EditorForm = Value
        End Set
    End Property

    Public Property Properties() As PropertiesManager
        Get
            Return _props
        End Get
        Set(ByVal Value As PropertiesManager)
            _props = Value
            _catAllgemein.Properties = Value
            _catMathematica.Properties = Value
        End Set
    End Property

    Sub setPropertiesToDialog()
        _catAllgemein.setPropertiesToDialog()
        _catMathematica.setPropertiesToDialog()
    End Sub
    Sub getPropertiesFromDialog()
        _catAllgemein.getPropertiesFromDialog()
        _catMathematica.getPropertiesFromDialog()
    End Sub

    Private Sub TreeView1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        Dim txt As String = e.Node.Text
        ' Matching uses the exact, case-sensitive node text. Any other text leaves both the shown
        ' panel and selectedCategory unchanged.
        If txt.Equals("Allgemein") Then
            With PanelContent.Controls
                .Clear()
                .Add(_catAllgemein)
                selectedCategory = "Allgemein"
            End With
        ElseIf txt.Equals("Mathematica") Then
            With PanelContent.Controls
                .Clear()
                .Add(_catMathematica)
                selectedCategory = "Mathematica"
            End With
        End If
    End Sub
    Sub activateMathematicaPanel()
        ' This assumes Nodes(1) is the node whose text is "Mathematica". The index here and the
        ' text check in AfterSelect must agree.
        TreeView1.SelectedNode = TreeView1.Nodes(1)
    End Sub
    Sub activateAllgemeinPanel()
        TreeView1.SelectedNode = TreeView1.Nodes(0)
    End Sub
End Class
