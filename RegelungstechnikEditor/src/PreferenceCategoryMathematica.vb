' Provides the Mathematica page of the preferences dialog. It copies Mathematica link settings
' between a PropertiesManager and its controls, and it lets the user test a kernel connection. The
' owner assigns Properties and EditorForm, calls setPropertiesToDialog to fill the controls, and
' later calls getPropertiesFromDialog to write changed values back and mark the editor dirty. A
' test builds a connection string from the launch or listen controls, opens a link through
' Wolfram.NETLink, prints kernel information and sets isInitialized, which is then saved together
' with the connection string.
Imports System.IO
Imports Wolfram.NETLink

Public Class PreferenceCategoryMathematica
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Value of isInitialized as loaded by setPropertiesToDialog; on write-back it is compared with
    ''' the current flag to tell whether a test changed it.
    ''' </summary>
    Friend oldIsInitiualized As Boolean = False
    ''' <summary>
    ''' Becomes True only after a successful test connection and False after a failed one; a
    ''' connection string is stored only while it is True.
    ''' </summary>
    Friend isInitialized As Boolean = False
    Friend edForm As EditorForm
    Friend props As PropertiesManager
    ''' <summary>
    ''' Kernel link that holds a live connection only while testConnection runs, because that method
    ''' always sets it back to Nothing before returning.
    ''' </summary>
    Friend kl As IKernelLink


    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        createAll()

    End Sub


    Sub createAll()

        ' Shows the local machine name and OS version as plain information for the user.
        LabelOSLine1.Text = Environment.MachineName
        LabelOSLine2.Text = Environment.OSVersion.ToString

        ' Momentan ist das Listen-TabPage noch gesperrt
        TabControl1.TabPages.Remove(TabPageListen)
    End Sub


    Public Property EditorForm() As EditorForm
        Get
            Return edForm
        End Get
        Set(ByVal Value As EditorForm)
            edForm = Value
        End Set
    End Property

    Public Property Properties() As PropertiesManager
        Get
            Return props
        End Get
        Set(ByVal Value As PropertiesManager)
            props = Value
        End Set
    End Property


    ''' <summary>
    ''' Loads every Mathematica preference into the controls. When props is Nothing, the controls
    ''' keep their designer defaults. Exactly one of RadioButtonLaunch and RadioButtonListen ends up
    ''' checked.
    ''' </summary>
    Friend Sub setPropertiesToDialog()
        If (props Is Nothing) Then

        Else

            isInitialized = props.getPropertyBoolean("PREF_MATHEMATICA_ISINITIALIZED")
            oldIsInitiualized = isInitialized

            If (props.getPropertyBoolean("PREF_MATHEMATICA_LAUNCH")) Then
                RadioButtonLaunch.Checked = True
                RadioButtonListen.Checked = False
            Else
                RadioButtonLaunch.Checked = False
                RadioButtonListen.Checked = True
            End If

            TextBoxLaunchLinkName.Text = props.getPropertyString("PREF_MATHEMATICA_LAUNCHPROGRAM")
            SpinnerLaunchConnectionTimeout.Value = props.getPropertyInteger("PREF_MATHEMATICA_LAUNCHTIMEOUT")

            TextBoxListenLinkName.Text = props.getPropertyString("PREF_MATHEMATICA_LISTENLINKNAME")
            ' SelectedItem only takes effect if the stored string matches one of the combo box
            ' items.
            ComboBoxProtocol.SelectedItem = props.getPropertyString("PREF_MATHEMATICA_LISTENPROTOCOL")
            SpinnerListenConnectionTimeout.Value = props.getPropertyInteger("PREF_MATHEMATICA_LISTENTIMEOUT")

        End If
    End Sub

    ''' <summary>
    ''' Writes each control value back only when it differs from the stored property and records
    ''' whether anything changed. props and EditorForm must already be assigned, because both are
    ''' used here without a Nothing check.
    ''' </summary>
    Friend Sub getPropertiesFromDialog()

        Dim hasChanged As Boolean = False

        ' isInitialized changes only in testConnection, so a difference from the loaded value
        ' means a test ran since loading.
        If (Not oldIsInitiualized = isInitialized) Then
            props.setPropertyBoolean("PREF_MATHEMATICA_ISINITIALIZED", isInitialized)
            hasChanged = True
        End If

        If (Not props.getPropertyBoolean("PREF_MATHEMATICA_LAUNCH") = RadioButtonLaunch.Checked) Then
            props.setPropertyBoolean("PREF_MATHEMATICA_LAUNCH", RadioButtonLaunch.Checked)
            hasChanged = True
        End If
        If (Not props.getPropertyString("PREF_MATHEMATICA_LAUNCHPROGRAM").Equals(TextBoxLaunchLinkName.Text)) Then
            props.setPropertyString("PREF_MATHEMATICA_LAUNCHPROGRAM", TextBoxLaunchLinkName.Text)
            hasChanged = True
        End If
        If (Not props.getPropertyInteger("PREF_MATHEMATICA_LAUNCHTIMEOUT") = Convert.ToInt32(SpinnerLaunchConnectionTimeout.Value)) Then
            props.setPropertyInteger("PREF_MATHEMATICA_LAUNCHTIMEOUT", Convert.ToInt32(SpinnerLaunchConnectionTimeout.Value))
            hasChanged = True
        End If

        If (Not props.getPropertyString("PREF_MATHEMATICA_LISTENLINKNAME").Equals(TextBoxListenLinkName.Text)) Then
            props.setPropertyString("PREF_MATHEMATICA_LISTENLINKNAME", TextBoxListenLinkName.Text)
            hasChanged = True
        End If
        If (Not props.getPropertyString("PREF_MATHEMATICA_LISTENPROTOCOL").Equals(CStr(ComboBoxProtocol.SelectedItem))) Then
            props.setPropertyString("PREF_MATHEMATICA_LISTENPROTOCOL", CStr(ComboBoxProtocol.SelectedItem))
            hasChanged = True
        End If
        If (Not props.getPropertyInteger("PREF_MATHEMATICA_LISTENTIMEOUT") = Convert.ToInt32(SpinnerListenConnectionTimeout.Value)) Then
            props.setPropertyInteger("PREF_MATHEMATICA_LISTENTIMEOUT", Convert.ToInt32(SpinnerListenConnectionTimeout.Value))
            hasChanged = True
        End If

        ' Zusammengesetzte Eigenschaft setzen
        If (isInitialized = True) Then
            ' The connection string comes from the current controls, so it is rebuilt on every
            ' write-back while initialized; on its own it does not set hasChanged.
            Dim s As String = createConnectionString()
            props.setPropertyString("PREF_MATHEMATICA_CONNECTIONSTRING", s)
        End If

        ' Only an actual change of some property flags the editor's document as dirty.
        If (hasChanged = True) Then
            Me.EditorForm.RtEditorControl1.RTEditor.Dirty = True
        End If

    End Sub

    ''' <summary>
    ''' Returns a multi-line report of kernel system variables, or an empty string when no link is
    ''' open. Each variable is evaluated synchronously and rendered in InputForm with a page width
    ''' of 100 characters.
    ''' </summary>
    Friend Function getMathematicaInfo() As String

        Dim txt As String = ""

        ' Nur als Test (nach Verbindung)
        If Not (kl Is Nothing) Then
            ' Reads and drops the answer already waiting on the link before the first evaluation,
            ' so that the results below match their queries.
            kl.WaitAndDiscardAnswer()

            txt += "Antworten von Mathematica:"

            txt += vbNewLine & "$Version = " & kl.EvaluateToInputForm("$Version", 100)
            txt += vbNewLine & "$System = " & kl.EvaluateToInputForm("$System", 100)
            txt += vbNewLine & "$ProcessorType = " & kl.EvaluateToInputForm("$ProcessorType", 100)
            txt += vbNewLine & "$MachineType = " & kl.EvaluateToInputForm("$MachineType", 100)
            txt += vbNewLine & "$ByteOrdering = " & kl.EvaluateToInputForm("$ByteOrdering", 100)
            txt += vbNewLine & "$OperatingSystem = " & kl.EvaluateToInputForm("$OperatingSystem", 100)
            txt += vbNewLine & "$SystemCharacterEncoding = " & kl.EvaluateToInputForm("$SystemCharacterEncoding", 100)
            txt += vbNewLine & "$MachineName = " & kl.EvaluateToInputForm("$MachineName", 100)
            txt += vbNewLine & "$MachineDomain = " & kl.EvaluateToInputForm("$MachineDomain", 100)
            txt += vbNewLine & "$MachineID = " & kl.EvaluateToInputForm("$MachineID", 100)
            txt += vbNewLine & "$LicenseID = " & kl.EvaluateToInputForm("$LicenseID", 100)
            txt += vbNewLine & "$LicenseExpirationDate = " & kl.EvaluateToInputForm("$LicenseExpirationDate", 100)
            txt += vbNewLine & "$NetworkLicense = " & kl.EvaluateToInputForm("$NetworkLicense", 100)
            txt += vbNewLine & "$LicenseServer = " & kl.EvaluateToInputForm("$LicenseServer", 100)
            txt += vbNewLine & "$LicenseProcesses = " & kl.EvaluateToInputForm("$LicenseProcesses", 100)
            txt += vbNewLine & "$MaxLicenseProcesses = " & kl.EvaluateToInputForm("$MaxLicenseProcesses", 100)
            txt += vbNewLine & "$PasswordFile = " & kl.EvaluateToInputForm("$PasswordFile", 100)
            txt += vbNewLine & "$CommandLine = " & kl.EvaluateToInputForm("$CommandLine", 100)
            txt += vbNewLine & "$ParentLink = " & kl.EvaluateToInputForm("$ParentLink", 100)
            txt += vbNewLine & "$ProcessID = " & kl.EvaluateToInputForm("$ProcessID", 100)
            txt += vbNewLine & "$ParentProcessID = " & kl.EvaluateToInputForm("$ParentProcessID", 100)
            txt += vbNewLine & "$UserName = " & kl.EvaluateToInputForm("$UserName", 100)
            txt += vbNewLine & "$SessionID = " & kl.EvaluateToInputForm("$SessionID", 100)
            txt += vbNewLine & "$BatchInput = " & kl.EvaluateToInputForm("$BatchInput", 100)
            txt += vbNewLine & "$BatchOutput = " & kl.EvaluateToInputForm("$BatchOutput", 100)
            txt += vbNewLine & "$Notebooks = " & kl.EvaluateToInputForm("$Notebooks", 100)
            txt += vbNewLine
        End If

        Return txt
    End Function

    ''' <summary>
    ''' Builds the MathLink arguments from the controls. Example: launch mode with the path
    ''' C:\M\MathKernel.exe gives -linkmode launch -linkname 'C:\M\MathKernel.exe'. Listen mode with
    ''' link name 8000 and the first protocol entry selected gives -linkmode listen -linkname 8000.
    ''' </summary>
    Public Function createConnectionString() As String

        Dim s As String = ""

        If (RadioButtonLaunch.Checked = True) Then
            'launch-Verbindung
            s = "-linkmode launch" 'launch-Befehl
            ' The program path is quoted so that a path containing spaces stays a single link
            ' name.
            s += " -linkname " & "'" & TextBoxLaunchLinkName.Text & "'" ' Programm
        Else
            'listen-Verbindung
            s = "-linkmode listen" 'listen-Befehl
            s += " -linkname " & TextBoxListenLinkName.Text ' Link-Name
            ' Index 0 is treated as the default protocol, so -linkprotocol is added only for later
            ' entries. With no selection the index is -1, and the option is left out as well.
            If (ComboBoxProtocol.SelectedIndex > 0) Then
                s += " -linkprotocol " & CStr(ComboBoxProtocol.SelectedItem) ' Protokoll. Dieser Parameter ist optional
            End If
        End If

        Return s

    End Function

    ''' <summary>
    ''' Tries to connect with the current dialog settings and writes progress, kernel information or
    ''' the exception text into TextBoxConnectionTest. isInitialized ends True only if both
    ''' connecting and the information query succeed.
    ''' </summary>
    Friend Sub testConnection()

        TextBoxConnectionTest.Text = ""

        ' Shuts down any link left over from before. When kl is Nothing, the resulting exception
        ' is swallowed, and kl is cleared in every case.
        Try
            kl.TerminateKernel()
        Catch ex As Exception
        Finally
            kl = Nothing
        End Try

        ' Lets the cleared text box repaint before the blocking connection attempt.
        Application.DoEvents()

        ' The launch program path is checked only in launch mode.
        If (RadioButtonLaunch.Checked = True AndAlso File.Exists(TextBoxLaunchLinkName.Text) = False) Then
            TextBoxConnectionTest.AppendText("Verbindung konnte nicht hergestellt werden." & vbNewLine)
            TextBoxConnectionTest.AppendText("Bitte überprüfen Sie den Pfad zum Mathematica-Kernel!")
            isInitialized = False

        Else

            Try
                ' The default of 10000 is always replaced by the spinner value of the chosen mode,
                ' and that value is passed to Connect as the timeout.
                Dim timeout As Integer = 10000
                Dim s As String
                s = createConnectionString()

                If (RadioButtonLaunch.Checked = True) Then
                    timeout = Convert.ToInt32(SpinnerLaunchConnectionTimeout.Value)
                Else
                    timeout = Convert.ToInt32(SpinnerListenConnectionTimeout.Value)
                End If

                TextBoxConnectionTest.AppendText("Verbindungsparameter: " & s & vbNewLine & vbNewLine)
                TextBoxConnectionTest.AppendText("Verbindung wird hergestellt... ")

                ' If the link cannot be created from the arguments, the exception reaches the
                ' outer Catch.
                kl = MathLinkFactory.CreateKernelLink(s)

                Try

                    ' Failures of Connect and errors raised inside getMathematicaInfo both land in
                    ' the inner Catch, so any output already written stays visible above the error
                    ' text.
                    kl.Connect(timeout)
                    TextBoxConnectionTest.AppendText("Ok" & vbNewLine & vbNewLine)

                    Application.DoEvents()

                    TextBoxConnectionTest.AppendText(Me.getMathematicaInfo())

                    isInitialized = True

                Catch ex As Exception
                    isInitialized = False
                    TextBoxConnectionTest.AppendText("Fehler!" & vbNewLine)
                    TextBoxConnectionTest.AppendText(ex.ToString)
                End Try

            Catch ex As Exception
                isInitialized = False
                TextBoxConnectionTest.AppendText("Fehler!" & vbNewLine)
                TextBoxConnectionTest.AppendText(ex.ToString)
            Finally
                ' Whatever the outcome, the kernel is terminated and the link is closed. Each step
                ' has its own Try because kl is Nothing when link creation failed, and one failing
                ' step must not skip the other.
                Try
                    kl.TerminateKernel()
                Catch ex As Exception
                End Try

                Try
                    kl.Close()
                Catch ex As Exception
                End Try

                kl = Nothing
            End Try

        End If
    End Sub

    Private Sub ButtonTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonTest.Click
        testConnection()
    End Sub

    Private Sub ButtonCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCopy.Click
        ' Skips the copy when there is no test output.
        If (TextBoxConnectionTest.Text.Length > 0) Then
            Clipboard.SetDataObject(TextBoxConnectionTest.Text)
        End If
    End Sub

    Private Sub ButtonDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDelete.Click
        TextBoxConnectionTest.Text = ""
    End Sub

    Private Sub ButtonLinkName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonLinkName.Click

        ' A new dialog is created on each click and preset to MathKernel.exe; the text box changes
        ' only when the user confirms with OK.
        OpenFileDialogProgram = New OpenFileDialog
        With OpenFileDialogProgram
            .AddExtension = True
            .DefaultExt = ".exe"
            .Filter = "Programm *.exe|*.exe"
            .Title = "Mathematica-Kernel öffnen"
            .FileName = "MathKernel.exe"
            Dim dialogRes As DialogResult = .ShowDialog(Me)
            If dialogRes = DialogResult.OK Then
                TextBoxLaunchLinkName.Text = .FileName
            End If
        End With
    End Sub


End Class
