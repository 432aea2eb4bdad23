' Shows an element's property controls using two stacked PropertyContent panels: a visible top
' panel and a hidden backup panel. New controls are built and laid out in the backup, then
' switchPanel swaps the two references so the filled panel is shown. The panel that is now behind
' is then emptied. Building also writes the element back to the simulator's selection.
Imports GraphicEditorLibIII

Public Class RTPropertySwitchPanel
    Inherits System.Windows.Forms.Panel

    Public Sub New(ByVal propertyCtrl As RTPropertyControl)
        MyBase.New()
        _propertyControl = propertyCtrl
        createAll()
    End Sub

    Friend _propertyControl As RTPropertyControl
    Public ReadOnly Property Simulator() As SimulatorForm
        Get
            Return _propertyControl.Simulator
        End Get
    End Property

    Public Sub createAll()
        ' User painting with double buffering draws the panel in one pass.
        BorderStyle = Windows.Forms.BorderStyle.FixedSingle
        Me.SetStyle(ControlStyles.UserPaint Or _
              ControlStyles.AllPaintingInWmPaint Or _
              ControlStyles.DoubleBuffer, True)

        _backupPanel = New GraphicEditorLibIII.PropertyContent
        _topPanel = New GraphicEditorLibIII.PropertyContent

        ' Sizes are taken from the panel's size at construction; the Resize handler keeps both
        ' panels matched later. The -2 leaves room for the single border.
        BackupPanel.Bounds = New Rectangle(0, 0, Me.Width - 2, Me.Height - 2)
        TopPanel.Bounds = New Rectangle(0, 0, Me.Width - 2, Me.Height - 2)

        BackupPanel.BackColor = Color.White
        TopPanel.BackColor = Color.White

        Me.Controls.Add(BackupPanel)
        Me.Controls.Add(TopPanel)

        ' From here on, BackupPanel is always the one behind and hidden.
        BackupPanel.SendToBack()
        BackupPanel.Visible = False
    End Sub

    Friend _backupPanel As GraphicEditorLibIII.PropertyContent
    Public ReadOnly Property BackupPanel() As GraphicEditorLibIII.PropertyContent
        Get
            Return _backupPanel
        End Get
    End Property

    Friend _topPanel As GraphicEditorLibIII.PropertyContent
    Public ReadOnly Property TopPanel() As GraphicEditorLibIII.PropertyContent
        Get
            Return _topPanel
        End Get
    End Property

    ''' <summary>
    ''' Swaps the field references: the former backup becomes the top panel and stays visible, and
    ''' the former top is sent back and hidden. Any exception during the swap is ignored.
    ''' </summary>
    Public Sub switchPanel()
        Dim formerTopPanel As GraphicEditorLibIII.PropertyContent = TopPanel
        Try
            ' reparent komponenten
            BackupPanel.Visible = True
            _topPanel = BackupPanel
            _backupPanel = formerTopPanel

            BackupPanel.SendToBack()
            BackupPanel.Visible = False
        Catch ex As Exception

        End Try
    End Sub

    Public Sub createAndShowPropertiesFrom(ByVal ge As GraphicEditorLibIII.GraphicElement, Optional ByVal forceCreation As Boolean = False)
        ' When not forced and the element already is the simulator's selection, the existing
        ' controls stay as they are.
        If (Not forceCreation) AndAlso (Not Me._propertyControl.Simulator Is Nothing) AndAlso (Not Me._propertyControl.Simulator.SelectedElement Is Nothing) AndAlso (Me._propertyControl.Simulator.SelectedElement Is ge) Then
            Exit Sub
        End If

        Me.BackupPanel.Controls.Clear()

        ' Updates the simulator only when its selection differs.
        If (Not Me._propertyControl.Simulator Is Nothing) AndAlso (Not Me._propertyControl.Simulator.SelectedElement Is ge) Then
            Me._propertyControl.Simulator.SelectedElement = ge
        End If

        ' Nothing swaps in the cleared backup, so an empty panel is shown.
        If ge Is Nothing Then
            switchPanel()
            Me.BackupPanel.Controls.Clear()
            Refresh()
            Exit Sub
        End If

        Dim zaehler As Integer = 0

        If TypeOf (ge) Is RTElement Then
            ' Property entries are created the first time the element is shown.
            If CType(ge, RTElement).RtPropertyList.Count = 0 Then
                CType(ge, RTElement).createRtProperties()
            End If

            For Each rtprop As IPropertyElement In CType(ge, RTElement).RtPropertyList
                ' Entries that are not controls are skipped and are not counted.
                If TypeOf (rtprop) Is Control Then
                    rtprop.PropertyContent = Me.BackupPanel

                    Dim ctrl As Control = rtprop
                    ctrl.Dock = DockStyle.Top
                    Me.BackupPanel.Controls.Add(ctrl)
                    ' Tab indexes count down in list order: with three controls they are 2, 1, 0.
                    ' If the list has four entries and one is not a control, they are 3, 2, 1.
                    ctrl.TabIndex = CType(ge, RTElement).RtPropertyList.Count - 1 - zaehler
                    rtprop.applyLayout()

                    zaehler = zaehler + 1
                End If
            Next

        ElseIf TypeOf (ge) Is RTInput Then
            If CType(ge, RTInput).RtPropertyList.Count = 0 Then
                CType(ge, RTInput).createRtProperties()
            End If

            For Each it As IPropertyElement In CType(ge, RTInput).RtPropertyList
                If TypeOf (it) Is Control Then
                    it.PropertyContent = Me.BackupPanel
                    Dim ctrl As Control = it
                    ctrl.Dock = DockStyle.Top
                    Me.BackupPanel.Controls.Add(ctrl)
                    ctrl.TabIndex = CType(ge, RTInput).RtPropertyList.Count - 1 - zaehler
                    it.applyLayout()
                    zaehler = zaehler + 1
                End If
            Next
        End If

        ' Lays out the filled panel while it is still hidden.
        BackupPanel.applyLayout()

        switchPanel()
        ' After the swap, the backup holds the previous element's controls; clearing detaches them
        ' so they can be reused elsewhere.
        Me.BackupPanel.Controls.Clear()
        Refresh()
    End Sub

    ''' <summary>
    ''' Both panels are resized so the one swapped in already has the right size.
    ''' </summary>
    Private Sub PropertySwitchPanel_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        Me.BackupPanel.Size = New Size(Me.Width - 2, Me.Height - 2)
        Me.TopPanel.Size = New Size(Me.Width - 2, Me.Height - 2)
    End Sub
End Class
