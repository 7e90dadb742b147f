''' <summary>
''' The program: its start window and styles are in Application.xaml.
''' </summary>
Class Application
End Class
