Imports System.IO
Imports System.Threading

' The built service as mono-service runs it, on one folder, with its event log written as files.
Public Class PokrenutServis
    Implements IDisposable

    Private ReadOnly dnevnik As String = NoviFolder()
    Private ReadOnly servis As Process

    Public Sub New(ByVal folder As String)
        Dim info As New ProcessStartInfo("mono-service", "--no-daemon -l:" & dnevnik & "lock lorneTraEDIngen.exe " & folder)
        info.UseShellExecute = False
        info.WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory
        info.EnvironmentVariables("MONO_EVENTLOG_TYPE") = "local:" & dnevnik
        servis = Process.Start(info)
    End Sub

    Public Shared Function NoviFolder() As String
        Dim put As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(put)
        Return put
    End Function

    ' Polls for at most 20 s; the service itself waits 2 s on start and 1 s on each request.
    Public Shared Function Dok(ByVal uslov As Func(Of Boolean)) As Boolean
        Dim rok As DateTime = DateTime.Now.AddSeconds(20)
        Do
            If uslov() Then Return True
            Thread.Sleep(100)
        Loop While DateTime.Now <= rok
        Return uslov()
    End Function

    ' True once the event log holds koliko entries with this id whose text holds poruka.
    Public Function ImaUnos(ByVal id As Integer, ByVal poruka As String, Optional ByVal koliko As Integer = 1) As Boolean
        Return Dok(Function() Directory.GetFiles(dnevnik, "*.log", SearchOption.AllDirectories).Count(
            Function(f)
                Dim unos As String = File.ReadAllText(f)
                Return unos.StartsWith("InstanceID: " & id & vbLf) AndAlso unos.Contains(poruka)
            End Function) >= koliko)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        servis.Kill()
        servis.WaitForExit()
    End Sub

End Class
