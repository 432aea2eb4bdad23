' Gives connection points a white fill that turns yellow when hovered or selected, and redraws the
' owning document whenever the mouse or a drag enters, leaves or ends over the point. Cloning
' creates a new point in the same document and hands it to CloneDataImpl, which leaves all copying
' to the base class.
Imports GraphicEditorLibIII
Imports C1.Win.C1Command
Imports System.Windows.Forms

Public Class RTConnectionPoint
    Inherits RoundConnectionPoint
#Region "Constructor"
    Public Sub New()
        MyBase.New()
        createAll()
    End Sub

    Public Sub New(ByVal doc As GraphicDocument)
        MyBase.New(doc)
        createAll()
    End Sub

    ''' <summary>
    ''' Called by both constructors after the base constructor, so these colours replace whatever
    ''' defaults the base sets.
    ''' </summary>
    Public Sub createAll()
        Me.BackColor = Color.White
        Me.SelectedBackColor = Color.Yellow
        Me.HoverBackColor = Color.Yellow
    End Sub

#End Region

#Region "Public Functions"
    Public Overrides Sub Dispose()
        MyBase.Dispose()
        

    End Sub
    Public Overrides Sub OnMouseEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Hover handlers return when the point belongs to no document; the drag handlers below
        ' have no such check.
        If Me.Document Is Nothing Then Return

        Me.Document.Refresh()
    End Sub

    Public Overrides Sub OnMouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Me.Document Is Nothing Then Return

        Me.Document.Refresh()
    End Sub

    Public Overrides Sub OnDragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.Document.Refresh()
    End Sub

    Public Overrides Sub OnDragLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.Document.Refresh()
    End Sub

    Public Overrides Sub OnDragEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal exclude As GraphicElement)
        Me.Document.Refresh()
    End Sub

#End Region


#Region "Load/Save"

    Public Overloads Overrides Sub saveXMLAttributes(ByVal writer As System.Xml.XmlTextWriter)
        MyBase.saveXMLAttributes(writer)

    End Sub

    Public Overloads Overrides Sub loadXMLAttributes(ByVal reader As System.Xml.XmlTextReader)
        MyBase.loadXMLAttributes(reader)

    End Sub
    Public Overrides Sub CloneDataImpl(ByVal master As GraphicElement)
        MyBase.CloneDataImpl(master)
        Dim ele As RTConnectionPoint = master
        With ele

        End With


        

        
    End Sub
    Public Overrides Function Clone() As Object
        ' The copy is bound to the same document as this point.
        Dim ele As RTConnectionPoint = New RTConnectionPoint(Document)

        MyBase.CloneHolder = ele
        Me.CloneDataImpl(ele)

        Return ele

    End Function
   

#End Region
End Class
