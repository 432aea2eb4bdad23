''' <summary>
''' The settings the program writes at quit (init.xml) are read back at the next start.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub SettingsWrittenAtQuitAreReadBackAtStart()
        ' A unique file in the temp folder keeps runs apart and away from the program's init.xml.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "init-" & Guid.NewGuid().ToString() & ".xml")
        Dim props As New PropertiesManager
        props.setPropertyString("PREF_RT_DEFAULTBEZEICHNUNG", "Regelkreis A")
        props.setPropertyRectangle("APP_BOUNDS", New Rectangle(10, 20, 640, 480))
        props.setPropertyInteger("PREF_MATHEMATICA_LAUNCHTIMEOUT", 12000)
        props.savePropertiesXML(path)

        Dim loaded As New PropertiesManager
        loaded.loadPropertiesXML(path)
        ' The file is deleted right after loading, so the asserts read only what the loaded
        ' manager holds.
        IO.File.Delete(path)

        Assert.Equal("Regelkreis A", loaded.getPropertyString("PREF_RT_DEFAULTBEZEICHNUNG"))
        Assert.Equal(New Rectangle(10, 20, 640, 480), loaded.getPropertyRectangle("APP_BOUNDS"))
        Assert.Equal(12000, loaded.getPropertyInteger("PREF_MATHEMATICA_LAUNCHTIMEOUT"))
    End Sub

End Class
