Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Media.Imaging

Public Class wpfDialog
    ''' <summary>
    ''' Shows Text with Windows' own icon for Icon "chyba" (error) or "varovani" (warning). Button1
    ''' closes the dialog; a second button shows only when Button2 is not "". Owner Nothing gives a
    ''' dialog with no owner. The further arguments that the callers pass (False, False, "", 30,
    ''' False) switch on nothing here.
    ''' </summary>
    Public Sub New(ByVal Owner As Window, ByVal Text As String, ByVal Title As String, ByVal Icon As String, ByVal Button1 As String, ByVal Button2 As String, ByVal ParamArray Unused() As Object)
        InitializeComponent()
        Me.Owner = Owner
        If Owner Is Nothing Then WindowStartupLocation = WindowStartupLocation.CenterScreen
        Me.Title = Title
        lblText.Text = Text
        Select Case Icon
            Case "chyba" : imgIcon.Source = Imaging.CreateBitmapSourceFromHIcon(Drawing.SystemIcons.Error.Handle, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions)
            Case "varovani" : imgIcon.Source = Imaging.CreateBitmapSourceFromHIcon(Drawing.SystemIcons.Warning.Handle, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions)
            Case Else : imgIcon.Visibility = Visibility.Collapsed
        End Select
        btnFirst.Content = Button1
        btnSecond.Content = Button2
        If Button2 = "" Then btnSecond.Visibility = Visibility.Collapsed
    End Sub

    Private Sub btnFirst_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnFirst.Click
        DialogResult = True
    End Sub
End Class
