' Drives a tabbed install wizard for the program described by App and sFiles. On load it quits if
' another copy of the installer is already running, works out the install folder, checks that each
' needed zip resource is embedded, and reads the registry for the .NET Framework and SQL Server
' Compact. It also lists database and settings files lying beside the installer as backup
' candidates. Next and Back only change the selected tab, and tabMain_SelectionChanged then calls
' LoadWelcome, LoadLocation, LoadLicence or RunInstall. RunInstall copies the checkbox choices
' into fields and starts a BackgroundWorker, whose Install method extracts files, copies the
' installer in as the uninstaller, copies backups, writes uninstall registry values and creates
' shortcuts, reporting progress and marshalling log text back to the UI thread.
#Region " IMPORTS "
Imports Instalator.modMain
Imports Instalator.myFile
Imports Instalator.Shortcut
Imports System.ComponentModel
Imports System.Collections
Imports Instalator.DllRegServer
Imports System.Windows
Imports System.Windows.Controls
#End Region

Public Class wpfInstall

#Region " PROMĚNNÉ "
    ''' <summary>
    ''' Full paths of files in the installer's own folder that match the sFiles entries marked
    ''' Database. They are filled on load, shown in lbxBackup, copied to DatabasePath by Install
    ''' when backup is on, and counted into the progress maximum.
    ''' </summary>
    Private arrDatabaze As New ArrayList
    ''' <summary>
    ''' Full paths of files in the installer's folder that match the entries that are not Database
    ''' but are OnlyRemove. Install copies them to SettingPath when backup is on.
    ''' </summary>
    Private arrNastaveni As New ArrayList
    ''' <summary>
    ''' Set once the user has clicked the SQL link, which stops the missing-SQL warning on the
    ''' Folder tab.
    ''' </summary>
    Private SQLwebClicked As Boolean
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below bind its DoWork, ProgressChanged and
    ''' RunWorkerCompleted events.
    ''' </summary>
    Private WithEvents bgwInstall As New BackgroundWorker
    ''' <summary>
    ''' Copies of checkbox states taken on the UI thread by RunInstall, because Install runs on the
    ''' worker thread and reads these fields instead of the controls. On load, bBackup also records
    ''' whether any backup candidate was found.
    ''' </summary>
    Private bDesktop, bMenu, bBackup As Boolean

#End Region

    ''' <summary>
    ''' Vyčištění sdílené paměti při zavření okna.
    ''' </summary>
    Private Sub MainWindow_Closed(sender As Object, e As System.EventArgs) Handles Me.Closed
        ' Shared memory is also reset when the install completes, so this covers a window closed
        ' before or without installing.
        ZJShareMem.ResetMemory()
    End Sub
#Region " CHECK ASSEMBLIES "

    Private Sub wMain_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        'PŘEZKUM OTEVŘENÍ INSTALAČNÍHO PROGRAMU
        '======================================
        If UBound(Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)) > 0 Then End

        'NASTAVENÍ SDÍLENÉ PAMĚTI
        '========================
        ZJShareMem = New SharedMemory

        'NAČTENÍ IKONY APLIKACE
        '======================
        Dim uriProgIco As New Uri("/Inst" & App.SafeName & ";component/pics/" & App.SafeName & ".ico", UriKind.Relative)
        ' The window icon is set only when mySystem.Framework is 4 or higher, while imgIcon below
        ' is filled in every case.
        If mySystem.Framework >= 4 Then Me.Icon = myBitmap.UriToImageSource(uriProgIco)
        ' Two named programs take the picture from the same .ico resource URI; every other program
        ' looks it up as an application resource keyed by SafeName.
        If App.SafeName = "MP3Loader" Or App.SafeName = "MusicEncyclopedia" Then
            imgIcon.Source = myBitmap.UriToImageSource(uriProgIco)
        Else
            imgIcon.Source = Application.Current.FindResource(App.SafeName)
        End If

        ' UBERU OBSAH LICENSE
        '====================
        txtLicense.Text = myString.FromEmbeddedResource(If(App.SafeName = "Zaruky", "Zaruky", "standard"))
        ' The license text comes from an embedded resource chosen by program name, and its
        ' -appName- placeholder is replaced with App.Name.
        txtLicense.Text = txtLicense.Text.Replace("-appName-", App.Name)

        ' Must run before LoadWelcome at the end of this handler, which reads FWInstalled and
        ' SQLInstalled to decide which warning links to show.
        CheckLibraries()

        'OTEVŘENÍ OZNÁMENÍ ZJS SERVERU
        '=============================
        ZJShareMem.Open("ZJS")

        'NAPLNĚNÍ ZÁHLAVÍ WPF INFO AND BUTTONS
        '=====================================
        Title = " Instalace - " & App.Name & " " & App.Version
        lblMadeBy.Text &= " " & mySystem.sAppVersion
        'NAPLNĚNÍ CESTY INSTALACE
        '=========================
        If mySystem.AdminRole Then
            ' An administrator installs under Program Files\Company, and anyone else installs
            ' under the per-user LocalApplicationData\Company.
            InstallPath = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\" & Company
        Else
            InstallPath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\" & Company
        End If

        ' SafeName is appended unless the last folder name already equals App.Name or SafeName,
        ' ignoring case, so "...\Company" becomes "...\Company\SafeName", while a path already
        ' ending in "\SafeName" is kept. btnFolder_Click applies the same rule.
        If LCase(myFolder.Name(InstallPath)) <> LCase(App.Name) And LCase(myFolder.Name(InstallPath)) <> LCase(App.SafeName) Then
            InstallPath &= "\" & App.SafeName
        End If
        ' RegPathUninstall is the key that the InstallLocation lookup below reads and that Install
        ' writes all uninstall values to.
        RegPathUninstall &= "\" & App.SafeName
        If mySystem.AdminRole Then
            'PŘEZKUM PŘEDCHOZÍ INSTALACE V PROGRAM FILES SLOŽCE
            Dim strPath As String = myRegister.QueryRegValue(4, RegPathUninstall, "InstallLocation", InstallPath)
            If myFolder.Exist(strPath, False, True) Then InstallPath = strPath
        End If

        txtFolder.Text = InstallPath

        'PŘEZKUM ZIP SOUBORŮ
        '===================
        Dim arrResources() As String = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceNames()
        ' Each entry that is to be installed needs a manifest resource whose name contains
        ' Name.Extension after its first character. Any entry marked Register sets App.Admin,
        ' whatever its other flags.
        For Each Soubor As myAppFiles In sFiles
            If Soubor.OnlyRemove = False Then
                Dim Found As Boolean = False
                For Each Resource As String In arrResources
                    If Resource.IndexOf(Soubor.Name & "." & Soubor.Extension) > 0 Then
                        Found = True
                        Exit For
                    End If
                Next
                ' An entry with an empty Name is reported as missing even if IndexOf matched.
                If Soubor.Name = "" Then Found = False
                ' Each missing archive gets its own error dialog, and DisableTab blocks the Folder
                ' and License tabs and Next, so the wizard cannot proceed past Welcome.
                If Found = False Then
                    Dim w As New wpfDialog(Nothing, "V instalaci chybí zip soubor " & UCase(Soubor.Name & "." & Soubor.Extension) & ".zip", "Assembly Error", "chyba", "Zavřít", "", False, False, "", 30, False)
                    w.ShowDialog()
                    DisableTab()
                End If
            End If
            ' App.Admin makes LoadWelcome demand administrator rights.
            If Soubor.Register Then App.Admin = True
        Next

        'NAČTI DATABÁZI ZÁLOHOVACÍCH SOUBORŮ
        '===================================
        Dim AppExe As String = InstallPath & "\" & sFiles(0).Name & "." & sFiles(0).Extension
        If myFile.Exist(AppExe) Then
            App.VersionInstalled = GetVersion(AppExe, 3)
        End If

        ' Builds a semicolon-separated filter of Database entries, for example "a.x;b.y", used to
        ' find existing files to back up.
        Dim strFiltr As String = ""
        For pPos As Integer = 0 To UBound(sFiles)
            If sFiles(pPos).Database Then
                strFiltr &= If(strFiltr = "", "", ";") & sFiles(pPos).Name & "." & sFiles(pPos).Extension
            End If
        Next
        If strFiltr <> "" Then
            ' The search runs in the folder holding the running installer (InstExeFullPath), not
            ' in InstallPath, and only the file names go into lbxBackup.
            arrDatabaze.AddRange(myFolder.GetFiles(myFile.Path(InstExeFullPath), False, strFiltr, ""))
            For Each Soubor As String In arrDatabaze
                lbxBackup.Items.Add(myFile.Name(Soubor, True))
            Next
        End If

        strFiltr = ""
        For pPos As Integer = 0 To UBound(sFiles)
            ' Settings candidates are the entries that are only removed on uninstall and are not
            ' databases.
            If sFiles(pPos).Database = False And sFiles(pPos).OnlyRemove Then
                strFiltr &= If(strFiltr = "", "", ";") & sFiles(pPos).Name & "." & sFiles(pPos).Extension
            End If
        Next
        If strFiltr <> "" Then
            arrNastaveni.AddRange(myFolder.GetFiles(myFile.Path(InstExeFullPath), False, strFiltr, ""))
            For Each Soubor As String In arrNastaveni
                lbxBackup.Items.Add(myFile.Name(Soubor, True))
            Next
        End If

        ' The backup checkbox is enabled and pre-checked only when at least one database or
        ' settings file was found.
        bBackup = arrDatabaze.Count > 0 Or arrNastaveni.Count > 0
        ckbBackup.IsEnabled = bBackup
        ckbBackup.IsChecked = bBackup

        ' For STARTzjs on a system whose Number is not 10, running the program after install is
        ' turned off and a desktop shortcut is pre-selected.
        If App.SafeName = "STARTzjs" And mySystem.Current.Number <> 10 Then
            ckbRun.IsChecked = False
            ckbRun.IsEnabled = False
            ckbDesktop.IsChecked = True
        End If

        ' NASTAV TOOLTIPS
        lblMadeBy.ToolTip = "http://vb.welrator.net"
        lblSQL.ToolTip = SQLpage
        lblFramework.ToolTip = FWpage

        ' The first tab is selected while the XAML loads, before ZJShareMem exists, so the
        ' SelectionChanged handler skips it and the welcome page has to be filled here.
        LoadWelcome()

    End Sub

    ''' <summary>
    ''' Reads each subkey under NDP, taking Version from its Client subkey when that exists, and
    ''' keeps the first three characters, so "4.8.03761" is kept as "4.8". FWInstalled is set when
    ''' one of them equals App.Framework exactly. For SQL, an empty App.SQL counts as installed;
    ''' otherwise the Wow6432Node path is read first.
    ''' </summary>
    Private Sub CheckLibraries()
        Dim sV As String
        ' FRAMEWORK
        Dim arr As New ArrayList
        Dim arrFw As String() = myRegister.QueryRegKeys(4, "SOFTWARE\Microsoft\NET Framework Setup\NDP")
        For Each Ver As String In arrFw
            If myRegister.DoesRegKeyExist(4, "SOFTWARE\Microsoft\NET Framework Setup\NDP\" & Ver & "\Client") Then
                sV = myRegister.QueryRegValue(4, "SOFTWARE\Microsoft\NET Framework Setup\NDP\" & Ver & "\Client", "Version", "")
            Else
                sV = myRegister.QueryRegValue(4, "SOFTWARE\Microsoft\NET Framework Setup\NDP\" & Ver, "Version", "")
            End If
            ' Only "major.minor" is compared, so App.Framework must be written in that
            ' three-character form.
            If sV <> "" Then arr.Add(sV.Substring(0, 3))
        Next
        For Each Ver In arr
            If Ver.ToString = App.Framework Then App.FWInstalled = True
        Next

        ' SQL
        If App.SQL = "" Then
            App.SQLInstalled = True
            Exit Sub
        End If

        sV = myRegister.QueryRegValue(4, "SOFTWARE\Wow6432Node\Microsoft\Microsoft SQL Server Compact Edition\v" & App.SQL, "Version", "")
        If sV.Length > 3 Then sV = sV.Substring(0, 3)
        App.SQLInstalled = (sV = App.SQL)
        ' On a 64-bit system, or when the first lookup did not match, the non-Wow6432Node key is
        ' read, and its result replaces the first one. For example, "3.5.8080" is cut to "3.5" and
        ' compared with App.SQL.
        If mySystem.Is64bit Or Not App.SQLInstalled Then
            sV = myRegister.QueryRegValue(4, "SOFTWARE\Microsoft\Microsoft SQL Server Compact Edition\v" & App.SQL, "Version", "")
            If sV.Length > 3 Then sV = sV.Substring(0, 3)
            App.SQLInstalled = (sV = App.SQL)
        End If
    End Sub

    ''' <summary>
    ''' Compares dot-separated parts numerically from the left and returns the first non-zero
    ''' difference, newVer minus oldVer, so a positive result means newVer is higher. Callers test
    ''' only the sign. For example, old "1.2.3" against new "1.3" gives 3-2=1. Equal leading parts
    ''' with an extra part in newVer return 1, as "1.2" against "1.2.1" does, and all parts equal
    ''' return 0.
    ''' </summary>
    Private Function CompareVersions(ByVal oldVer As String, ByVal newVer As String) As Integer

        Dim nVer() As String = Split(newVer, ".")
        Dim oVer() As String = Split(oldVer, ".")

        Dim i As Integer, compVal As Integer = 0

        For i = 0 To UBound(nVer)
            If i > UBound(oVer) Then Return 1
            compVal = CInt(nVer(i)) - CInt(oVer(i))
            If compVal <> 0 Then Exit For
        Next i
        Return compVal
    End Function

    ''' <summary>
    ''' Returns the file's FileVersion trimmed to Size parts. A file without version information
    ''' yields this installer's own sAppVersion instead.
    ''' </summary>
    Private Function GetVersion(ByVal FullFileName As String, Optional ByVal Size As Integer = 4) As String
        Dim myFileVersionInfo As System.Diagnostics.FileVersionInfo

        'Get the version information for the app.exe file
        myFileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(FullFileName)

        'Get the program version.
        If myFileVersionInfo.FileVersion Is Nothing Then
            Return mySystem.sAppVersion
        Else
            Return ShortVersion(myFileVersionInfo.FileVersion, Size)
        End If
    End Function

    Private Function ShortVersion(ByVal Version As String, ByVal Size As Integer) As String
        Do Until Version.Split(".".ToCharArray()).GetUpperBound(0) < Size
            Version = Version.Substring(0, Version.LastIndexOf("."))
        Loop
        Return Version
    End Function

#End Region

#Region " FUNKCE "
    Private Sub lblMadeBy_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles lblMadeBy.MouseDown
        Launch(Me, "http://vb.welrator.net")
        ' Marks the link as visited by turning it black.
        lblMadeBy.Foreground = Media.Brushes.Black
    End Sub

    Private Sub lblFramework_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles lblFramework.MouseDown
        Launch(Me, FWpage)
    End Sub

    Private Sub lblSQL_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles lblSQL.MouseDown
        ' Recording the click suppresses the warning dialog that entering the Folder tab would
        ' otherwise show.
        SQLwebClicked = True
        Launch(Me, SQLpage)
    End Sub

    ''' <summary>
    ''' Next only moves the tab selection, and the page itself is set up by
    ''' tabMain_SelectionChanged. On the Install tab, where RunInstall relabels it, Next closes the
    ''' window.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnNext.Click
        If tbpWelcome.IsSelected Then
            tbpFolder.IsSelected = True
        ElseIf tbpFolder.IsSelected Then
            tbpLicense.IsSelected = True
        ElseIf tbpLicense.IsSelected Then
            tbpInstall.IsSelected = True
        ElseIf tbpInstall.IsSelected Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' There is no case for the Install tab, and RunInstall disables Back there anyway.
    ''' </summary>
    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnBack.Click
        If tbpFolder.IsSelected Then
            tbpWelcome.IsSelected = True
        ElseIf tbpLicense.IsSelected Then
            tbpFolder.IsSelected = True
        End If
    End Sub


    Private Sub tabMain_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles tabMain.SelectionChanged
        ' SelectionChanged can fire while the XAML is still loading, before wMain_Loaded has
        ' created ZJShareMem, and bubbles up from the backup list, which loads no page.
        If ZJShareMem Is Nothing Or e.Source IsNot tabMain Then Exit Sub
        If IsNothing(tabMain.SelectedItem) Then Exit Sub
        ' Dispatches on the TabItem name. Selecting the Install tab starts the installation, which
        ' is possible only while tbpInstall is enabled, that is, once the license box is checked.
        Select Case CType(tabMain.SelectedItem, TabItem).Name
            Case "tbpWelcome"
                LoadWelcome()
            Case "tbpFolder"
                LoadLocation()
                ' While SQL Server Compact is missing and its link has not been clicked, entering
                ' the Folder tab shows the warning and then opens SQLpage.
                If Not App.SQLInstalled And Not SQLwebClicked Then
                    Dim w As New wpfDialog(Me, "Aplikace vyžaduje knihovny SQL Server Compact " & App.SQL & " " & If(mySystem.Is64bit, "x64", "x86") & "." & vbCrLf & vbCrLf & "Pokračujte na stránky Microsoft Download Center.", Me.Title, "varovani", "Pokračovat", "", False, False, "", 30, False)
                    w.ShowDialog()

                    Launch(Me, SQLpage)
                End If
            Case "tbpLicense"
                LoadLicence()
            Case "tbpInstall"
                RunInstall()
        End Select
    End Sub

    ''' <summary>
    ''' Leaves the Welcome and Install tabs as they are. Because Next is off and the Folder tab is
    ''' disabled, LoadWelcome keeps Next disabled too.
    ''' </summary>
    Private Sub DisableTab()
        tbpFolder.IsEnabled = False
        tbpLicense.IsEnabled = False
        btnNext.IsEnabled = False
    End Sub


    Private Sub LoadWelcome()
        btnBack.IsEnabled = False
        ' Next stays off once DisableTab has run, as it does on load for a missing archive.
        btnNext.IsEnabled = tbpFolder.IsEnabled
        ' The Install tab stays unreachable until the license is accepted.
        tbpInstall.IsEnabled = ckbLicense.IsChecked
        btnNext.Content = "Pokračovat"
        ' Both link labels get their text here, but each is shown only when its component was not
        ' found by CheckLibraries.
        lblFramework.Text = ".NET Framework " & App.Framework & " nenalezen - otevřít stránky Microsoftu"

        lblSQL.Text = "SQL Server Compact " & App.SQL & " nenalezen - otevřít stránky, Stáhnout_" & If(mySystem.Is64bit, "x64", "x86")

        lblFramework.Visibility = If(App.FWInstalled, Windows.Visibility.Collapsed, Windows.Visibility.Visible)
        lblSQL.Visibility = If(App.SQLInstalled, Windows.Visibility.Collapsed, Windows.Visibility.Visible)

        If App.FWInstalled And App.SQLInstalled Then
            lblMissing.Text = "Pokud budete chtít v budoucnu zálohovat soubory programu včetně databáze a nastavení, využijte zálohování jako jedné z voleb v odinstalaci programu."
            lblMissing.Foreground = Media.Brushes.DarkGreen
        End If

        lblWelcomeHead.Text = "Vítejte do instalace programu " & App.Name
        lblWelcomeClose.Text = App.Popis
        lblWelcomeInfo.Text = "Instalace nahraje software " & App.Name & " verze " & App.Version & " na Váš počítač. "
        lblWelcomeNote.Text = "Instalace nemůže nahradit staré soubory, pokud jsou používány. Z tohoto důvodu musíte ukončit všechny spuštěné verze instalovaného programu před pokračováním této instalace."

        ' An empty VersionInstalled gives the generic replacement text. Otherwise
        ' CompareVersions(installed, package) picks the message: 0 means the same version,
        ' positive means an upgrade, and negative blocks the install. For example, installed
        ' "2.1.5" against package "2.0" gives 0-1=-1 at the second part, which rewrites the texts
        ' and calls DisableTab.
        If App.VersionInstalled = "" Then
            lblWelcomeInfo.Text &= "Pokud máte již nainstalovanou jinou verzi tohoto programu, stará verze bude nahrazena novou."
        Else
            Dim result As Integer = CompareVersions(App.VersionInstalled, App.Version)
            If result = 0 Then
                lblWelcomeInfo.Text &= "Tuto verzi softwaru již máte ve svém počítači. Pokud nechcete přeinstalovat současnou verzi, ukončete instalaci."
            ElseIf result > 0 Then
                lblWelcomeInfo.Text &= "Stará verze " & App.VersionInstalled & " bude nahrazena novou verzí softwaru. Pokud ji nechcete nahrát, ukončete instalaci."
            ElseIf result < 0 Then

                lblWelcomeInfo.Text = "Touto starší verzí " & App.Version & " softwaru " & App.Name & vbCrLf &
                    "NEMŮŽETE nahradit novější verzi " & App.VersionInstalled & ", " & vbCrLf &
                    "kterou máte na svém počítači."
                lblWelcomeNote.Text = "Ukončete prosím instalační program."
                lblWelcomeNext.Text = "Klikněte na křížek pro ukončení instalace."
                DisableTab()
            End If
        End If

        ' App.Admin is set on load when any file must be registered, and without the administrator
        ' role the wizard stops here with instructions.
        If App.Admin Then
            If mySystem.AdminRole = False Then
                lblWelcomeStop.Visibility = Windows.Visibility.Visible
                lblWelcomeNext.Foreground = Media.Brushes.DarkRed
                lblWelcomeNext.Text = "Nemáte administrátorské oprávnění pro instalaci tohoto softwaru."
                lblWelcomeStop.Text = "Spusťte instalaci pravým klikem přes volbu Spustit jako správce."
                DisableTab()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Next is enabled here without a check, because the Folder tab can be selected only while it
    ''' is enabled. The browse button is disabled for non-administrators, whose install goes to the
    ''' per-user folder.
    ''' </summary>
    Private Sub LoadLocation()
        btnBack.IsEnabled = True
        btnNext.IsEnabled = True
        btnNext.Content = "Pokračovat"

        If mySystem.AdminRole Then
            lblAdmin.Text = "K instalaci do uživatelské složky AppData\Local, ukončete instalaci a spusťte ji bez administrátorského oprávnění."
        Else
            btnFolder.IsEnabled = False
            lblAdmin.Text = "K instalaci do složky Program Files spusťte instalaci s administrátorským oprávněním, pravým klikem na soubor přes volbu Spustit jako správce."
        End If

    End Sub

#Region " SET INSTALL PATH "
    ''' <summary>
    ''' The picker starts at Program Files and shows system folders. A selection shorter than 5
    ''' characters, such as "C:\", is refused as a drive root, and a folder that myFolder.Exist
    ''' rejects is refused as inaccessible. Otherwise the SafeName rule from load is applied, so
    ''' "D:\Apps" becomes "D:\Apps\SafeName".
    ''' </summary>
    Private Sub btnFolder_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnFolder.Click
        Dim fo As New wpfDialogFolder
        fo.Owner = Me
        fo.SystemFolders = True
        fo.UserFolders = False
        fo.SelectFolder = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
        Dim result As Nullable(Of Boolean) = fo.ShowDialog

        If result Then
            If Len(fo.SelectFolder) < 5 Then
                Dim Text As String = "Do kořenového adresáře " & fo.SelectFolder & " nemůžete instalovat. Vyberte nějakou složku v něm."
                Dim w As New wpfDialog(Nothing, Text, Me.Title, "varovani", "Zavřít", "", False, False, "", 30, False)
                w.ShowDialog()
                Exit Sub
            End If

            If Not myFolder.Exist(fo.SelectFolder, False, True) Then
                Dim Text As String = "Složka " & fo.SelectFolder & " není přístupná. Vyberte jinou."
                Dim w As New wpfDialog(Nothing, Text, Me.Title, "varovani", "Zavřít", "", False, False, "", 30, False)
                w.ShowDialog()
                Exit Sub
            End If
            InstallPath = fo.SelectFolder
            If LCase(myFolder.Name(InstallPath)) <> LCase(App.Name) And LCase(myFolder.Name(InstallPath)) <> LCase(App.SafeName) Then
                InstallPath &= "\" & App.SafeName
            End If
            txtFolder.Text = InstallPath
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Next is relabelled to install and follows the license checkbox. The EXIT message is put into
    ''' shared memory each time this tab is entered.
    ''' </summary>
    Private Sub LoadLicence()
        btnNext.IsEnabled = ckbLicense.IsChecked
        tbpInstall.IsEnabled = ckbLicense.IsChecked
        btnNext.Content = "Instalovat"
        btnBack.IsEnabled = True
        ZJShareMem.Put("ZJS:" & App.SafeName & ":EXIT") 'odhlásí připojení k aplikaci. Použití v jednoduchých, nebo nevěrohodných aplikacích.
    End Sub

    ''' <summary>
    ''' Handles both Checked and Unchecked so that Next and the Install tab follow the box in both
    ''' directions.
    ''' </summary>
    Private Sub ckbLicense_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ckbLicense.Checked, ckbLicense.Unchecked
        btnNext.IsEnabled = ckbLicense.IsChecked
        tbpInstall.IsEnabled = ckbLicense.IsChecked
    End Sub

#Region " INSTALACE "

    ''' <summary>
    ''' Locks all navigation, and Next stays disabled until RunWorkerCompleted. The checkbox values
    ''' are copied into fields here, on the UI thread, before the worker starts.
    ''' </summary>
    Private Sub RunInstall()
        btnNext.Content = "Zavřít"
        btnBack.IsEnabled = False
        btnNext.IsEnabled = False
        tbpWelcome.IsEnabled = False
        tbpFolder.IsEnabled = False
        tbpLicense.IsEnabled = False

        ' tady zpracuji výchozí nastavení před instalací
        '================================================
        bDesktop = ckbDesktop.IsChecked
        bMenu = ckbMenu.IsChecked
        bBackup = ckbBackup.IsChecked

        bgwInstall.RunWorkerAsync() 'start instalace v druhém vlákně
    End Sub

    ''' <summary>
    ''' When called from the worker thread, it re-invokes itself through Dispatcher.Invoke, which is
    ''' synchronous, so the worker waits until the label is updated.
    ''' </summary>
    Private Sub SetInto(ByVal Text As String)
        If lblInstall.Dispatcher.CheckAccess Then
            lblInstall.Text = Text
        Else
            lblInstall.Dispatcher.Invoke(New SetTextCallback(AddressOf SetInto), Text)
        End If
    End Sub

    Delegate Sub SetTextCallback(ByVal [Text] As String)

    ''' <summary>
    ''' Appends one line to the log box and scrolls to it, marshalling to the UI thread in the same
    ''' way as SetInto.
    ''' </summary>
    Private Sub AddInfo(ByVal Text As String)
        If txtInstall.Dispatcher.CheckAccess Then
            txtInstall.Text &= vbCrLf & Text
            txtInstall.ScrollToEnd()
        Else
            txtInstall.Dispatcher.Invoke(New AddTextCallback(AddressOf AddInfo), Text)
        End If
    End Sub

    Delegate Sub AddTextCallback(ByVal [Text] As String)

    ''' <summary>
    ''' The status label shows only the latest message, while the log box keeps all of them.
    ''' </summary>
    Private Sub ShowInfo(ByVal Text As String)
        SetInto(Text)
        AddInfo(Text)
    End Sub

    Private Function GetChecked(ByVal CKB As CheckBox) As Boolean
        If CKB.Dispatcher.CheckAccess Then
            Return CKB.IsChecked
        Else
            CKB.Dispatcher.Invoke(New CheckedCallback(AddressOf GetChecked), CKB)
        End If
    End Function

    Delegate Function CheckedCallback(ByVal [CKB] As CheckBox) As Boolean

    ''' <summary>
    ''' Runs on a pool thread. WorkerReportsProgress is set before Install makes its first
    ''' ReportProgress call, which would otherwise throw.
    ''' </summary>
    Private Sub bgwInstall_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwInstall.DoWork
        ShowInfo("--- ZAHÁJENÍ INSTALACE ---")
        '  ========================
        Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
        worker.WorkerReportsProgress = True 'povolení zobrazení progress bar
        Install(worker, e)
    End Sub

    ''' <summary>
    ''' ProgressChanged is raised on the UI thread, so the progress bar can be set directly.
    ''' </summary>
    Private Sub bgwInstall_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bgwInstall.ProgressChanged
        pgbInstall.Value = e.ProgressPercentage
    End Sub

    ''' <summary>
    ''' Raised on the UI thread, where any exception thrown by Install arrives as e.Error. On
    ''' success it may launch sFiles(0).Destination, which Install has rewritten to the installed
    ''' file's full path.
    ''' </summary>
    Private Sub bgwInstall_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwInstall.RunWorkerCompleted
        ZJShareMem.ResetMemory()
        If e.Error IsNot Nothing Then
            ' Install threw on the worker thread: the program is neither run nor reported installed.
            ShowInfo("--- INSTALACE SELHALA: " & e.Error.Message & " ---")
            btnNext.IsEnabled = True
            Exit Sub
        End If
        If ckbRun.IsChecked Then
            ShowInfo("Probíhá spouštění aplikace")
            Launch(Me, sFiles(0).Destination)
        End If

        ShowInfo("--- INSTALACE DOKONČENA ---")

        btnNext.IsEnabled = True
        ' Closing happens only after a successful install, because the failure branch exits before
        ' this line.
        If ckbClose.IsChecked Then Me.Close()
    End Sub

    ''' <summary>
    ''' nMax is the entry count plus 5 plus any backup files, and the steps add up to it exactly.
    ''' For example, 3 entries with 1 database and 1 settings file give nMax=2+5+2=9. The files
    ''' report 11, 22 and 33 percent, the uninstaller copy brings n to 5 (55), the backups to 6 and
    ''' 7, the registry to 8, and the shortcuts to 9, which is 100.
    ''' </summary>
    Private Sub Install(ByVal worker As BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)

        Dim nMax As Integer = UBound(sFiles) + 5 + If(bBackup, arrDatabaze.Count + arrNastaveni.Count, 0)
        Dim n As Integer

        For n = 0 To UBound(sFiles)

            If sFiles(n).OnlyRemove = False Then
                Dim AppSoubor As String = sFiles(n).Name & "." & sFiles(n).Extension
                Dim ToolPath As String = InstallPath
                ' On a system whose Number is above 4, database files go to DatabasePath. An
                ' explicit Destination overrides both choices, and Folder is then appended as a
                ' subfolder.
                If mySystem.Current.Number > 4 Then If sFiles(n).Database Then ToolPath = DatabasePath
                If sFiles(n).Destination <> "" Then ToolPath = sFiles(n).Destination
                If sFiles(n).Folder <> "" Then ToolPath &= "\" & sFiles(n).Folder 'AppPath is wrong for other users
                myFolder.Create(ToolPath)

                Dim SouborExe As String = ToolPath & "\" & AppSoubor

                ' Destination is overwritten with the full target file path, which the registry
                ' DisplayIcon, the shortcuts and the launch after install all read later.
                sFiles(n).Destination = SouborExe

                ' For a file that must be registered and already exists, CompareVersions(existing,
                ' package) above 0 means the package is newer, so the old file is unregistered
                ' before being replaced.
                If sFiles(n).Register Then
                    If myFile.Exist(SouborExe) Then
                        If CompareVersions(GetVersion(SouborExe), sFiles(n).Version) > 0 Then
                            ShowInfo("Soubor " & AppSoubor & " je odregistrováván")
                            UnRegister(SouborExe)
                        Else
                            SouborExe = "" 'stejná verze se již registrovaného nepřepisuje
                        End If
                    End If
                End If

                ShowInfo("Soubor " & AppSoubor & " je kopírován")
                Dim bCopy As Boolean = True
                ' An existing database is overwritten only if the user answers Yes; No keeps the
                ' old file and logs it as skipped.
                If sFiles(n).Database = True And myFile.Exist(SouborExe) Then
                    If MessageBox.Show("Soubor " & AppSoubor & " již existuje." & vbCrLf & "Chcete tuto databázi přepsat?", "Kopírování", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then
                        bCopy = False
                    End If

                End If
                If bCopy Then
                    ' Extraction and registration happen only when myFile.Delete returns True, so
                    ' if the old file cannot be removed, nothing is written for this entry.
                    If myFile.Delete(SouborExe, True, False) Then
                        myFile.Decompress(AppSoubor, SouborExe)
                        If sFiles(n).Register Then
                            ShowInfo("Soubor " & AppSoubor & " se registruje")
                            Register(SouborExe)
                        End If
                    End If
                Else
                    ShowInfo("Soubor " & AppSoubor & " byl vynechán")
                End If
                ' Uses n+1 because n is zero-based. The / operator divides as floating point, so
                ' 1/9*100, about 11.1, is rounded to 11 when passed as an Integer.
                worker.ReportProgress(((n + 1) / nMax) * 100)
            End If
        Next

        ShowInfo("Probíhá kopírování odinstalace")
        ' The installer copies itself into the install folder, and that copy becomes the
        ' uninstaller that UninstallString and the Start menu entry point to. An older copy is
        ' replaced, since it refuses to remove a newer version; the running file itself stays.
        myFile.Copy(InstExeFullPath, InstallPath & "\" & myFile.Name(InstExeFullPath, True), LCase(myFile.Path(InstExeFullPath)) <> LCase(InstallPath))
        ' Removes any Uninstall.exe in the install folder; UninstallString below points to the
        ' installer copy instead.
        myFile.Delete(InstallPath & "\Uninstall.exe", True, False)
        ' Counts the uninstaller copy as two steps, part of the 5 extra steps in nMax.
        n += 2
        worker.ReportProgress((n / nMax) * 100)

        If bBackup Then

            '  KOPÍROVÁNÍ DATABÁZE SQL
            '  =======================
            For Each Soubor As String In arrDatabaze
                ShowInfo("Probíhá kopírování databáze " & myFile.Name(Soubor, True))
                myFile.Copy(Soubor, DatabasePath & "\" & myFile.Name(Soubor, True), True)
                n += 1
                worker.ReportProgress((n / nMax) * 100) 'procentuální vyjádření v bgwInstall_ProgressChanged
            Next

            '  KOPÍROVÁNÍ NASTAVENÍ
            '  ====================
            For Each Soubor As String In arrNastaveni
                ShowInfo("Probíhá kopírování nastavení " & myFile.Name(Soubor, True))
                myFile.Copy(Soubor, SettingPath & "\" & myFile.Name(Soubor, True), False)
                n += 1
                worker.ReportProgress((n / nMax) * 100) 'procentuální vyjádření v bgwInstall_ProgressChanged
            Next

        End If

        '  ZÁPIS DO REJSTŘÍKU
        '  ==================
        ShowInfo("Probíhá zápis do registru")
        ' Hive 4 is used for an administrator, matching the hive read on load for InstallLocation,
        ' and hive 2 otherwise. Every value below goes under RegPathUninstall.
        Dim Hive As Integer = If(mySystem.AdminRole, 4, 2)
        myRegister.CreateValue(Hive, RegPathUninstall, "DisplayIcon", sFiles(0).Destination)
        myRegister.CreateValue(Hive, RegPathUninstall, "DisplayName", App.Name)
        myRegister.CreateValue(Hive, RegPathUninstall, "DisplayVersion", App.Version)
        myRegister.CreateValue(Hive, RegPathUninstall, "HelpLink", "http://vb.welrator.net")
        myRegister.CreateValue(Hive, RegPathUninstall, "InstallLocation", InstallPath)
        myRegister.CreateValue(Hive, RegPathUninstall, "Publisher", Company)
        ' Points at the installer copy made above, which is what uninstalls the program.
        myRegister.CreateValue(Hive, RegPathUninstall, "UninstallString", InstallPath & "\" & myFile.Name(InstExeFullPath, True))
        myRegister.CreateValue(Hive, RegPathUninstall, "UrlInfoAbout", "http://vb.welrator.net")
        myRegister.CreateValue(Hive, RegPathUninstall, "UrlUpdateInfo", "http://vb.welrator.net")
        ' Lge selects the language name stored with the uninstall entry.
        myRegister.CreateValue(Hive, RegPathUninstall, "DefaultLanguage", If(Lge, "Czech", "English"))
        n += 1
        worker.ReportProgress((n / nMax) * 100)

        '  TVORBA NABÍDKY V START MENU
        '  =============================

        If bMenu Then
            ShowInfo("Probíhá vytváření nabídky ve start menu")
            ' Each exe entry that is to be installed gets a shortcut in Programs\Company\App.Name.
            ' The first entry is named App.Name and the others use their own Name, each pointing
            ' at the Destination set in the file loop.
            Dim StartMenu As String = Environment.GetFolderPath(Environment.SpecialFolder.Programs) & "\" & Company & "\" & App.Name
            myFolder.Create(StartMenu)
            For pPos As Integer = 0 To UBound(sFiles)
                If LCase(sFiles(pPos).Extension) = "exe" And sFiles(pPos).OnlyRemove = False Then
                    Dim ShortCutName As String
                    If pPos = 0 Then
                        ShortCutName = App.Name
                    Else
                        ShortCutName = sFiles(pPos).Name
                    End If
                    CreateShortcut(StartMenu & "\" & ShortCutName & ".lnk", sFiles(pPos).Destination, App.Popis)
                End If
            Next
            'Shortcut odinstalace do nabídky start
            CreateShortcut(StartMenu & "\Odebrat " & App.Name & ".lnk", InstallPath & "\" & myFile.Name(InstExeFullPath, True), App.Popis)
        End If

        '  TVORBA SHORTCUT PLOCHA
        '  ======================
        If bDesktop Then
            ShowInfo("Probíhá vytváření odkazu na ploše")
            Dim DesktopPath As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
            ' Only the main program, sFiles(0), gets a desktop shortcut.
            CreateShortcut(DesktopPath & "\" & App.Name & ".lnk", sFiles(0).Destination, App.Popis)
        End If
        ' Menu and desktop shortcuts share one progress step, counted whether or not either was
        ' created, which brings n to nMax.
        n += 1
        worker.ReportProgress((n / nMax) * 100)

    End Sub

    ''' <summary>
    ''' Writes a .lnk file at CutCesta that targets AppCesta, with the target's folder as working
    ''' directory and the target's first icon. Popis becomes the description shown in the shortcut's
    ''' properties. Nothing is written to disk until Save is called.
    ''' </summary>
    Private Sub CreateShortcut(ByVal CutCesta As String, ByVal AppCesta As String, ByVal Popis As String)
        'popis do vlastností shortcutu klávesa F4 => RMB pro výběr Properties
        Dim psc As New ShellShortcut(CutCesta)
        With psc
            .Path = AppCesta
            .WorkingDirectory = myFolder.Path(AppCesta)
            .Arguments = ""
            .Description = Popis
            .IconPath = AppCesta
            .IconIndex = 0
            .WindowStyle = ProcessWindowStyle.Normal
            .Save()
        End With
    End Sub
#End Region

#End Region

End Class
