''' <summary>
''' Folders: the installer's helpers for the folders it creates, searches and removes.
''' </summary>
Public Module myFolder
    ''' <summary>
    ''' The folder exists and, when Readable, its content can be read. Every caller passes False
    ''' for Create; a missing folder is never created here.
    ''' </summary>
    Public Function Exist(ByVal Folder As String, ByVal Create As Boolean, ByVal Readable As Boolean) As Boolean
        Try
            If Readable Then IO.Directory.GetFileSystemEntries(Folder)
            Return IO.Directory.Exists(Folder)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The last part of the folder's path.
    ''' </summary>
    Public Function Name(ByVal Folder As String) As String
        Return IO.Path.GetFileName(Folder)
    End Function

    ''' <summary>
    ''' The folder that holds the file.
    ''' </summary>
    Public Function Path(ByVal FileName As String) As String
        Return myFile.Path(FileName)
    End Function

    ''' <summary>
    ''' Creates the folder with its missing parents; an existing one is fine.
    ''' </summary>
    Public Sub Create(ByVal Folder As String)
        IO.Directory.CreateDirectory(Folder)
    End Sub

    ''' <summary>
    ''' Removes the folder, with all it holds when WithContent, else only when it is empty; True
    ''' when it is gone. Every caller passes True for Silent: nothing is ever shown.
    ''' </summary>
    Public Function Delete(ByVal Folder As String, ByVal Silent As Boolean, ByVal WithContent As Boolean) As Boolean
        Try
            IO.Directory.Delete(Folder, WithContent)
        Catch ex As Exception
        End Try
        Return Not IO.Directory.Exists(Folder)
    End Function

    ''' <summary>
    ''' Full paths of the files in the folder (and below it when SubFolders) that match one of the
    ''' Filter's ";"-separated names or patterns, e.g. "hanyu.xml;*.sxml"; empty when none or no
    ''' folder. Every caller passes "" for Exclude: nothing is left out.
    ''' </summary>
    Public Function GetFiles(ByVal Folder As String, ByVal SubFolders As Boolean, ByVal Filter As String, ByVal Exclude As String) As String()
        If Not IO.Directory.Exists(Folder) Then Return New String() {}
        Dim Depth As IO.SearchOption = If(SubFolders, IO.SearchOption.AllDirectories, IO.SearchOption.TopDirectoryOnly)
        Return Filter.Split(";"c).SelectMany(Function(Pattern) IO.Directory.GetFiles(Folder, Pattern, Depth)).Distinct.ToArray
    End Function
End Module
