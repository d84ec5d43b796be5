''' <summary>Runs Uninstall.exe as its users do, with msiexec's stand-in on PATH and Mono's registry
''' in the test's own folder.</summary>
Public Class UninstallTests
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "uninstall-" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' Runs Uninstall.exe under mono with the switch as its single argument, and fails unless it
    ''' exits with 0 within 60 s. The stubs folder, five levels above the output folder, comes first
    ''' on the colon-separated PATH, so its msiexec is the one found. Mono keeps its registry under
    ''' Dir.
    ''' </summary>
    Private Sub Start(ByVal switch As String)
        Directory.CreateDirectory(Dir)
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Uninstall.exe")
        Dim info As New Diagnostics.ProcessStartInfo("mono", """" & exe & """ " & switch) With {.UseShellExecute = False}
        Dim stubs As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/bin"))
        info.EnvironmentVariables("PATH") = stubs & ":" & Environment.GetEnvironmentVariable("PATH")
        info.EnvironmentVariables("MSIEXEC_LOG") = Path.Combine(Dir, "msiexec.log")
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = Dir
        Using p As Diagnostics.Process = Diagnostics.Process.Start(info)
            Assert.True(p.WaitForExit(60000))
            Assert.Equal(0, p.ExitCode)
        End Using
    End Sub

    <Fact>
    Public Sub ProductCodeReachesMsiexec()
        Start("{8D2A-1F}")
        Dim log As String = Path.Combine(Dir, "msiexec.log")
        ' Polls for up to 5 s (50 × 100 ms) in case the log is written after Uninstall.exe has
        ' exited.
        For i As Integer = 1 To 50
            If File.Exists(log) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal("/i {8D2A-1F}", File.ReadAllText(log).Trim())
    End Sub

    <Fact>
    Public Sub InstallationDateIsStoredEncodedOnceOnly()
        Start("/SetInstallationDate")
        Dim file As String = Path.Combine(Dir, "LocalMachine/software/selravex technologies/selravex for .net/values.xml")
        Dim first As String = IO.File.ReadAllText(file)
        Assert.Contains("name=""InstallationDate""", first)
        ' Today's date in plain yyyy-MM-dd form must not appear in the stored value.
        Assert.DoesNotContain(Now.ToString("yyyy-MM-dd"), first)
        ' A second run must leave the file unchanged, so an existing date is not written again.
        Start("/SetInstallationDate")
        Assert.Equal(first, IO.File.ReadAllText(file))
    End Sub
    ''' <summary>Its kernel32 and COM steps are not on this machine; the start ends normally and
    ''' writes nothing.</summary>
    <Fact>
    Public Sub GacSwitchRunsToItsEnd()
        Start("/GAC")
        ' GetFiles looks only at the top level of Dir, so folders created below it are not
        ' counted.
        Assert.Empty(Directory.GetFiles(Dir))
    End Sub
End Class
