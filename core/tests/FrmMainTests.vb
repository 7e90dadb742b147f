''' <summary>
''' Runs the update dialog in a child mono process, which starts this test assembly with the given
''' release arguments and a FORM_ACTION, then checks what the child prints and which logs appear.
''' SetUp gives each test a fresh temporary work folder, the MOTORHOME_LOG and BROWSER_LOG paths
''' point into it, and TearDown deletes it with its contents. RunDialog returns the child's standard
''' output followed by its standard error. WaitForLog polls for a log that may be written after the
''' child has already exited.
''' </summary>
<TestFixture>
Public Class FrmMainTests
    Private work As String

    <SetUp>
    Public Sub MakeWorkFolder()
        work = Path.Combine(Path.GetTempPath(), "coretests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(work)
    End Sub

    <TearDown>
    Public Sub RemoveWorkFolder()
        Directory.Delete(work, True)
    End Sub

    ''' <summary>Runs the dialog in a child process with stubs/ first on PATH; returns its output.</summary>
    Private Function RunDialog(ByVal action As String, ByVal ParamArray args As String()) As String
        Dim stubs As String = FindStubs()
        ' The test assembly itself is the program started, so its entry point drives the dialog.
        Dim psi As New ProcessStartInfo("mono", """" & GetType(FrmMainTests).Assembly.Location & """ " & String.Join(" ", args))
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        ' Mono's process log names each program or address it is asked to start.
        psi.EnvironmentVariables("MONO_LOG_LEVEL") = "debug"
        psi.EnvironmentVariables("MONO_LOG_MASK") = "io-layer-process"
        ' stubs comes first on PATH, so programs the dialog starts by bare name are found there
        ' before any real ones.
        psi.EnvironmentVariables("PATH") = stubs & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH")
        psi.EnvironmentVariables("FORM_ACTION") = action
        psi.EnvironmentVariables("MOTORHOME_LOG") = Path.Combine(work, "motorhome.log")
        psi.EnvironmentVariables("BROWSER_LOG") = Path.Combine(work, "browser.log")
        Using p As Process = Process.Start(psi)
            ' Standard error is read in the background while standard output is read to its end,
            ' so the child cannot block on a full error pipe.
            Dim errors = p.StandardError.ReadToEndAsync()
            Dim output As String = p.StandardOutput.ReadToEnd() & errors.Result
            ' The child is waited for only after both streams have ended, with a limit of 60
            ' seconds.
            Assert.IsTrue(p.WaitForExit(60000), "the dialog did not end")
            Return output
        End Using
    End Function

    Private Shared Function FindStubs() As String
        Dim d As New DirectoryInfo(TestContext.CurrentContext.TestDirectory)
        ' Walks up from the test folder to the nearest ancestor holding stubs; if none has it,
        ' Parent becomes Nothing and the loop throws.
        Do Until Directory.Exists(Path.Combine(d.FullName, "stubs"))
            d = d.Parent
        Loop
        Return Path.Combine(d.FullName, "stubs")
    End Function

    Private Function WaitForLog(ByVal name As String) As String
        Dim file As String = Path.Combine(work, name)
        ' The updater is started through CMD and the dialog does not wait for it, so its log can
        ' appear late; this polls every 100 ms for up to 30 seconds.
        Dim until As DateTime = DateTime.Now.AddSeconds(30)
        Do Until IO.File.Exists(file) OrElse DateTime.Now > until
            Threading.Thread.Sleep(100)
        Loop
        Assert.IsTrue(IO.File.Exists(file), name & " was not written")
        Return IO.File.ReadAllText(file).Trim()
    End Function

    <Test>
    Public Sub ShowsTheReleasesAndWebsiteItIsStartedWith()
        Dim output As String = RunDialog("close", "1.0", "2.0", "http://localhost:8000")
        StringAssert.Contains("Label2=Updating from release 1.0", output)
        StringAssert.Contains("Label1=new release available: 2.0", output)
        StringAssert.Contains("Website=http://localhost:8000", output)
    End Sub

    <Test>
    Public Sub KeepsItsTextsWhenStartedWithNoArguments()
        Dim output As String = RunDialog("close")
        ' Carriage returns are dropped so either line ending passes, and the line feed right after
        ' "release" shows that nothing was appended to the label.
        StringAssert.Contains("Label2=Updating from release" & vbLf, output.Replace(vbCr, ""))
        StringAssert.Contains("Website=[website unavailable defined]", output)
    End Sub

    ''' <summary>
    ''' Mono 6.8 never reaches its xdg-open fallback for an address (its shell execute gives up
    ''' first), so the address that Process.Start was handed is read from Mono's process log.
    ''' </summary>
    <Test>
    Public Sub TheLinkOpensTheUpdatePage()
        Dim output As String = RunDialog("link", "1.0", "2.0", "http://localhost:8000")
        ' The trailing line feed shows that exactly "/update" was added to the website address.
        StringAssert.Contains("Couldn't find executable http://localhost:8000/update" & vbLf, output)
    End Sub

    <Test>
    Public Sub UpdateNowHandsTheInfoToTheUpdaterAndEnds()
        Dim output As String = RunDialog("update", "1.0", "2.0", "http://localhost:8000")
        ' End in the update handler stops the process before FormDriver can print "exited".
        StringAssert.DoesNotContain("exited", output)
        ' The updater must receive every argument joined by single spaces, as frmMain keeps them
        ' in its info field.
        Assert.AreEqual("1.0 2.0 http://localhost:8000", WaitForLog("motorhome.log"))
    End Sub

    <Test>
    Public Sub CloseClosesTheDialog()
        Dim output As String = RunDialog("close", "1.0", "2.0", "http://localhost:8000")
        ' "closed" comes from the FormClosed handler, and "exited" is printed once the entry point
        ' returns.
        StringAssert.Contains("closed", output)
        StringAssert.Contains("exited", output)
    End Sub
End Class
