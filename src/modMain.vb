' Holds the installer's shared state: path and registry constants, the running executable's path,
' and the App and sFiles globals that LoadSetting fills for one chosen application. A caller picks
' an application by its short name. LoadSetting then replaces sFiles with that application's file
' list and copies the main executable's version into App.Version, so code that reads App or sFiles
' must run after it. The two structures describe a single file entry and the application as a
' whole. Fields that LoadSetting does not assign keep their default values.
Imports System.Diagnostics
Imports System.Reflection
Friend Module modMain
    'OBECNÉ
    Public ProductName As String = "StrewnTea"
    Public Const NR As String = vbNewLine, Email As String = "mailto:author@mail.example", VBpage As String = "http://vb.author.example", Company As String = "norlalor"
    ''' <summary>
    ''' The data and settings folders are built once, when the module starts, from the current
    ''' user's Documents and roaming AppData folders with the Company constant appended as a
    ''' subfolder, so changing Company moves both folders.
    ''' </summary>
    Public RegPathUninstall As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall", DatabasePath As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\" & Company, SettingPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & Company
    Public Const RegPathRun As String = "Software\Microsoft\Windows\CurrentVersion\Run"
    ''' <summary>
    ''' InstExeFullPath comes from the version info of the executing assembly's file, which gives
    ''' the full path of the running executable. Like the other initializers, it is computed once
    ''' when the module is first used.
    ''' </summary>
    Public Lge As Boolean = True, InstallPath As String, mySystem As New clsSystem, InstExeFullPath As String = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileName
    Public ZJShareMem As SharedMemory
    Public Const FWpage As String = "http://www.microsoft.com/cs-cz/download/details.aspx?id=17851", SQLpage As String = "http://www.microsoft.com/cs-cz/download/details.aspx?id=30709"
    Public Const PasswordMail As String = "MAIL_PASSWORD_PLACEHOLDER"
    ''' <summary>
    ''' sFiles stays Nothing until LoadSetting matches a name. App is a structure, so any copy of it
    ''' taken elsewhere does not see later changes made here.
    ''' </summary>
    Public sFiles() As myAppFiles, App As myAppSetting
#Region "Data"
    ''' <summary>
    ''' Fills App and sFiles for the application whose short name exactly matches a Case label. The
    ''' comparison is case-sensitive under the default Option Compare Binary. An unmatched name
    ''' changes neither global, so the previous application's data stays in place.
    ''' </summary>
    Public Sub LoadSetting(ByVal AppName As String)
        Select Case AppName
            Case "Kalendar"
                With App
                    .Name = "Kalendář"
                    .SafeName = "Kalendar"
                    .Popis = "ta nejlepší náhrada za papírový"
                    .Framework = "4.0"
                    .SQL = ""
                End With
                ' ReDim without Preserve discards any earlier list and allocates indexes 0 to the
                ' bound, here four entries. Every field not assigned below keeps its default, so
                ' OnlyRemove and Database read False and Version reads Nothing unless they are
                ' set.
                ReDim sFiles(3)
                With sFiles(0)
                    .Name = "Kalendar"
                    .Extension = "exe"
                    .Version = "3.4.5"
                    .Size = 830
                End With
                With sFiles(1)
                    .Name = "KalendarDat"
                    .Extension = "xml"
                    ' Data entries like this one get OnlyRemove and no Version or Size, unlike the
                    ' executable and library entries, which carry both.
                    .OnlyRemove = True
                    .Database = True
                End With
                With sFiles(2)
                    .Name = "KalendarSet"
                    .Extension = "xml"
                    .OnlyRemove = True
                End With
                With sFiles(3)
                    .Name = "Microsoft.Win32.TaskScheduler"
                    .Extension = "dll"
                    .Version = "2.3.4"
                    .Size = 220
                End With
            Case "STARTzjs"
                With App
                    .Name = "STARTzjs"
                    .SafeName = AppName
                    .Popis = "lepší START menu s mnoha možnostmi"
                    .Framework = "4.0"
                    .SQL = ""
                End With
                ReDim sFiles(4)
                With sFiles(0)
                    .Name = "STARTzjs"
                    .Extension = "exe"
                    .Version = "5.3.5"
                    .Size = 1725
                End With
                With sFiles(1)
                    .Name = "options"
                    .Extension = "xml"
                    .OnlyRemove = True
                End With
                With sFiles(2)
                    ' Name here is a literal asterisk rather than a real file name, so any code
                    ' that joins Name and Extension into a path gets "*.sxml".
                    .Name = "*"
                    .Extension = "sxml"
                    .OnlyRemove = True
                    .Database = True
                End With
                With sFiles(3)
                    .Name = "logs"
                    .Extension = "xml"
                    .OnlyRemove = True
                End With
                With sFiles(4)
                    .Name = "ClearTemp"
                    .Extension = "exe"
                    .Version = "1.0.3"
                    .Size = 35
                End With
            Case "StrewnTea"
                With App
                    .Name = "Strewn Tea"
                    .SafeName = AppName
                    .Popis = "zkoušení čínských slovíček"
                    .Framework = "4.0"
                    .SQL = ""
                End With
                ReDim sFiles(1)
                With sFiles(0)
                    .Name = "StrewnTea"
                    .Extension = "exe"
                    .Version = "1.2.2"
                    .Size = 411
                End With
                With sFiles(1)
                    .Name = "hanyu"
                    .Extension = "xml"
                    ' This is the only data entry explicitly marked not OnlyRemove and given a
                    ' Size. Assigning False changes nothing after ReDim, since that is already the
                    ' default.
                    .OnlyRemove = False
                    .Database = True
                    .Size = 100
                End With
            Case "Zaruky"
                With App
                    .Name = "Záruky"
                    .SafeName = AppName
                    .Popis = "správce věcí v záruce"
                    .Framework = "4.0"
                    ' Only this case sets SQL to a version; every other case leaves it blank.
                    .SQL = "4.0"
                End With
                ReDim sFiles(3)
                With sFiles(0)
                    .Name = "Zaruky"
                    .Extension = "exe"
                    .Version = "4.1.5"
                    .Size = 1120
                End With
                With sFiles(1)
                    .Name = "zaruky"
                    .Extension = "sdf"
                    .OnlyRemove = True
                    .Database = True
                End With
                With sFiles(2)
                    .Name = "ZarukySet"
                    .Extension = "xml"
                    .OnlyRemove = True
                End With
                With sFiles(3)
                    .Name = "Microsoft.Win32.TaskScheduler"
                    .Extension = "dll"
                    .Version = "2.3.4"
                    .Size = 220
                End With
            Case "MusicEncyclopedia"
                With App
                    .Name = "Hudební Encyklopedie"
                    .SafeName = AppName
                    .Popis = "obsahuje: Bjork, KoRn, System Of A Down"
                    .Framework = "4.0"
                    .SQL = ""
                End With
                ReDim sFiles(4)
                With sFiles(0)
                    .Name = "Encyclopedia"
                    .Extension = "exe"
                    .Version = "4.1.5"
                    .Size = 670
                End With
                With sFiles(1)
                    .Name = "Bjork"
                    .Extension = "hes"
                    ' These entries set Database without OnlyRemove, which sets them apart from
                    ' the entry at index 4, which has both flags.
                    .Database = True
                End With
                With sFiles(2)
                    .Name = "KoRn"
                    .Extension = "hes"
                    .Database = True
                End With
                With sFiles(3)
                    .Name = "SOAD"
                    .Extension = "hes"
                    .Database = True
                End With
                With sFiles(4)
                    .Name = "*"
                    .Extension = "hes"
                    .Database = True
                    .OnlyRemove = True
                End With
            Case "MP3Loader"
                With App
                    .Name = "MP3 Loader"
                    .SafeName = AppName
                    .Popis = "synchronizátoru hudby pro přenosné přehrávače"
                    .Framework = "4.0"
                    .SQL = ""
                End With
                ReDim sFiles(2)
                With sFiles(0)
                    .Name = "MP3Loader"
                    .Extension = "exe"
                    .Version = "3.4.0"
                    .Size = 670
                End With
                With sFiles(1)
                    .Name = "MP3Loader"
                    .Extension = "xml"
                    .OnlyRemove = True
                End With
                With sFiles(2)
                    .Name = "MP3LoaderDisk"
                    .Extension = "xml"
                    .OnlyRemove = True
                End With
        End Select
        ' Every case puts the main executable at index 0 with a Version, so App.Version mirrors
        ' it; for example, the third case yields "1.2.2". The check covers only the state before
        ' any name has matched. If an earlier call matched and the current name does not, the old
        ' index 0 version is copied again.
        If sFiles IsNot Nothing Then App.Version = sFiles(0).Version
    End Sub
    ''' <summary>
    ''' Describes one file the installer handles. Folder, Destination and Register are never set in
    ''' this module, so here they stay Nothing or False.
    ''' </summary>
    Public Structure myAppFiles
        Dim Name As String
        Dim Extension As String
        Dim Version As String
        Dim Size As Long
        Dim Folder As String
        Dim Destination As String
        Dim OnlyRemove As Boolean
        Dim Database As Boolean
        Dim Register As Boolean
    End Structure
    ''' <summary>
    ''' Describes the selected application. LoadSetting sets the descriptive fields and Version,
    ''' while VersionInstalled, FWInstalled, SQLInstalled and Admin are not set in this module.
    ''' </summary>
    Public Structure myAppSetting
        Dim Name As String
        Dim SafeName As String
        Dim Version As String
        Dim VersionInstalled As String
        Dim Popis As String
        Dim Framework As String
        Dim SQL As String
        Dim FWInstalled As Boolean
        Dim SQLInstalled As Boolean
        Dim Admin As Boolean
    End Structure
#End Region
End Module
