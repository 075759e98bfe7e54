Imports System.Windows
Imports System.Windows.Forms
Imports System.Windows.Interop
''' <summary>
''' Picks a folder through Windows' folder browser: from the computer's drives when
''' SystemFolders, from the desktop when UserFolders.
''' </summary>
Public Class wpfDialogFolder
    Public Owner As Window
    Public SystemFolders As Boolean
    Public UserFolders As Boolean
    ''' <summary>
    ''' Where the browser starts; after ShowDialog gave True, the folder chosen.
    ''' </summary>
    Public SelectFolder As String

    Public Function ShowDialog() As Boolean?
        Using Browser As New FolderBrowserDialog
            If SystemFolders Then Browser.RootFolder = Environment.SpecialFolder.MyComputer
            If UserFolders Then Browser.RootFolder = Environment.SpecialFolder.Desktop
            Browser.SelectedPath = SelectFolder
            Dim OwnerWindow As New NativeWindow
            OwnerWindow.AssignHandle(New WindowInteropHelper(Owner).Handle)
            Try
                If Browser.ShowDialog(OwnerWindow) <> DialogResult.OK Then Return False
            Finally
                OwnerWindow.ReleaseHandle()
            End Try
            SelectFolder = Browser.SelectedPath
            Return True
        End Using
    End Function
End Class
