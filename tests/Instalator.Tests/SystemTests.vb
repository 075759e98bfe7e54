Imports System.IO.MemoryMappedFiles
Imports Xunit

Public Class SystemTests
    ''' <summary>
    ''' Everything goes under this key in HKEY_CURRENT_USER (code 2), so no administrator rights are
    ''' needed, and the Finally removes it all.
    ''' </summary>
    Private Const Key As String = "Software\Instalator.Tests"

    <Fact>
    Public Sub RegistryWritesReadsAndDeletesUnderCurrentUser()
        Dim Uninstall As String = Key & "\Uninstall\StrewnTea"
        Try
            ' CreateValue creates the missing key levels on the way.
            myRegister.CreateValue(2, Uninstall, "InstallLocation", "C:\Prog\StrewnTea")
            Assert.Equal("C:\Prog\StrewnTea", myRegister.QueryRegValue(2, Uninstall, "InstallLocation", ""))
            ' The default comes back both for a missing value and, on the next line, for a missing
            ' key.
            Assert.Equal("none", myRegister.QueryRegValue(2, Uninstall, "Missing", "none"))
            Assert.Equal("none", myRegister.QueryRegValue(2, Key & "\Missing", "InstallLocation", "none"))
            ' Key names are case-insensitive; Mono's registry keeps them in lower case.
            Assert.Equal("StrewnTea", myRegister.QueryRegKeys(2, Key & "\Uninstall").Single, ignoreCase:=True)
            Assert.Empty(myRegister.QueryRegKeys(2, Key & "\Missing"))
            ' Deleting the Uninstall tree removes its subkey too, but leaves the parent key in
            ' place.
            myRegister.DeleteRegKey(2, Key & "\Uninstall", True)
            Assert.False(myRegister.DoesRegKeyExist(2, Uninstall))
            Assert.False(myRegister.DoesRegKeyExist(2, Key & "\Uninstall"))
            Assert.True(myRegister.DoesRegKeyExist(2, Key))
            ' A second delete of a key that is already gone must not throw.
            myRegister.DeleteRegKey(2, Key & "\Uninstall", True)
        Finally
            myRegister.DeleteRegKey(2, Key, True)
        End Try
    End Sub

    <Fact>
    Public Sub SharedMemoryHoldsMessageUntilReset()
        ' Open creates the block when none exists; the test then opens the same name on its own to
        ' read what Put wrote.
        Dim Memory As New SharedMemory
        Memory.Open("Instalator.Tests")
        Memory.Put("ZJS:StrewnTea:EXIT")
        Using Block As MemoryMappedFile = MemoryMappedFile.OpenExisting("Instalator.Tests"), View As MemoryMappedViewAccessor = Block.CreateViewAccessor
            ' 64 bytes hold 32 UTF-16 characters, enough for the 18-character message, whose
            ' trailing zeros TrimEnd removes.
            Dim Bytes(63) As Byte
            View.ReadArray(0, Bytes, 0, Bytes.Length)
            Assert.Equal("ZJS:StrewnTea:EXIT", Text.Encoding.Unicode.GetString(Bytes).TrimEnd(ChrW(0)))
            ' ResetMemory zeros all 1024 bytes, so each of the 64 bytes read back must be 0.
            Memory.ResetMemory()
            View.ReadArray(0, Bytes, 0, Bytes.Length)
            Assert.All(Bytes, Sub(b) Assert.Equal(0, b))
        End Using
    End Sub
End Class
