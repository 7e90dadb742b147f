' Stand-in for this program's hidden string table. It decodes nothing: it returns the number it
' is given as text.
Public NotInheritable Class n
    Public Shared Function bn(ByVal id As Integer) As String
        Return id.ToString()
    End Function
End Class
