' FormulaControl forwards its Simulator and the reading and applying of formula entries to the
' embedded FormulaPropertyControl1. It turns each toolbar command click into its own typed event,
' with the control itself as sender. EditorGeomData copies the sidebar width and preview height
' out of an RTEditorControl with evaluateData and back into it with applyData. saveXML stores both
' values as attributes of a sidebar element inside an editor element, which is the shape loadXML
' reads back.
Imports GraphicEditorLibIII

Partial Public Class FormulaControl

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        createAll()
    End Sub

    Public Sub createAll()


    End Sub

    Public Property Simulator() As SimulatorForm
        Get
            ' The simulator is kept only on the inner control, so getting and setting it here
            ' always reflect that control's value.
            Return FormulaPropertyControl1.Simulator
        End Get
        Set(ByVal Value As SimulatorForm)
            FormulaPropertyControl1.Simulator = Value
        End Set
    End Property

    ''' <summary>
    ''' Both flags start True, and this class never changes them, so only callers set and read them.
    ''' </summary>
    Friend _isUpToDate As Boolean = True
    Public Property IsUpToDate() As Boolean
        Get
            Return _isUpToDate
        End Get
        Set(ByVal Value As Boolean)
            _isUpToDate = Value
        End Set
    End Property

    Friend _isValid As Boolean = True
    Public Property IsValid() As Boolean
        Get
            Return _isValid
        End Get
        Set(ByVal Value As Boolean)
            _isValid = Value
        End Set
    End Property

    Public Event RefreshClicked(ByVal sender As FormulaControl, ByVal e As EventArgs)
    Private Sub C1CommandRefresh_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandRefresh.Click
        ' Pending window messages are processed before the event is raised, which Report and Help
        ' do not do.
        Application.DoEvents()
        RaiseEvent RefreshClicked(Me, New EventArgs)
    End Sub

    Public Event AbortClicked(ByVal sender As FormulaControl, ByVal e As EventArgs)
    Private Sub C1CommandAbort_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandAbort.Click
        Application.DoEvents()
        RaiseEvent AbortClicked(Me, New EventArgs)
    End Sub

    Public Event ReportClicked(ByVal sender As FormulaControl, ByVal e As EventArgs)
    Private Sub C1CommandReport_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandReport.Click
        RaiseEvent ReportClicked(Me, New EventArgs)
    End Sub

    Public Event HelpClicked(ByVal sender As FormulaControl, ByVal e As EventArgs)
    Private Sub C1CommandHelp_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CommandHelp.Click
        RaiseEvent HelpClicked(Me, New EventArgs)
    End Sub

    Public Function evaluateSimulatorFormulaEntries() As ArrayList
        Return FormulaPropertyControl1.evaluateSimulatorFormulaEntries
    End Function

    Public Sub applySimulatorFormulaEntries(ByVal arr As ArrayList)
        FormulaPropertyControl1.applySimulatorFormulaEntries(arr)
    End Sub
End Class

Public Class EditorGeomData
    Implements XMLDataStorage
    Public sidebarWidth As Integer = 100
    Public previewHeight As Integer = 100
    Public Sub New()
    End Sub

    Public Sub evaluateData(ByVal editor As RTEditorControl)
        sidebarWidth = editor.SideBar.Width
        previewHeight = editor.preview.Height
    End Sub

    Public Sub applyData(ByVal editor As RTEditorControl)
        editor.SideBar.Width = sidebarWidth
        editor.preview.Height = previewHeight
    End Sub

    Public Sub loadXML(ByVal reader As System.Xml.XmlTextReader) Implements XMLDataStorage.loadXML
        ' The reader must already be on the editor element, otherwise nothing is read and the
        ' current values remain.
        If reader.Name.Equals("editor") Then
            ' The loop runs until the reader reaches a non-start editor node. For example, with
            ' editor, then sidebar width="120" previewHeight="80", then the closing editor tag,
            ' the sidebar node sets both values and the closing tag stops the loop.
            Do While Not (reader.Name.Equals("editor")) OrElse reader.IsStartElement
                If reader.Name.Equals("sidebar") Then
                    If Not reader.GetAttribute("width") Is Nothing Then
                        Try
                            ' An unparsable width is ignored, so the earlier value, 100 by
                            ' default, is kept.
                            sidebarWidth = Integer.Parse(reader.GetAttribute("width"))
                        Catch ex As Exception

                        End Try
                    End If
                    If Not reader.GetAttribute("previewHeight") Is Nothing Then
                        Try
                            previewHeight = Integer.Parse(reader.GetAttribute("previewHeight"))
                        Catch ex As Exception

                        End Try
                    End If
                End If
                reader.Read()
            Loop
        End If
    End Sub

    Public Sub saveXML(ByVal writer As System.Xml.XmlTextWriter) Implements XMLDataStorage.saveXML
        writer.WriteStartElement("editor")
        writer.WriteStartElement("sidebar")
        ' Concatenating with an empty string turns the integer into attribute text that
        ' Integer.Parse in loadXML reads back.
        writer.WriteAttributeString("width", "" & sidebarWidth)
        writer.WriteAttributeString("previewHeight", "" & previewHeight)
        writer.WriteEndElement()
        writer.WriteEndElement()
    End Sub
End Class
