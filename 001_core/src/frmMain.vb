Public Class frmMain
    Private info As String = ""

    Public Sub New()
        InitializeComponent()
        AddHandler Me.Load, AddressOf frmMain_Load
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub lblWebsite_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblWebsite.LinkClicked
        System.Diagnostics.Process.Start(lblWebsite.Text & "/update")
    End Sub

    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
        ' The updater's output and errors go to NUL, so its failures are never seen here.
        System.Diagnostics.Process.Start("CMD", "/c motorhome.exe " & Me.info & ">NUL 2>NUL")
        ' End then exits the whole application, not only this form.
        Me.Close()
        End
    End Sub
End Class
