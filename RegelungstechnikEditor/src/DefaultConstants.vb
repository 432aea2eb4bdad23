''' <summary>
''' Holds the keys under which settings are stored in the PropertiesManager. Each constant's value
''' equals its own name, so a stored key reads the same as the constant used in code. DefaultValues
''' writes a default for every key listed here.
''' </summary>
Public Class DefaultConstants

    ' Startup Shield
    Public Const APP_SHOW_STARTUPSHIELD As String = "APP_SHOW_STARTUPSHIELD"
    Public Const APP_SOUND_ON As String = "APP_SOUND_ON"

    ' Window
    Public Const APP_WINDOW_LOCATION As String = "APP_WINDOW_LOCATION"
    Public Const APP_WINDOW_SIZE As String = "APP_WINDOW_SIZE"
    Public Const APP_WINDOW_BOUNDS As String = "APP_WINDOW_BOUNDS"
    Public Const APP_WINDOW_STATE As String = "APP_WINDOW_STATE"

    ' Pfade
    Public Const APP_DIRECTORY As String = "APP_DIRECTORY"
    Public Const APP_WORKING_DIRECTORY As String = "APP_WORKING_DIRECTORY"
    Public Const APP_WORKING_INIT_PATH As String = "APP_WORKING_INIT_PATH"
    Public Const APP_SOUND_PATH_STARTUP As String = "APP_SOUND_PATH_STARTUP"

    ' Regelungstechnikeditor
    Public Const PREF_RT_DEFAULTBEZEICHNUNG As String = "PREF_RT_DEFAULTBEZEICHNUNG"

    ' Mathematica Link
    Public Const PREF_MATHEMATICA_ISINITIALIZED As String = "PREF_MATHEMATICA_ISINITIALIZED"
    ''' <summary>
    ''' DefaultValues sets both timeouts to 10000, the launch program and the connection string to
    ''' empty strings, and the link name and protocol to fixed strings.
    ''' </summary>
    Public Const PREF_MATHEMATICA_LAUNCH As String = "PREF_MATHEMATICA_LAUNCH"
    Public Const PREF_MATHEMATICA_LAUNCHPROGRAM As String = "PREF_MATHEMATICA_LAUNCHPROGRAM"
    Public Const PREF_MATHEMATICA_LAUNCHTIMEOUT As String = "PREF_MATHEMATICA_LAUNCHTIMEOUT"
    Public Const PREF_MATHEMATICA_LISTENLINKNAME As String = "PREF_MATHEMATICA_LISTENLINKNAME"
    Public Const PREF_MATHEMATICA_LISTENPROTOCOL As String = "PREF_MATHEMATICA_LISTENPROTOCOL"
    Public Const PREF_MATHEMATICA_LISTENTIMEOUT As String = "PREF_MATHEMATICA_LISTENTIMEOUT"
    Public Const PREF_MATHEMATICA_CONNECTIONSTRING As String = "PREF_MATHEMATICA_CONNECTIONSTRING"

    ' Printing
    Public Const PREF_PRINTPREVIEW_BOUNDS As String = "PREF_PRINTPREVIEW_BOUNDS"

End Class
