' The main window of the editor. It builds a PropertiesManager from defaults plus a saved XML
' file, applies the stored window geometry, and hands the same object to the embedded
' RtEditorControl1, to which most menu commands are forwarded. Whenever the editor reports a
' change, the window title is rebuilt from the document description, its file name relative to the
' working directory and its dirty flag. Closing goes through doQuit, which may ask to save, then
' copies the window geometry into the properties and saves them to the init path they were loaded
' from. The preference dialogs receive the same props object and this form.
Imports GraphicEditorLibIII
Imports C1.Win.C1Command 'Objectmenuleiste und MainMenu

Partial Public Class EditorForm
    Implements PropertiesManagerListener

#Region "properties"
    'eigene Deklarationen

    Friend props As PropertiesManager
    ''' <summary>
    ''' Set only between createAll and the first StartupShieldTimer tick; it stays Nothing when
    ''' APP_SHOW_STARTUPSHIELD is off.
    ''' </summary>
    Public startupShield As StartupShieldForm
#End Region

#Region "Methoden"

    ''' <summary>
    ''' createAll uses props and the designer-created controls such as RtEditorControl1,
    ''' HelpProvider1 and StartupShieldTimer, so props is created first and createAll runs only
    ''' after InitializeComponent.
    ''' </summary>
    Sub New()
        MyBase.New()

        props = New PropertiesManager
        startupShield = Nothing

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        createAll()
    End Sub

    Public Sub createAll()
        Dim def As DefaultValues = New DefaultValues
        Dim flt As String
        ' Defaults are installed first, so the reads below fall back to them when no init file
        ' exists and the saved XML only overrides what it contains.
        props.DefaultProperties = def.writeDefaultInitValues()
        props.addPropertiesManagerListener(Me)
        ' doQuit saves to this same path, so settings from one session are loaded here in the
        ' next.
        If IO.File.Exists(props.getPropertyString("APP_WORKING_INIT_PATH")) Then
            props.loadPropertiesXML(props.getPropertyString("APP_WORKING_INIT_PATH"))
        End If
        ' The splash is shown non-modally and stays open while startup continues;
        ' StartupShieldTimer_Tick closes it on the first tick.
        If props.getPropertyBoolean("APP_SHOW_STARTUPSHIELD") Then
            startupShield = New StartupShieldForm()
            startupShield.Show()
            StartupShieldTimer.Start()
        End If

        'sound starten
        If props.getPropertyBoolean("APP_SOUND_ON") Then
            Dim sound As Sound = New Sound()
            sound.Play(props.getPropertyString("APP_SOUND_PATH_STARTUP"), False)
        End If

        ' Window state and geometry are applied before the form is shown; EditorForm_Load sets the
        ' size a second time.
        readProperties()

        'editor mit props initialisieren
        RtEditorControl1.PrefProperties = props

        ' HelpProvider 
        flt = props.getPropertyString("APP_DIRECTORY") & "\doc\red.chm"
        ' Example: with APP_DIRECTORY "C:\red" the help file becomes "C:\red\doc\red.chm".
        HelpProvider1.HelpNamespace = flt

        ' With SetShowHelp on for the form, F1 opens the help file set in HelpNamespace.
        HelpProvider1.SetShowHelp(Me, True)

    End Sub

    Public Sub readProperties()
        ' The integer written by writeProperties is converted back to FormWindowState here, and
        ' the state is set before Location and Size.
        Me.WindowState = props.getPropertyInteger("APP_WINDOW_STATE")
        Dim def As Rectangle = props.getPropertyRectangle("APP_WINDOW_BOUNDS")
        Me.Location = props.getPropertyPoint("APP_WINDOW_LOCATION")
        Me.Size = props.getPropertySize("APP_WINDOW_SIZE")
    End Sub

    ''' <summary>
    ''' Mono scales the form by AutoScaleBaseSize when it loads, so the saved size is set again
    ''' after that.
    ''' </summary>
    Private Sub EditorForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Size = props.getPropertySize("APP_WINDOW_SIZE")
    End Sub

    Public Sub writeProperties()
        ' Geometry is captured only when the window is not minimized, so after quitting from a
        ' minimized window the stored location, size and state are those from the last time they
        ' were written.
        If Me.WindowState <> FormWindowState.Minimized Then
            props.setPropertyPoint("APP_WINDOW_LOCATION", Me.Location)
            props.setPropertySize("APP_WINDOW_SIZE", Me.Size)
            props.setPropertyRectangle("APP_WINDOW_BOUNDS", New Rectangle(Me.Location.X, Me.Location.Y, Me.Size.Width, Me.Size.Height))
            props.setPropertyInteger("APP_WINDOW_STATE", Me.WindowState)
        End If
        props.setPropertyString("APP_DIRECTORY", props.getPropertyString("APP_DIRECTORY"))
        props.setPropertyString("APP_WORKING_DIRECTORY", props.getPropertyString("APP_WORKING_DIRECTORY"))
        props.setPropertyBoolean("APP_SHOW_STARTUPSHIELD", props.getPropertyBoolean("APP_SHOW_STARTUPSHIELD"))
        props.setPropertyBoolean("APP_SOUND_ON", props.getPropertyBoolean("APP_SOUND_ON"))
    End Sub


#End Region

#Region "Eventhandler für Events des Editor"

    ''' <summary>
    ''' Also called with e = Nothing after the preference dialogs close; it reads only the editor
    ''' and props, never e. Example: description "Regler", working directory "C:\work", file
    ''' "C:\work\a.rtx", unsaved changes gives the title "Regler - [a.rtx]*".
    ''' </summary>
    Private Sub RtEditorControl1_DirtyChanged(ByVal sender As Object, ByVal e As GraphicEditorLibIII.DirtyChangeEventArgs) Handles RtEditorControl1.DirtyChanged
        Dim filename As String
        Dim workingdirectory As String
        Dim title As String

        filename = RtEditorControl1.RTEditor.Document.FileName
        workingdirectory = props.getPropertyString("APP_WORKING_DIRECTORY")
        If filename.StartsWith(workingdirectory) Then
            ' The +1 skips the separator after the directory: "C:\work" has length 7, so
            ' Substring(8) of "C:\work\a.rtx" is "a.rtx". Files outside the working directory keep
            ' their full path.
            filename = filename.Substring(workingdirectory.Length + 1)
        End If

        title = RtEditorControl1.RTEditor.Document.Description

        ' The " - " separator appears only when both parts are non-empty; with no file name the
        ' title is the description alone, plus "*" if dirty.
        If title.Length > 0 AndAlso filename.Length > 0 Then title = title & " - "
        If filename.Length > 0 Then title = title & "[" & filename & "]"

        If RtEditorControl1.editor.Dirty Then title = title & "*"

        Me.Text = title
    End Sub
#End Region

#Region "Eventhandler für Benutzungsoberflächenkomponenten"

    ''' <summary>
    ''' Most menu handlers below pass sender and e unchanged to the matching public handler on
    ''' RtEditorControl1, which carries out the command. Preferences, Quit, Simulator start, Help
    ''' content and About are handled in this form instead.
    ''' </summary>
    Private Sub C1CommandFileNew_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandFileNew.Click
        RtEditorControl1.C1CommandNew_Click(sender, e)
    End Sub

    Private Sub C1CommandFileOpen_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandFileOpen.Click
        RtEditorControl1.C1CommandOpen_Click(sender, e)
    End Sub

    Private Sub C1CommandFileSave_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandFileSave.Click
        RtEditorControl1.C1CommandSave_Click(sender, e)
    End Sub

    Private Sub C1CommandFileSaveAs_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandFileSaveAs.Click
        RtEditorControl1.C1CommandSaveAs_Click(sender, e)
    End Sub

    Private Sub C1CommandFileImport_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandFileImport.Click
        RtEditorControl1.C1CommandImport_Click(sender, e)
    End Sub

    Private Sub C1CommandFileExportAsCSD_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandFileExportAsCSD.Click
        ' The CSD export menu entry maps to the control's XML export handler.
        RtEditorControl1.C1CommandExportXML_Click(sender, e)
    End Sub

    Private Sub C1CommandFileExportAsPDF_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandFileExportAsPDF.Click
        RtEditorControl1.C1CommandExportPDF_Click(sender, e)
    End Sub

    Private Sub C1CommandFileExportAsImage_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandFileExportAsImage.Click
        RtEditorControl1.C1CommandExportImage_Click(sender, e)
    End Sub

    Private Sub C1CommandFilePreferences_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandFilePreferences.Click
        showPreferencesForm()
    End Sub

    Private Sub C1CommandFilePrintPreview_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandFilePrintPreview.Click
        RtEditorControl1.C1CommandPrintPreview_Click(sender, e)
    End Sub

    Private Sub C1CommandFilePrint_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandFilePrint.Click
        RtEditorControl1.C1CommandPrint_Click(sender, e)
    End Sub

    Private Sub C1CommandFileQuit_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandFileQuit.Click
        ' Close raises Closing, so quitting from the menu goes through the same save prompt in
        ' doQuit as closing the window.
        Me.Close()
    End Sub

    Private Sub C1CommandEditCut_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandEditCut.Click
        RtEditorControl1.C1CommandCut_Click(sender, e)
    End Sub

    Private Sub C1CommandEditCopy_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandEditCopy.Click
        RtEditorControl1.C1CommandCopy_Click(sender, e)
    End Sub

    Private Sub C1CommandEditPaste_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandEditPaste.Click
        RtEditorControl1.C1CommandPaste_Click(sender, e)
    End Sub

    Private Sub C1CommandEditDelete_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandEditDelete.Click
        RtEditorControl1.C1CommandDelete_Click(sender, e)
    End Sub

    Private Sub C1CommandEditSelectAll_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandEditSelectAll.Click
        RtEditorControl1.C1CommandSelectAll_Click(sender, e)
    End Sub

    Private Sub C1CommandEditInvertSelection_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandEditInvertSelection.Click
        RtEditorControl1.C1CommandInvertSelection_Click(sender, e)
    End Sub

    Private Sub C1CommandEditToFront_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandEditToFront.Click
        RtEditorControl1.C1CommandToFront_Click(sender, e)
    End Sub

    Private Sub C1CommandEditToBack_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandEditToBack.Click
        RtEditorControl1.C1CommandToBack_Click(sender, e)
    End Sub

    Private Sub C1CommandToolsElement_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandToolsElement.Click
        RtEditorControl1.C1CommandRTElement_Click(sender, e)
    End Sub

    Private Sub C1CommandToolsSumPoint_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandToolsSumPoint.Click
        RtEditorControl1.C1CommandSumPoint_Click(sender, e)
    End Sub

    Private Sub C1CommandToolsBranchPoint_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandToolsBranchPoint.Click
        RtEditorControl1.C1CommandBranchPoint_Click(sender, e)
    End Sub

    Private Sub C1CommandToolsInput_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandToolsInput.Click
        RtEditorControl1.C1CommandRTInput_Click(sender, e)
    End Sub

    Private Sub C1CommandToolsOutput_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandToolsOutput.Click
        RtEditorControl1.C1CommandRTOutput_Click(sender, e)
    End Sub

    Private Sub C1CommandToolsPath_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandToolsPath.Click
        RtEditorControl1.C1CommandRTPath_Click(sender, e)
    End Sub

    Private Sub C1CommandToolsPictureBox_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandRTPictureBox.Click
        RtEditorControl1.C1CommandRTPictureBox_Click(sender, e)
    End Sub

    Private Sub C1CommandToolsTextBox_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandRTTextBox.Click
        RtEditorControl1.C1CommandRTTextBox_Click(sender, e)
    End Sub

    Private Sub C1CommandToolsMultiplier_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandRTMultiplier.Click
        RtEditorControl1.C1CommandRTMultiplier_Click(sender, e)
    End Sub

    Private Sub C1CommandToolsDivider_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandRTDivider.Click
        RtEditorControl1.C1CommandRTDivider_Click(sender, e)
    End Sub

    Private Sub C1CommandFilePageSetup_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandFilePageSetup.Click
        RtEditorControl1.C1CommandPageSetup_Click(sender, e)
    End Sub

    Private Sub C1CommandToolsShowGrid_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandToolsShowGrid.Click
        RtEditorControl1.C1CommandShowGrid_Click(sender, e)
    End Sub

    Private Sub C1CommandToolsSnapToGrid_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandToolsSnapToGrid.Click
        RtEditorControl1.C1CommandSnapToGrid_Click(sender, e)
    End Sub

    Private Sub C1CommandSimulatorStart_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandSimulatorStart.Click
        ' Simulation needs PREF_MATHEMATICA_ISINITIALIZED. If it is not set, the preferences
        ' dialog opens on its Mathematica panel and the flag is read again afterwards, so a
        ' setting confirmed there starts the simulation at once; if it is still false, nothing
        ' further happens.
        If props.getPropertyBoolean("PREF_MATHEMATICA_ISINITIALIZED") Then
            RtEditorControl1.C1CommandStartSimulation_Click(sender, e)
        Else
            showPreferencesFormMathematicaPanel()
            If props.getPropertyBoolean("PREF_MATHEMATICA_ISINITIALIZED") Then
                RtEditorControl1.C1CommandStartSimulation_Click(sender, e)
            End If
        End If
    End Sub

    Private Sub C1CommandHelpContent_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandHelpContent.Click
        Call showHelp()
    End Sub

    Private Sub C1CommandHelpAbout_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandHelpAbout.Click
        Call showAboutForm()
    End Sub

    ''' <summary>
    ''' Returns True when the form may close. A clean document goes straight to saving the settings.
    ''' For a dirty one, Yes saves and then checks Dirty again, refusing to close if it is still
    ''' set; No closes without saving; Cancel refuses. Settings are written and saved only on the
    ''' True path.
    ''' </summary>
    Friend Function doQuit() As Boolean

        If RtEditorControl1.RTEditor.Dirty Then

            Dim filename As String
            Dim title As String
            Dim workingdirectory As String
            Dim msg As String
            Dim answer As MsgBoxResult

            filename = RtEditorControl1.RTEditor.Document.FileName
            workingdirectory = props.getPropertyString("APP_WORKING_DIRECTORY")
            ' Shortened the same way as in RtEditorControl1_DirtyChanged, so the prompt shows the
            ' name relative to the working directory.
            If filename.StartsWith(workingdirectory) Then
                filename = filename.Substring(workingdirectory.Length + 1)
            End If

            'Anfrage Speichern oder verlassen ausgeben
            msg = "Das Dokument '" & RtEditorControl1.RTEditor.Document.Description & "' enthält" & vbCrLf & "Veränderungen, die noch nicht gespeichert wurden." & vbCrLf & vbCrLf

            ' With an empty file name the prompt omits the target path.
            If filename.Length > 0 Then
                msg = msg & "Wollen Sie das Dokument unter '" & filename & "' speichern?"
            Else
                msg = msg & "Wollen Sie das Dokument speichern?"
            End If

            answer = MsgBox(msg, MsgBoxStyle.YesNoCancel, "Dokument speichern")

            'je nach Antwort weitermachen
            Select Case answer
                Case MsgBoxResult.Yes ' speichern und Programm verlassen
                    ' Called with Me and Nothing instead of a menu click event.
                    RtEditorControl1.C1CommandSave_Click(Me, Nothing)
                    If RtEditorControl1.RTEditor.Dirty Then
                        Return False
                    End If
                ' No falls through to saving the settings and returns True.
                Case MsgBoxResult.No ' Programm verlassen ohne zu speichern
                Case MsgBoxResult.Cancel
                    Return False
            End Select

        End If

        writeProperties()
        ' This is the path createAll loads from at the next start.
        props.savePropertiesXML(props.getPropertyString("APP_WORKING_INIT_PATH"))

        Return True

    End Function

    Private Sub EditorForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Setting Cancel keeps the window open, which happens when doQuit returns False after
        ' Cancel or a save that left the document dirty.
        If Not doQuit() Then
            e.Cancel = True
        End If
    End Sub

    Private Sub EditorForm_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Me.Hide()
        ' Ends the message loop and disposes every other open form, such as the startup shield,
        ' without asking this form's Closing again.
        Application.ExitThread()
    End Sub
#End Region

#Region "Einstellungsformular"
    'neue funktion
    Public Sub showPreferencesForm()
        ' The dialog is filled from props before it is shown, and its values go back into props
        ' only on OK, so Cancel leaves the settings as they were. DoEvents processes pending
        ' messages before the result is evaluated.
        Dim prefForm As PreferencesForm = New PreferencesForm()
        Dim myresult As DialogResult
        With prefForm
            .Properties = props
            .EditorForm = Me
            .setPropertiesToDialog()
        End With
        myresult = prefForm.ShowDialog(Me)
        Application.DoEvents()
        If myresult = DialogResult.OK Then
            prefForm.getPropertiesFromDialog()
        End If
        prefForm.Dispose()

        ' The title is rebuilt because the dialog may have changed APP_WORKING_DIRECTORY, which
        ' decides how the file name is shortened; passing Nothing is fine since the handler
        ' ignores e.
        RtEditorControl1_DirtyChanged(Me, Nothing)
    End Sub

    'neue funktion
    Public Sub showPreferencesFormMathematicaPanel()
        ' Same flow as showPreferencesForm, but the Mathematica panel is activated before the
        ' dialog is shown; C1CommandSimulatorStart_Click uses this when Mathematica is not yet set
        ' up.
        Dim prefForm As PreferencesForm = New PreferencesForm()
        Dim myresult As DialogResult
        With prefForm
            .Properties = props
            .EditorForm = Me
            .setPropertiesToDialog()
            .activateMathematicaPanel()
        End With
        myresult = prefForm.ShowDialog(Me)
        Application.DoEvents()
        If myresult = DialogResult.OK Then
            prefForm.getPropertiesFromDialog()
        End If
        prefForm.Dispose()

        RtEditorControl1_DirtyChanged(Me, Nothing)
    End Sub

#End Region

#Region "Einstellungsformular"
    'neue funktion
    Public Sub showAboutForm()
        Dim aboutForm As AboutForm = New AboutForm()
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
        ' explicitly.
        aboutForm.ShowDialog(Me)
        aboutForm.Dispose()
    End Sub
#End Region

#Region "Hilfe"
    'neue funktion
    Public Sub showHelp()
        Dim myCommand As System.Windows.Forms.HelpNavigator = HelpNavigator.TableOfContents
        ' Opens the table of contents of the same help file that createAll set as HelpNamespace.
        Help.ShowHelp(Me, HelpProvider1.HelpNamespace, myCommand)
    End Sub
#End Region

#Region "PropertiesManagerListener, Informationen über Änderungen"
    ' "Implements PropertiesManagerListener"
    ' 
    ' Hier werden die Events behandelt, die vom Property-Manager angestoßen wurden
    ' also vom Benutzer beantragte Aktionen oder 

    Public Sub propertyChanged(ByVal e As PropertiesManagerEvent) Implements PropertiesManagerListener.propertyChanged

    End Sub

#End Region

    Private Sub StartupShieldTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartupShieldTimer.Tick
        ' Stopping first makes the tick run only once. createAll starts the timer only right after
        ' creating startupShield, so it is not Nothing here.
        StartupShieldTimer.Stop()
        startupShield.Close()
        startupShield = Nothing
    End Sub

End Class
