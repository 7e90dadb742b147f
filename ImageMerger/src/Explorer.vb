Public NotInheritable Class Explorer
    ''' <summary>
    ''' Opens the folder that holds the given files in the file manager.
    ''' </summary>
    Public Shared Sub OpenFolderOf(ByVal files As ArrayList)
        If files Is Nothing OrElse files.Count = 0 Then Exit Sub
        Process.Start(System.IO.Path.GetDirectoryName(CStr(files(0))))
    End Sub
End Class
