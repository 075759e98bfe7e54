Imports System.Security.Principal
''' <summary>
''' What the installer knows of the machine and of itself, read once when it is created.
''' </summary>
Public Class clsSystem
    ''' <summary>
    ''' Major version of the .NET runtime the installer runs on.
    ''' </summary>
    Public ReadOnly Framework As Integer = Environment.Version.Major
    ''' <summary>
    ''' The installer's own version, e.g. "1.0.0.0".
    ''' </summary>
    Public ReadOnly sAppVersion As String = Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
    ''' <summary>
    ''' The installer runs elevated, as an administrator.
    ''' </summary>
    Public ReadOnly AdminRole As Boolean = New WindowsPrincipal(WindowsIdentity.GetCurrent).IsInRole(WindowsBuiltInRole.Administrator)
    Public ReadOnly Is64bit As Boolean = Environment.Is64BitOperatingSystem
    Public ReadOnly Current As New clsWindows

    ''' <summary>
    ''' The running Windows.
    ''' </summary>
    Public Class clsWindows
        ''' <summary>
        ''' The Windows major version.
        ''' </summary>
        Public ReadOnly Number As Integer = Environment.OSVersion.Version.Major
    End Class
End Class
