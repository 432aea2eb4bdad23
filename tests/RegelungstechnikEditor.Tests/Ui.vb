''' <summary>
''' Plays the user at the program's modal windows while a command runs: a file dialog gets
''' FileName typed and accepted (an empty FileName cancels it), a message box gets the button Answer pressed (or is closed) and
''' its text kept, and each shown form of a type given to onShown is handed to its body once and
''' closed after it, unless the body closed it.
''' </summary>
Friend Class Ui
    ''' <summary>
    ''' Nothing leaves file dialogs untouched, an empty string cancels them, and any other text is
    ''' typed as the file name.
    ''' </summary>
    Public FileName As String
    ''' <summary>
    ''' This is the caption of the message box button to press; if no button has this caption, the
    ''' box is closed instead.
    ''' </summary>
    Public Answer As String
    Public Messages As New List(Of String)
    ''' <summary>
    ''' Entries keep the order of registration, and only the first one whose type matches a shown
    ''' form runs for it.
    ''' </summary>
    Private _answers As New List(Of KeyValuePair(Of Type, Action(Of Form)))
    ''' <summary>
    ''' Forms already handled while visible are kept here, so each showing is answered only once
    ''' even though the timer ticks every 50 ms.
    ''' </summary>
    Private _seen As New HashSet(Of Form)

    ''' <summary>
    ''' This returns Me so that several onShown calls can be chained before run.
    ''' </summary>
    Public Function onShown(Of T As Form)(ByVal body As Action(Of T)) As Ui
        _answers.Add(New KeyValuePair(Of Type, Action(Of Form))(GetType(T), Sub(f) body(CType(f, T))))
        Return Me
    End Function

    Public Sub run(Of T As Form)(ByVal start As Action, ByVal body As Action(Of T))
        onShown(Of T)(body)
        run(start)
    End Sub

    Public Sub run(ByVal start As Action)
        _seen.Clear()
        Dim failure As Exception = Nothing
        Dim busy As Boolean = False
        ' A WinForms Timer ticks on the UI thread, so it keeps firing while start blocks in a
        ' modal dialog's message loop or in DoEvents.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub(s, e)
                                   ' A body that pumps messages, as waitFor does, re-enters this
                                   ' handler, and the flag stops the nested tick from handling
                                   ' other forms meanwhile.
                                   If busy Then Return
                                   busy = True
                                   Try
                                       ' A form that was closed may be shown again (a file dialog is reused).
                                       _seen.RemoveWhere(Function(f) Not f.Visible)
                                       ' The list is copied because pressing buttons or closing
                                       ' forms changes OpenForms during the loop.
                                       For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                           If Not f.Visible OrElse _seen.Contains(f) Then Continue For
                                           Dim kind As String = f.GetType().Name
                                           If kind = "DialogForm" AndAlso FileName IsNot Nothing Then
                                               _seen.Add(f)
                                               If FileName.Length = 0 Then
                                                   f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Cancel").PerformClick()
                                               Else
                                                   ' Only a plain ComboBox of DropDown style is taken;
                                                   ' derived combo boxes are skipped.
                                                   f.Controls.OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = FileName
                                                   f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
                                               End If
                                           ElseIf kind.Contains("MessageBox") Then
                                               _seen.Add(f)
                                               ' The caption and all control texts are recorded so
                                               ' that tests can check what the message said.
                                               Messages.Add(f.Text & ": " & String.Join(" ", f.Controls.Cast(Of Control)().Select(Function(c) c.Text)))
                                               Dim button As Button = f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = Answer)
                                               If button Is Nothing Then f.Close() Else button.PerformClick()
                                           Else
                                               For Each a As KeyValuePair(Of Type, Action(Of Form)) In _answers
                                                   If a.Key.IsInstanceOfType(f) Then
                                                       _seen.Add(f)
                                                       Try
                                                           a.Value.Invoke(f)
                                                       Catch ex As Exception
                                                           ' Only the first exception is kept; the others are
                                                           ' dropped, and the handler goes on.
                                                           If failure Is Nothing Then failure = ex
                                                       End Try
                                                       ' Closing a form the body left open ends its modal
                                                       ' loop, so start can return.
                                                       If f.Visible Then f.Close()
                                                       Exit For
                                                   End If
                                               Next
                                           End If
                                       Next
                                   Finally
                                       busy = False
                                   End Try
                               End Sub
        timer.Start()
        ' start runs synchronously, so the timer only acts while this call pumps messages.
        start()
        timer.Stop()
        timer.Dispose()
        ' The body's exception is passed on as the inner exception, after the timer has been
        ' stopped.
        If failure IsNot Nothing Then Throw New Exception("while shown", failure)
    End Sub
End Class
