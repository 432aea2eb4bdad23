' Creates a new PropertiesManager filled with first-run settings. These are a window size fitted
' to and centred in the primary screen's working area, paths under the current directory, startup
' and sound flags, Mathematica link defaults and print-preview bounds. Nothing is read or saved
' here; the caller receives the filled manager.
Imports System
Public Class DefaultValues
    Function writeDefaultInitValues() As RegelungstechnikEditor.PropertiesManager

        Dim props As New RegelungstechnikEditor.PropertiesManager
        ' All paths come from the process's current directory, not the executable's folder, so
        ' they depend on where the program was started.
        Dim appdat As String = Environment.CurrentDirectory
        Dim initPath As String = appdat + "\init.xml"
        Dim dataDir As String = appdat + "\data"

        ' Maximale Breite und Hoehe der Anwendung bestimmen
        Dim maxDimension As System.Drawing.Rectangle = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea
        Dim maxSize As System.Drawing.Size = maxDimension.Size
        ' The default size is 1024×768, reduced separately in each direction to fit the working
        ' area. An 800×600 area gives 800×600, and the position computed below becomes 0,0.
        Dim width As Integer = 1024
        Dim height As Integer = 768

        If maxSize.Width < width Then
            width = maxSize.Width
        End If

        If maxSize.Height < height Then
            height = maxSize.Height
        End If

        ' Show Startup Shield
        props.setPropertyBoolean(DefaultConstants.APP_SHOW_STARTUPSHIELD, True)
        props.setPropertyBoolean(DefaultConstants.APP_SOUND_ON, True)

        ' Window
        Dim x As Integer = (maxSize.Width - width) / 2
        Dim y As Integer = (maxSize.Height - height) / 2
        props.setPropertySize(DefaultConstants.APP_WINDOW_SIZE, New System.Drawing.Size(width, height))
        props.setPropertyPoint(DefaultConstants.APP_WINDOW_LOCATION, New System.Drawing.Point(x, y))
        props.setPropertyRectangle(DefaultConstants.APP_WINDOW_BOUNDS, New System.Drawing.Rectangle(x, y, width, height))
        props.setPropertyInteger(DefaultConstants.APP_WINDOW_STATE, 0)

        ' Pfade
        props.setPropertyString(DefaultConstants.APP_DIRECTORY, appdat)
        props.setPropertyString(DefaultConstants.APP_WORKING_DIRECTORY, dataDir)
        props.setPropertyString(DefaultConstants.APP_WORKING_INIT_PATH, initPath)
        props.setPropertyString(DefaultConstants.APP_SOUND_PATH_STARTUP, appdat + "\sounds\startup.wav")


        ' Regelungstechnikeditor
        props.setPropertyString(DefaultConstants.PREF_RT_DEFAULTBEZEICHNUNG, "Neuer Regelkreis")

        ' Mathematica
        props.setPropertyBoolean(DefaultConstants.PREF_MATHEMATICA_ISINITIALIZED, False)
        props.setPropertyBoolean(DefaultConstants.PREF_MATHEMATICA_LAUNCH, True)
        props.setPropertyString(DefaultConstants.PREF_MATHEMATICA_LAUNCHPROGRAM, "")
        props.setPropertyInteger(DefaultConstants.PREF_MATHEMATICA_LAUNCHTIMEOUT, 10000)
        props.setPropertyString(DefaultConstants.PREF_MATHEMATICA_LISTENLINKNAME, "foo")
        props.setPropertyString(DefaultConstants.PREF_MATHEMATICA_LISTENPROTOCOL, "Default")
        props.setPropertyInteger(DefaultConstants.PREF_MATHEMATICA_LISTENTIMEOUT, 10000)
        props.setPropertyString(DefaultConstants.PREF_MATHEMATICA_CONNECTIONSTRING, "")

        props.setPropertyRectangle(DefaultConstants.PREF_PRINTPREVIEW_BOUNDS, New System.Drawing.Rectangle(0, 0, 800, 600))
        Return props

    End Function


End Class
