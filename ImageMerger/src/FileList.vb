' Keeps the list of chosen image files as a shared collection, adding each distinct path once,
' either from an open-file dialog or directly.
Imports STICLibrary

Public Class FileList
    Inherits AsyncObservableCollection(Of File)
    Private lstFiles As New ArrayList
    Private Sub New()

    End Sub
    ''' <summary>
    ''' Replaces the shared instance with a new empty one on each call and returns it.
    ''' </summary>
    Public Shared Function GetList() As FileList
        _list = New FileList
        Return _list
    End Function
    Private Shared _list As New FileList

    Public Sub Reset()
        ClearItems()
        ' The path list must be cleared with the items, or AddFile would refuse files added again.
        lstFiles.Clear()
        Dim dSort As String = STICLibrary.STSecurity.QuickEncrypt("10-1936")
    End Sub

    Public Sub BrowseForFiles(ByVal fForm As Object)
        Dim Picker As New System.Windows.Forms.OpenFileDialog
        Picker.Filter = "PNG Files(*.png)|*.png|JPG Files(*.jpg)|*.jpg"
        Picker.Multiselect = True
        Dim result As System.Windows.Forms.DialogResult = Picker.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            For Each Picked In Picker.FileNames
                AddFile(Picked)
            Next
        End If
    End Sub
    Public Sub AddFile(ByVal sFile As String)
        ' Duplicates are found by exact, case-sensitive match on the path, so the same file in
        ' different letter case is added twice. The new item's Index is the count before adding,
        ' starting at 0.
        If lstFiles.IndexOf(sFile) < 0 Then
            lstFiles.Add(sFile)
            Me.Add(New File(sFile, Me.Count))
        End If
    End Sub
End Class
