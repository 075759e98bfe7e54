''' <summary>
''' Registers and unregisters a COM server file, as "regsvr32 /s" does (Windows only).
''' </summary>
Public Module DllRegServer
    Public Sub Register(ByVal FileName As String)
        RegSvr32("/s """ & FileName & """")
    End Sub

    Public Sub UnRegister(ByVal FileName As String)
        RegSvr32("/s /u """ & FileName & """")
    End Sub

    Private Sub RegSvr32(ByVal Arguments As String)
        Using p As Process = Process.Start(IO.Path.Combine(Environment.SystemDirectory, "regsvr32.exe"), Arguments)
            p.WaitForExit()
        End Using
    End Sub
End Module
