''' <summary>
''' Plain settings holder for the device number, the system family, the processor type and two
''' flags; only the system family has a default, unbekannt.
''' </summary>
Public Class cADwinXmlSettings
    Public Enum eADwinSystem As Integer
        ProII
        X
        GoldIII
        unbekannt
    End Enum
    Public Property m_ADwin_System As eADwinSystem = eADwinSystem.unbekannt
    Public Property m_ADwin_ProcessorType As ADwin.Driver.ProcessorType
    Public Property m_DeviceNo As Integer
    Public Property m_DoNotAccessTheDevice As Boolean
    Public Property m_Autostart As Boolean
End Class
