''' <summary>
''' Scrolling panel that holds the property rows and categories, docked to its top.
''' </summary>
Public Class PropertyContent
    Inherits System.Windows.Forms.Panel

    Public Sub New()
        MyBase.New()
        Me.AutoScroll = True
    End Sub

    ''' <summary>
    ''' Gives every row and category the height it asks for, after a category opened or closed.
    ''' </summary>
    Public Sub applyLayout()
        For Each c As Control In Me.Controls
            If TypeOf c Is IPropertyElement Then CType(c, IPropertyElement).applyLayout()
        Next
        Me.PerformLayout()
    End Sub

End Class
