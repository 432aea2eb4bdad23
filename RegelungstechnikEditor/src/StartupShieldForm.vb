''' <summary>
''' A form that only runs its designer initialization.
''' </summary>
Public Class StartupShieldForm

    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

End Class
