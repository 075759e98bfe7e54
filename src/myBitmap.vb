Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Public Module myBitmap
    ''' <summary>
    ''' The image that a relative pack URI names, e.g. "/InstStrewnTea;component/pics/StrewnTea.ico".
    ''' </summary>
    Public Function UriToImageSource(ByVal Source As Uri) As ImageSource
        Return New BitmapImage(Source)
    End Function
End Module
