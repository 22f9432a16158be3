' Stand-in for the Windows registry values that the device passport (dralaLio.clsMain) reads:
' ProductName, ProductID and RegisteredOwner of Windows NT's CurrentVersion key. Linux has no such
' key, so this puts plain values of this machine into Mono's own registry (LocalMachine hive):
' the system's name, its machine id and the user's name. It sets nothing that lets a device pass
' the passport check.
Module Program
    Sub Main()
        Dim strMachineId As String = If(IO.File.Exists("/etc/machine-id"), IO.File.ReadAllText("/etc/machine-id").Trim(), Environment.MachineName)
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Microsoft\Windows NT\CurrentVersion")
            key.SetValue("ProductName", Environment.OSVersion.ToString())
            key.SetValue("ProductID", strMachineId)
            key.SetValue("RegisteredOwner", Environment.UserName)
        End Using
    End Sub
End Module
