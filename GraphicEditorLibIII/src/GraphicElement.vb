' Defines one node in a tree of graphic elements that a GraphicDocument draws, hit-tests, prints,
' edits through property-entry controls and stores as nested XML. Each element keeps its bounds in
' its parent's client coordinates. Unset colours, font, cursor and context menu are inherited from
' the ancestors and then from the document. Values are mirrored into property entries, whose
' change handlers write edits back. Mouse and drag input enters at the root dispatchers, is
' translated into each level's client space and is forwarded to the topmost child under the point;
' mouseDestination captures the child that took a press until release. Most events are preceded by
' an overridable On method, so subclasses shape drawing, regions and behaviour while outside code
' listens.
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Collections
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Xml

Imports C1.C1PrintDocument

Imports C1.Win.C1Command

''' <summary>
''' Implements ICloneable through Clone, IDisposable through Dispose and XMLDataStorage through
''' saveXML and loadXML. Each of these is overridable, and the save, load and clone steps recurse
''' over the child list.
''' </summary>
Public Class GraphicElement
  Implements ICloneable
  Implements IDisposable
  Implements XMLDataStorage

#Region "Variables"
  ''' <summary>
  ''' Controls only whether loadXML writes the exceptions it swallows while creating child elements
  ''' to the console; loading carries on either way.
  ''' </summary>
  Private _debug As Boolean = True

  '================================================
  ' Start: Components
  '================================================

  Public doc As GraphicDocument

  ''' <summary>
  ''' When True, Dispose removes this element's ID from the document's registry. populateDestroyID
  ''' sets it for a whole subtree, so the subtree can be disposed without touching the registry.
  ''' </summary>
  Friend destroyID As Boolean = True
  ''' <summary>
  ''' These hold the element's own values. Color.Empty, or Nothing for the font, means unset, and
  ''' the public getters then inherit from the parent chain or the document. Saving and cloning read
  ''' these raw fields, so an inherited value stays inherited in the copy or file.
  ''' </summary>
  Friend _foreColor As Color
  Friend _backColor As Color
  Friend _selectedForeColor As Color
  Friend _selectedBackColor As Color
  Friend _hoverForeColor As Color
  Friend _hoverBackColor As Color
  Friend _textColor As Color
  Friend _selectedTextColor As Color
  Friend _hoverTextColor As Color
  Friend _font As Font

  '================================================
  ' Start: Properties
  '================================================

  Friend _properties As New ArrayList

  ''' <summary>
  ''' Category controls built by createProperties. They group the individual entries and are
  ''' themselves the items placed in _properties.
  ''' </summary>
  Friend _catAllgemein As PropertyCategoryControl
  Friend _catFarben As PropertyCategoryControl
  Friend _catSchriften As PropertyCategoryControl
  Friend _catSonstiges As PropertyCategoryControl

  ''' <summary>
  ''' Key in the document's ID registry. Grid edits change it between destroyIDFactory and
  ''' registerIDFactory so that the registry follows the new key.
  ''' </summary>
  Protected _id As String = ""
  Friend _name As String = ""

  ''' <summary>
  ''' Reference point in the element's own coordinates. updateRegion resets it to the centre on
  ''' every refresh, and doSnapToGrid aligns this point to the grid.
  ''' </summary>
  Friend _hotSpot As New Point(0, 0)
  ''' <summary>
  ''' Location is in the parent's client coordinates, or the document's when there is no parent;
  ''' Size is the element's own extent. Defaults to 50 by 50 at the origin.
  ''' </summary>
  Friend _bounds As New Rectangle(0, 0, 50, 50)
  ''' <summary>
  ''' Hit-test shape in the element's own coordinates, with (0,0) at its top-left corner. The
  ''' initializer reads Width and Height, which works only because _bounds is declared and
  ''' initialised just above, giving 50 by 50 until updateRegion replaces it.
  ''' </summary>
  Protected _region As Region = New Region(New Rectangle(0, 0, Me.Width, Me.Height))

  Protected _visible As Boolean = True
  Protected _moveable As Boolean = True
  Protected _resizable As Boolean = True
  Protected _selected As Boolean = False

  ''' <summary>
  ''' WithEvents routes the list's add, insert, remove and clear events to the handlers in the
  ''' Childs region, which maintain each child's Parent. Assigning a new list object, directly or
  ''' while cloning, rewires those handlers to that list.
  ''' </summary>
  Protected WithEvents _graphicElements As New GraphicElementArrayList

  ''' <summary>
  ''' Child that took the last press at this level. While it is set, move, up, click and
  ''' double-click are forwarded to it whatever lies under the pointer. MouseUpDispatcher clears it
  ''' for the subtree.
  ''' </summary>
  Friend mouseDestination As GraphicElement = Nothing
  ''' <summary>
  ''' Client-coordinate point of the last press. It stays fixed while moving and is the reference
  ''' from which OnMouseMove measures deltas.
  ''' </summary>
  Friend mouseOrigin As New Point(0, 0)
  ''' <summary>
  ''' True from a press that starts a move, or from ForceMoving, until the next OnMouseUp.
  ''' </summary>
  Friend isMoving As Boolean = False
  Friend lastPressedButton As MouseButtons = MouseButtons.None
  ''' <summary>
  ''' Cursor to put back when a move ends; it is captured when moving starts.
  ''' </summary>
  Friend savedMovingCursor As Cursor
  ''' <summary>
  ''' Set by the enter dispatcher only when the pointer is over this element and none of its
  ''' children. OnPaint and OnPrint then use the hover colours.
  ''' </summary>
  Public isMouseInside As Boolean = False
  ''' <summary>
  ''' Child currently under the pointer as tracked by move and enter dispatching. It is used to send
  ''' a leave to the old child and an enter to the new one when the pointer crosses between
  ''' children.
  ''' </summary>
  Protected mouseTarget As GraphicElement = Nothing
  ''' <summary>
  ''' Drag-time counterpart of mouseTarget: the child under the pointer during a drag, skipping the
  ''' excluded element.
  ''' </summary>
  Friend mouseDragTarget As GraphicElement
  ''' <summary>
  ''' True while a drag hovers over this element itself rather than over a child. Painting treats it
  ''' like mouse hover.
  ''' </summary>
  Public isDragging As Boolean = False

  ''' <summary>
  ''' Flag and current editor control. Editor is filled by CreateEditorImpl and reset when editing
  ''' stops or is cancelled.
  ''' </summary>
  Protected _isEditable As Boolean = False
  Protected _editor As Control

  ''' <summary>
  ''' _cursor is this element's own cursor, or Nothing to inherit. savedCursor keeps the document
  ''' cursor that setCursor replaced, so restoreCursor can bring it back.
  ''' </summary>
  Protected _cursor As Cursor = Nothing
  Protected savedCursor As Cursor

  ''' <summary>
  ''' Own context menu, or Nothing to use an ancestor's or the document's menu, as resolved by
  ''' evaluateContextMenu.
  ''' </summary>
  Protected _contextMenu As C1ContextMenu

  ''' <summary>
  ''' Copy produced by the last Clone of this element. A child being cloned looks it up to find its
  ''' new parent; clearCloneHolder resets it over a subtree.
  ''' </summary>
  Protected _cloneHolder As GraphicElement

#End Region

  '================================================
  ' Start: Events
  '================================================

#Region "Events"

  ''' <summary>
  ''' Events pass this element, or the sender they were given, as sender. Mouse and drag events
  ''' carry coordinates translated into this element's client space. MouseEnter and MouseLeave are
  ''' the exception: they receive the caller's arguments unchanged.
  ''' </summary>
  Public Event HoverForeColorChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)
  Public Event DocumentChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)
  Public Event SelectedChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)
  Public Event HoverBackColorChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)
  Public Event DragEnter(ByVal sender As Object, ByVal e As MouseEventArgs)
  Public Event IDChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)
  Public Event DragLeave(ByVal sender As Object, ByVal e As MouseEventArgs)
  Public Event NameChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)
  Public Event MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
  Public Event MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
  Public Event MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
  Public Event MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
  ''' <summary>
  ''' Raised by updateRegion after OnDrawRegion. Handlers may add figures to the same path, which
  ''' then becomes the hit-test region.
  ''' </summary>
  Public Event DrawRegion(ByVal sender As GraphicElement, ByVal grPath As GraphicsPath)
  Public Event HoverTextColorChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)
  Public Event DragEnd(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal exclude As GraphicElement)
  Public Event Resize(ByVal sender As GraphicElement, ByVal e As EventArgs)
  Public Event LocationChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)
  Public Event SelectedBackColorChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)
  Public Event Click(ByVal sender As Object, ByVal e As MouseEventArgs)
  ''' <summary>
  ''' Raised by PrintImpl after OnPrint, with the same offsets the element used to place itself on
  ''' the print document.
  ''' </summary>
  Public Event Print(ByVal sender As GraphicElement, ByVal doc As C1PrintDocument, ByVal offsetX As Integer, ByVal offsetY As Integer)
  Public Event ElementAdded(ByVal sender As Object, ByVal e As GraphicElement)
  Public Event MouseEnter(ByVal sender As Object, ByVal e As MouseEventArgs)
  Public Event SelectedTextColorChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)
  Public Event MouseLeave(ByVal sender As Object, ByVal e As MouseEventArgs)
  Public Event DoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs)
  Public Event ElementInserted(ByVal sender As Object, ByVal idx As Integer, ByVal e As GraphicElement)
  Public Event MoveableChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)
  Public Event BackColorChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)
  Public Event FontChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)
  Public Event SelectedForeColorChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)
  Public Event ForeColorChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)
  Public Event TextColorChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)
  Public Event VisibleChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)
  Public Event ParentChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)
  Public Event OpeningContextMenu(ByVal sender As GraphicElement, ByVal cm As C1ContextMenu, ByVal x As Integer, ByVal y As Integer)
  Public Event ElementRemoved(ByVal sender As Object, ByVal e As GraphicElement)
  Public Event ParentLocationChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)
  Public Event ParentResize(ByVal sender As GraphicElement, ByVal e As EventArgs)
  Public Event ElementsCleared(ByVal sender As Object, ByVal e As EventArgs)
  Public Event Dropped(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal exclude As GraphicElement, ByVal droppedObj As GraphicElement)
  ''' <summary>
  ''' Handlers set the editor field of the EditorEvent. CreateEditorImpl stores that control as
  ''' Editor and returns it.
  ''' </summary>
  Public Event CreateEditor(ByVal sender As Object, ByVal e As EditorEvent)
  Public Event EditorCanceled(ByVal sender As Object, ByVal e As EventArgs)
  Public Event Paint(ByVal sender As GraphicElement, ByVal e As System.Windows.Forms.PaintEventArgs)
  Public Event EditorStopped(ByVal sender As Object, ByVal e As EventArgs)
  Public Event ResizableChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)

#End Region

#Region "Document"

  Public Property Document() As GraphicDocument
    Get
      Return doc
    End Get
    Set(ByVal Value As GraphicDocument)
      ' The comparison is made before assigning, so the change hook and event fire only when the
      ' reference really changes.
      Dim fire As Boolean = doc Is Value
      doc = Value
      If fire = False Then
        OnDocumentChanged(New EventArgs())
        RaiseEvent DocumentChanged(Me, New EventArgs())
      End If
      ' This loop runs whether or not the reference changed. Reassigning the same document
      ' therefore still pushes it to every descendant through their own setters.
      Dim elem As GraphicElement
      For Each elem In GraphicElements
        elem.Document = Value
      Next
    End Set
  End Property

  Public Overridable Sub OnDocumentChanged(ByVal e As EventArgs)

  End Sub

#End Region

#Region "Parent"

  ''' <summary>
  ''' WithEvents ties ParentElement_Resize and ParentElement_LocationChanged to the current parent.
  ''' Assigning a new parent detaches those handlers from the old one and attaches them to the new
  ''' one.
  ''' </summary>
  Protected WithEvents parentElement As GraphicElement

  Public Property Parent() As GraphicElement
    Get
      Return parentElement
    End Get
    Set(ByVal Value As GraphicElement)
      ' The events fire only on a real change of reference. The list handlers set Parent on add
      ' and insert and clear it on remove, so the parent's own child list does not have to be
      ' touched here.
      Dim fire As Boolean = parentElement Is Value
      parentElement = Value
      If fire = False Then
        OnParentChanged(New EventArgs())
        RaiseEvent ParentChanged(Me, New EventArgs())
      End If
    End Set
  End Property

  Public Overridable Sub OnParentChanged(ByVal e As EventArgs)

  End Sub

#End Region

  '================================================
  ' Start: Constructor
  '================================================

#Region "Constructor"

  ''' <summary>
  ''' Leaves Document, ID and region at their field defaults. loadXML creates children through this
  ''' constructor by reflection and sets Document before loading their attributes.
  ''' </summary>
  Public Sub New()
    createAll()
  End Sub

  ''' <summary>
  ''' The document is assigned before createNewIDFactory, which receives this element, and
  ''' updateRegion then builds the region for the default bounds. The doc argument must not be
  ''' Nothing, since it is dereferenced directly.
  ''' </summary>
  Public Sub New(ByVal doc As GraphicDocument)
    Document = doc
    doc.createNewIDFactory(Me)
    updateRegion()
    createAll()
  End Sub

  Private Sub createAll()
  End Sub

#End Region

#Region "Dispose"

  ''' <summary>
  ''' Sets destroyID on this element and, recursively, on all its descendants.
  ''' </summary>
  Friend Sub populateDestroyID(ByVal value As Boolean)
    destroyID = value
    Dim elem As GraphicElement
    For Each elem In GraphicElements
      elem.populateDestroyID(value)
    Next
  End Sub

  ''' <summary>
  ''' The ID is unregistered first, while doc is still set. References are then dropped and the
  ''' children disposed depth-first. A document must be present when destroyID is True. Assigning
  ''' Nothing to the colours and font returns them to the unset state.
  ''' </summary>
  Public Overridable Sub Dispose() Implements IDisposable.Dispose
    If destroyID Then
      doc.destroyIDFactory(Me)
    End If
    doc = Nothing
    parentElement = Nothing
    _bounds = Nothing
    _foreColor = Nothing
    _backColor = Nothing
    _selectedForeColor = Nothing
    _selectedBackColor = Nothing
    _hoverForeColor = Nothing
    _hoverBackColor = Nothing
    _textColor = Nothing
    _selectedTextColor = Nothing
    _hoverTextColor = Nothing
    _font = Nothing
    _contextMenu = Nothing
    _cursor = Nothing
    Dim elem As GraphicElement
    ' Each child runs its own Dispose, which recurses into its children and unregisters its ID
    ' when its destroyID is set.
    For Each elem In GraphicElements
      elem.Dispose()
    Next
    ' Child elemets will be disposed by the previous loop.
    GraphicElements.GraphicElements.Clear()
  End Sub

#End Region

#Region "UIDesign"

  ' renders a good color
  Public Property ForeColor() As Color
    Get
      ' Resolution order is the own non-empty colour, then the parent's resolved colour (which may
      ' itself inherit), then the document's. Example: own empty, parent empty and document Black
      ' gives Black. With neither a parent nor a document the result is Color.Empty, the default
      ' of the structure.
      If _foreColor.IsEmpty Then
        If Not Parent Is Nothing Then
          Return Parent.ForeColor
        ElseIf Not Document Is Nothing Then
          Return Document.ForeColor
        End If
        Return Nothing
      Else
        Return _foreColor
      End If
    End Get
    Set(ByVal Value As Color)
      ' The comparison is against the raw field, not the inherited value. Explicitly setting a
      ' colour equal to the inherited one therefore still counts as a change and stores it as the
      ' element's own.
      Dim fire As Boolean = _foreColor.Equals(Value)
      _foreColor = Value
      If fire = False Then
        ' The field is assigned before the entry is updated. If the entry reports the change back
        ' through _entryForeColor_PropertyChanged, that handler sees an equal value and stops.
        If Not PropertyColorEntryForeColor Is Nothing Then
          PropertyColorEntryForeColor.Value = _foreColor
        End If
        OnForeColorChanged(Me, New EventArgs())
        RaiseEvent ForeColorChanged(Me, New EventArgs())
      End If
    End Set
  End Property
  Public Overridable Sub OnForeColorChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)

  End Sub

  ' Renders a good Color
  Public Property BackColor() As Color
    Get
      ' Same resolution chain as ForeColor, ending at the document's BackColor.
      If _backColor.IsEmpty Then
        If Not Parent Is Nothing Then
          Return Parent.BackColor
        ElseIf Not Document Is Nothing Then
          Return Document.BackColor
        End If
        Return Nothing
      Else
        Return _backColor
      End If
    End Get
    Set(ByVal Value As Color)
      Dim fire As Boolean = _backColor.Equals(Value)
      _backColor = Value
      If fire = False Then
        If Not PropertyColorEntryBackColor Is Nothing Then
          PropertyColorEntryBackColor.Value = _backColor
        End If
        OnBackColorChanged(Me, New EventArgs())
        RaiseEvent BackColorChanged(Me, New EventArgs())
      End If
    End Set
  End Property
  Public Overridable Sub OnBackColorChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)

  End Sub

  ' Renders a good Color
  Public Property SelectedForeColor() As Color
    Get
      If _selectedForeColor.IsEmpty Then
        If Not Parent Is Nothing Then
          Return Parent.SelectedForeColor
        ElseIf Not Document Is Nothing Then
          ' At the root this falls back to the document's ForeColor, because the document offers
          ' no separate selected colour here. An unset selected colour across a whole tree
          ' therefore matches the normal foreground.
          Return Document.ForeColor
        End If
        Return Nothing
      Else
        Return _selectedForeColor
      End If
    End Get
    Set(ByVal Value As Color)
      Dim fire As Boolean = _selectedForeColor.Equals(Value)
      _selectedForeColor = Value
      If fire = False Then
        If Not PropertyColorEntrySelectedForeColor Is Nothing Then
          PropertyColorEntrySelectedForeColor.Value = _selectedForeColor
        End If
        OnSelectedForeColorChanged(Me, New EventArgs())
        RaiseEvent SelectedForeColorChanged(Me, New EventArgs())
      End If
    End Set
  End Property
  Public Overridable Sub OnSelectedForeColorChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)

  End Sub

  ' Renders a good Color
  Public Property SelectedBackColor() As Color
    Get
      If _selectedBackColor.IsEmpty Then
        If Not Parent Is Nothing Then
          Return Parent.SelectedBackColor
        ElseIf Not Document Is Nothing Then
          ' The root-level fallback is the document's plain BackColor.
          Return Document.BackColor
        End If
        Return Nothing
      Else
        Return _selectedBackColor
      End If
    End Get
    Set(ByVal Value As Color)
      Dim fire As Boolean = _selectedBackColor.Equals(Value)
      _selectedBackColor = Value
      If fire = False Then
        If Not PropertyColorEntrySelectedBackColor Is Nothing Then
          PropertyColorEntrySelectedBackColor.Value = _selectedBackColor
        End If
        OnSelectedBackColorChanged(Me, New EventArgs())
        RaiseEvent SelectedBackColorChanged(Me, New EventArgs())
      End If
    End Set
  End Property
  Public Overridable Sub OnSelectedBackColorChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)

  End Sub

  ' Renders a good Color
  Public Property HoverForeColor() As Color
    Get
      If _hoverForeColor.IsEmpty Then
        If Not Parent Is Nothing Then
          Return Parent.HoverForeColor
        ElseIf Not Document Is Nothing Then
          ' As with the selected colours, the root-level fallback is the document's normal
          ' ForeColor.
          Return Document.ForeColor
        End If
        Return Nothing
      Else
        Return _hoverForeColor
      End If
    End Get
    Set(ByVal Value As Color)
      Dim fire As Boolean = _hoverForeColor.Equals(Value)
      _hoverForeColor = Value
      If fire = False Then
        If Not PropertyColorEntryHoverForeColor Is Nothing Then
          PropertyColorEntryHoverForeColor.Value = _hoverForeColor
        End If
        OnHoverForeColorChanged(Me, New EventArgs())
        RaiseEvent HoverForeColorChanged(Me, New EventArgs())
      End If
    End Set
  End Property
  Public Overridable Sub OnHoverForeColorChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)

  End Sub

  ' Renders a good Color
  Public Property HoverBackColor() As Color
    Get
      If _hoverBackColor.IsEmpty Then
        If Not Parent Is Nothing Then
          Return Parent.HoverBackColor
        ElseIf Not Document Is Nothing Then
          ' The root-level fallback is the document's BackColor.
          Return Document.BackColor
        End If
        Return Nothing
      Else
        Return _hoverBackColor
      End If
    End Get
    Set(ByVal Value As Color)
      Dim fire As Boolean = _hoverBackColor.Equals(Value)
      _hoverBackColor = Value
      If fire = False Then
        If Not PropertyColorEntryHoverBackColor Is Nothing Then
          PropertyColorEntryHoverBackColor.Value = _hoverBackColor
        End If
        OnHoverBackColorChanged(Me, New EventArgs())
        RaiseEvent HoverBackColorChanged(Me, New EventArgs())
      End If
    End Set
  End Property
  Public Overridable Sub OnHoverBackColorChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)

  End Sub

  ' Renders a good Color
  Public Property TextColor() As Color
    Get
      If _textColor.IsEmpty Then
        If Not Parent Is Nothing Then
          Return Parent.TextColor
        ElseIf Not Document Is Nothing Then
          ' Text colours also fall back to the document's ForeColor at the root.
          Return Document.ForeColor
        End If
        Return Nothing
      Else
        Return _textColor
      End If
    End Get
    Set(ByVal Value As Color)
      Dim fire As Boolean = _textColor.Equals(Value)
      _textColor = Value
      If fire = False Then
        If Not PropertyColorEntryTextColor Is Nothing Then
          PropertyColorEntryTextColor.Value = _textColor
        End If
        OnTextColorChanged(Me, New EventArgs())
        RaiseEvent TextColorChanged(Me, New EventArgs())
      End If
    End Set
  End Property
  Public Overridable Sub OnTextColorChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)

  End Sub

  ' Renders a good Color
  Public Property SelectedTextColor() As Color
    Get
      If _selectedTextColor.IsEmpty Then
        If Not Parent Is Nothing Then
          Return Parent.SelectedTextColor
        ElseIf Not Document Is Nothing Then
          ' The root-level fallback is the document's ForeColor.
          Return Document.ForeColor
        End If
        Return Nothing
      Else
        Return _selectedTextColor
      End If
    End Get
    Set(ByVal Value As Color)
      Dim fire As Boolean = _selectedTextColor.Equals(Value)
      _selectedTextColor = Value
      If fire = False Then
        If Not PropertyColorEntrySelectedTextColor Is Nothing Then
          PropertyColorEntrySelectedTextColor.Value = _selectedTextColor
        End If
        OnSelectedTextColorChanged(Me, New EventArgs())
        RaiseEvent SelectedTextColorChanged(Me, New EventArgs())
      End If
    End Set
  End Property
  Public Overridable Sub OnSelectedTextColorChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)

  End Sub

  ' Renders a good Color
  Public Property HoverTextColor() As Color
    Get
      If _hoverTextColor.IsEmpty Then
        If Not Parent Is Nothing Then
          Return Parent.HoverTextColor
        ElseIf Not Document Is Nothing Then
          ' The root-level fallback is the document's ForeColor.
          Return Document.ForeColor
        End If
        Return Nothing
      Else
        Return _hoverTextColor
      End If
    End Get
    Set(ByVal Value As Color)
      Dim fire As Boolean = _hoverTextColor.Equals(Value)
      _hoverTextColor = Value
      If fire = False Then
        If Not PropertyColorEntryHoverTextColor Is Nothing Then
          PropertyColorEntryHoverTextColor.Value = _hoverTextColor
        End If
        OnHoverTextColorChanged(Me, New EventArgs())
        RaiseEvent HoverTextColorChanged(Me, New EventArgs())
      End If
    End Set
  End Property
  Public Overridable Sub OnHoverTextColorChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)

  End Sub

  ' Renders a good Font
  Public Property Font() As Font
    Get
      ' Same inheritance as the colours, with Nothing as the unset marker. The result is Nothing
      ' when no level has a font.
      If _font Is Nothing Then
        If Not Parent Is Nothing Then
          Return Parent.Font
        ElseIf Not Document Is Nothing Then
          Return Document.Font
        End If
        Return Nothing

      Else
        Return _font
      End If
    End Get
    Set(ByVal Value As Font)
      ' The change test covers four cases. Nothing to a font fires, and a font to Nothing fires.
      ' Nothing to Nothing does not fire. Two fonts fire only when Font.Equals reports them
      ' different, so assigning an equal new Font object raises no FontChanged.
      Dim fire As Boolean = _font Is Nothing And Not Value Is Nothing
      fire = fire Or (Not _font Is Nothing And Value Is Nothing)
      Dim bxsequal As Boolean = (_font Is Nothing And Value Is Nothing)
      ' And and AndAlso share precedence and bind left to right, so Equals is reached only when
      ' both fonts are present.
      Dim valequal As Boolean = (Not _font Is Nothing And Not Value Is Nothing AndAlso _font.Equals(Value))
      _font = Value
      If fire = True OrElse (bxsequal = False AndAlso valequal = False) Then
        If Not PropertyFontEntryFont Is Nothing Then
          PropertyFontEntryFont.Value = _font
        End If
        OnFontChanged(Me, New EventArgs())
        RaiseEvent FontChanged(Me, New EventArgs())
      End If
    End Set
  End Property
  Public Overridable Sub OnFontChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)

  End Sub

#Region "Properties"

#Region "_entry variables"

  ''' <summary>
  ''' Created by createProperties. WithEvents routes each entry's PropertyChanged to the matching
  ''' handler below. Until createProperties runs they are Nothing, and the setters skip the entry
  ''' update.
  ''' </summary>
  Public WithEvents _entryID As PropertyTextEntry
  Public WithEvents _entryName As PropertyTextEntry
  Friend WithEvents _entryLocation As PropertyPointEntry
  Friend WithEvents _entrySize As PropertySizeEntry
  Friend WithEvents _entryMidPoint As PropertyPointEntry
  Friend WithEvents _entryForeColor As PropertyColorEntry
  Friend WithEvents _entryBackColor As PropertyColorEntry
  Friend WithEvents _entrySelectedForeColor As PropertyColorEntry
  Friend WithEvents _entrySelectedBackColor As PropertyColorEntry
  Friend WithEvents _entryHoverForeColor As PropertyColorEntry
  Friend WithEvents _entryHoverBackColor As PropertyColorEntry
  Friend WithEvents _entryTextColor As PropertyColorEntry
  Friend WithEvents _entrySelectedTextColor As PropertyColorEntry
  Friend WithEvents _entryHoverTextColor As PropertyColorEntry
  Friend WithEvents _entryFont As PropertyFontEntry

#End Region

#Region "Property Properies List"

  ' This property will expoert all Properties
  Public Property PropertyList() As ArrayList
    Get
      Return _properties
    End Get
    Set(ByVal Value As ArrayList)
      _properties = Value
    End Set
  End Property

  Public Property PropertyCategoryAllgemein() As PropertyCategoryControl
    Get
      Return _catAllgemein
    End Get
    Set(ByVal Value As PropertyCategoryControl)
      _catAllgemein = Value
    End Set
  End Property

  Public Property PropertyCategoryFarben() As PropertyCategoryControl
    Get
      Return _catFarben
    End Get
    Set(ByVal Value As PropertyCategoryControl)
      _catFarben = Value
    End Set
  End Property

  Public Property PropertyCategorySchriften() As PropertyCategoryControl
    Get
      Return _catSchriften
    End Get
    Set(ByVal Value As PropertyCategoryControl)
      _catSchriften = Value
    End Set
  End Property

  Public Property PropertyCategorySonstiges() As PropertyCategoryControl
    Get
      Return _catSonstiges
    End Get
    Set(ByVal Value As PropertyCategoryControl)
      _catSonstiges = Value
    End Set
  End Property

#End Region

#Region "ID Property"

  Public Property PropertyTextEntryID() As PropertyTextEntry
    Get
      Return _entryID
    End Get
    Set(ByVal Value As PropertyTextEntry)
      _entryID = Value
    End Set
  End Property

  ''' <summary>
  ''' Requires a non-empty string made only of letters or digits and starting with a letter.
  ''' Examples: "a1" passes, "1a" and "a_b" fail, and Nothing or "" fail. Char.IsLetterOrDigit
  ''' accepts letters outside ASCII too.
  ''' </summary>
  Public Function isIdentifier(ByVal str As String) As Boolean
    If str Is Nothing OrElse str.Length = 0 Then Return False
    Dim chars As Char() = str.ToCharArray()
    Dim ch As Char
    For Each ch In chars
      If Not Char.IsLetterOrDigit(ch) Then
        Return False
      End If
    Next
    If Not Char.IsLetter(str(0)) Then Return False
    Return True
  End Function

  ''' <summary>
  ''' Validates a grid edit of the ID. It accepts the edit only with a document present, when no
  ''' other element holds the ID and when isIdentifier passes.
  ''' </summary>
  Private Sub _entryID_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryID.PropertyChanged
    ' An unchanged value returns without touching the registry or marking the document dirty.
    If ID.Equals(CStr(e.newValue)) Then Exit Sub
    If Document Is Nothing Then Exit Sub
    ' On rejection the entry is told the edit failed and its value is reset to the current ID, so
    ' the grid shows the old value again.
    If Not Document.getElementByID(CStr(e.newValue)) Is Nothing OrElse isIdentifier(CStr(e.newValue)) = False Then
      e.success = False
      e.newValue = ID
      Exit Sub
    Else
      ' The old key is removed before the ID changes and the new one registered after, keeping the
      ' registry keyed to the current ID.
      Document.destroyIDFactory(Me)
      ID = CStr(e.newValue)
      Document.registerIDFactory(Me)
      Document.Refresh()
      Document.fireDirtyChangePropertyChangedEvent("ID")
    End If

  End Sub

#End Region

#Region "Name Property"

  Public Property PropertyTextEntryName() As PropertyTextEntry
    Get
      Return _entryName
    End Get
    Set(ByVal Value As PropertyTextEntry)
      _entryName = Value
    End Set
  End Property

  ''' <summary>
  ''' Any string is accepted. The Name setter raises NameChanged and pushes the value back to the
  ''' entry, while the document is refreshed and flagged dirty only when present.
  ''' </summary>
  Private Sub _entryName_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryName.PropertyChanged
    If Name.Equals(CStr(e.newValue)) Then Exit Sub
    e.success = True
    Name = CStr(e.newValue)
    If Not Document Is Nothing Then
      Document.Refresh()
      Document.fireDirtyChangePropertyChangedEvent("Name")
    End If
  End Sub

#End Region

#Region "Location Property"

  Public Property PropertyPointEntryLocation() As PropertyPointEntry
    Get
      Return _entryLocation
    End Get
    Set(ByVal Value As PropertyPointEntry)
      _entryLocation = Value
    End Set
  End Property

  ''' <summary>
  ''' The entry shows document coordinates, while Location is stored in the parent's client
  ''' coordinates. Non-Point values are ignored.
  ''' </summary>
  Private Sub _entryLocation_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryLocation.PropertyChanged
    If Not TypeOf (e.newValue) Is Point Then Exit Sub
    Dim pt As Point = CType(e.newValue, Point)
    ' The conversion below goes through the document, so edits are dropped when there is none.
    If Document Is Nothing Then Exit Sub
    If Not Parent Is Nothing Then
      ' Example: a parent whose origin is at document (100,50) turns an entered (130,80) into
      ' Location (30,30). A root element uses the entered point as its Location directly.
      pt = Parent.PointFromDocument(pt)
    End If
    If Not Location.Equals(pt) Then
      Location = pt
      If Not Document Is Nothing Then
        Document.Refresh()
        Document.fireDirtyChangePropertyChangedEvent("Location")
      End If
    End If
  End Sub

#End Region

#Region "Size Property"

  Public Property PropertySizeEntrySize() As PropertySizeEntry
    Get
      Return _entrySize
    End Get
    Set(ByVal Value As PropertySizeEntry)
      _entrySize = Value
    End Set
  End Property

  ''' <summary>
  ''' Size needs no coordinate conversion, so this handler works without a document. It returns
  ''' early when the size is unchanged.
  ''' </summary>
  Private Sub _entrySize_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entrySize.PropertyChanged
    If Not TypeOf (e.newValue) Is Size Then Exit Sub
    Dim rd As Size = CType(e.newValue, Size)
    If Not Size.Equals(rd) Then
      Size = rd
      If Not Document Is Nothing Then
        Document.Refresh()
        Document.fireDirtyChangePropertyChangedEvent("Size")
      End If
    End If
  End Sub

#End Region

#Region "MidPoint Property"

  Public Property PropertyPointEntryMidPoint() As PropertyPointEntry
    Get
      Return _entryMidPoint
    End Get
    Set(ByVal Value As PropertyPointEntry)
      _entryMidPoint = Value
    End Set
  End Property

  ''' <summary>
  ''' Works like the Location handler, but sets MidPoint, which moves the element so its centre
  ''' lands on the converted point.
  ''' </summary>
  Private Sub _entryMidPoint_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryMidPoint.PropertyChanged
    If Not TypeOf (e.newValue) Is Point Then Exit Sub
    Dim pt As Point = CType(e.newValue, Point)
    If Document Is Nothing Then Exit Sub
    If Not Parent Is Nothing Then
      pt = Parent.PointFromDocument(pt)
    End If
    If Not MidPoint.Equals(pt) Then
      MidPoint = pt
      If Not Document Is Nothing Then
        Document.Refresh()
        Document.fireDirtyChangePropertyChangedEvent("MidPoint")
      End If
    End If
  End Sub

#End Region

#Region "ForeColor Property"

  Public Property PropertyColorEntryForeColor() As PropertyColorEntry
    Get
      Return _entryForeColor
    End Get
    Set(ByVal Value As PropertyColorEntry)
      _entryForeColor = Value
    End Set
  End Property

  ''' <summary>
  ''' The field is written directly, bypassing the ForeColor setter, so grid edits raise no
  ''' ForeColorChanged event. Only the document is refreshed and flagged dirty.
  ''' </summary>
  Private Sub _entryForeColor_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryForeColor.PropertyChanged
    If CType(e.newValue, Color).Equals(_foreColor) Then Exit Sub
    _foreColor = CType(e.newValue, Color)
    If Not Document Is Nothing Then
      Document.Refresh()
      Document.fireDirtyChangePropertyChangedEvent("ForeColor")
    End If
  End Sub

#End Region

#Region "BackColor Property"

  Public Property PropertyColorEntryBackColor() As PropertyColorEntry
    Get
      Return _entryBackColor
    End Get
    Set(ByVal Value As PropertyColorEntry)
      _entryBackColor = Value
    End Set
  End Property

  ''' <summary>
  ''' As with the other colour handlers, the setter and its event are bypassed.
  ''' </summary>
  Private Sub _entryBackColor_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryBackColor.PropertyChanged
    If CType(e.newValue, Color).Equals(_backColor) Then Exit Sub
    _backColor = CType(e.newValue, Color)
    If Not Document Is Nothing Then
      Document.Refresh()
      Document.fireDirtyChangePropertyChangedEvent("BackColor")
    End If

  End Sub

#End Region

#Region "SelectedForeColor Property"

  Public Property PropertyColorEntrySelectedForeColor() As PropertyColorEntry
    Get
      Return _entrySelectedForeColor
    End Get
    Set(ByVal Value As PropertyColorEntry)
      _entrySelectedForeColor = Value
    End Set
  End Property

  Private Sub _entrySelectedForeColor_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entrySelectedForeColor.PropertyChanged
    If CType(e.newValue, Color).Equals(_selectedForeColor) Then Exit Sub
    _selectedForeColor = CType(e.newValue, Color)
    If Not Document Is Nothing Then
      Document.Refresh()
      Document.fireDirtyChangePropertyChangedEvent("SelectedForeColor")
    End If
  End Sub

#End Region

#Region "SelectedBackColor Property"

  Public Property PropertyColorEntrySelectedBackColor() As PropertyColorEntry
    Get
      Return _entrySelectedBackColor
    End Get
    Set(ByVal Value As PropertyColorEntry)
      ' Unlike the other entry setters, assigning this one refreshes the document when one is
      ' present.
      _entrySelectedBackColor = Value
      If Not Document Is Nothing Then
        Document.Refresh()
      End If
    End Set
  End Property

  Private Sub _entrySelectedBackColor_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entrySelectedBackColor.PropertyChanged
    If CType(e.newValue, Color).Equals(_selectedBackColor) Then Exit Sub
    _selectedBackColor = CType(e.newValue, Color)
    If Not Document Is Nothing Then
      Document.Refresh()
      Document.fireDirtyChangePropertyChangedEvent("SelectedBackColor")
    End If
  End Sub

#End Region

#Region "HoverForeColor Property"

  Public Property PropertyColorEntryHoverForeColor() As PropertyColorEntry
    Get
      Return _entryHoverForeColor
    End Get
    Set(ByVal Value As PropertyColorEntry)
      _entryHoverForeColor = Value
    End Set
  End Property

  Private Sub _entryHoverForeColor_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryHoverForeColor.PropertyChanged
    If CType(e.newValue, Color).Equals(_hoverForeColor) Then Exit Sub
    _hoverForeColor = CType(e.newValue, Color)
    If Not Document Is Nothing Then
      Document.Refresh()
      Document.fireDirtyChangePropertyChangedEvent("HoverForeColor")
    End If
  End Sub

#End Region

#Region "HoverBackColor Property"

  Public Property PropertyColorEntryHoverBackColor() As PropertyColorEntry
    Get
      Return _entryHoverBackColor
    End Get
    Set(ByVal Value As PropertyColorEntry)
      _entryHoverBackColor = Value
    End Set
  End Property

  Private Sub _entryHoverBackColor_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryHoverBackColor.PropertyChanged
    If CType(e.newValue, Color).Equals(_hoverBackColor) Then Exit Sub
    _hoverBackColor = CType(e.newValue, Color)
    If Not Document Is Nothing Then
      Document.Refresh()
      Document.fireDirtyChangePropertyChangedEvent("HoverBackColor")
    End If
  End Sub

#End Region

#Region "TextColor Property"

  Public Property PropertyColorEntryTextColor() As PropertyColorEntry
    Get
      Return _entryTextColor
    End Get
    Set(ByVal Value As PropertyColorEntry)
      _entryTextColor = Value
    End Set
  End Property

  Private Sub _entryTextColor_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryTextColor.PropertyChanged
    If CType(e.newValue, Color).Equals(_textColor) Then Exit Sub
    _textColor = CType(e.newValue, Color)
    If Not Document Is Nothing Then
      Document.Refresh()
      Document.fireDirtyChangePropertyChangedEvent("TextColor")
    End If
  End Sub

#End Region

#Region "SelectedTextColor Property"

  Public Property PropertyColorEntrySelectedTextColor() As PropertyColorEntry
    Get
      Return _entrySelectedTextColor
    End Get
    Set(ByVal Value As PropertyColorEntry)
      _entrySelectedTextColor = Value
    End Set
  End Property

  Private Sub _entrySelectedTextColor_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entrySelectedTextColor.PropertyChanged
    If CType(e.newValue, Color).Equals(_selectedTextColor) Then Exit Sub
    _selectedTextColor = CType(e.newValue, Color)
    If Not Document Is Nothing Then
      Document.Refresh()
      Document.fireDirtyChangePropertyChangedEvent("SelectedTextColor")
    End If
  End Sub

#End Region

#Region "HoverTextColor Property"

  Public Property PropertyColorEntryHoverTextColor() As PropertyColorEntry
    Get
      Return _entryHoverTextColor
    End Get
    Set(ByVal Value As PropertyColorEntry)
      _entryHoverTextColor = Value
    End Set
  End Property

  Private Sub _entryHoverTextColor_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryHoverTextColor.PropertyChanged
    If CType(e.newValue, Color).Equals(_hoverTextColor) Then Exit Sub
    _hoverTextColor = CType(e.newValue, Color)
    If Not Document Is Nothing Then
      Document.Refresh()
      Document.fireDirtyChangePropertyChangedEvent("HoverTextColor")
    End If
  End Sub

#End Region

#Region "Font Property"

  Public Property PropertyFontEntryFont() As PropertyFontEntry
    Get
      Return _entryFont
    End Get
    Set(ByVal Value As PropertyFontEntry)
      _entryFont = Value
    End Set
  End Property

  Private Sub _entryFont_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryFont.PropertyChanged
    ' Here the Font setter is used, so a grid edit does raise FontChanged. The equality test is
    ' against the raw field, so a value equal to the stored font returns early.
    If CType(e.newValue, Font).Equals(_font) Then Exit Sub
    Font = CType(e.newValue, Font)
    If Not Document Is Nothing Then
      Document.Refresh()
      Document.fireDirtyChangePropertyChangedEvent("Font")
    End If
  End Sub
#End Region

#Region "add Remove Property"

  ''' <summary>
  ''' Each item is inserted at the front. Items added one after another therefore end up in reverse
  ''' order of the calls.
  ''' </summary>
  Public Overridable Sub addProperty(ByVal elem As IPropertyElement)
    PropertyList.Insert(0, elem)
  End Sub

  ''' <summary>
  ''' The index counts from the end of the list. Example: with 4 items, idx 0 appends at the end and
  ''' idx 4 inserts at the front.
  ''' </summary>
  Public Overridable Sub insertProperty(ByVal idx As Integer, ByVal elem As IPropertyElement)
    PropertyList.Insert(PropertyList.Count - idx, elem)
  End Sub

  Public Overridable Sub removeProperty(ByVal elem As IPropertyElement)
    PropertyList.Remove(elem)
  End Sub

#End Region

#Region "createProperties Property"

  ''' <summary>
  ''' Rebuilds every category and entry from the current values. It should run after Document and
  ''' Parent are set, so that positions are expressed in document coordinates.
  ''' </summary>
  Public Overridable Sub createProperties()

    PropertyList.Clear()

    PropertyCategoryAllgemein = New PropertyCategoryControl(Nothing, "Allgemein")

    PropertyCategoryFarben = New PropertyCategoryControl(Nothing, "Farben")
    PropertyCategorySchriften = New PropertyCategoryControl(Nothing, "Schriften")
    PropertyCategorySonstiges = New PropertyCategoryControl(Nothing, "Sonstiges")

    ' Because addProperty prepends, the final order is Sonstiges, Schriften, Farben, Allgemein.
    addProperty(PropertyCategoryAllgemein)
    addProperty(PropertyCategoryFarben)
    addProperty(PropertyCategorySchriften)
    addProperty(PropertyCategorySonstiges)

    PropertyTextEntryID = New PropertyTextEntry(Nothing, "ID", ID)
    PropertyTextEntryName = New PropertyTextEntry(Nothing, "Name", Name)
    ' PathElement instances get no position, size or midpoint entries, so those entries stay
    ' Nothing for them and the related updates are skipped.
    If Not TypeOf (Me) Is PathElement Then
      Dim loc As Point = Location
      If Not Document Is Nothing Then
        ' The element's own origin in document coordinates, equal to
        ' Parent.PointToDocument(Location) when there is a parent.
        loc = PointToDocument(New Point(0, 0))
      End If
      PropertyPointEntryLocation = New PropertyPointEntry(Nothing, "Position", loc)
      PropertySizeEntrySize = New PropertySizeEntry(Nothing, "Größe", Size)
      ' MidPoint is in the parent's client space, so it is converted through the parent. A root
      ' element keeps it as it is.
      loc = MidPoint
      If Not Document Is Nothing AndAlso Not Parent Is Nothing Then
        loc = Parent.PointToDocument(loc)
      End If
      PropertyPointEntryMidPoint = New PropertyPointEntry(Nothing, "Mittelpunkt", loc)
    End If
    ' Entries show the resolved, possibly inherited colours and font, not only the values set on
    ' this element.
    PropertyColorEntryForeColor = New PropertyColorEntry(Nothing, "Vordergrund", ForeColor)
    PropertyColorEntryBackColor = New PropertyColorEntry(Nothing, "Hintergrund", BackColor)
    PropertyColorEntrySelectedForeColor = New PropertyColorEntry(Nothing, "Vordergrund Sel.", SelectedForeColor)
    PropertyColorEntrySelectedBackColor = New PropertyColorEntry(Nothing, "Hintergrund Sel.", SelectedBackColor)
    PropertyColorEntryHoverForeColor = New PropertyColorEntry(Nothing, "Vordergrund Hover", HoverForeColor)
    PropertyColorEntryHoverBackColor = New PropertyColorEntry(Nothing, "Hintergrund Hover", HoverBackColor)
    PropertyColorEntryTextColor = New PropertyColorEntry(Nothing, "Text", TextColor)
    PropertyColorEntrySelectedTextColor = New PropertyColorEntry(Nothing, "Text Sel.", SelectedTextColor)
    PropertyColorEntryHoverTextColor = New PropertyColorEntry(Nothing, "Text Hover", HoverTextColor)
    PropertyFontEntryFont = New PropertyFontEntry(Nothing, "Font", Font)

    With PropertyCategoryAllgemein
      .addElement(PropertyTextEntryID)
      .addElement(PropertyTextEntryName)
      If Not TypeOf (Me) Is PathElement Then
        .addElement(PropertyPointEntryLocation)
        .addElement(PropertySizeEntrySize)
        .addElement(PropertyPointEntryMidPoint)
      End If
    End With

    With PropertyCategoryFarben
      .addElement(PropertyColorEntryForeColor)
      .addElement(PropertyColorEntryBackColor)
      .addElement(PropertyColorEntrySelectedForeColor)
      .addElement(PropertyColorEntrySelectedBackColor)
      .addElement(PropertyColorEntryHoverForeColor)
      .addElement(PropertyColorEntryHoverBackColor)
      .addElement(PropertyColorEntryTextColor)
      .addElement(PropertyColorEntrySelectedTextColor)
      .addElement(PropertyColorEntryHoverTextColor)
    End With

    With PropertyCategorySchriften
      .addElement(PropertyFontEntryFont)
    End With

    With PropertyCategorySonstiges

    End With

  End Sub
#End Region

#End Region

#End Region

#Region "Identifiers"

#Region "ID"

  ''' <summary>
  ''' IDChanged is raised on every assignment, even an unchanged one. The entry is written only when
  ''' its text differs, which avoids a needless round trip through the entry.
  ''' </summary>
  Public Property ID() As String
    Get
      Return _id
    End Get
    Set(ByVal Value As String)
      _id = Value
      If Not PropertyTextEntryID Is Nothing Then
        If Not PropertyTextEntryID.Value.Equals(Value) Then
          _entryID.Value = Value
        End If
      End If
      OnIDChanged(Me, New EventArgs())
      RaiseEvent IDChanged(Me, New EventArgs())
    End Set
  End Property
  Public Overridable Sub OnIDChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)

  End Sub

#End Region

#Region "Name"

  Public Property Name() As String
    Get
      Return _name
    End Get
    Set(ByVal Value As String)
      ' Events and the entry update happen only when the value differs from the stored name.
      Dim fire As Boolean = _name.Equals(Value)

      _name = Value
      If fire = False Then
        If Not PropertyTextEntryName Is Nothing Then
          PropertyTextEntryName.Value = Value
        End If
        OnNameChanged(Me, New EventArgs())
        RaiseEvent NameChanged(Me, New EventArgs())
      End If

    End Set
  End Property
  Public Overridable Sub OnNameChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)

  End Sub
#End Region

#End Region

#Region "Bounds"

  Public Property HotSpot() As Point
    Get
      Return _hotSpot
    End Get
    Set(ByVal Value As Point)
      _hotSpot = Value
    End Set
  End Property

#Region "Bounds"

  ''' <summary>
  ''' Setting the bounds runs both resize and location handling, even if only one of them changed.
  ''' </summary>
  Public Property Bounds() As Rectangle
    Get
      Return _bounds
    End Get
    Set(ByVal Value As Rectangle)
      _bounds = Value
      ResizeImpl()
      LocationChangedImpl()
    End Set
  End Property

#End Region

#Region "Size"

  ''' <summary>
  ''' Size, Width and Height go through ResizeImpl only, while Location, X and Y go through
  ''' LocationChangedImpl only.
  ''' </summary>
  Public Property Size() As Size
    Get
      Return _bounds.Size
    End Get
    Set(ByVal Value As Size)
      _bounds.Size = Value
      ResizeImpl()
    End Set
  End Property

#End Region

#Region "Location"

  Public Property Location() As Point
    Get
      Return _bounds.Location
    End Get
    Set(ByVal Value As Point)
      _bounds.Location = Value
      LocationChangedImpl()
    End Set
  End Property

#End Region

#Region "Dimension"

  Public Property Width() As Integer
    Get
      Return _bounds.Width
    End Get
    Set(ByVal Value As Integer)
      _bounds.Width = Value
      ResizeImpl()
    End Set
  End Property
  ''' <summary>
  ''' Width / 2 is floating-point division converted back to Integer with round-half-to-even.
  ''' Example: Width 5 gives 2 and Width 7 gives 4.
  ''' </summary>
  Public Function HalfWidth() As Integer
    Return Width / 2
  End Function

  Public Property Height() As Integer
    Get
      Return _bounds.Height
    End Get
    Set(ByVal Value As Integer)
      _bounds.Height = Value
      ResizeImpl()
    End Set
  End Property
  Public Function HalfHeight() As Integer
    Return Height / 2
  End Function

  Public Property X() As Integer
    Get
      Return _bounds.X
    End Get
    Set(ByVal Value As Integer)
      _bounds.X = Value
      LocationChangedImpl()
    End Set
  End Property

  Public Property Y() As Integer
    Get
      Return _bounds.Y
    End Get
    Set(ByVal Value As Integer)
      _bounds.Y = Value
      LocationChangedImpl()
    End Set
  End Property

  Public Property MidPoint() As Point
    Get
      ' Centre in the parent's client coordinates. Example: X 10, Y 20, Width 50, Height 30 gives
      ' (35,35). Odd sizes round half to even, so X 10 with Width 5 gives 12.
      Return New Point(X + Width / 2, Y + Height / 2)
    End Get
    Set(ByVal Value As Point)
      ' Moves the element without resizing it. Example: Width 50, Height 30 and a value of
      ' (100,100) give Location (75,85).
      Dim pt As New Point(value.X - Width / 2, value.Y - Height / 2)
      Location = pt
    End Set
  End Property

#End Region

#End Region

#Region "Refresh"

  ''' <summary>
  ''' Rebuilds the hit-test region. Subclasses may extend it, and ResizeImpl, OnMouseUp and
  ''' moveRelativeEnd all rely on it.
  ''' </summary>
  Public Overridable Sub Refresh()
    updateRegion()
  End Sub

#End Region

#Region "Size"

  ''' <summary>
  ''' The region is rebuilt before the Resize event, so handlers already see a region that matches
  ''' the new size. The size entry is updated last.
  ''' </summary>
  Protected Overridable Sub ResizeImpl()
    Refresh()
    OnResize()
    RaiseEvent Resize(Me, New EventArgs())
    If Not PropertySizeEntrySize Is Nothing Then
      PropertySizeEntrySize.Value = Size
    End If
  End Sub

#Region "Eventtype 1"

  Public Overridable Sub OnResize()

  End Sub

#End Region

#Region "Eventtype 2 'ParentSize'"

  ''' <summary>
  ''' Relays the parent's Resize as ParentResize on this element, so children can react to their
  ''' container changing size.
  ''' </summary>
  Protected Sub ParentElement_Resize(ByVal sender As GraphicElement, ByVal e As EventArgs) Handles parentElement.Resize
    OnParentResize(Me, New EventArgs())
    RaiseEvent ParentResize(Me, New EventArgs())
  End Sub

  Public Overridable Sub OnParentResize(ByVal sender As GraphicElement, ByVal e As EventArgs)

  End Sub

#End Region

#End Region

#Region "LocationChanged"

  ''' <summary>
  ''' Raises the events, then refreshes the position and midpoint entries in document coordinates.
  ''' That refresh happens only when a location entry and a document both exist.
  ''' </summary>
  Protected Sub LocationChangedImpl()
    OnLocationChanged()
    RaiseEvent LocationChanged(Me, New EventArgs())
    If Not PropertyPointEntryLocation Is Nothing Then
      If Not Document Is Nothing Then
        Dim loc As Point = Location
        If Not Parent Is Nothing Then
          loc = Parent.PointToDocument(loc)
        End If
        If Not PropertyPointEntryLocation Is Nothing Then
          PropertyPointEntryLocation.Value = loc
        End If
        loc = MidPoint
        If Not Parent Is Nothing Then
          loc = Parent.PointToDocument(loc)
        End If
        If Not PropertyPointEntryMidPoint Is Nothing Then
          PropertyPointEntryMidPoint.Value = loc
        End If
      End If
    End If
  End Sub

#Region "Eventtype 1"

  Public Overridable Sub OnLocationChanged()

  End Sub

#End Region

#Region "Eventtype 2 'ParentLocationChanged'"

  ''' <summary>
  ''' Relays the parent's LocationChanged as ParentLocationChanged on this child.
  ''' </summary>
  Protected Sub ParentElement_LocationChanged(ByVal sender As GraphicElement, ByVal e As EventArgs) Handles parentElement.LocationChanged
    OnParentLocationChanged(Me, New EventArgs())
    RaiseEvent ParentLocationChanged(Me, New EventArgs())
  End Sub

  Public Overridable Sub OnParentLocationChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)

  End Sub

#End Region

#End Region

#Region "Region"

#Region "BoundingRegion"

  Public Property Region() As Region
    Get
      Return _region
    End Get
    Set(ByVal Value As Region)
      _region = Value
    End Set
  End Property

#End Region

#Region "intersect"

#Region "Rectangle"

  ''' <summary>
  ''' The rectangle is in this element's client coordinates. Invisible elements report False, and so
  ''' does every child beneath them.
  ''' </summary>
  Public Overridable Function IntersectsWith(ByVal clientRect As Rectangle) As Boolean
    If Not Visible Then Return False

    Dim boundRect As New Rectangle(0, 0, Width, Height)
    Dim elem As GraphicElement
    Dim elemRect As Rectangle

    ' Children are tested first, with the rectangle shifted by each child's offset. A child that
    ' reaches outside this element's bounds still counts as a hit.
    For Each elem In GraphicElements
      elemRect = New Rectangle(clientRect.X - elem.X, clientRect.Y - elem.Y, clientRect.Width, clientRect.Height)
      If elem.IntersectsWith(elemRect) Then
        Return True
      End If
    Next
    ' Bounding-box rejection, done before the costlier region test.
    If boundRect.IntersectsWith(clientRect) = False Then Return False

    ' If the rectangle fully covers the bounds, the region test is skipped.
    If clientRect.Contains(boundRect) Then
      Return True
    Else
      ' Region.IsEmpty needs a Graphics, which comes from the document, so this path requires a
      ' Document.
      Dim tmpReg As Region = Region.Clone
      tmpReg.Intersect(clientRect)
      Dim grXgr As Graphics = Document.CreateGraphics()
      If tmpReg.IsEmpty(grXgr) Then
        grXgr.Dispose()
        Return False
      Else
        grXgr.Dispose()
        Return True
      End If
    End If
  End Function

#End Region

  Public Function IntersectsWith(ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer) As Boolean
    Return IntersectsWith(New Rectangle(x, y, w, h))
  End Function

#End Region

#Region "Contains"

#Region "Point"

  ''' <summary>
  ''' The point is in this element's client coordinates. Example: a child at (10,10) tested with
  ''' (15,12) receives (5,2).
  ''' </summary>
  Public Overridable Function Contains(ByVal clientPt As Point) As Boolean
    If Not Visible Then Return False

    Dim boundRect As New Rectangle(0, 0, Width, Height)
    Dim elem As GraphicElement
    For Each elem In GraphicElements
      Dim elemPt As Point = New Point(clientPt.X - elem.X, clientPt.Y - elem.Y)
      If (elem.Contains(elemPt)) Then
        Return True
      End If
    Next

    If boundRect.Contains(clientPt) = False Then Return False

    Dim tmpReg As Region = Region.Clone
    ' Intersecting the region with a 1 by 1 rectangle at the point turns the point test into a
    ' region-emptiness test.
    tmpReg.Intersect(New Rectangle(clientPt.X, clientPt.Y, 1, 1))
    Dim grXgr As Graphics = Document.CreateGraphics()
    If tmpReg.IsEmpty(grXgr) Then
      grXgr.Dispose()
      tmpReg.Dispose()
      Return False
    Else
      grXgr.Dispose()
      tmpReg.Dispose()
      Return True
    End If
  End Function

#End Region

  Public Function Contains(ByVal x As Integer, ByVal y As Integer) As Boolean
    Return Contains(New Point(x, y))
  End Function

#End Region

#Region "GraphicElementAt"

#Region "Point"

  Public Function GraphicElementAt(ByVal x As Integer, ByVal y As Integer) As GraphicElement
    Return GraphicElementAt(New Point(x, y))
  End Function

  ''' <summary>
  ''' Returns the deepest element that contains the point. Children are tried in list order and the
  ''' first one that answers wins; this element is returned when none does. Returns Nothing when the
  ''' point misses the element altogether.
  ''' </summary>
  Public Overridable Function GraphicElementAt(ByVal clientPt As Point) As GraphicElement

    If Not Contains(clientPt) Then Return Nothing

    Dim elem As GraphicElement
    Dim elemPt As Point
    Dim elemRes As GraphicElement
    For Each elem In GraphicElements
      elemPt = New Point(clientPt.X - elem.X, clientPt.Y - elem.Y)
      elemRes = elem.GraphicElementAt(elemPt)
      If Not elemRes Is Nothing Then
        Return elemRes
      End If
    Next
    Return Me
  End Function

#End Region

#End Region

#Region "Update Region"

  ''' <summary>
  ''' The path starts empty. OnDrawRegion and the DrawRegion handlers fill it, and it then becomes
  ''' the new region. HotSpot is re-centred on each call.
  ''' </summary>
  Friend Sub updateRegion()
    Dim grPath As New GraphicsPath()
    ' Same half-to-even rounding as HalfWidth. A 5 by 7 element gets HotSpot (2,4).
    HotSpot = New Point(Width / 2, Height / 2)
    OnDrawRegion(grPath)
    RaiseEvent DrawRegion(Me, grPath)
    Dim reg As New Region(grPath)
    Region = reg
  End Sub

#Region "Eventtype 1"

  ''' <summary>
  ''' Default shape is the full bounding rectangle in the element's own coordinates. Overrides can
  ''' replace it with any outline.
  ''' </summary>
  Public Overridable Sub OnDrawRegion(ByVal grPath As GraphicsPath)
    grPath.AddRectangle(New Rectangle(0, 0, Width, Height))
  End Sub

#End Region

#End Region

#End Region

#Region "Point / Rectangle Conversion"

#Region "Toolbox"

#Region "Point"

#Region "PointToClient"

  ''' <summary>
  ''' Recurses up to the root, which asks the document, then subtracts each level's offset on the
  ''' way back. Example: root at (100,50) and child at (10,20); document-client point (130,90) gives
  ''' (30,40) at the root and (20,20) in the child.
  ''' </summary>
  Public Function PointToClient(ByVal screenPt As Point) As Point
    Dim clientPt As Point
    If Parent Is Nothing Then
      clientPt = Document.PointToClient(screenPt)
    Else
      clientPt = Parent.PointToClient(screenPt)
    End If
    clientPt.X -= X
    clientPt.Y -= Y
    Return clientPt
  End Function

#End Region

#Region "PointToScreen"

  ''' <summary>
  ''' Inverse of PointToClient: it adds each level's offset while climbing, and the document finally
  ''' maps the point to the screen.
  ''' </summary>
  Public Function PointToScreen(ByVal clientPt As Point) As Point
    Dim screenPt As Point = New Point(clientPt.X, clientPt.Y)
    screenPt.X += X
    screenPt.Y += Y
    If Parent Is Nothing Then
      screenPt = Document.PointToScreen(screenPt)
    Else
      screenPt = Parent.PointToScreen(screenPt)
    End If
    Return screenPt
  End Function

#End Region

#End Region

#Region "Rectangle"

#Region "RectangleToClient"

  ''' <summary>
  ''' Rectangle form of PointToClient. Only the position is shifted; width and height pass through
  ''' unchanged.
  ''' </summary>
  Public Function RectangleToClient(ByVal screenRect As Rectangle) As Rectangle
    Dim clientRect As Rectangle
    If Parent Is Nothing Then
      clientRect = Document.RectangleToClient(screenRect)
    Else
      clientRect = Parent.RectangleToClient(screenRect)
    End If
    clientRect.X -= X
    clientRect.Y -= Y
    Return clientRect
  End Function

#End Region

#Region "RectangleToScreen"

  ''' <summary>
  ''' Rectangle form of PointToScreen, with the size kept.
  ''' </summary>
  Public Function RectangleToScreen(ByVal clientRect As Rectangle) As Rectangle
    Dim screenRect As Rectangle = New Rectangle(clientRect.X, clientRect.Y, clientRect.Width, clientRect.Height)
    screenRect.X += X
    screenRect.Y += Y
    If Parent Is Nothing Then
      screenRect = Document.RectangleToScreen(screenRect)
    Else
      screenRect = Parent.RectangleToScreen(screenRect)
    End If
    Return screenRect
  End Function

#End Region

#End Region

#End Region

#Region "Covert Document-Point/Rectangle"

#Region "Point"

  ' Converts a Point in Document-Coordinates to Client-Coordinates
  Public Function PointFromDocument(ByVal docPt As Point) As Point
    ' Goes through screen coordinates: the document maps the point to the screen, and
    ' PointToClient brings it down through the ancestors. Requires a Document.
    Dim clientPt As Point = Document.PointToScreen(docPt)
    clientPt = PointToClient(clientPt)
    Return clientPt
  End Function

  ' Converts a Point in Client-Coordinates to Document-Coordinates
  Public Function PointToDocument(ByVal clientPt As Point) As Point
    ' Inverse route: up to the screen through the ancestors, then into the document's client
    ' space.
    Dim docPt As Point = PointToScreen(clientPt)
    docPt = Document.PointToClient(docPt)
    Return docPt
  End Function

#End Region

#Region "Rectangle"

  ' Converts a Rectangle in Document-Coordinates to Client-Coordinates
  Public Function RectangleFromDocument(ByVal docRect As Rectangle) As Rectangle
    ' Rectangle versions of the two conversions above, with the same route through the screen.
    Dim clientRect As Rectangle = Document.RectangleToScreen(docRect)
    clientRect = RectangleToClient(clientRect)
    Return clientRect
  End Function

  ' Converts a Rectangle in Client-Coordinates to Document-Coordinates
  Public Function RectangleToDocument(ByVal clientRect As Rectangle) As Rectangle
    Dim docRect As Rectangle = RectangleToScreen(clientRect)
    docRect = Document.RectangleToClient(docRect)
    Return docRect
  End Function

#End Region

#End Region

#End Region

  '================================================
  ' Visibility Toggle
  '================================================

  Public Property Visible() As Boolean
    Get
      Return _visible
    End Get
    Set(ByVal Value As Boolean)
      ' VisibleChanged is raised on every assignment, whether or not the value changed. Hidden
      ' elements are skipped by painting, printing and hit tests.
      _visible = Value
      OnVisibleChanged(New EventArgs())
      RaiseEvent VisibleChanged(Me, New EventArgs())
    End Set
  End Property
  Public Overridable Sub OnVisibleChanged(ByVal e As EventArgs)

  End Sub

#Region "Moveable"

  Public Property Moveable() As Boolean
    Get
      Return _moveable
    End Get
    Set(ByVal Value As Boolean)
      ' Compares the old flag with the new one. Only a real change raises the events and enables
      ' or disables the position and midpoint entries.
      Dim fire As Boolean = _moveable

      _moveable = Value
      If fire <> value Then 'changed
        OnMoveableChanged(Me, New EventArgs())
        RaiseEvent MoveableChanged(Me, New EventArgs())

        If Not PropertyPointEntryLocation Is Nothing Then
          PropertyPointEntryLocation.TextPropertyEnabled = _moveable
        End If
        If Not PropertyPointEntryMidPoint Is Nothing Then
          PropertyPointEntryMidPoint.TextPropertyEnabled = _moveable
        End If
      End If
    End Set
  End Property
  Public Overridable Sub OnMoveableChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)

  End Sub
#End Region

#Region "Resizable"

  Public Property Resizable() As Boolean
    Get
      Return _resizable
    End Get
    Set(ByVal Value As Boolean)
      ' Same pattern as Moveable. Only the size entry is enabled or disabled here.
      Dim fire As Boolean = _resizable

      _resizable = Value
      If fire <> value Then 'changed
        OnResizableChanged(Me, New EventArgs())
        RaiseEvent ResizableChanged(Me, New EventArgs())

        If Not PropertySizeEntrySize Is Nothing Then
          PropertySizeEntrySize.TextPropertyEnabled = _resizable
        End If

      End If
    End Set
  End Property
  Public Overridable Sub OnResizableChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)

  End Sub
#End Region

  '================================================
  ' IsSelected
  '================================================

  Friend Overridable Sub selectedImpl(ByVal triggerRoot As Boolean, ByVal value As Boolean)

    ' With triggerRoot set, the request climbs to the root and is applied to the whole tree from
    ' there. Selecting any element therefore selects its root and every descendant.
    If triggerRoot = True Then
      Dim root As GraphicElement = RootElement()
      root.selectedImpl(False, value)
    Else

      ' Each element raises SelectedChanged only when its own flag actually flips, then passes the
      ' value on to its children.
      Dim fire As Boolean = _selected
      _selected = value
      If fire <> value Then
        OnSelectedChanged(New EventArgs())
        RaiseEvent SelectedChanged(Me, New EventArgs())
      End If

      Dim child As GraphicElement
      For Each child In GraphicElements
        child.selectedImpl(False, value)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Selects the entire tree that contains this element, not only this element.
  ''' </summary>
  Public Sub SelectAll()
    selectedImpl(True, True)
  End Sub

  Public Sub DeselectAll()
    selectedImpl(True, False)
  End Sub

  Public Property Selected() As Boolean
    Get
      Return _selected
    End Get
    Set(ByVal Value As Boolean)
      ' Assigning either value affects the whole tree through SelectAll or DeselectAll. The getter
      ' still reports only this element's own flag.
      If Value = True Then SelectAll() Else DeselectAll()
    End Set
  End Property

  ''' <summary>
  ''' Lets code elsewhere in the library raise SelectedChanged on this element with any sender.
  ''' </summary>
  Friend Sub fireSelectedChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)
    RaiseEvent SelectedChanged(sender, e)
  End Sub

  ''' <summary>
  ''' Follows Parent links until an element with no parent is reached; that element is returned.
  ''' </summary>
  Public Function RootElement() As GraphicElement
    If Not Parent Is Nothing Then
      Return Parent.RootElement()
    Else
      Return Me
    End If
  End Function

  Public Overridable Sub OnSelectedChanged(ByVal e As EventArgs)

  End Sub

  '================================================
  ' GraphicElements
  '================================================

#Region "Childs"

  Public Property GraphicElements() As GraphicElementArrayList
    Get
      Return _graphicElements
    End Get
    Set(ByVal Value As GraphicElementArrayList)
      _graphicElements = Value
    End Set
  End Property

  Public Overridable Sub OnElementAdded(ByVal sender As Object, ByVal e As GraphicElement)
  End Sub

  Public Overridable Sub OnElementInserted(ByVal sender As Object, ByVal idx As Integer, ByVal e As GraphicElement)
  End Sub

  Public Overridable Sub OnElementRemoved(ByVal sender As Object, ByVal e As GraphicElement)
  End Sub

  Public Overridable Sub OnElementsCleared(ByVal sender As Object, ByVal e As EventArgs)
  End Sub

#Region "Eventtype 1"

  ''' <summary>
  ''' Runs when a child is added to the list. It sets the child's Parent to this element before the
  ''' hooks, so handlers already see the link.
  ''' </summary>
  Private Sub _graphicElements_AddElement(ByVal sender As Object, ByVal e As GraphicElement) Handles _graphicElements.AddElement
    e.Parent = Me
    OnElementAdded(Me, e)
    RaiseEvent ElementAdded(Me, e)
  End Sub

#End Region

#Region "Eventtype 2"

  ''' <summary>
  ''' Range form: Parent is set and ElementAdded is raised once per item, in collection order.
  ''' </summary>
  Private Sub _graphicElements_AddRangeElement(ByVal sender As Object, ByVal e As ICollection) Handles _graphicElements.AddRangeElement
    Dim elem As GraphicElement
    For Each elem In e
      elem.Parent = Me
      OnElementAdded(Me, elem)
      RaiseEvent ElementAdded(Me, elem)
    Next
  End Sub

#End Region

#Region "Eventtype 3"

  Private Sub _graphicElements_InsertElement(ByVal sender As Object, ByVal idx As Integer, ByVal e As GraphicElement) Handles _graphicElements.InsertElement
    e.Parent = Me
    OnElementInserted(Me, idx, e)
    RaiseEvent ElementInserted(Me, idx, e)
  End Sub

#End Region

#Region "Eventtype 4"

  ''' <summary>
  ''' Each item of an inserted range is reported with its own index. Example: inserting three items
  ''' at 2 reports indices 2, 3 and 4.
  ''' </summary>
  Private Sub _graphicElements_InsertRangeElement(ByVal sender As Object, ByVal idx As Integer, ByVal e As ICollection) Handles _graphicElements.InsertRangeElement
    Dim sidx As Integer = 0
    Dim elem As GraphicElement
    For Each elem In e
      elem.Parent = Me
      OnElementInserted(Me, idx + sidx, elem)
      RaiseEvent ElementInserted(Me, idx + sidx, elem)
      sidx += 1
    Next
  End Sub

#End Region

#Region "Eventtype 5"

  ''' <summary>
  ''' The hooks and events run before Parent is cleared, so handlers can still reach the old parent
  ''' through the removed element.
  ''' </summary>
  Private Sub _graphicElements_RemoveElement(ByVal sender As Object, ByVal e As GraphicElement) Handles _graphicElements.RemoveElement
    OnElementRemoved(Me, e)
    RaiseEvent ElementRemoved(Me, e)
    e.Parent = Nothing
  End Sub

#End Region

#Region "Eventtype 6"

  ''' <summary>
  ''' Range removal reports each element and then detaches it, in the same order as a single
  ''' removal.
  ''' </summary>
  Private Sub _graphicElements_RemoveRangeElements(ByVal sender As Object, ByVal e As ICollection) Handles _graphicElements.RemoveRangeElements
    Dim elem As GraphicElement
    For Each elem In e
      OnElementRemoved(Me, elem)
      RaiseEvent ElementRemoved(Me, elem)
      elem.Parent = Nothing
    Next
  End Sub

#End Region

#Region "Eventtype 7"

  ''' <summary>
  ''' Raises only the cleared notifications; it reports no individual removals.
  ''' </summary>
  Private Sub _graphicElements_ClearElements(ByVal sender As Object, ByVal e As EventArgs) Handles _graphicElements.ClearElements
    OnElementsCleared(Me, New EventArgs())
    RaiseEvent ElementsCleared(Me, New EventArgs())
  End Sub

#End Region

#End Region

  '================================================
  ' Painting
  '================================================

#Region "Painting"

#Region "Paint"

#Region "eventtype 1"

  ''' <summary>
  ''' Fills the whole bounding rectangle in the element's own coordinates. The drawing origin was
  ''' set by PaintImpl.
  ''' </summary>
  Public Overridable Sub OnPaint(ByVal e As PaintEventArgs)
    Dim grXgr As Graphics = e.Graphics
    Dim coolColor As Color

    ' Colour priority: selected first, then hover or drag-over, then normal.
    If Selected Then
      coolColor = SelectedForeColor
    Else
      If isMouseInside OrElse isDragging Then
        coolColor = HoverForeColor
      Else
        coolColor = ForeColor
      End If
    End If
    Dim coolBrush As New SolidBrush(coolColor)
    grXgr.FillRectangle(coolBrush, 0, 0, Width, Height)
    coolBrush.Dispose()

  End Sub

#End Region

  ''' <summary>
  ''' Invisible elements return before painting, so their children are not painted either. Children
  ''' are painted after their parent and therefore appear on top, with later children over earlier
  ''' ones.
  ''' </summary>
  Public Sub PaintImpl(ByVal e As PaintEventArgs)
    If Not Visible Then Exit Sub

    Dim grXgr As Graphics = e.Graphics

    OnPaint(e)
    RaiseEvent Paint(Me, e)

    ' Each child gets a copy of the parent's transform shifted by the child's offset, so its own
    ' drawing can start at (0,0).
    Dim oldMat As Matrix = grXgr.Transform.Clone
    Dim elem As GraphicElement
    For Each elem In GraphicElements
      Dim newMat As Matrix = oldMat.Clone
      newMat.Translate(elem.X, elem.Y)
      grXgr.Transform = newMat
      elem.PaintImpl(e)
    Next
    ' Restoring the transform keeps siblings painted later by the caller from inheriting the last
    ' child's offset.
    grXgr.Transform = oldMat
  End Sub

#End Region

#Region "Independed Print"

  ''' <summary>
  ''' Draws the bounding box on the print document, using the same colour choice as OnPaint.
  ''' Subclasses override it for their own shapes.
  ''' </summary>
  Public Overridable Sub OnPrint(ByVal doc As C1PrintDocument, Optional ByVal offsetX As Integer = 0, Optional ByVal offsetY As Integer = 0)
    Dim borderColor As Color
    If Selected Then
      borderColor = SelectedForeColor
    ElseIf isMouseInside OrElse isDragging Then
      borderColor = HoverForeColor
    Else
      borderColor = ForeColor
    End If

    ' Coordinates are the element's parent-relative position minus the offsets, passed as left,
    ' top, right and bottom values.
    doc.RenderDirectRectangle(X - offsetX, Y - offsetY, X - offsetX + Width, Y - offsetY + Height, borderColor, 0, borderColor)
  End Sub


  ''' <summary>
  ''' Prints this element, then its children with offsets adjusted so their parent-relative
  ''' coordinates map into the same print space.
  ''' </summary>
  Public Sub PrintImpl(ByVal doc As C1PrintDocument, Optional ByVal offsetX As Integer = 0, Optional ByVal offsetY As Integer = 0)
    If Not Visible Then Exit Sub
    OnPrint(doc, offsetX, offsetY)
    RaiseEvent Print(Me, doc, offsetX, offsetY)

    Dim elem As GraphicElement
    ' Example: parent X 100 with offsetX 20 prints at 80. Its child at X 10 gets offsetX -80 and
    ' prints at 90, which is 80 plus 10.
    Dim offsetX3 As Integer = offsetX - X
    Dim offsetY3 As Integer = offsetY - Y

    For Each elem In GraphicElements
      elem.PrintImpl(doc, offsetX3, offsetY3)
    Next
  End Sub

#End Region

#End Region

  '================================================
  ' UI Event Dispatchers
  '================================================


#Region "clearMouseDestination"
  ' Clears the mouseDestination for all Child Elements and none Parent Elements
  Friend Sub clearMouseDestination()
    ' Called when the press has been handled at this level, so stale captures deeper in the tree
    ' do not receive later events.
    mouseDestination = Nothing
    Dim elem As GraphicElement
    For Each elem In GraphicElements
      elem.clearMouseDestination()
    Next
  End Sub

#End Region

#Region "clearMouseTarget"

  ' Clears the mouseTarget for all Child Elements and none Parent Elements
  Friend Sub clearMouseTarget()
    mouseTarget = Nothing
    Dim elem As GraphicElement
    For Each elem In GraphicElements
      elem.clearMouseTarget()
    Next
  End Sub

#End Region

#Region "MouseEvents"

#Region "MouseDown"

#Region "Dispatcher"
  ''' <summary>
  ''' Incoming coordinates are in the parent's client space. Subtracting this element's position
  ''' gives client coordinates. Example: e at (50,40) and element at (30,30) gives (20,10).
  ''' </summary>
  Public Sub MouseDownDispatcher(ByVal sender As Object, ByVal e As MouseEventArgs)
    Dim mouseEvent As New MouseEventArgs(e.Button, e.Clicks, e.X - X, e.Y - Y, e.Delta)
    Dim elem As GraphicElement
    elem = GraphicElements.getTopElementAt(mouseEvent.X, mouseEvent.Y)
    If Not elem Is Nothing Then
      elem.MouseDownDispatcher(Me, mouseEvent)
      ' Remembering the child sends the following move, up, click and double-click to it, so a
      ' drag continues even when the pointer leaves that child.
      mouseDestination = elem
    Else
      ' No child is hit, so this element handles the press itself and drops any capture held below
      ' it.
      clearMouseDestination()
      OnMouseDown(Me, mouseEvent)
      RaiseEvent MouseDown(Me, mouseEvent)
    End If

  End Sub
#End Region

#Region "Forced Moving By Toolbox"
  ''' <summary>
  ''' Starts a move without a press on the element, for example when a toolbox places it. It does
  ''' not check selection. The document's forcedMove lets moveRelative move the element even when it
  ''' is not Moveable.
  ''' </summary>
  Public Overridable Sub ForceMoving(ByVal sendr As Object, ByVal e As MouseEventArgs)
    lastPressedButton = e.Button
    mouseOrigin.X = e.X
    mouseOrigin.Y = e.Y
    isMoving = True
    If Not Document Is Nothing Then
      Document.forcedMove = True
    End If
    If isMoving Then
      savedMovingCursor = Cursor
    End If
  End Sub
#End Region

#Region "eventtype 1"
  ''' <summary>
  ''' Records the button and origin for every press. Selection handling and move start are skipped
  ''' for the right button, whose menu is opened later by OnClick.
  ''' </summary>
  Public Overridable Sub OnMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
    lastPressedButton = e.Button
    mouseOrigin.X = e.X
    mouseOrigin.Y = e.Y
    If Not lastPressedButton = Windows.Forms.MouseButtons.Right Then
      ' Selection alle Childs abwählen wenn deshalb dieses Element angeklickt wurde:
      If Not Document Is Nothing AndAlso Control.ModifierKeys = Keys.Shift Then
        ' With Shift held and a document present, the press toggles the selection and leaves other
        ' elements alone.
        Selected = Not Selected
      Else
        If Not Selected Then
          If Not Document Is Nothing Then
            ' A plain press on an unselected element clears the document's selection first. A
            ' press on an already selected element keeps a multi-selection intact so it can be
            ' moved together.
            Document.deselectAll()
          End If
          Selected = True
        End If
      End If
      ' The document is notified on every non-right press, so this path needs a Document.
      Dim selectinit As New SelectionChangedEventArgs
      selectinit.element = Me
      Document.fireSelectionChangedEvent(selectinit)

      ' Moven initialsieren
      isMoving = Selected AndAlso Moveable
      ' Moving starts only if the element ended up selected and is Moveable. setCursor(False)
      ' keeps the cursor saved at mouse enter, so restoreCursor on leave still returns the
      ' original cursor.
      If isMoving Then
        savedMovingCursor = Cursor
        Cursor = Cursors.SizeAll
        setCursor(False)
      End If
    End If
  End Sub
#End Region

#End Region

#Region "MouseMove"

#Region "Dispatcher"
  ''' <summary>
  ''' While a capture is held, events go straight to it with no hover tracking. Otherwise the child
  ''' under the pointer is tracked for enter and leave.
  ''' </summary>
  Public Sub MouseMoveDispatcher(ByVal sender As Object, ByVal e As MouseEventArgs)
    Dim mouseEvent As New MouseEventArgs(e.Button, e.Clicks, e.X - X, e.Y - Y, e.Delta)
    If Not mouseDestination Is Nothing Then
      mouseDestination.MouseMoveDispatcher(Me, mouseEvent)
    Else
      Dim elem As GraphicElement
      elem = GraphicElements.getTopElementAt(mouseEvent.X, mouseEvent.Y)
      ' When the pointer crosses from one child to another, the old child gets a leave and the new
      ' one an enter, before the move itself is forwarded.
      If Not mouseTarget Is elem Then
        If Not mouseTarget Is Nothing Then
          mouseTarget.MouseLeaveDispatcher(Me, mouseEvent)
        End If
        If Not elem Is Nothing Then
          elem.MouseEnterDispatcher(Me, mouseEvent)
        End If
        mouseTarget = elem
      End If
      If Not elem Is Nothing Then
        elem.MouseMoveDispatcher(Me, mouseEvent)
      Else
        OnMouseMove(Me, mouseEvent)
        RaiseEvent MouseMove(Me, mouseEvent)
      End If
    End If
  End Sub
#End Region

#Region "eventtype 1"
  ''' <summary>
  ''' The delta is measured from the fixed press point in client coordinates. If the document moves
  ''' this element by that delta, the grab point again sits at mouseOrigin, so the next delta is
  ''' measured from the same point.
  ''' </summary>
  Public Overridable Sub OnMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
    If isMoving Then
      Dim rel As Size = New Size(e.X - mouseOrigin.X, e.Y - mouseOrigin.Y)
      If rel.Width <> 0 OrElse rel.Height <> 0 Then
        If Not Document Is Nothing Then
          Document.MoveRelative_AllSelected(Me, rel)
        End If
      End If
    End If
  End Sub
#End Region

#End Region

#Region "MouseUp"

#Region "Dispatcher"
  ''' <summary>
  ''' The release goes to the captured child and the capture is dropped for the whole subtree.
  ''' Without a capture this element handles it.
  ''' </summary>
  Public Sub MouseUpDispatcher(ByVal sender As Object, ByVal e As MouseEventArgs)
    Dim mouseEvent As New MouseEventArgs(e.Button, e.Clicks, e.X - X, e.Y - Y, e.Delta)
    If mouseDestination Is Nothing Then
      OnMouseUp(Me, mouseEvent)
      RaiseEvent MouseUp(Me, mouseEvent)
    Else
      mouseDestination.MouseUpDispatcher(Me, mouseEvent)
      clearMouseDestination()
    End If
  End Sub
#End Region

#Region "eventtype 1"
  ''' <summary>
  ''' Ends a move: it restores the cursor from before the move, lets the document finish moving all
  ''' selected elements (which may snap them) and rebuilds the region.
  ''' </summary>
  Public Overridable Sub OnMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
    If isMoving Then
      Cursor = savedMovingCursor
      setCursor(False)
      If Not Document Is Nothing Then
        Document.MoveRelativeEnd_AllSelected()
      End If
      isMoving = False
      Refresh()
    End If
  End Sub
#End Region

#End Region

#Region "MouseWheel"

#Region "Dispatcher"
  ''' <summary>
  ''' Wheel events are never captured. They always go to the topmost child under the pointer, or to
  ''' this element.
  ''' </summary>
  Public Sub MouseWheelDispatcher(ByVal sender As Object, ByVal e As MouseEventArgs)
    Dim mouseEvent As New MouseEventArgs(e.Button, e.Clicks, e.X - X, e.Y - Y, e.Delta)
    Dim elem As GraphicElement
    elem = GraphicElements.getTopElementAt(mouseEvent.X, mouseEvent.Y)
    If Not elem Is Nothing Then
      elem.MouseWheelDispatcher(Me, mouseEvent)
    Else
      OnMouseWheel(Me, mouseEvent)
      RaiseEvent MouseWheel(Me, mouseEvent)
    End If

  End Sub
#End Region

#Region "eventtype 1"
  Public Overridable Sub OnMouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)

  End Sub
#End Region

#End Region

#Region "MouseEnter"

#Region "Dispatcher"

  ''' <summary>
  ''' Recomputes which child is under the pointer. This element marks itself hovered and switches
  ''' the cursor only when no child is there, so hover colours belong to the deepest element.
  ''' </summary>
  Public Sub MouseEnterDispatcher(ByVal sender As Object, ByVal e As MouseEventArgs)

    Dim mouseEvent As New MouseEventArgs(e.Button, e.Clicks, e.X - X, e.Y - Y, e.Delta)

    Dim elem As GraphicElement
    elem = GraphicElements.getTopElementAt(mouseEvent.X, mouseEvent.Y)

    If Not mouseTarget Is elem Then
      If Not mouseTarget Is Nothing Then
        mouseTarget.MouseLeaveDispatcher(Me, mouseEvent)
      End If
      If Not elem Is Nothing Then
        elem.MouseEnterDispatcher(Me, mouseEvent)
      End If
      mouseTarget = elem
    End If

    If mouseTarget Is Nothing Then
      isMouseInside = True
      OnMouseEnter(sender, e)
      RaiseEvent MouseEnter(sender, e)
      setCursor()
      If Not Document Is Nothing Then
        Document.Refresh()
      End If
    End If

  End Sub

#End Region

#Region "eventtype 1"

  Public Overridable Sub OnMouseEnter(ByVal sender As Object, ByVal e As MouseEventArgs)

  End Sub

#End Region

#End Region

#Region "MouseLeave"

#Region "Dispatcher"

  Public Sub MouseLeaveDispatcher(ByVal sender As Object, ByVal e As MouseEventArgs)

    If Not mouseTarget Is Nothing Then
      ' The nested leave gets a button-less event with the coordinates as received, untranslated.
      ' Leave processing does not depend on position.
      Dim mouseEvent As New MouseEventArgs(MouseButtons.None, 0, e.X, e.Y, 0)
      mouseTarget.MouseLeaveDispatcher(Me, mouseEvent)
      clearMouseTarget()
    End If

    isMouseInside = False
    OnMouseLeave(sender, e)
    RaiseEvent MouseLeave(sender, e)
    ' Puts back the document cursor saved by setCursor when the pointer entered.
    restoreCursor()
    If Not Document Is Nothing Then
      Document.Refresh()
    End If
  End Sub

#End Region

#Region "Eventtype 1"

  Public Overridable Sub OnMouseLeave(ByVal sender As Object, ByVal e As MouseEventArgs)

  End Sub

#End Region

#End Region

#Region "MouseClick"

#Region "Dispatcher"

  ''' <summary>
  ''' A click follows the capture from the press if one exists. Otherwise it goes to the topmost
  ''' child under the pointer, and finally to this element.
  ''' </summary>
  Public Sub MouseClickDispatcher(ByVal sender As Object, ByVal e As MouseEventArgs)
    If Not mouseDestination Is Nothing Then
      Dim mouseEvent As New MouseEventArgs(e.Button, e.Clicks, e.X - X, e.Y - Y, e.Delta)
      mouseDestination.MouseClickDispatcher(Me, mouseEvent)
    Else
      Dim mouseEvent As New MouseEventArgs(e.Button, e.Clicks, e.X - X, e.Y - Y, e.Delta)
      Dim elem As GraphicElement
      elem = GraphicElements.getTopElementAt(mouseEvent.X, mouseEvent.Y)
      If Not elem Is Nothing Then
        elem.MouseClickDispatcher(Me, mouseEvent)
      Else
        OnClick(Me, mouseEvent)
        RaiseEvent Click(Me, mouseEvent)
      End If
    End If
  End Sub

#End Region

#Region "eventtype 1"

  Public Overridable Sub OnClick(ByVal sender As Object, ByVal e As MouseEventArgs)
    'e.X, e.Y = Clientkoordinaten!
    If lastPressedButton = Windows.Forms.MouseButtons.Right Then
      ' The menu position comes from the current screen mouse position converted to client
      ' coordinates, not from e. lastPressedButton was recorded by this element's OnMouseDown.
      Dim p As Point = PointToClient(Control.MousePosition)
      ShowContextMenu(Me, p.X, p.Y)
    End If
  End Sub

#End Region

#End Region

#Region "MouseDoubleClick"

#Region "Dispatcher"

  ''' <summary>
  ''' Same routing as MouseClickDispatcher: the capture first, then the topmost child, then this
  ''' element.
  ''' </summary>
  Public Sub MouseDoubleClickDispatcher(ByVal sender As Object, ByVal e As MouseEventArgs)
    Dim mouseEvent As New MouseEventArgs(e.Button, e.Clicks, e.X - X, e.Y - Y, e.Delta)
    If Not mouseDestination Is Nothing Then
      mouseDestination.MouseDoubleClickDispatcher(Me, mouseEvent)
    Else
      Dim elem As GraphicElement
      elem = GraphicElements.getTopElementAt(mouseEvent.X, mouseEvent.Y)
      If Not elem Is Nothing Then
        elem.MouseDoubleClickDispatcher(Me, mouseEvent)
      Else
        OnDoubleClick(Me, mouseEvent)
        RaiseEvent DoubleClick(Me, mouseEvent)
      End If
    End If
  End Sub

#End Region

#Region "eventtype 1"

  Public Overridable Sub OnDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs)

  End Sub

#End Region

#End Region

#End Region

#Region "ClearDragTarget"

  ''' <summary>
  ''' Resets drag state here and in every descendant. It is called after a drag leaves or ends.
  ''' </summary>
  Friend Sub clearDragTarget()
    mouseDragTarget = Nothing
    isDragging = False
    Dim elem As GraphicElement
    For Each elem In GraphicElements
      elem.clearDragTarget()
    Next
  End Sub

#End Region

#Region "DragEvents"

#Region "DragMove"

#Region "Dispatcher"

  ''' <summary>
  ''' Drag moves track the child under the pointer, with exclude passed to the lookup and to all
  ''' nested dispatchers. There is no move event of its own; only enter and leave transitions are
  ''' reported on the way down.
  ''' </summary>
  Public Sub MouseDragMoveDispatcher(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal exclude As GraphicElement)
    Dim mouseEvent As New MouseEventArgs(e.Button, e.Clicks, e.X - X, e.Y - Y, e.Delta)
    Dim elem As GraphicElement
    elem = GraphicElements.getTopElementAt(mouseEvent.X, mouseEvent.Y, exclude)
    If Not mouseDragTarget Is elem Then
      If Not mouseDragTarget Is Nothing Then
        mouseDragTarget.MouseDragLeaveDispatcher(Me, mouseEvent, exclude)
      End If
      If Not elem Is Nothing Then
        elem.MouseDragEnterDispatcher(Me, mouseEvent, exclude)
      End If
      mouseDragTarget = elem
    End If
    If Not mouseDragTarget Is Nothing Then
      mouseDragTarget.MouseDragMoveDispatcher(Me, mouseEvent, exclude)
    End If
  End Sub

#End Region

#End Region

#Region "DragEnter"

#Region "Dispatcher"

  ''' <summary>
  ''' Like MouseEnterDispatcher, this element flags itself as being dragged over only when no child
  ''' under the pointer takes the drag.
  ''' </summary>
  Public Sub MouseDragEnterDispatcher(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal exclude As GraphicElement)
    Dim mouseEvent As New MouseEventArgs(e.Button, e.Clicks, e.X - X, e.Y - Y, e.Delta)
    Dim elem As GraphicElement
    elem = GraphicElements.getTopElementAt(mouseEvent.X, mouseEvent.Y, exclude)
    If Not mouseDragTarget Is elem Then
      If Not mouseDragTarget Is Nothing Then
        mouseDragTarget.MouseDragLeaveDispatcher(Me, mouseEvent, exclude)
      End If
      If Not elem Is Nothing Then
        elem.MouseDragEnterDispatcher(Me, mouseEvent, exclude)
      End If
      mouseDragTarget = elem
    End If
    If mouseDragTarget Is Nothing Then
      isDragging = True
      OnDragEnter(Me, mouseEvent)
      RaiseEvent DragEnter(Me, mouseEvent)
    End If
  End Sub

#End Region

#Region "eventtype '1'"

  Public Overridable Sub OnDragEnter(ByVal sender As Object, ByVal e As MouseEventArgs)

  End Sub

#End Region

#End Region

#Region "DragLeave"

#Region "Dispatcher"

  ''' <summary>
  ''' Passes the leave down to the current drag target before resetting its own state, so the whole
  ''' path to the deepest target is notified.
  ''' </summary>
  Public Sub MouseDragLeaveDispatcher(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal exclude As GraphicElement)
    Dim mouseEvent As New MouseEventArgs(e.Button, e.Clicks, e.X - X, e.Y - Y, e.Delta)
    If Not mouseDragTarget Is Nothing Then
      mouseDragTarget.MouseDragLeaveDispatcher(Me, mouseEvent, exclude)
    End If
    isDragging = False
    OnDragLeave(Me, mouseEvent)
    RaiseEvent DragLeave(Me, mouseEvent)
    clearDragTarget()
  End Sub

#End Region

#Region "eventtype 1"

  Public Overridable Sub OnDragLeave(ByVal sender As Object, ByVal e As MouseEventArgs)

  End Sub

#End Region

#End Region

#Region "DragDrop"

#Region "Dispatcher"

  ''' <summary>
  ''' The deepest element under the drop point receives Dropped. Each element on the path then
  ''' raises DragEnd, the deepest first, because each nested call finishes before its caller
  ''' continues.
  ''' </summary>
  Public Sub MouseDropDispatcher(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal exclude As GraphicElement, ByVal droppedObj As GraphicElement)
    Dim mouseEvent As New MouseEventArgs(e.Button, e.Clicks, e.X - X, e.Y - Y, e.Delta)
    If Not mouseDragTarget Is Nothing Then
      mouseDragTarget.MouseDropDispatcher(Me, mouseEvent, exclude, droppedObj)
    Else
      OnDropped(Me, mouseEvent, exclude, droppedObj)
      RaiseEvent Dropped(Me, mouseEvent, exclude, droppedObj)
    End If

    ' DragEnd and the reset of drag state run whether or not this element took the drop.
    isDragging = False
    OnDragEnd(Me, mouseEvent, exclude)
    RaiseEvent DragEnd(Me, mouseEvent, exclude)
    clearDragTarget()
  End Sub

#End Region

#Region "eventtype 1"

  Public Overridable Sub OnDropped(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal exclude As GraphicElement, ByVal droppedObj As GraphicElement)

  End Sub

#End Region

#Region "eventtype 2"

  Public Overridable Sub OnDragEnd(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal exclude As GraphicElement)

  End Sub

#End Region

#End Region

#End Region

#Region "Editing"

  Public Property Editable() As Boolean
    Get
      Return _isEditable
    End Get
    Set(ByVal Value As Boolean)
      _isEditable = Value
    End Set
  End Property

  Public Property Editor() As Control
    Get
      Return _editor
    End Get
    Set(ByVal Value As Control)
      _editor = Value
    End Set
  End Property

#Region "Editing Started"

#Region "Eventtype 1"

  Public Overridable Sub OnCreateEditor(ByVal sender As Object, ByVal e As EditorEvent)

  End Sub

#End Region

#End Region

#Region "Evaluate whether the editing should start"

#Region "Eventtype 1"

  ''' <summary>
  ''' Builds an EditorEvent holding the document coordinates and lets the override and the handlers
  ''' set its editor. The result is stored as Editor and returned; it is Nothing if nobody supplied
  ''' one.
  ''' </summary>
  Friend Function CreateEditorImpl(ByVal sender As Object, ByVal docX As Integer, ByVal docY As Integer) As Control
    Dim e As New EditorEvent()
    With e
      .x = docX
      .y = docY
    End With

    OnCreateEditor(Me, e)
    RaiseEvent CreateEditor(Me, e)
    Editor = e.editor
    Return Editor
  End Function

#End Region

#End Region

#Region "Editing Stopped"

  ''' <summary>
  ''' The events run before Editor is cleared, so handlers can still read the finished editor.
  ''' </summary>
  Friend Sub EditorStoppedImpl(ByVal sender As Object, ByVal e As EventArgs)
    OnEditorStopped(Me, New EventArgs())
    RaiseEvent EditorStopped(Me, New EventArgs())
    Editor = Nothing
  End Sub

#Region "Eventtype 1"

  Public Overridable Sub OnEditorStopped(ByVal sender As Object, ByVal e As EventArgs)

  End Sub

#End Region

#End Region

#Region "Editing got canceled"

  ''' <summary>
  ''' Same order as EditorStoppedImpl: notify first, then release the editor reference.
  ''' </summary>
  Friend Sub EditorCanceledImpl(ByVal sender As Object, ByVal e As EventArgs)
    OnEditorCanceled(Me, New EventArgs())
    RaiseEvent EditorCanceled(Me, New EventArgs())
    Editor = Nothing
  End Sub

#Region "Eventtype 1"

  Public Overridable Sub OnEditorCanceled(ByVal sender As Object, ByVal e As EventArgs)

  End Sub

#End Region

#End Region

#End Region

#Region "Cursor"

  Public Property Cursor() As Cursor
    Get
      Return _cursor
    End Get
    Set(ByVal Value As Cursor)
      _cursor = Value
    End Set
  End Property

  ''' <summary>
  ''' Uses the first cursor set on this element or an ancestor. At the root it uses the document's
  ''' DefaultCursor, or Cursors.Default without a document.
  ''' </summary>
  Friend Function evaluateCursorToSet() As Cursor
    If Not Cursor Is Nothing Then
      Return Cursor
    ElseIf Not Parent Is Nothing Then
      Return Parent.evaluateCursorToSet()
    ElseIf Document Is Nothing Then
      Return Cursors.Default
    End If
    Return Document.DefaultCursor
  End Function

  ''' <summary>
  ''' Writes the document cursor only when it differs. With saveCursor True the replaced cursor is
  ''' kept for restoreCursor. Does nothing without a Document.
  ''' </summary>
  Friend Sub setCursor(Optional ByVal saveCursor As Boolean = True)
    If Document Is Nothing Then Exit Sub

    Dim newCursor As Cursor = evaluateCursorToSet()

    If Not Document.Cursor Is newCursor Then
      If saveCursor Then
        savedCursor = Document.Cursor
      End If
      Document.Cursor = newCursor
    End If
  End Sub

  ''' <summary>
  ''' Sets the document cursor to the one saved by the last saving setCursor call, which may be
  ''' Nothing if none happened.
  ''' </summary>
  Friend Sub restoreCursor()
    If Document Is Nothing Then Exit Sub

    Document.Cursor = savedCursor
  End Sub

#End Region

#Region "Action Methods"

#Region "Snapping"

  ''' <summary>
  ''' Moves the element so its HotSpot, in document coordinates, lands on the nearest grid line in
  ''' each axis. A zero grid size turns snapping off.
  ''' </summary>
  Public Overridable Sub doSnapToGrid()

    If Document.GridSize.Equals(New Size(0, 0)) Then
      Exit Sub
    End If

    Dim tmp As Point = PointToDocument(HotSpot)
    Dim shiftX As Integer = tmp.X Mod Document.GridSize.Width
    Dim shiftY As Integer = tmp.Y Mod Document.GridSize.Height

    ' Example with a 10 by 10 grid and HotSpot at document (23,47): shiftX 3 is at most 5, so -3
    ' gives 20; shiftY 7 exceeds 5, so 10 - 7 = 3 gives 50.
    If shiftX <= CInt(Document.GridSize.Width / 2) Then
      shiftX = -shiftX
    Else
      shiftX = Document.GridSize.Width - shiftX
    End If

    If shiftY <= CInt(Document.GridSize.Height / 2) Then
      shiftY = -shiftY
    Else
      shiftY = Document.GridSize.Height - shiftY
    End If

    ' Goes through moveRelative, so a non-Moveable element stays put unless the document is
    ' forcing a move.
    moveRelative(shiftX, shiftY)

  End Sub

#End Region

#Region "Moving"

  Public Overridable Sub moveRelativeStart()

  End Sub

  ''' <summary>
  ''' Refuses to move unless the element is Moveable or the document's forcedMove is set. Either
  ''' check needs a Document.
  ''' </summary>
  Public Overridable Sub moveRelative(ByVal deltaX As Integer, ByVal deltaY As Integer)
    If Moveable = False AndAlso Document.forcedMove = False Then Exit Sub
    Location = New Point(X + deltaX, Y + deltaY)
  End Sub

  ''' <summary>
  ''' Called when a move finishes. It snaps when the document asks for it and then rebuilds the
  ''' region.
  ''' </summary>
  Public Overridable Sub moveRelativeEnd()
    If Document.SnapToGrid Then
      doSnapToGrid()
    End If
    Refresh()
  End Sub

#End Region

#End Region

#Region "ContextMenu - not set"

  ' Evaluates the ContextMenu for this Element.
  ' Looks up in the parentT-Hierachie for Contextmenu if it is not defined locally.
  ' If no contextMenu defined the default GraphicElement-Contextmenu is used.
  Public Property ContextMenu() As C1ContextMenu
    Get
      Return _contextMenu
    End Get
    Set(ByVal Value As C1ContextMenu)
      _contextMenu = Value
    End Set
  End Property

  ''' <summary>
  ''' Uses the first menu found on this element or an ancestor, else the document's ContextMenu2.
  ''' The root therefore needs a Document.
  ''' </summary>
  Public Function evaluateContextMenu() As C1ContextMenu
    If Not ContextMenu Is Nothing Then
      Return ContextMenu
    ElseIf Not Parent Is Nothing Then
      Return Parent.evaluateContextMenu()
    Else
      Return Document.ContextMenu2
    End If
  End Function

  ''' <summary>
  ''' Returns whichever object supplied the menu that evaluateContextMenu would return: this
  ''' element, an ancestor or the document.
  ''' </summary>
  Public Function evaluateContextMenuOwner() As Object
    If Not ContextMenu Is Nothing Then
      Return Me
    ElseIf Not Parent Is Nothing Then
      Return Parent.evaluateContextMenuOwner()
    Else
      Return Document
    End If
  End Function

#Region "Eventtype 1"

  ''' <summary>
  ''' Raises only the event, without calling OnOpeningContextMenu, for callers elsewhere in the
  ''' library.
  ''' </summary>
  Friend Sub fireOpeningContextMenuEvent(ByVal sender As GraphicElement, ByVal cm As C1ContextMenu, ByVal x As Integer, ByVal y As Integer)
    RaiseEvent OpeningContextMenu(sender, cm, x, y)
  End Sub
  Public Overridable Sub OnOpeningContextMenu(ByVal sender As GraphicElement, ByVal cm As C1ContextMenu, ByVal x As Integer, ByVal y As Integer)

  End Sub

#End Region

  ' Evaluates the ContextMenu fpr this element and displays it.
  Friend Sub ShowContextMenu(ByVal sender As GraphicElement, ByVal x As Integer, ByVal y As Integer)
    ' The menu is always shown through its owner. When an ancestor owns it, the request is handed
    ' up with the point converted, and the original sender is kept so the owner's handlers know
    ' which element was clicked.
    Dim cm As C1ContextMenu = evaluateContextMenu()
    Dim origin As Object = evaluateContextMenuOwner()

    If TypeOf (origin) Is GraphicElement Then
      ' Hooks and handlers run before the null check, so they can react even when no menu exists.
      If origin Is Me Then
        OnOpeningContextMenu(sender, cm, x, y)
        RaiseEvent OpeningContextMenu(sender, cm, x, y)
        If cm Is Nothing Then Exit Sub
        Dim p As Point = PointToDocument(New Point(x, y))
        ' Records the caller with both client and document coordinates on the document, so menu
        ' commands can find the element and point they apply to.
        With Document.ContextMenuCallerContext
          .caller = Me
          .clientX = x
          .clinetY = y
          .documentX = p.X
          .docuemntY = p.Y
        End With
        cm.ShowContextMenu(Document, p)
      Else
        ' The point is converted through the screen into the owner's client space, and the owner
        ' repeats this logic as the owner of the menu.
        Dim control As GraphicElement = CType(origin, GraphicElement)
        Dim p As Point = PointToScreen(New Point(x, y))
        p = control.PointToClient(p)
        control.ShowContextMenu(sender, p.X, p.Y)
      End If
    ElseIf TypeOf (origin) Is GraphicDocument Then
      ' The document owns the menu, so it is shown there at the point in document coordinates.
      Dim p As Point = PointToDocument(New Point(x, y))
      Document.ShowContextMenu(Document, p.X, p.Y)
    End If
  End Sub

#End Region

#Region "Cloning"

#Region "Clonehelper methodes"

#Region "Introduction"

  Public Property CloneHolder() As GraphicElement
    Get
      Return _cloneHolder
    End Get
    Set(ByVal Value As GraphicElement)
      _cloneHolder = Value
    End Set
  End Property

  ' Removes all cloneHolder References of all Child-Elements (and this one)
  Public Sub clearCloneHolder()
    ' Run after a cloning pass, so stale holder links do not redirect the parent of a later clone.
    CloneHolder = Nothing
    Dim child As GraphicElement
    For Each child In GraphicElements
      child.clearCloneHolder()
    Next
  End Sub

#End Region

#Region "Clones the Data by Assume a new Instans [CloneDataImpl]"

  ' Clones the values from this GraphicElement to "master" by using "clone" for the Childs.
  Public Overridable Sub CloneDataImpl(ByVal master As GraphicElement)
    ' Copies this element's state into master. Parent links point to the parent's clone, using
    ' CloneHolder and cloning the parent first if needed. Raw fields are used so that unset values
    ' stay unset in the copy.
    With master
      ' With SuppressNewID the ID is copied as is. Otherwise the copy takes over the original ID
      ' only when it is non-empty and free in the document; if not, the copy keeps the ID it
      ' received at construction.
      If Document.SuppressNewID Then
        master.ID = ID
      ElseIf ID.Length > 0 AndAlso Document.getElementByID(ID) Is Nothing Then
        Document.destroyIDFactory(master)
        master.ID = ID
        Document.registerIDFactory(master)
      End If
      ' parentElement is assigned directly, so the copy raises no ParentChanged, though its
      ' WithEvents handlers still attach to the new parent.
      If Parent Is Nothing Then
        .parentElement = Nothing
      Else
        If Parent.CloneHolder Is Nothing Then
          ' If the parent has no clone yet, one is created now, which fills Parent.CloneHolder for
          ' the assignment below.
          Parent.Clone()
        End If
        .parentElement = Parent.CloneHolder
      End If
      ' Bounds and flags go straight into the fields, skipping resize, location, visibility and
      ' selection events. Selecting through the property would select the whole tree.
      ._bounds = New Rectangle(X, Y, Width, Height)
      ._visible = Visible
      ._moveable = Moveable
      ._selected = Selected
      ._resizable = Resizable
      ' The colours go through the setters but use the raw fields, so an inherited (empty) colour
      ' stays empty and keeps inheriting in the copy.
      .ForeColor = _foreColor
      .BackColor = _backColor
      .SelectedForeColor = _selectedForeColor
      .SelectedBackColor = _selectedBackColor
      .HoverForeColor = _hoverForeColor
      .HoverBackColor = _hoverBackColor
      .TextColor = _textColor
      .SelectedTextColor = _selectedTextColor
      .HoverTextColor = _hoverTextColor
      ' The font is cloned so the copy does not share the Font object with the original. The
      ' context menu and cursor below are shared.
      If Not _font Is Nothing Then
        .Font = CType(_font.Clone, Font)
      End If
      ._contextMenu = ContextMenu
      ._cursor = Cursor
      ._isEditable = Editable
      ' The child list comes from the list's own Clone. Assigning the WithEvents field points the
      ' copy's list handlers at the new list.
      Dim tmp As Object = GraphicElements.Clone()
      ._graphicElements = CType(tmp, GraphicElementArrayList)
      ' The region is rebuilt last, from the copied bounds.
      .updateRegion()
    End With
  End Sub

#End Region

#End Region

#Region "Cloning by using a new itentical Object [Clone]"

  ' Clones the GraphicElement and returns the new Element.
  Public Overridable Function Clone() As Object Implements ICloneable.Clone
    ' Constructing with the document gives the copy a new ID before CloneDataImpl runs.
    ' CloneHolder is set before the data is copied, so children cloned along the way can find this
    ' copy as their parent.
    Dim elem As New GraphicElement(doc)
    CloneHolder = elem
    CloneDataImpl(elem)
    Return elem
  End Function

#Region "Post Clone --> Just for Elements they have 'uses' associations and are created in 'pass3'"

  ' only for uses associations
  ' Post-Cloning methode
  Friend Sub postCloningImpl(ByVal doc As GraphicDocument)
    ' Calls postCloning on this element and on its direct children, for elements that relink
    ' references to other elements once all copies exist.
    postCloning(doc)
    Dim elem As GraphicElement
    For Each elem In GraphicElements
      elem.postCloning(doc)
    Next
  End Sub

  Public Overridable Sub postCloning(ByVal doc As GraphicDocument)
  End Sub

#End Region

#End Region

#End Region

#Region "Save Load"

#Region "Save"

#Region "Save GUI Primitive"

#Region "Save Rectangle"

  ' Stores a Rectangle structure to xml
  Public Function saveRectangleString(ByVal r As Rectangle) As String
    ' Example: X 10, Y 20, Width 50, Height 30 gives "10;20;50;30". loadRectangleString reads the
    ' same order.
    Dim str As String = "" & r.X & ";" & r.Y & ";" & r.Width & ";" & r.Height
    Return str
  End Function

#End Region

#Region "Save Color"

  ' Stores a Color structure to xml
  Public Function saveColorString(ByVal c As Color) As String
    ' Order is R;G;B;A, with alpha last. Example: semi-transparent red (255,0,0,128) gives
    ' "255;0;0;128".
    Dim str As String = "" & c.R & ";" & c.G & ";" & c.B & ";" & c.A
    Return str
  End Function
#End Region

#Region "Save Font"

  ' Stores a Font structure to xml
  Public Function saveFontString(ByVal f As Font) As String
    ' Format is name;size; followed by style words, each with a leading space, in the third field.
    ' Example: a 10-point bold italic Arial gives "Arial;10; Kursiv Fett". The size is written
    ' with the current culture's number format.
    Dim str As String = "" & f.Name & ";" & f.SizeInPoints & ";"
    If f.Italic Then
      str += " Kursiv"
    End If

    If f.Bold Then
      str += " Fett"
    End If

    If f.Strikeout Then
      str += " Durchgestrichen"
    End If

    If f.Underline Then
      str += " Unterstrichen"
    End If

    Return str
  End Function

#End Region

#End Region

#Region "Save Components"

#Region "Save Assembly Name"

  ' Returns the Assembly-Name
  Public Function saveAssemblyString() As String
    ' Together with saveClassNameString, this provides what loadXML needs to create the element's
    ' type by reflection.
    Dim str As String = Me.GetType().Assembly.GetName().Name
    Return str
  End Function
#End Region

#Region "Save Fully Qualitfied Name"

  ' Returns the Fully Qualitfied Namespace-Class name.
  Public Function saveClassNameString() As String
    Dim str As String = Me.GetType().FullName
    Return str
  End Function

#End Region

#End Region

#Region "Save Attributes"

  ' Save Graphic_Element attrubutes.
  Public Overridable Sub saveXMLAttributes(ByVal writer As XmlTextWriter)
    ' Assembly and class come first because loadXML uses them to create the element before its
    ' attributes are read.
    writer.WriteAttributeString("assembly", saveAssemblyString())
    writer.WriteAttributeString("class", saveClassNameString())
    writer.WriteAttributeString("id", ID)
    writer.WriteAttributeString("bounds", saveRectangleString(Bounds))
    ' Booleans are written as "True" or "False", which Boolean.Parse accepts on load.
    writer.WriteAttributeString("visible", "" & Visible)
    writer.WriteAttributeString("moveable", "" & Moveable)
    writer.WriteAttributeString("resizable", "" & Resizable)
    writer.WriteAttributeString("selected", "" & Selected)
    ' Only colours set on the element itself are written. Inherited colours are left out and keep
    ' inheriting after a reload.
    If Not _foreColor.IsEmpty Then writer.WriteAttributeString("foreColor", saveColorString(ForeColor))
    If Not _backColor.IsEmpty Then writer.WriteAttributeString("backColor", saveColorString(BackColor))
    If Not _selectedForeColor.IsEmpty Then writer.WriteAttributeString("selectedForeColor", saveColorString(SelectedForeColor))
    If Not _selectedBackColor.IsEmpty Then writer.WriteAttributeString("selectedBackColor", saveColorString(SelectedBackColor))
    If Not _hoverForeColor.IsEmpty Then writer.WriteAttributeString("hoverForeColor", saveColorString(HoverForeColor))
    If Not _hoverBackColor.IsEmpty Then writer.WriteAttributeString("hoverBackColor", saveColorString(HoverBackColor))
    If Not _textColor.IsEmpty Then writer.WriteAttributeString("textColor", saveColorString(TextColor))
    If Not _selectedTextColor.IsEmpty Then writer.WriteAttributeString("selectedTextColor", saveColorString(SelectedTextColor))
    If Not _hoverTextColor.IsEmpty Then writer.WriteAttributeString("hoverTextColor", saveColorString(HoverTextColor))
    If Not _font Is Nothing Then writer.WriteAttributeString("font", saveFontString(Font))
    writer.WriteAttributeString("editable", "" & Editable)
  End Sub

#End Region

#Region "Save Xml-Data Helper Methode"

  ' Write xml start Element for this Element and call saveXMLAttributes to write the attributes.
  ' Call saveXML on each ChildElement
  ' Write xml end Element for thi Element
  Public Overridable Sub saveXML(ByVal writer As XmlTextWriter) Implements XMLDataStorage.saveXML
    ' Children are written inside this element's start and end tags, so the XML nesting matches
    ' the tree.
    writer.WriteStartElement("element")
    saveXMLAttributes(writer)
    Dim elem As GraphicElement
    For Each elem In GraphicElements
      elem.saveXML(writer)
    Next
    writer.WriteEndElement()
  End Sub

#End Region

#End Region


#Region "Load"

#Region "Load GUI Primitive"

#Region "Load Rectangle"

  ' Read a Rectangle from xml
  Public Function loadRectangleString(ByVal str As String) As Rectangle
    ' Missing trailing fields stay 0: "5;6" gives X 5, Y 6 and a zero size. Non-numeric fields
    ' make Integer.Parse throw.
    Dim seps As Char() = ";".ToCharArray()
    Dim rStr As String() = str.Split(seps)
    Dim r As New Rectangle(0, 0, 0, 0)
    If rStr.Length >= 1 Then r.X = Integer.Parse(rStr(0))
    If rStr.Length >= 2 Then r.Y = Integer.Parse(rStr(1))
    If rStr.Length >= 3 Then r.Width = Integer.Parse(rStr(2))
    If rStr.Length >= 4 Then r.Height = Integer.Parse(rStr(3))
    Return r
  End Function

#End Region

#Region "Load Color"

  ' Read a Colorfrom xml
  Public Function loadColorString(ByVal str As String) As Color
    ' A string without the fourth field leaves alpha at 0. Components outside 0 to 255 make
    ' Color.FromArgb throw.
    Dim seps As Char() = ";".ToCharArray()
    Dim colorStr As String() = str.Split(seps)
    Dim r As Integer
    Dim g As Integer
    Dim b As Integer
    Dim alpha As Integer
    If colorStr.Length >= 1 Then r = Integer.Parse(colorStr(0))
    If colorStr.Length >= 2 Then g = Integer.Parse(colorStr(1))
    If colorStr.Length >= 3 Then b = Integer.Parse(colorStr(2))
    If colorStr.Length >= 4 Then alpha = Integer.Parse(colorStr(3))
    Dim c As Color = Color.FromArgb(alpha, r, g, b)
    Return c
  End Function

#End Region

#Region "Load Font"

  ' Read a Font from xml
  Public Function loadFontString(ByVal str As String) As Font
    ' Starts from the fallback Arial 8.25 Regular. A parse error is swallowed and keeps whatever
    ' was read before it, so a bad size still keeps the name. The style words are matched as
    ' substrings of the third field.
    Dim seps As Char() = ";".ToCharArray()
    Dim fStr As String() = str.Split(seps)
    Dim fname As String = "Arial"
    Dim fSize As Single = 8.25F
    Dim fStyle As FontStyle = FontStyle.Regular
    Try
      If fStr.Length > 0 Then
        fname = ("" + fStr(0)).Trim()
      End If
      If fStr.Length > 1 Then
        ' Single.Parse uses the current culture, like the number formatting in saveFontString, so
        ' files read back cleanly under the same decimal separator.
        fSize = Single.Parse(("" + fStr(1)).Trim())
      End If
      If fStr.Length > 2 Then
        If fStr(2).IndexOf("Kursiv") >= 0 Then
          fStyle = fStyle Or FontStyle.Italic
        End If

        If fStr(2).IndexOf("Fett") >= 0 Then
          fStyle = fStyle Or FontStyle.Bold
        End If

        If fStr(2).IndexOf("Durchgestrichen") >= 0 Then
          fStyle = fStyle Or FontStyle.Strikeout
        End If

        If fStr(2).IndexOf("Unterstrichen") >= 0 Then
          fStyle = fStyle Or FontStyle.Underline
        End If
      End If
    Catch ex As Exception
    End Try
    Dim f As New Font(fname, fSize, fStyle)
    Return f
  End Function

#End Region

#End Region

#Region "Load Attributes"

  ' Parse and update Attributes from xml
  Public Overridable Sub loadXMLAttributes(ByVal reader As XmlTextReader)
    ' The ID comes from the file, and the element is entered in the document's loadHash under it.
    ' The document must already be set.
    ID = reader.GetAttribute("id")
    doc.loadHash.Add(ID, Me)
    If Not reader.GetAttribute("bounds") Is Nothing Then
      ' Bounds and flags are written straight to the fields, with no events and no region rebuild.
      ' Attributes that are missing leave the current values.
      _bounds = loadRectangleString(reader.GetAttribute("bounds"))
    End If
    If Not reader.GetAttribute("visible") Is Nothing Then
      _visible = Boolean.Parse(reader.GetAttribute("visible"))
    End If
    If Not reader.GetAttribute("moveable") Is Nothing Then
      _moveable = Boolean.Parse(reader.GetAttribute("moveable"))
    End If
    If Not reader.GetAttribute("resizable") Is Nothing Then
      _resizable = Boolean.Parse(reader.GetAttribute("resizable"))
    End If
    If Not reader.GetAttribute("selected") Is Nothing Then
      _selected = Boolean.Parse(reader.GetAttribute("selected"))
    End If
    If Not reader.GetAttribute("foreColor") Is Nothing Then
      ' The colours and font go through their setters, so their change events fire during loading.
      ForeColor = loadColorString(reader.GetAttribute("foreColor"))
    End If
    If Not reader.GetAttribute("backColor") Is Nothing Then
      BackColor = loadColorString(reader.GetAttribute("backColor"))
    End If
    If Not reader.GetAttribute("selectedForeColor") Is Nothing Then
      SelectedForeColor = loadColorString(reader.GetAttribute("selectedForeColor"))
    End If
    If Not reader.GetAttribute("selectedBackColor") Is Nothing Then
      SelectedBackColor = loadColorString(reader.GetAttribute("selectedBackColor"))
    End If
    If Not reader.GetAttribute("hoverForeColor") Is Nothing Then
      HoverForeColor = loadColorString(reader.GetAttribute("hoverForeColor"))
    End If
    If Not reader.GetAttribute("hoverBackColor") Is Nothing Then
      HoverBackColor = loadColorString(reader.GetAttribute("hoverBackColor"))
    End If
    If Not reader.GetAttribute("textColor") Is Nothing Then
      TextColor = loadColorString(reader.GetAttribute("textColor"))
    End If
    If Not reader.GetAttribute("selectedTextColor") Is Nothing Then
      SelectedTextColor = loadColorString(reader.GetAttribute("selectedTextColor"))
    End If
    If Not reader.GetAttribute("hoverTextColor") Is Nothing Then
      HoverTextColor = loadColorString(reader.GetAttribute("hoverTextColor"))
    End If
    If Not reader.GetAttribute("font") Is Nothing Then
      Font = loadFontString(reader.GetAttribute("font"))
    End If
    If Not reader.GetAttribute("editable") Is Nothing Then
      _isEditable = Boolean.Parse(reader.GetAttribute("editable"))
    End If
  End Sub

#End Region

#Region "Load Component"

  ' Parse the xml-file and instance the childs.
  Public Overridable Sub loadXML(ByVal reader As XmlTextReader) Implements XMLDataStorage.loadXML
    ' Reads this element's attributes. For non-empty elements it then walks the child nodes,
    ' creating and loading a child for each nested element start tag.
    loadXMLAttributes(reader)
    If Not reader.IsEmptyElement Then
      reader.Read()
      ' The loop ends at a node named element that has no attributes, which is this element's end
      ' tag, since end tags carry no attributes. Each child's own loadXML has already consumed
      ' that child's nodes up to its end tag.
      While Not (Not reader.HasAttributes AndAlso reader.Name.Equals("element"))

        If reader.Name.Equals("element") Then
          Dim assembly As String = ""
          Dim className As String = ""
          Try
            assembly = reader.GetAttribute("assembly")
            className = reader.GetAttribute("class")
            If assembly Is Nothing OrElse className Is Nothing Then
              ' Just go to next Element
            Else
              ' The type is loaded from the stored assembly and class name. It must derive from
              ' GraphicElement and have a parameterless constructor.
              Dim elemType As Type = System.Reflection.Assembly.Load(assembly).GetType(className)
              If Not elemType Is Nothing AndAlso GetType(GraphicElement).IsAssignableFrom(elemType) Then
                Dim ele As GraphicElement = CType(Activator.CreateInstance(elemType), GraphicElement)
                ' Document is set before loading, because loadXMLAttributes registers the ID in
                ' the document's loadHash.
                ele.Document = Document
                ele.loadXML(reader)
                ' The child is added after loading. The list event then sets its Parent to this
                ' element.
                GraphicElements.Add(ele)
              End If
            End If
          Catch ex As Exception
            ' Failures are reported only when _debug is set. Either way the child is skipped and
            ' reading continues with the next node.
            If _debug Then
              System.Console.Out.WriteLine(ex.ToString())
            End If
          End Try
        Else
        End If
        ' Advances past the node just handled, or past the end tag of the child that was just
        ' loaded.
        reader.Read()
      End While
    End If
  End Sub

#End Region


#Region "Post Load -> needed to initialize Data which manages uses associations. Will be called in pass3"

  ' Call postLoadingXML() of each ChildElement
  ' Call postLoadingXMLImpl() of the parent Document...
  ' This is important for registering (in the fireEmentLoaded Method) or relinking components.
  Friend Sub postLoadingXMLImpl()
    ' Runs on this element first, then notifies the document, then recurses into every descendant.
    ' By then the whole tree is loaded, so references by ID can be resolved.
    postLoadingXML()
    doc.firePostLoadingEvent(doc, Me)
    Dim elem As GraphicElement
    For Each elem In GraphicElements
      elem.postLoadingXMLImpl()
    Next
  End Sub

  Public Overridable Sub postLoadingXML()

  End Sub

#End Region

#End Region

#End Region

End Class
