Public Module myString
    ''' <summary>
    ''' The text of the installer's embedded resource Name, e.g. the licence "standard".
    ''' </summary>
    Public Function FromEmbeddedResource(ByVal Name As String) As String
        Using Reader As New IO.StreamReader(GetType(myString).Assembly.GetManifestResourceStream(GetType(myString), Name))
            Return Reader.ReadToEnd
        End Using
    End Function
End Module
