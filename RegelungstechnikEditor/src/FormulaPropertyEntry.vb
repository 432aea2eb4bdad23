Imports Wolfram.NETLink

''' <summary>
''' One row of the "Formeln" tab: its description above the formula that the kernel link typesets
''' from the command given to setMathCommand.
''' </summary>
Public Class FormulaPropertyEntry
    Inherits PropertyEntryControl

    Friend _formulaBox As Wolfram.NETLink.UI.MathPictureBox

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Sub initializeValueComponents()
        DescriptionLabel.Dock = DockStyle.Top
        DescriptionLabel.Height = 16
        _formulaBox = New Wolfram.NETLink.UI.MathPictureBox
        With _formulaBox
            .Location = New Point(0, 0)
            .Size = New Size(600, 40)
            .SizeMode = PictureBoxSizeMode.AutoSize
            .UseFrontEnd = True
            .PictureType = "Automatic"
        End With
        PanelValue.Controls.Add(_formulaBox)
    End Sub

    Public Property KernelLink() As IKernelLink
        Get
            Return _formulaBox.Link
        End Get
        Set(ByVal Value As IKernelLink)
            _formulaBox.Link = Value
        End Set
    End Property

    Public Sub setMathCommand(ByVal cmd As String)
        _formulaBox.MathCommand = cmd
    End Sub

    ''' <summary>The typeset formula; setting it shows a stored picture without the kernel.</summary>
    Public Property FormulaImage() As Image
        Get
            Return _formulaBox.Image
        End Get
        Set(ByVal Value As Image)
            _formulaBox.Image = Value
        End Set
    End Property

    Public Overrides Property Value() As Object
        Get
            Return FormulaImage
        End Get
        Set(ByVal Value As Object)
            FormulaImage = TryCast(Value, Image)
        End Set
    End Property

    Public Overrides Function preferredHeight() As Integer
        If _formulaBox Is Nothing OrElse _formulaBox.Image Is Nothing Then Return 16
        Return 16 + _formulaBox.Image.Height
    End Function

End Class
