Imports System.IO.Compression
Imports System.Windows
''' <summary>
''' Files: the installer's helpers for the files it unpacks, copies and removes.
''' </summary>
Public Module myFile
    Public Function Exist(ByVal FileName As String) As Boolean
        Return IO.File.Exists(FileName)
    End Function

    ''' <summary>
    ''' The folder that holds the file.
    ''' </summary>
    Public Function Path(ByVal FileName As String) As String
        Return IO.Path.GetDirectoryName(FileName)
    End Function

    Public Function Name(ByVal FileName As String, ByVal WithExtension As Boolean) As String
        Return If(WithExtension, IO.Path.GetFileName(FileName), IO.Path.GetFileNameWithoutExtension(FileName))
    End Function

    ''' <summary>
    ''' Removes the file; True when it is gone afterwards, also when it never was. A file that can't
    ''' be removed, or an empty name, gives False and no message. Every caller passes True, False
    ''' for Silent and ToRecycleBin; the file is always removed outright.
    ''' </summary>
    Public Function Delete(ByVal FileName As String, ByVal Silent As Boolean, ByVal ToRecycleBin As Boolean) As Boolean
        Try
            IO.File.Delete(FileName)
        Catch ex As Exception
        End Try
        Return FileName <> "" AndAlso Not IO.File.Exists(FileName)
    End Function

    ''' <summary>
    ''' Copies the file, creating the target folder as needed; an existing target stays unless
    ''' Overwrite.
    ''' </summary>
    Public Sub Copy(ByVal Source As String, ByVal Target As String, ByVal Overwrite As Boolean)
        If IO.File.Exists(Target) And Not Overwrite Then Exit Sub
        myFolder.Create(Path(Target))
        IO.File.Copy(Source, Target, True)
    End Sub

    ''' <summary>
    ''' Writes to Target the file packed in the installer's resource FileName & ".zip".
    ''' </summary>
    Public Sub Decompress(ByVal FileName As String, ByVal Target As String)
        Using Zip As New ZipArchive(GetType(myFile).Assembly.GetManifestResourceStream(GetType(myFile), FileName & ".zip")),
              Packed As IO.Stream = Zip.Entries(0).Open, Unpacked As IO.Stream = IO.File.Create(Target)
            Packed.CopyTo(Unpacked)
        End Using
    End Sub

    ''' <summary>
    ''' Opens a web page, a folder or a program through the shell; says so when it can't.
    ''' </summary>
    Public Sub Launch(ByVal Owner As Window, ByVal Target As String)
        Try
            Process.Start(Target)
        Catch ex As Exception
            Dim w As New wpfDialog(Owner, "Nelze otevřít " & Target & NR & ex.Message, "Chyba", "chyba", "Zavřít", "", False, False, "", 30, False)
            w.ShowDialog()
        End Try
    End Sub
End Module
