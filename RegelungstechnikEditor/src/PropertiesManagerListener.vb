''' <summary>
''' Contract for objects that receive a PropertiesManagerEvent through propertyChanged.
''' </summary>
Public Interface PropertiesManagerListener
    Sub propertyChanged(ByVal e As PropertiesManagerEvent)
End Interface
