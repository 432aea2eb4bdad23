' A collapsible property-grid section: a header with a description and an expand button sits above
' a body panel that holds the child rows. Children are stacked docked to the top and must
' implement IPropertyElement, since content assignment, height calculation and layout all cast
' them to it. Toggling the button flips the collapsed state, resizes the section to its preferred
' height and asks the shared PropertyContent to lay out again.
Imports System.ComponentModel


Partial Public Class PropertyCategoryControl
    Implements IPropertyElement

    Friend _content As PropertyContent
    Friend _elements As ArrayList = New ArrayList
    Friend _collapsed As Boolean = False


    Public Sub New()
        MyBase.New()

        InitializeComponent()
        createAll()
    End Sub

    Sub New(ByVal content As PropertyContent)
        MyBase.New()
        InitializeComponent()
        Me.PropertyContent = content
        createAll()
    End Sub

    Sub New(ByVal content As PropertyContent, ByVal description As String)
        MyBase.New()
        InitializeComponent()
        Me.PropertyContent = content
        Me.Description = description
        createAll()
    End Sub

    Sub createAll()
        ' Double buffering, with all painting done in WM_PAINT, avoids flicker when the section is
        ' resized.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer Or ControlStyles.UserPaint, True)
    End Sub

    Public Property PropertyContent() As PropertyContent Implements IPropertyElement.PropertyContent
        Get
            Return _content
        End Get
        Set(ByVal Value As PropertyContent)
            _content = Value
            ' Pushes the same content down to every child; throws if any element is not an
            ' IPropertyElement.
            For Each elem As IPropertyElement In Elements
                elem.PropertyContent = Value
            Next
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

    Public Overridable Sub addElement(ByVal elem As Control)
        ' The newest element goes to the front of the list, and the body is then rebuilt from the
        ' whole list so its control order matches Elements.
        Elements.Insert(0, elem)

        elem.Dock = DockStyle.Top


        If Me.PanelBody.Controls.Count > 0 Then
            Me.PanelBody.Controls.Clear()
        End If

        For i As Integer = 0 To Elements.Count - 1
            Me.PanelBody.Controls.Add(Elements.Item(i))
            ' Tab order runs opposite to list order: with three elements, item 0 (the newest) gets
            ' TabIndex 2 and item 2 gets 0.
            CType(Elements.Item(i), Control).TabIndex = Elements.Count - 1 - i
        Next
    End Sub

    Public Overridable Sub removeElement(ByVal elem As Control)
        Elements.Remove(elem)

        If PanelBody.Controls.Contains(elem) Then
            Me.PanelBody.Controls.Remove(elem)
        End If
    End Sub


    ''' <summary>
    ''' Overridden without calling the base, so no Paint event is raised for this control.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

    End Sub

    Public Property Collapsed() As Boolean
        Get
            Return _collapsed
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                collapse()
            Else
                expand()
            End If
            If Me.PropertyContent IsNot Nothing Then
                Me.PropertyContent.applyLayout()
            End If
        End Set
    End Property

    Public Property Expanded() As Boolean
        Get
            Return Not _collapsed
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                expand()
            Else
                collapse()
            End If
            If Me.PropertyContent IsNot Nothing Then
                Me.PropertyContent.applyLayout()
            End If
        End Set
    End Property

    Friend Sub collapse()
        ' The flag is set before preferredHeight is read, because that method checks Collapsed to
        ' decide whether to include the children.
        _collapsed = True
        Me.btnExpand.Text = "+"
        Me.Height = preferredHeight()
        If Me.PropertyContent IsNot Nothing Then
            Me.PropertyContent.applyLayout()
        End If
        Me.btnExpand.Refresh()
    End Sub

    Friend Sub expand()
        _collapsed = False
        Me.btnExpand.Text = "-"
        Me.Height = preferredHeight()
        If Me.PropertyContent IsNot Nothing Then
            Me.PropertyContent.applyLayout()
        End If
        Me.btnExpand.Refresh()
    End Sub


    Friend Function calculatePreferredElementsHeight() As Integer
        Dim height As Integer = 0

        For Each elem As IPropertyElement In Elements
            height += elem.preferredHeight()
        Next
        Return height
    End Function


    Function preferredHeight() As Integer Implements IPropertyElement.preferredHeight
        ' Example: a header of 20 with two 21-high rows gives 62 expanded and 20 collapsed; a
        ' section without elements gives 0, collapsed or not.
        Dim height As Integer = Me.PanelHeader.Height

        If Elements Is Nothing OrElse Elements.Count = 0 Then
            height = 0
        End If

        If Me.Collapsed Then
            Return height
        Else
            height += calculatePreferredElementsHeight()
            Return height
        End If

    End Function

    Sub applyLayout() Implements IPropertyElement.applyLayout
        ' Sizes this section first, then lets each child size itself.
        Me.Height = preferredHeight()
        For Each elem As IPropertyElement In Elements
            elem.applyLayout()
        Next
    End Sub

    Private Sub btnExpand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExpand.Click
        Expanded = Not Expanded
    End Sub

    Public Property Description() As String
        Get
            Return Me.LabelDescription.Text
        End Get
        Set(ByVal Value As String)
            Me.LabelDescription.Text = Value
        End Set
    End Property

End Class
