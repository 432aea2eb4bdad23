Partial Class PositionWheel
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Bereinigen der verwendeten Ressourcen
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Für Windows Form-Designer erforderlich
    Private components As System.ComponentModel.IContainer

#Region " Vom Windows Form-Designer generierter Code "

    ''' <summary>
    ''' Dieser Prozeduraufruf ist für den Windows Form-Designer erforderlich.
    ''' Der Inhalt der Prozedur kann mit dem Code-Editor modifiziert werden.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'PositionWheel
        '
        Me.Name = "PositionWheel"
        Me.Size = New System.Drawing.Size(208, 24)

    End Sub

#End Region

End Class
