Namespace Shortcut
    ''' <summary>
    ''' A .lnk shortcut, written through the Windows shell (Windows only).
    ''' </summary>
    Public Class ShellShortcut
        Private ReadOnly LinkFile As String
        ''' <summary>
        ''' The target the shortcut opens.
        ''' </summary>
        Public Path As String
        Public WorkingDirectory As String
        Public Arguments As String
        Public Description As String
        Public IconPath As String
        Public IconIndex As Integer
        Public WindowStyle As ProcessWindowStyle

        Public Sub New(ByVal LinkFile As String)
            Me.LinkFile = LinkFile
        End Sub

        Public Sub Save()
            Dim Link As Object = CreateObject("WScript.Shell").CreateShortcut(LinkFile)
            Link.TargetPath = Path
            Link.WorkingDirectory = WorkingDirectory
            Link.Arguments = Arguments
            Link.Description = Description
            Link.IconLocation = IconPath & "," & IconIndex
            ' The shell knows 1 normal, 3 maximized and 7 minimized windows.
            Link.WindowStyle = If(WindowStyle = ProcessWindowStyle.Maximized, 3, If(WindowStyle = ProcessWindowStyle.Minimized, 7, 1))
            Link.Save()
        End Sub
    End Class
End Namespace
