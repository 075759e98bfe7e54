Imports Xunit

''' <summary>
''' xUnit builds a new instance for each test, so every test gets its own random folder under the
''' temp path, made in the constructor and removed with all its content in Dispose.
''' </summary>
Public Class FilesTests
    Implements IDisposable
    Private ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetRandomFileName)

    Public Sub New()
        IO.Directory.CreateDirectory(Folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' Writes Text into Name below the test folder, creating any subfolders the name holds, e.g.
    ''' "sub\c.sxml", and returns the full path so tests can compare it with what the helpers
    ''' return.
    ''' </summary>
    Private Function MakeFile(ByVal Name As String, Optional ByVal Text As String = "") As String
        Dim FileName As String = IO.Path.Combine(Folder, Name)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(FileName))
        IO.File.WriteAllText(FileName, Text)
        Return FileName
    End Function

    <Fact>
    Public Sub GetFilesMatchesNamesAndPatternsDirectlyInFolder()
        ' Only these three match "hanyu.xml;*.sxml" at the top level: options.xml fits neither
        ' part, and sub\c.sxml lies below the folder, which a search with SubFolders False must
        ' skip.
        Dim Expected() As String = {MakeFile("hanyu.xml"), MakeFile("a.sxml"), MakeFile("b.sxml")}
        MakeFile("options.xml")
        MakeFile(IO.Path.Combine("sub", "c.sxml"))
        Dim Found() As String = myFolder.GetFiles(Folder, False, "hanyu.xml;*.sxml", "")
        ' Both sides are sorted because GetFiles lists results per Filter part, and
        ' Directory.GetFiles promises no order.
        Assert.Equal(Expected.OrderBy(Function(f) f), Found.OrderBy(Function(f) f))
        Assert.Empty(myFolder.GetFiles(IO.Path.Combine(Folder, "missing"), False, "hanyu.xml", ""))
    End Sub

    <Fact>
    Public Sub DeleteIsTrueOnceTheFileIsGone()
        ' A path with no file counts as removed, since Delete checks only that nothing exists
        ' there afterwards.
        Assert.True(myFile.Delete(IO.Path.Combine(Folder, "missing.exe"), True, False))
        ' Install empties the path of a registered file that it keeps; nothing is unpacked then.
        Assert.False(myFile.Delete("", True, False))
        Dim FileName As String = MakeFile("StrewnTea.exe")
        Assert.True(myFile.Delete(FileName, True, False))
        Assert.False(IO.File.Exists(FileName))
    End Sub

    <Fact>
    Public Sub CopyKeepsTargetUnlessOverwriteAndCreatesFolder()
        Dim Source As String = MakeFile("new.xml", "new")
        Dim Target As String = MakeFile("old.xml", "old")
        ' Without Overwrite the existing target keeps its "old" text; the next call with Overwrite
        ' replaces it.
        myFile.Copy(Source, Target, False)
        Assert.Equal("old", IO.File.ReadAllText(Target))
        myFile.Copy(Source, Target, True)
        Assert.Equal("new", IO.File.ReadAllText(Target))
        ' Neither folder level exists yet, so Copy has to create both before it copies.
        Dim Restored As String = IO.Path.Combine(Folder, "norlalor", "deep", "new.xml")
        myFile.Copy(Source, Restored, False)
        Assert.Equal("new", IO.File.ReadAllText(Restored))
    End Sub

    <Fact>
    Public Sub FolderDeleteAndExist()
        ' The folder holds a subfolder with a file, so a delete without content throws inside
        ' Delete, which then returns False and leaves the folder readable.
        Dim Company As String = IO.Path.Combine(Folder, "norlalor")
        MakeFile(IO.Path.Combine("norlalor", "Other", "other.lnk"))
        ' Without content, a folder that still holds another product stays.
        Assert.False(myFolder.Delete(Company, True, False))
        Assert.True(myFolder.Exist(Company, False, True))
        Assert.True(myFolder.Delete(Company, True, True))
        Assert.False(myFolder.Exist(Company, False, True))
        ' An empty folder goes without content.
        IO.Directory.CreateDirectory(Company)
        Assert.True(myFolder.Delete(Company, True, False))
    End Sub
End Class
