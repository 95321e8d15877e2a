Imports Xunit

Public Class ProjectInstallerTests

    <Fact>
    Public Sub InstallutilRunsTheProjectInstaller()
        ' Runs installutil from the mono 4.5 directory against the built service assembly, which
        ' is named relative to the working directory.
        Dim info As New ProcessStartInfo("mono", "/usr/lib/mono/4.5/installutil.exe lorneTraEDIngen.exe")
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory

        Using installutil As Process = Process.Start(info)
            ' All output is read before WaitForExit, so a full output pipe cannot stall the child
            ' process.
            Dim izlaz As String = installutil.StandardOutput.ReadToEnd()
            installutil.WaitForExit()
            Assert.Equal(0, installutil.ExitCode)
            ' installutil lists the phases only when it finds an installer with RunInstaller(True)
            Assert.Contains("OnBeforeInstall", izlaz)
            Assert.Contains("OnCommitted", izlaz)
        End Using
    End Sub

End Class
