' Replaces ComponentOne's C1.Win.C1Command for this project: commands, links, menus, toolbars,
' context menus and the command holder, built on WinForms' MenuStrip, ToolStrip and ContextMenuStrip.
Imports System.ComponentModel
Imports System.Collections.ObjectModel

Namespace C1.Win.C1Command

  Public Enum LookAndFeelEnum
    Classic = 0
    OfficeXP = 1
    Office2003 = 3
  End Enum

  Public Class ClickEventArgs
    Inherits EventArgs
  End Class

  Public Delegate Sub ClickEventHandler(ByVal sender As Object, ByVal e As ClickEventArgs)

  ''' <summary>
  ''' A command: one action with its caption, image and state, shown by any number of links.
  ''' Every link shows the same state; Click is raised with the command as sender.
  ''' </summary>
  Public Class C1Command
    Inherits Component

    Private _text As String = ""
    Private _image As Image
    Private _checked As Boolean
    Private _pressed As Boolean
    Private _visible As Boolean = True
    Private _toolTipText As String = ""

    Public Property Name As String
    Public Property Shortcut As Shortcut = Shortcut.None

    Public Event Click As ClickEventHandler
    Friend Event StateChanged As EventHandler

    Public Property Text() As String
      Get
        Return _text
      End Get
      Set(ByVal Value As String)
        _text = Value
        RaiseEvent StateChanged(Me, EventArgs.Empty)
      End Set
    End Property

    Public Property Image() As Image
      Get
        Return _image
      End Get
      Set(ByVal Value As Image)
        _image = Value
        RaiseEvent StateChanged(Me, EventArgs.Empty)
      End Set
    End Property

    Public Property Checked() As Boolean
      Get
        Return _checked
      End Get
      Set(ByVal Value As Boolean)
        _checked = Value
        RaiseEvent StateChanged(Me, EventArgs.Empty)
      End Set
    End Property

    Public Property Pressed() As Boolean
      Get
        Return _pressed
      End Get
      Set(ByVal Value As Boolean)
        _pressed = Value
        RaiseEvent StateChanged(Me, EventArgs.Empty)
      End Set
    End Property

    Public Property Visible() As Boolean
      Get
        Return _visible
      End Get
      Set(ByVal Value As Boolean)
        _visible = Value
        RaiseEvent StateChanged(Me, EventArgs.Empty)
      End Set
    End Property

    Public Property ToolTipText() As String
      Get
        Return _toolTipText
      End Get
      Set(ByVal Value As String)
        _toolTipText = Value
        RaiseEvent StateChanged(Me, EventArgs.Empty)
      End Set
    End Property

    Public Sub PerformClick()
      RaiseEvent Click(Me, New ClickEventArgs())
    End Sub

    ''' <summary>Copies the command's state onto one of the items that show it.</summary>
    Friend Sub applyTo(ByVal item As ToolStripItem, ByVal onToolBar As Boolean)
      item.Text = _text
      item.Image = _image
      item.Visible = _visible
      item.ToolTipText = _toolTipText
      If onToolBar AndAlso _image IsNot Nothing Then
        item.DisplayStyle = ToolStripItemDisplayStyle.Image
        If _toolTipText = "" Then item.ToolTipText = _text
      End If
      If TypeOf item Is ToolStripMenuItem Then
        CType(item, ToolStripMenuItem).Checked = _checked Or _pressed
        If Shortcut <> Shortcut.None Then
          CType(item, ToolStripMenuItem).ShortcutKeyDisplayString = TypeDescriptor.GetConverter(GetType(Keys)).ConvertToString(CType(Shortcut, Keys))
        End If
      ElseIf TypeOf item Is ToolStripButton Then
        CType(item, ToolStripButton).Checked = _checked Or _pressed
      End If
    End Sub

    ''' <summary>
    ''' Makes an item that shows this command and runs it when clicked.
    ''' </summary>
    Friend Overridable Function createItem(ByVal onToolBar As Boolean) As ToolStripItem
      Dim item As ToolStripItem
      If onToolBar Then item = New ToolStripButton() Else item = New ToolStripMenuItem()
      follow(item, onToolBar)
      AddHandler item.Click, Sub(s, e) PerformClick()
      Return item
    End Function

    ''' <summary>The item shows the command's state now and after every later change.</summary>
    Friend Sub follow(ByVal item As ToolStripItem, ByVal onToolBar As Boolean)
      applyTo(item, onToolBar)
      Dim refresh As EventHandler = Sub(s, e) applyTo(item, onToolBar)
      AddHandler StateChanged, refresh
      AddHandler item.Disposed, Sub(s, e) RemoveHandler StateChanged, refresh
    End Sub
  End Class

  ''' <summary>A command that opens a list of links: a submenu, or a drop-down button on a toolbar.</summary>
  Public Class C1CommandMenu
    Inherits C1Command

    Private _links As New C1CommandLinks()

    Public Property Font As Font
    Public Event Popup(ByVal sender As Object, ByVal e As EventArgs)

    Public ReadOnly Property CommandLinks() As C1CommandLinks
      Get
        Return _links
      End Get
    End Property

    Protected Friend Sub OnPopup()
      RaiseEvent Popup(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The drop-down is filled from CommandLinks when they change and each time it opens, after
    ''' Popup ran.
    ''' </summary>
    Friend Overrides Function createItem(ByVal onToolBar As Boolean) As ToolStripItem
      Dim item As ToolStripDropDownItem
      If onToolBar Then item = New ToolStripDropDownButton() Else item = New ToolStripMenuItem()
      follow(item, onToolBar)
      If Font IsNot Nothing Then item.DropDown.Font = Font
      Dim refill As EventHandler = Sub(s, e) C1CommandLinks.fill(item.DropDownItems, _links, False)
      refill(Me, EventArgs.Empty)
      AddHandler item.DropDownOpening, Sub(s, e)
                                         OnPopup()
                                         refill(s, e)
                                       End Sub
      AddHandler _links.Changed, refill
      AddHandler item.Disposed, Sub(s, e) RemoveHandler _links.Changed, refill
      Return item
    End Function
  End Class

  ''' <summary>A menu that pops up at a point of a control.</summary>
  Public Class C1ContextMenu
    Inherits C1CommandMenu

    Public Sub ShowContextMenu(ByVal control As Control, ByVal pt As Point)
      OnPopup()
      Dim strip As New ContextMenuStrip()
      If Font IsNot Nothing Then strip.Font = Font
      C1CommandLinks.fill(strip.Items, CommandLinks, False)
      AddHandler strip.Closed, Sub(s, e) control.BeginInvoke(New MethodInvoker(AddressOf strip.Dispose))
      strip.Show(control, pt)
    End Sub
  End Class

  ''' <summary>One place where a command is shown; Delimiter puts a separator before it.</summary>
  Public Class C1CommandLink
    Inherits Component

    Private _command As C1Command
    Private _delimiter As Boolean
    Private _text As String = ""

    Friend Event Changed As EventHandler

    Public Property Command() As C1Command
      Get
        Return _command
      End Get
      Set(ByVal Value As C1Command)
        _command = Value
        RaiseEvent Changed(Me, EventArgs.Empty)
      End Set
    End Property

    Public Property Delimiter() As Boolean
      Get
        Return _delimiter
      End Get
      Set(ByVal Value As Boolean)
        _delimiter = Value
        RaiseEvent Changed(Me, EventArgs.Empty)
      End Set
    End Property

    Public Property Text() As String
      Get
        Return _text
      End Get
      Set(ByVal Value As String)
        _text = Value
        RaiseEvent Changed(Me, EventArgs.Empty)
      End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal command As C1Command)
      Me.Command = command
    End Sub
  End Class

  Public Class C1CommandLinks
    Inherits Collection(Of C1CommandLink)

    Friend Event Changed As EventHandler

    Public Sub AddRange(ByVal links As C1CommandLink())
      For Each l As C1CommandLink In links
        Add(l)
      Next
    End Sub

    Private Sub link_Changed(ByVal sender As Object, ByVal e As EventArgs)
      RaiseEvent Changed(Me, EventArgs.Empty)
    End Sub

    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As C1CommandLink)
      MyBase.InsertItem(index, item)
      AddHandler item.Changed, AddressOf link_Changed
      RaiseEvent Changed(Me, EventArgs.Empty)
    End Sub

    Protected Overrides Sub RemoveItem(ByVal index As Integer)
      RemoveHandler Me(index).Changed, AddressOf link_Changed
      MyBase.RemoveItem(index)
      RaiseEvent Changed(Me, EventArgs.Empty)
    End Sub

    Protected Overrides Sub ClearItems()
      For Each l As C1CommandLink In Me
        RemoveHandler l.Changed, AddressOf link_Changed
      Next
      MyBase.ClearItems()
      RaiseEvent Changed(Me, EventArgs.Empty)
    End Sub

    ''' <summary>Replaces the items by one item per link, with a separator before each delimiter.</summary>
    Friend Shared Sub fill(ByVal items As ToolStripItemCollection, ByVal links As C1CommandLinks, ByVal onToolBar As Boolean)
      Dim old As New List(Of ToolStripItem)()
      For Each i As ToolStripItem In items
        old.Add(i)
      Next
      items.Clear()
      For Each i As ToolStripItem In old
        i.Dispose()
      Next
      For Each l As C1CommandLink In links
        If l.Delimiter AndAlso items.Count > 0 Then items.Add(New ToolStripSeparator())
        If l.Command Is Nothing Then
          items.Add(New ToolStripMenuItem(l.Text) With {.Enabled = False})
        Else
          items.Add(l.Command.createItem(onToolBar))
        End If
      Next
    End Sub
  End Class

  Public Class C1Commands
    Inherits Collection(Of C1Command)

    Public Sub AddRange(ByVal commands As C1Command())
      For Each c As C1Command In commands
        Add(c)
      Next
    End Sub

    Public Overloads Sub Remove(ByVal obj As Object)
      If TypeOf obj Is C1Command Then MyBase.Remove(CType(obj, C1Command))
    End Sub
  End Class

  ''' <summary>The form's menu bar.</summary>
  Public Class C1MainMenu
    Inherits MenuStrip

    Private WithEvents _links As New C1CommandLinks()

    Public ReadOnly Property CommandLinks() As C1CommandLinks
      Get
        Return _links
      End Get
    End Property

    Private Sub _links_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles _links.Changed
      C1CommandLinks.fill(Items, _links, False)
    End Sub
  End Class

  ''' <summary>A row of buttons; a link to a menu is a drop-down button.</summary>
  Public Class C1ToolBar
    Inherits ToolStrip

    Private WithEvents _links As New C1CommandLinks()

    Public Property CommandHolder As C1CommandHolder
    Public Property Movable As Boolean = True

    Public Sub New()
      MyBase.New()
      Dock = DockStyle.None
      GripStyle = ToolStripGripStyle.Hidden
    End Sub

    Public ReadOnly Property CommandLinks() As C1CommandLinks
      Get
        Return _links
      End Get
    End Property

    Private Sub _links_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles _links.Changed
      C1CommandLinks.fill(Items, _links, True)
    End Sub
  End Class

  ''' <summary>A panel at the top of its parent that holds toolbars side by side.</summary>
  Public Class C1CommandDock
    Inherits Panel
    Implements ISupportInitialize

    Public Property Id As Integer

    Public Sub New()
      Dock = DockStyle.Top
    End Sub

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub
  End Class

  ''' <summary>
  ''' Holds the commands of a form or control and runs a command when its Shortcut is pressed in the
  ''' owner. A key press that one holder runs is not passed on, so it runs one command only.
  ''' </summary>
  Public Class C1CommandHolder
    Inherits Component
    Implements ISupportInitialize

    Private _commands As New C1Commands()
    Private _owner As Control

    Public Property LookAndFeel As LookAndFeelEnum

    Public ReadOnly Property Commands() As C1Commands
      Get
        Return _commands
      End Get
    End Property

    Public Property Owner() As Control
      Get
        Return _owner
      End Get
      Set(ByVal Value As Control)
        If _owner IsNot Nothing Then RemoveHandler _owner.KeyDown, AddressOf owner_KeyDown
        _owner = Value
        If _owner Is Nothing Then Return
        If TypeOf _owner Is Form Then CType(_owner, Form).KeyPreview = True
        AddHandler _owner.KeyDown, AddressOf owner_KeyDown
      End Set
    End Property

    Private Sub owner_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
      If e.Handled Then Return
      For Each c As C1Command In _commands
        If c.Shortcut <> Shortcut.None AndAlso CType(c.Shortcut, Keys) = e.KeyData Then
          e.Handled = True
          e.SuppressKeyPress = True
          c.PerformClick()
          Return
        End If
      Next
    End Sub

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub
  End Class

End Namespace
