Public NotInheritable Class AppPaths
    ''' <summary>
    ''' The path of a file beside the program.
    ''' </summary>
    Public Shared Function Resolve(ByVal name As String) As String
        Return System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name)
    End Function
End Class
