Class Application
    ''' <summary>
    ''' Loads the product's setting, then uninstalls when the installer runs from a folder that
    ''' holds the product's main file, as the copy in the install folder does, and installs
    ''' otherwise.
    ''' </summary>
    Private Sub Application_Startup(ByVal sender As Object, ByVal e As System.Windows.StartupEventArgs) Handles Me.Startup
        LoadSetting(ProductName)
        If myFile.Exist(myFile.Path(InstExeFullPath) & "\" & sFiles(0).Name & "." & sFiles(0).Extension) Then
            MainWindow = New wpfUninstall
        Else
            MainWindow = New wpfInstall
        End If
        MainWindow.Show()
    End Sub
End Class
