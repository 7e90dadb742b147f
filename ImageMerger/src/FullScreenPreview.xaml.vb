Imports System.Windows
Imports System.Windows.Input
Imports STICLibrary

''' <summary>
''' A preview window that closes on the first key release, left press on the image, left button
''' release anywhere, or click of the close button, whichever comes first.
''' </summary>
Public NotInheritable Class FullScreenPreview
    'Private values
    Private isClosing As Boolean = False

    'Public values

    'Constructor / Destructor
    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Private Sub window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Takes keyboard focus on load so the first key press closes the window without a prior
        ' click.
        Me.Focus()
    End Sub
    'Public subs/functions
    Public Sub CloseWindow()
        Try
            ' The flag is set before Close so any input handler that fires while the window is
            ' closing skips a second call; any exception from Close is swallowed.
            isClosing = True
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub
    Public Sub setSource(ByVal source As String)
        ' The path goes straight to STImage.LoadImage, and its result replaces whatever image was
        ' shown before.
        imgPreview.Source = STImage.LoadImage(source, False, True)
    End Sub

    'Private subs/functions
    Private Sub cmdClose_Click(sender As Object, e As RoutedEventArgs) Handles cmdClose.Click
        If isClosing = False Then Me.CloseWindow()
    End Sub
    Private Sub imgPreview_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles imgPreview.MouseLeftButtonDown
        If isClosing = False Then Me.CloseWindow()
    End Sub
    Private Sub window_KeyUp(sender As Object, e As Input.KeyEventArgs) Handles window.KeyUp
        If isClosing = False Then Me.CloseWindow()
    End Sub
    Private Sub window_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles window.MouseLeftButtonUp
        If isClosing = False Then Me.CloseWindow()
    End Sub

End Class
