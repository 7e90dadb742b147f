''' <summary>
''' Shows an update notice built from the command-line arguments, then either opens the website's
''' update page or passes the same arguments on to motorhome.exe and exits. The load handler fills
''' the labels and keeps the joined arguments in info, which the update button reuses.
''' </summary>
Public Class frmMain
    Private info As String = ""

    Public Sub New()
        InitializeComponent()
        AddHandler Me.Load, AddressOf frmMain_Load
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Started as: core.exe <current release> <new release> <website>
        Dim args = My.Application.CommandLineArgs
        ' The arguments are joined with single spaces and no added quoting. With no arguments,
        ' info stays empty and the labels keep their designer text.
        Me.info = String.Join(" ", args)
        If args.Count > 0 Then Label2.Text &= " " & args(0)
        If args.Count > 1 Then Label1.Text &= " " & args(1)
        If args.Count > 2 Then lblWebsite.Text = args(2)
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub lblWebsite_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblWebsite.LinkClicked
        ' The browser opens the website text with /update appended.
        System.Diagnostics.Process.Start(lblWebsite.Text & "/update")
    End Sub

    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
        ' Going through CMD /c lets the redirections discard both output streams. Process.Start
        ' does not wait, so End exits while motorhome.exe keeps running.
        System.Diagnostics.Process.Start("CMD", "/c motorhome.exe " & Me.info & ">NUL 2>NUL")
        Me.Close()
        End
    End Sub
End Class
