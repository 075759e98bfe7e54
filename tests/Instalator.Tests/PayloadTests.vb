Imports Xunit

Public Class PayloadTests
    ''' <summary>
    ''' The install job: each file that wpfInstall unpacks has the resource its Loaded check finds,
    ''' and Decompress writes it as the uninstall's CheckInstallDir expects.
    ''' </summary>
    <Fact>
    Public Sub EachInstalledFileIsPackedAndUnpacks()
        ' LoadSetting has to run first, because sFiles and App.Version come from it.
        LoadSetting(ProductName)
        Dim Target As String = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetRandomFileName)
        IO.Directory.CreateDirectory(Target)
        Try
            Dim Resources() As String = GetType(myFile).Assembly.GetManifestResourceNames
            ' Files marked OnlyRemove are skipped, since nothing is packed for them.
            For Each Soubor As myAppFiles In sFiles.Where(Function(f) Not f.OnlyRemove)
                Dim AppSoubor As String = Soubor.Name & "." & Soubor.Extension
                ' The name must appear after the start of the resource name, behind its prefix,
                ' and the resource must end in ".zip", as the name Decompress builds does.
                Assert.Contains(Resources, Function(r) r.IndexOf(AppSoubor) > 0 And r.EndsWith(".zip"))
                myFile.Decompress(AppSoubor, IO.Path.Combine(Target, AppSoubor))
            Next
            Dim Version As String = FileVersionInfo.GetVersionInfo(IO.Path.Combine(Target, "StrewnTea.exe")).FileVersion
            Assert.Equal(App.Version, String.Join(".", Version.Split("."c).Take(3)))
            ' The unpacked database must equal, byte for byte, the copy beside the test assembly.
            Assert.Equal(IO.File.ReadAllBytes(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "hanyu.xml")), IO.File.ReadAllBytes(IO.Path.Combine(Target, "hanyu.xml")))
        Finally
            IO.Directory.Delete(Target, True)
        End Try
    End Sub

    <Fact>
    Public Sub LicenceNamesTheProgram()
        Assert.Contains("-appName-", myString.FromEmbeddedResource("standard"))
    End Sub
End Class
