Imports System.IO
Imports Xunit

Public Class lorneTraEDIngenTests

    <Fact>
    Public Sub StartWatchesTheFolderGivenOrLogsThatItIsMissing()
        Dim folder As String = PokrenutServis.NoviFolder()
        Using servis As New PokrenutServis(folder)
            ' Entry 1000 must hold "pokrenuo", a CRLF, then the watched folder; ImaUnos polls for
            ' up to 20 s.
            Assert.True(servis.ImaUnos(1000, "pokrenuo" & vbCrLf & folder))
        End Using

        ' A subfolder that was never created gives entry 101 instead of a watch.
        Using servis As New PokrenutServis(folder & "nema/")
            Assert.True(servis.ImaUnos(101, "nema MyDocuments foldera"))
        End Using
    End Sub

    <Fact>
    Public Sub RequestRunsNgBatAndDeletesNgenisiOrIsRefused()
        Dim folder As String = PokrenutServis.NoviFolder()
        Dim program As String = PokrenutServis.NoviFolder()
        Dim ngenisi As String = folder & "ngenisi.txt"
        ' NG.bat is a shell script here that only writes a "ran" marker in the program folder,
        ' which shows that the service ran it.
        File.WriteAllText(program & "NG.bat", "#!/bin/sh" & vbLf & "echo ran > " & program & "ran" & vbLf)
        Process.Start("chmod", "+x " & program & "NG.bat").WaitForExit()

        Using servis As New PokrenutServis(folder)
            Assert.True(servis.ImaUnos(1000, folder))
            ' the watcher is made just after entry 1000 and gives no sign of its own
            Threading.Thread.Sleep(500)

            ' A full request has the program folder on the first line and the platform on the
            ' second; success means the marker appears and ngenisi.txt is removed.
            File.WriteAllText(ngenisi, program & vbLf & "Microsoft Windows x64" & vbLf)
            Assert.True(PokrenutServis.Dok(Function() File.Exists(program & "ran") AndAlso Not File.Exists(ngenisi)))
            Assert.True(servis.ImaUnos(100, "Dosao fajl"))

            File.Delete(program & "ran")
            ' With only one line, entry 103 is expected and there is no run, which the missing
            ' marker confirms.
            File.WriteAllText(ngenisi, program & vbLf)
            Assert.True(servis.ImaUnos(103, "Nema LineWin puta ili verzije"))
            Assert.False(File.Exists(program & "ran"))

            File.Delete(ngenisi)
            ' The folder named here has no NG.bat, which gives entry 114.
            File.WriteAllText(ngenisi, folder & vbLf & "Microsoft Windows x64" & vbLf)
            Assert.True(servis.ImaUnos(114, "Ne postoji NG.bat"))

            ' a file gone before the service reads it is refused like one without its lines
            File.Delete(ngenisi)
            File.WriteAllText(ngenisi, program & vbLf & "Microsoft Windows x64" & vbLf)
            File.Delete(ngenisi)
            Assert.True(servis.ImaUnos(103, "Nema LineWin puta ili verzije", 2))
        End Using
    End Sub

End Class
