''' <summary>
''' Declares the Win32 PlaySound function from winmm.dll together with its SND_* flag values. Sound
''' builds on it to play a sound file.
''' </summary>
Public Class Helpers
    Public Sub New()
    End Sub
    Declare Auto Function PlaySound Lib "winmm.dll" _
       Alias "PlaySound" _
       (ByVal szSound As String, _
        ByVal hMod As IntPtr, _
        ByVal flags As PlaySoundFlags) _
       As Integer

    <Flags()> Public Enum PlaySoundFlags As Integer
        SND_SYNC = &H0
        SND_ASYNC = &H1
        SND_NODEFAULT = &H2
        SND_MEMORY = &H4
        SND_LOOP = &H8
        SND_NOSTOP = &H10
        SND_NOWAIT = &H2000
        SND_ALIAS = &H10000
        SND_ALIAS_ID = &H110000
        SND_FILENAME = &H20000
        SND_RESOURCE = &H40004
    End Enum
End Class

Public Class Sound
    Inherits Helpers
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Without SND_ASYNC, PlaySound returns only after the sound has finished. The default here is
    ''' asynchronous and returns at once. SND_FILENAME makes strFileName a file path.
    ''' </summary>
    Public Sub Play(ByVal strFileName As String, Optional ByVal synchron As Boolean = False)

        If synchron Then
            PlaySound(strFileName, _
                IntPtr.Zero, PlaySoundFlags.SND_FILENAME)
        Else
            PlaySound(strFileName, _
                       IntPtr.Zero, PlaySoundFlags.SND_ASYNC Or PlaySoundFlags.SND_FILENAME)
        End If

    End Sub
End Class
