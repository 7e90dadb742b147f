' Stand-in for the outside library STICApplicationLibrary, which can't be had here. There is no
' registration service: the copy is never registered, and nothing here registers it.
Namespace STICApplicationLibrary

    Public NotInheritable Class STRegistration_x_
        Public Shared Function IsRegistered() As Boolean
            Return False
        End Function

        Public Shared Sub ShowRegistration(ByVal owner As System.Windows.Window)
            System.Windows.MessageBox.Show(owner, "Registration is not to be had here.", "Registration")
        End Sub
    End Class

End Namespace
