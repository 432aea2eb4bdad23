''' <summary>
''' Pane of the "Formeln" tab: shows the formula categories that SimulatorForm.createFormulaProperties
''' builds, and hands them to the simulator state as SimulatorGeomFormulaEntry items.
''' </summary>
Public Class FormulaPropertyControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' The category names in the order of FormulaPropertyList, which createFormulaProperties fills
    ''' backwards; an entry's category is its index in that list plus 1.
    ''' </summary>
    Private Shared ReadOnly CategoryNames As String() = {"Wurzelortskurve", "Bode-Diagramm", "Ortskurve", "Antwortfunktion", "Übertragungsfunktionen des Regelkreises", "Übertragungsfunktionen der Führungs- und Störgrößen", "Übertragungsfunktionen der Blöcke"}

    Friend _content As New PropertyContent

    Public Sub New()
        MyBase.New()
        _content.Dock = DockStyle.Fill
        _content.BackColor = Color.White
        Controls.Add(_content)
    End Sub

    Public Property Simulator As SimulatorForm

    ''' <summary>Computes the formulas through the simulator's kernel and shows them.</summary>
    Public Sub createAndShowProperties(ByVal force As Boolean)
        If Simulator Is Nothing Then Exit Sub
        Simulator.createFormulaProperties()
        showCategories(Simulator.FormulaPropertyList)
    End Sub

    Private Sub showCategories(ByVal categories As ArrayList)
        _content.Controls.Clear()
        Dim idx As Integer = 0
        For Each category As IPropertyElement In categories
            category.PropertyContent = _content
            Dim ctrl As Control = CType(category, Control)
            ctrl.Dock = DockStyle.Top
            _content.Controls.Add(ctrl)
            ctrl.TabIndex = categories.Count - 1 - idx
            category.applyLayout()
            idx += 1
        Next
        _content.applyLayout()
    End Sub

    ''' <summary>The shown formulas, top to bottom, with their category, text and picture.</summary>
    Public Function evaluateSimulatorFormulaEntries() As ArrayList
        Dim res As New ArrayList
        If Simulator Is Nothing OrElse Simulator.FormulaPropertyList Is Nothing Then Return res
        Dim categories As ArrayList = Simulator.FormulaPropertyList
        For c As Integer = categories.Count - 1 To 0 Step -1
            Dim elements As ArrayList = CType(categories(c), IPropertyElement).Elements
            For i As Integer = elements.Count - 1 To 0 Step -1
                Dim entry As FormulaPropertyEntry = TryCast(elements(i), FormulaPropertyEntry)
                If entry Is Nothing Then Continue For
                Dim ge As New SimulatorGeomFormulaEntry
                ge.category = CType(c + 1, SimulatorGeomFormulaEntryCategory)
                ge.text = entry.Description
                ge.image = entry.FormulaImage
                res.Add(ge)
            Next
        Next
        Return res
    End Function

    ''' <summary>Shows stored formulas again, without the kernel.</summary>
    Public Sub applySimulatorFormulaEntries(ByVal arr As ArrayList)
        Dim categories As New ArrayList
        For Each name As String In CategoryNames
            categories.Add(New PropertyCategoryControl(Nothing, name))
        Next
        For Each ge As SimulatorGeomFormulaEntry In arr
            If ge.category < 1 OrElse ge.category > categories.Count Then Continue For
            Dim entry As New FormulaPropertyEntry
            entry.Description = ge.text
            entry.FormulaImage = ge.image
            CType(categories(ge.category - 1), PropertyCategoryControl).addElement(entry)
        Next
        If Simulator IsNot Nothing AndAlso Simulator.FormulaPropertyList IsNot Nothing Then
            Simulator.FormulaPropertyList.Clear()
            Simulator.FormulaPropertyList.AddRange(categories)
        End If
        showCategories(categories)
    End Sub
End Class
