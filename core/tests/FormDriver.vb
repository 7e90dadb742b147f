''' <summary>
''' Test helper: starts core.exe's own entry point with the given arguments in this process and,
''' once the dialog shows, prints its texts and does what FORM_ACTION says (close, link, update).
''' </summary>
Public Module FormDriver
    ''' <summary>
    ''' Application.Idle fires again and again, so this flag makes the dialog be read and acted on
    ''' only once.
    ''' </summary>
    Private done As Boolean

    Public Sub Main(ByVal args As String())
        AddHandler Application.Idle, AddressOf OnIdle
        ' The entry point runs the dialog's message loop and returns only when that loop ends, so
        ' "exited" is printed after the dialog closes, unless End stops the process first.
        GetType(core.frmMain).Assembly.EntryPoint.Invoke(Nothing, New Object() {args})
        Console.WriteLine("exited")
    End Sub

    Private Sub OnIdle(ByVal sender As Object, ByVal e As EventArgs)
        ' Skip idle passes until the first form exists and is visible, so its labels already hold
        ' the texts set in Load.
        If done OrElse Application.OpenForms.Count = 0 OrElse Not Application.OpenForms(0).Visible Then Return
        done = True
        Dim f As Form = Application.OpenForms(0)
        AddHandler f.FormClosed, Sub() Console.WriteLine("closed")
        Console.WriteLine("Label2=" & f.Controls("Label2").Text)
        Console.WriteLine("Label1=" & f.Controls("Label1").Text)
        Console.WriteLine("Website=" & f.Controls("lblWebsite").Text)
        Console.Out.Flush()
        Select Case Environment.GetEnvironmentVariable("FORM_ACTION")
            Case "link"
                Dim link = CType(f.Controls("lblWebsite"), LinkLabel)
                Try
                    ' OnLinkClicked is not public, so reflection raises LinkClicked as a real
                    ' click would; an exception from the handler arrives wrapped in
                    ' TargetInvocationException.
                    GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                        .Invoke(link, New Object() {New LinkLabelLinkClickedEventArgs(link.Links(0))})
                Catch ex As Reflection.TargetInvocationException
                    Console.WriteLine("link failed: " & ex.InnerException.Message)
                End Try
                ' The link handler leaves the dialog open, so it is closed here to end the message
                ' loop.
                f.Close()
            Case "update"
                CType(f.Controls("cmdUpdate"), Button).PerformClick()
            Case Else
                CType(f.Controls("cmdClose"), Button).PerformClick()
        End Select
    End Sub
End Module
