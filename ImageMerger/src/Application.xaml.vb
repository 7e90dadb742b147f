' The controls' templates are in Themes/Generic.xaml.
<Assembly: System.Windows.ThemeInfo(System.Windows.ResourceDictionaryLocation.None, System.Windows.ResourceDictionaryLocation.SourceAssembly)>

''' <summary>
''' The program: its start window and styles are in Application.xaml.
''' </summary>
Class Application
End Class
