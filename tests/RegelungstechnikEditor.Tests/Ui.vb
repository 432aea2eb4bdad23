''' <summary>
''' Plays the user at the program's modal windows while a command runs: a file dialog gets
''' FileName typed and accepted, a message box gets the button Answer pressed (or is closed) and
''' its text kept, and a shown form of type T is handed to the body and closed after it.
''' </summary>
Friend Class Ui
    Public FileName As String
    Public Answer As String
    Public Messages As New List(Of String)

    Public Sub run(ByVal start As Action)
        run(Of Form)(start, Nothing)
    End Sub

    Public Sub run(Of T As Form)(ByVal start As Action, ByVal body As Action(Of T))
        Dim failure As Exception = Nothing
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub(s, e)
                                   For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                       If Not f.Visible Then Continue For
                                       Dim kind As String = f.GetType().Name
                                       If kind = "DialogForm" AndAlso FileName IsNot Nothing Then
                                           f.Controls.OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = FileName
                                           f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
                                       ElseIf kind.Contains("MessageBox") Then
                                           Messages.Add(f.Text & ": " & String.Join(" ", f.Controls.Cast(Of Control)().Select(Function(c) c.Text)))
                                           Dim button As Button = f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = Answer)
                                           If button Is Nothing Then f.Close() Else button.PerformClick()
                                       ElseIf body IsNot Nothing AndAlso TypeOf f Is T Then
                                           timer.Stop()
                                           Try
                                               body(CType(f, T))
                                           Catch ex As Exception
                                               failure = ex
                                           End Try
                                           f.Close()
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()
        start()
        timer.Stop()
        timer.Dispose()
        If failure IsNot Nothing Then Throw New Exception("while shown", failure)
    End Sub
End Class
