Partial Class GraphicDocument
    Inherits System.Windows.Forms.UserControl

    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Dispose2(disposing)
            If (Not (components) Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.BackColor = System.Drawing.Color.White
        Me.Name = "GraphicDocument"
        Me.Size = New System.Drawing.Size(584, 544)

    End Sub

End Class
