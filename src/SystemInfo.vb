Module SystemInfo

    ''' <summary>
    ''' Fills in the operating system details from Environment, which answers on every
    ''' platform.
    ''' </summary>
    Public Sub getOSInfo(ByRef vName As String, ByRef vVersion As String, ByRef vServicePack As String, ByRef vArchitecture As String)
        vName = Environment.OSVersion.VersionString
        vVersion = Environment.OSVersion.Version.ToString()
        vServicePack = Environment.OSVersion.ServicePack
        vArchitecture = If(Environment.Is64BitOperatingSystem, "64-bit", "32-bit")
    End Sub

End Module
