' Runs a three-page uninstall wizard (welcome, options, progress) for an installed program. On
' load it looks for the install folder in two registry InstallLocation values and then in the
' running setup's own folder, and it accepts a location only when the main file's version matches
' App.Version. The welcome page blocks further steps on a version mismatch or missing admin
' rights. The options page lists the database and settings files found on disk so the user can
' choose what to back up and remove. Selecting the last tab copies those choices into fields and
' starts a BackgroundWorker, which copies and deletes files, unregisters components and cleans
' shortcuts and the registry, sending its log text to the UI through the dispatcher.
Imports System.Windows.Controls
Imports System.Windows.Media

Class wpfUninstall
    ''' <summary>
    ''' Stays False until LoadOption runs, so the master checkbox handlers ignore Checked and
    ''' Unchecked events raised before the options page has been built.
    ''' </summary>
    Dim CkbLoaded As Boolean
    ''' <summary>
    ''' Full paths of the database files found by LoadOption. Uninstall later reads this list on the
    ''' worker thread, so it must not change while the worker runs.
    ''' </summary>
    Dim arrDatabaze As New ArrayList
    ''' <summary>
    ''' Full paths of the settings files found by LoadOption, handled by Uninstall in the same way
    ''' as arrDatabaze.
    ''' </summary>
    Dim arrNastaveni As New ArrayList
    ''' <summary>
    ''' Runs Uninstall off the UI thread. Its ProgressChanged and RunWorkerCompleted handlers update
    ''' the window.
    ''' </summary>
    WithEvents bgwUninstall As New System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' This flag and the five below are snapshots that RunUninstall takes from the checkboxes,
    ''' because the worker thread cannot read WPF controls directly.
    ''' </summary>
    Dim bBackup As Boolean ' pokud je třeba zálohovat instalační soubor
    Dim bUninstall As Boolean ' pokud je třeba odebrat aplikační soubor
    Dim bSetBackup As Boolean ' pokud je třeba zálohovat Data
    Dim bDatBackup As Boolean ' pokud je třeba zálohovat Databáze
    Dim bSetRemove As Boolean ' pokud je třeba odebrat Data
    Dim bDatRemove As Boolean ' pokud je třeba odebrat Databáze
    ''' <summary>
    ''' Target folder for all backup copies, taken from txtFolder when the run starts.
    ''' </summary>
    Dim BackupPath As String

    Private Sub MainWindow_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Closed
        ' Clears the shared memory when the window closes, as RunWorkerCompleted also does after a
        ' run.
        ZJShareMem.ResetMemory()
    End Sub


    ''' <summary>
    ''' The instance check ends the process when another process with this name is already running,
    ''' before any shared memory has been opened. The later steps fill txtInstall, InstallPath and
    ''' App.VersionInstalled, and LoadWelcome depends on those values.
    ''' </summary>
    Private Sub wMain_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'pustí dle potřeby dialogové okno
        If UBound(Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)) > 0 Then End
        mySystem = New clsSystem()
        ZJShareMem = New SharedMemory
        Dim uriProgIco As New System.Uri("/Inst" & App.SafeName & ";component/pics/" & App.SafeName & ".ico", UriKind.Relative)
        ' The window icon is set only when mySystem.Framework reports 4 or higher. imgIcon is
        ' filled either way.
        If mySystem.Framework >= 4 Then Icon = UriToImageSource(uriProgIco)
        If App.SafeName = "MP3Loader" Or App.SafeName = "MusicEncyclopedia" Then
            imgIcon.Source = UriToImageSource(uriProgIco)
        Else
            imgIcon.Source = System.Windows.Application.Current.FindResource(App.SafeName)
        End If
        ZJShareMem.Open("ZJS")
        Title = " Odinstalace - " & App.Name & " " & App.Version
        lblMadeBy.Text &= " " & mySystem.sAppVersion

        ' Appends the program's key name to the uninstall registry path. The same path is used for
        ' the lookups below and for the deletion in Uninstall.
        RegPathUninstall &= "\" & App.SafeName

        ' Tries root 4 first, then root 2, then the folder of InstExeFullPath, and stops at the
        ' first location whose main file has the expected version.
        If Not CheckInstallDir(myRegister.QueryRegValue(4, RegPathUninstall, "InstallLocation", "")) = True Then
            If Not CheckInstallDir(myRegister.QueryRegValue(2, RegPathUninstall, "InstallLocation", "")) = True Then
                CheckInstallDir(myFile.Path(InstExeFullPath))
            End If
        End If
        lblMadeBy.ToolTip = "http://www.appmaker.example"
        LoadWelcome()
    End Sub

    Private Function CheckInstallDir(ByVal Location As String) As Boolean
        'vrací true pokud sedí verze na hledané správné místo

        If Location = "" Then
            Return False
        End If
        If myFolder.Exist(Location, False, True) Then
            ' sFiles(0) is treated as the main program file whose version identifies the install.
            InstallPath = Location & "\" & sFiles(0).Name & "." & sFiles(0).Extension
            If myFile.Exist(InstallPath) Then
                App.VersionInstalled = GetVersion(InstallPath, 3)
                If App.VersionInstalled = App.Version Then
                    txtInstall.Text = InstallPath
                    ' On a match InstallPath is reset from the file path to the folder, which
                    ' Uninstall needs for building paths. On a miss it keeps the file path, and
                    ' App.VersionInstalled keeps the last version read, which the welcome text
                    ' shows.
                    InstallPath = Location ' na správném místě 
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    Private Function CompareVersions(ByVal oldVer As String, ByVal newVer As String) As Integer
        ' Compare two versions which are expressed as strings
        ' Example: "1.10.2.5" is greater than "1.10.2.4"
        '  oldVer can be more specific than newVer, i.e. "1.10.2" vs "1.10.2.8"
        '  newVer can be more specific than oldVer, i.e "1.10" vs. "1.10.0.6"
        ' Returns 0 if they are the same
        Dim nVer As String() = Split(newVer, ".")
        Dim oVer As String() = Split(oldVer, ".")
        Dim compVal As Integer = 0
        For i As Integer = 0 To UBound(nVer)
            If i > UBound(oVer) Then
                Return 1
            End If
            compVal = CInt(nVer(i)) - CInt(oVer(i))
            If Not 0 = compVal Then
                Return compVal
            End If
        Next
        Return compVal
    End Function

    Private Function GetVersion(ByVal FullFileName As String, Optional ByVal Size As Integer = 4) As String
        Dim myFileVersionInfo As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(FullFileName)
        ' Reduces the FileVersion string to the first Size dot-separated parts.
        Return ShortVersion(myFileVersionInfo.FileVersion, Size)
    End Function

    Private Function ShortVersion(ByVal Version As String, ByVal Size As Integer) As String
        Do While Version.Split(".".ToCharArray).GetUpperBound(0) >= Size
            Version = Version.Substring(0, Version.LastIndexOf(".")) 'zkrátí o poslední hodnotu
        Loop
        Return Version
    End Function
    Private Sub lblMadeBy_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles lblMadeBy.MouseDown
        Launch(Me, "http://www.appmaker.example")
        ' Recolours the label after the link has been opened.
        lblMadeBy.Foreground = Brushes.Black
    End Sub
    Private Sub lblFramework_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Launch(Me, FWpage)
    End Sub
    Private Sub lblSQL_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Launch(Me, SQLpage)
    End Sub

#Region "Ovládací tlačítka"
    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnNext.Click
        ' Next moves Welcome to Options and Options to Uninstall. The tab change itself runs
        ' LoadOption or RunUninstall through tabMain_SelectionChanged.
        If tbpWelcome.IsSelected Then tbpOption.IsSelected = True : Exit Sub
        If tbpOption.IsSelected Then tbpUninstall.IsSelected = True : Exit Sub
        ' On the last page Next has been relabelled "Zavřít" by RunUninstall and closes the
        ' window.
        If tbpUninstall.IsSelected Then Close()
    End Sub
    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnBack.Click
        ' Back works only from Options. Once the uninstall page is reached, RunUninstall disables
        ' Back.
        If tbpOption.IsSelected Then tbpWelcome.IsSelected = True : Exit Sub
    End Sub
#End Region

#Region "Stránka: Úvod"
    ''' <summary>
    ''' Each page is built when its tab is selected, so selecting tbpUninstall starts the work. The
    ''' ZJShareMem check ignores selection changes raised before Loaded has created it, and the
    ''' Source check those that bubble up from the file list.
    ''' </summary>
    Private Sub tabMain_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles tabMain.SelectionChanged
        If e.Source Is tabMain AndAlso Not ZJShareMem Is Nothing AndAlso Not IsNothing(tabMain.SelectedItem) Then
            Select Case CType(tabMain.SelectedItem, System.Windows.Controls.TabItem).Name
                Case "tbpWelcome"
                    LoadWelcome()
                Case "tbpOption"
                    LoadOption()
                Case "tbpUninstall"
                    RunUninstall()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Leaves the welcome page usable but disables the later tabs and Next, so the user cannot
    ''' reach the options or the uninstall.
    ''' </summary>
    Private Sub DisableTab()
        tbpUninstall.IsEnabled = False
        tbpOption.IsEnabled = False
        btnNext.IsEnabled = False
    End Sub

    Private Sub LoadWelcome()
        btnBack.IsEnabled = False
        btnNext.IsEnabled = True
        lblWelcomeHead.Text = "Vítejte do odinstalace programu " & App.Name
        lblWelcomeClose.Text = App.Popis
        ' An empty txtInstall means CheckInstallDir never matched, because only a match sets it.
        If txtInstall.Text = "" Then
            lblWelcomeInfo.Text = "Nebyla nalezena nainstalovaná aplikace norlalor " & App.Name & ":"
        ElseIf App.Version = App.VersionInstalled Then
            lblWelcomeInfo.Text = "Aplikace norlalor " & App.Name & " verze " & App.Version & " bude odebrána z umístění:"
        Else
            lblWelcomeInfo.Text = "Nalezená aplikace " & App.Name & " má jinou verzi " & App.VersionInstalled & " než je hledaná verze " & App.Version & ":"
        End If
        ' The version check decides whether uninstalling may go on. Even a "not found" message
        ' ends here in DisableTab, because App.VersionInstalled then differs from App.Version.
        If App.Version = App.VersionInstalled Then
            lblWelcomeNote.Text = "Prosím ukončete všechny spuštěné instance softwaru " & App.Name & " před pokračováním jeho odebrání."
            lblMissing.Text = "Na další stránce můžete zálohovat databáze či ponechat nastavení."
        Else
            lblWelcomeNote.Text = "Software nemůže být odebrán."
            lblWelcomeNote.Foreground = Brushes.DarkRed
            lblWelcomeNext.Text = "Zavřete okno kliknutím na červený kříž v pravo nahoře."
            DisableTab()
        End If
        ' Programs flagged App.Admin can be removed only by an elevated process. The stop text
        ' overrides any lblWelcomeNext text set above.
        If App.Admin AndAlso Not mySystem.AdminRole Then
            lblWelcomeStop.Visibility = Windows.Visibility.Visible
            lblWelcomeNext.Foreground = Brushes.DarkRed
            lblWelcomeNext.Text = "Potřebujete administrátorské oprávnění pro odinstalování tohoto softwaru."
            lblWelcomeStop.Text = "Spusťte odinstalaci pravým klikem přes volbu Spustit jako správce."
            DisableTab()
        End If
    End Sub
#End Region

#Region "Stránka: Možnosti"
    Private Sub ckbBackup_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ckbBackup.Checked, ckbBackup.Unchecked
        If Not CkbLoaded Then Exit Sub
        ' The master checkbox sets both detail checkboxes, even ones that LoadOption has disabled
        ' because no matching files exist.
        ckbDatBackup.IsChecked = ckbBackup.IsChecked
        ckbSetBackup.IsChecked = ckbBackup.IsChecked
    End Sub
    Private Sub ckbUninstall_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ckbUninstall.Checked, ckbUninstall.Unchecked
        If Not CkbLoaded Then Exit Sub
        ckbDatRemove.IsChecked = ckbUninstall.IsChecked
        ckbSetRemove.IsChecked = ckbUninstall.IsChecked
    End Sub
    Private Sub LoadOption()
        ' From here on the master checkbox handlers take effect.
        CkbLoaded = True
        btnBack.IsEnabled = True
        btnNext.IsEnabled = True
        lbxDatabaze.Items.Clear()
        lbxDatabaze.Items.Clear()
        ' Default backup folder, e.g. a Desktop subfolder named "Zaloha MyApp" when App.SafeName
        ' is MyApp.
        txtFolder.Text = Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\Zaloha " & App.SafeName

        Dim strFiltr As String = ""
        For i As Integer = 0 To UBound(sFiles) ' nejprve posbíráme datové soubory
            ' Builds a ';'-separated filter of the database file names, e.g.
            ' "data.mdf;data_log.ldf", which is passed to myFolder.GetFiles for DatabasePath.
            If sFiles(i).Database Then strFiltr &= If(strFiltr = "", "", ";") & sFiles(i).Name & "." & sFiles(i).Extension
        Next
        arrDatabaze.Clear()
        If Not strFiltr = "" Then
            arrDatabaze.AddRange(myFolder.GetFiles(DatabasePath, False, strFiltr, ""))
            For Each s As String In arrDatabaze
                lbxDatabaze.Items.Add(myFile.Name(s, True))
            Next
        End If
        ' Makes the window taller for longer lists, e.g. 5 database files give Height 360 + 5 * 20
        ' = 460. Only database files are counted here, because the settings files are added later.
        If lbxDatabaze.Items.Count > 3 Then Height = 360 + lbxDatabaze.Items.Count * 20

        strFiltr = ""
        For i As Integer = 0 To UBound(sFiles) ' pak nastavení
            ' Settings are the non-database files marked OnlyRemove. The program-file loop in
            ' Uninstall skips them, so they are removed only through this list.
            If Not sFiles(i).Database And sFiles(i).OnlyRemove Then strFiltr &= If(strFiltr = "", "", ";") & sFiles(i).Name & "." & sFiles(i).Extension
        Next
        arrNastaveni.Clear()
        If Not strFiltr = "" Then
            arrNastaveni.AddRange(myFolder.GetFiles(SettingPath, False, strFiltr, ""))
            For Each s As String In arrNastaveni
                lbxDatabaze.Items.Add(myFile.Name(s, True))
            Next
        End If

        ' Both kinds of file share lbxDatabaze, so the heading reflects their combined count.
        If arrDatabaze.Count = 0 And arrNastaveni.Count = 0 Then
            lblDatabaze.Text = "Nebyly nalezeny žádné soubory k zálohování."
        Else
            lblDatabaze.Text = "Byly nalezeny tyto soubory k zálohování:"
        End If
        ' Each pair of detail checkboxes is enabled only when its list has files. Uninstall still
        ' loops over empty lists without doing anything.
        If arrDatabaze.Count = 0 Then
            ckbDatBackup.IsEnabled = False : ckbDatRemove.IsEnabled = False
        Else
            ckbDatBackup.IsEnabled = True : ckbDatRemove.IsEnabled = True
        End If
        If arrNastaveni.Count = 0 Then
            ckbSetBackup.IsEnabled = False : ckbSetRemove.IsEnabled = False
        Else
            ckbSetBackup.IsEnabled = True : ckbSetRemove.IsEnabled = True
        End If
        ' Posts an EXIT message for this program into the shared memory opened in Loaded. The
        ' memory is reset when the worker completes or the window closes.
        ZJShareMem.Put("ZJS:" & App.SafeName & ":EXIT")
    End Sub
    Private Sub btnFolder_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnFolder.Click
        Dim dlgFolder As New wpfDialogFolder
        dlgFolder.Owner = Me
        dlgFolder.SystemFolders = False
        dlgFolder.UserFolders = True
        dlgFolder.SelectFolder = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        If dlgFolder.ShowDialog.GetValueOrDefault = True Then
            ' Rejects very short paths such as "C:\" (3 characters), so backups are not written
            ' straight into a drive root. "D:\ab" (5 characters) passes.
            If Len(dlgFolder.SelectFolder) < 5 Then
                Dim Text As String = "Do kořenového adresáře " & dlgFolder.SelectFolder & " nemůžete zálohovat. Vyberte nějakou složku v něm."
                Dim Dialog As New wpfDialog(Nothing, Text, Title, "varovani", "Zavřít", "", False, False, "", 30, False)
                Dialog.ShowDialog()
                Exit Sub
            End If
            If Not myFolder.Exist(dlgFolder.SelectFolder, False, True) Then
                Dim Text As String = "Složka " & dlgFolder.SelectFolder & " není přístupná. Vyberte jinou."
                Dim Dialog As New wpfDialog(Nothing, Text, Title, "varovani", "Zavřít", "", False, False, "", 30, False)
                Dialog.ShowDialog()
                Exit Sub
            End If
            txtFolder.Text = dlgFolder.SelectFolder
            ' Adds a "Zaloha <SafeName>" subfolder unless the chosen folder is already named
            ' exactly "zaloha", compared case-insensitively.
            If LCase(myFolder.Name(txtFolder.Text)) <> "zaloha" Then txtFolder.Text &= "\Zaloha " & App.SafeName
        End If
    End Sub
#End Region

#Region "Stránka: Odinstalování"

    ''' <summary>
    ''' Locks navigation first so the run cannot be started again, then copies all choices into
    ''' fields before the worker starts, because the worker must not touch the controls.
    ''' </summary>
    Private Sub RunUninstall()
        'spustí odebrání programu
        btnNext.Content = "Zavřít"
        btnBack.IsEnabled = False
        btnNext.IsEnabled = False
        tbpWelcome.IsEnabled = False
        tbpOption.IsEnabled = False
        bBackup = ckbBackup.IsChecked
        bUninstall = ckbUninstall.IsChecked
        bSetBackup = ckbSetBackup.IsChecked
        bDatBackup = ckbDatBackup.IsChecked
        bSetRemove = ckbSetRemove.IsChecked
        bDatRemove = ckbDatRemove.IsChecked
        BackupPath = txtFolder.Text
        bgwUninstall.RunWorkerAsync()
    End Sub

    ' funkce, která se používá v rámci threadu pro přístup k prvkům formu
    Public Delegate Sub SetTextCallback(ByVal [Text] As String)
    Public Delegate Sub AddTextCallback(ByVal [Text] As String)
    Public Delegate Function CheckedCallback(ByVal CKB As CheckBox) As Boolean

    ''' <summary>
    ''' When called from the worker thread, it re-invokes itself synchronously on the UI thread,
    ''' where CheckAccess is then True and the text is set.
    ''' </summary>
    Private Sub SetInto(ByVal [Text] As String)
        ' Dává do lblUninstall (nadpis),
        If Me.lblUninstall.Dispatcher.CheckAccess = True Then
            Me.lblUninstall.Text = [Text]
        Else
            Me.lblUninstall.Dispatcher.Invoke(New SetTextCallback(AddressOf SetInto), New Object() {[Text]})
        End If
    End Sub

    ''' <summary>
    ''' Uses the same dispatcher pattern as SetInto. Each call adds one line to the log and scrolls
    ''' to the end.
    ''' </summary>
    Private Sub AddInfo(ByVal [Text] As String)
        ' Přidává text do txtUninstall a scrolluje tam
        If Me.txtUninstall.Dispatcher.CheckAccess = True Then
            Me.txtUninstall.Text &= vbNewLine & [Text]
            Me.txtUninstall.ScrollToEnd()
        Else
            Me.txtUninstall.Dispatcher.Invoke(New AddTextCallback(AddressOf AddInfo), New Object() {[Text]})
        End If
    End Sub

    ''' <summary>
    ''' Shows the message as the current heading and also keeps it in the running log.
    ''' </summary>
    Private Sub ShowInfo(ByVal [Text] As String)
        SetInto([Text]) : AddInfo([Text])
    End Sub

    ''' <summary>
    ''' Reads a checkbox from any thread by marshalling onto its dispatcher. RunUninstall avoids
    ''' this by snapshotting the values into fields instead.
    ''' </summary>
    Private Function GetChecked(ByVal CKB As CheckBox) As Boolean
        ' pokud je přístup z cizího threadu rozděl funkci
        If CKB.Dispatcher.CheckAccess = True Then
            Return CKB.IsChecked
        Else
            CKB.Dispatcher.Invoke(New CheckedCallback(AddressOf GetChecked), New Object() {CKB})
        End If
    End Function


#Region "Spuštění instalace programu (viditelný kód)"

    ''' <summary>
    ''' Runs on the worker thread. An exception thrown in Uninstall reaches RunWorkerCompleted as
    ''' e.Error instead of crashing the window.
    ''' </summary>
    Private Sub bgwUninstall_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwUninstall.DoWork
        ShowInfo("--- ZAHÁJENÍ ODINSTALACE ---")
        Dim worker As System.ComponentModel.BackgroundWorker = CType(sender, System.ComponentModel.BackgroundWorker)
        ' Set before Uninstall calls ReportProgress, which would throw otherwise.
        worker.WorkerReportsProgress = True
        ' Vlastní obsah práce
        Uninstall(worker, e)
    End Sub

    Private Sub bgwUninstall_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bgwUninstall.ProgressChanged
        ' Raised on the UI thread, so the progress bar can be set directly.
        pgbUninstall.Value = e.ProgressPercentage
    End Sub

    Private Sub bgwUninstall_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwUninstall.RunWorkerCompleted
        ' The memory is reset whether the run failed or succeeded.
        ZJShareMem.ResetMemory()
        If e.Error IsNot Nothing Then
            ' Uninstall threw on the worker thread, e.g. the backup folder can't be made.
            ShowInfo("--- ODINSTALACE SELHALA: " & e.Error.Message & " ---")
            btnNext.IsEnabled = True
            Exit Sub
        End If
        ' Vše je dokončeno
        ShowInfo("--- ODINSTALACE DOKONČENA ---")
        ' Opens the backup folder only when the installation-file backup was chosen and the run
        ' finished without error. Data-only backups do not open it.
        If bBackup Then Launch(Me, BackupPath)
        btnNext.IsEnabled = True
    End Sub

#End Region

#Region "Odinstalace aplikace (skrytý kód)"
    ''' <summary>
    ''' maxFiles must match the number of ReportProgress calls below. For example, bUninstall with 5
    ''' program files, 2 databases, 1 settings file and bBackup gives 2 + 5 + 2 + 1 + 1 = 11 steps,
    ''' and the first database step reports 1 / 11 * 100 ≈ 9.
    ''' </summary>
    Private Sub Uninstall(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim progressBar, maxFiles As Integer
        ' Získání počtu prvků progressbaru
        'odinstalace aplikace
        If bUninstall Then
            ' The two extra steps are the shortcut cleanup and the registry cleanup at the end.
            maxFiles += 2 '2 instalační soubory,
            For Each f In sFiles
                ' Uses the same filter as the deletion loop below, so each deleted program file
                ' adds exactly one step.
                If Not f.Database And Not f.OnlyRemove Then maxFiles += 1
            Next
        End If
        maxFiles += arrDatabaze.Count + arrNastaveni.Count
        If bBackup Then maxFiles += 1 ' bude tam navíc zálohování

        ' The folder is created once, before any copy. If it cannot be created, the exception ends
        ' the run through e.Error.
        If bBackup Or bDatBackup Or bSetBackup Then myFolder.Create(BackupPath) ' vytvoř zálohovací adresář
        ' For each database the backup copy is made before the delete, so the user can back up and
        ' remove in one pass. The step is counted whether or not either option is set.
        For Each s As String In arrDatabaze ' databáze
            If bDatBackup Then
                ShowInfo("Probíhá záloha databáze " & myFile.Name(s, True))
                myFile.Copy(s, BackupPath & "\" & myFile.Name(s, True), False)
            End If
            If bDatRemove Then
                ShowInfo("Probíhá odebrání databáze " & myFile.Name(s, True))
                myFile.Delete(s, True, False)
            End If
            progressBar += 1 : worker.ReportProgress(progressBar / maxFiles * 100)
        Next

        ' Settings follow the same order as the databases: backup copy first, then delete, then
        ' one progress step.
        For Each s As String In arrNastaveni ' nastavení
            If bSetBackup Then
                ShowInfo("Probíhá záloha nastavení " & myFile.Name(s, True))
                myFile.Copy(s, BackupPath & "\" & myFile.Name(s, True), False)
            End If
            If bSetRemove Then
                ShowInfo("Probíhá odebrání nastavení " & myFile.Name(s, True))
                myFile.Delete(s, True, False)
            End If
            progressBar += 1 : worker.ReportProgress(progressBar / maxFiles * 100)
        Next
        'zálohování souboru instalace
        If bBackup Then
            ' Copies the running setup program into the backup folder.
            ShowInfo("Probíhá záloha instalace " & myFile.Name(InstExeFullPath, True))
            myFile.Copy(InstExeFullPath, BackupPath & "\" & myFile.Name(InstExeFullPath, True), False)
            progressBar += 1 : worker.ReportProgress(progressBar / maxFiles * 100)
        End If

        ' Database and OnlyRemove files are excluded here. They were handled through the lists
        ' above.
        If bUninstall Then
            For Each s In sFiles
                If Not s.Database And Not s.OnlyRemove Then
                    Dim FileName As String = s.Name & "." & s.Extension
                    ' An explicit Destination wins. Otherwise the path is InstallPath plus an
                    ' optional subfolder, e.g. InstallPath "C:\P", Folder "lib", Name "x",
                    ' Extension "dll" gives "C:\P\lib\x.dll". This relies on CheckInstallDir
                    ' having set InstallPath to the folder.
                    Dim FullFileName As String = If(s.Destination = "", InstallPath & If(s.Folder = "", "", "\" & s.Folder), s.Destination) & "\" & FileName
                    ' A registered component is unregistered while its file still exists, before
                    ' it is deleted.
                    If s.Register Then
                        ShowInfo("Soubor " & FileName & " je odregistrováván")
                        DllRegServer.UnRegister(FullFileName)
                    End If

                    ShowInfo("Probíhá odebrání souboru " & FileName)
                    myFile.Delete(FullFileName, True, False)
                    progressBar += 1 : worker.ReportProgress(progressBar / maxFiles * 100)
                End If
            Next

            ShowInfo("Probíhá odstraňování zástupců")
            'zástupce ve složce programs
            If myFolder.Delete(Environment.GetFolderPath(Environment.SpecialFolder.Programs) & "\" & Company & "\" & App.Name, True, True) Then
                myFolder.Delete(Environment.GetFolderPath(Environment.SpecialFolder.Programs) & "\" & Company, True, False)
            End If
            'zástupce na ploše
            myFile.Delete(Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\" & App.Name & ".lnk", True, False)

            ' One progress step covers both shortcut deletions.
            progressBar += 1 : worker.ReportProgress(progressBar / maxFiles * 100)

            'smaž registr
            ShowInfo("Probíhá čištění registru")
            ' Picks the registry root by whether the process is elevated, using the same root
            ' numbers that Loaded queried for InstallLocation.
            myRegister.DeleteRegKey(If(mySystem.AdminRole, 4, 2), RegPathUninstall, True)
            progressBar += 1 : worker.ReportProgress(progressBar / maxFiles * 100)
        End If
    End Sub

#End Region

#End Region


End Class
