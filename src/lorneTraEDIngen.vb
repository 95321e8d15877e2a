Imports System.ServiceProcess
Imports System.IO
Imports System.Security.Permissions
Imports Microsoft.Win32
Imports System.Threading

Public Class lorneTraEDIngen

    ''' <summary>
    ''' Declared WithEvents so that fswIn_Created is wired up through Handles. It stays Nothing when
    ''' the folder is missing at start, and then no events are raised.
    ''' </summary>
    Dim WithEvents fswIn As FileSystemWatcher
    Dim dir_provjere As DirectoryInfo
    ''' <summary>
    ''' This folder is watched, and ngenisi.txt is read from and deleted in it. Paths are built by
    ''' plain concatenation, so the value, including one passed in args(0), needs a trailing
    ''' backslash.
    ''' </summary>
    Dim cijeliPut As String = "C:\Temp\"

    ''' <summary>
    ''' Its signature matches BeginNgenisanje, so that method can run through BeginInvoke on a
    ''' thread-pool thread.
    ''' </summary>
    Private Delegate Sub ExecuteNGENDelegat(ByVal tacnoImeFajla As String)

    Protected Overrides Sub OnStart(ByVal args() As String)

        AutoLog = False
        If args.Length > 0 Then cijeliPut = args(0)
        ' Busy-waits about two seconds in 1 ms sleeps before logging and setting up the watcher. A
        ' file created during this wait raises no event.
        Dim neki_cekanje As DateTime = DateAdd(DateInterval.Second, 2, DateTime.Now)
        Do
            Thread.Sleep(1)
        Loop While DateTime.Now <= neki_cekanje

        EventLog.WriteEntry(My.Application.Info.AssemblyName, "pokrenuo" & vbCrLf & cijeliPut, EventLogEntryType.Information, 1000)

        dir_provjere = New DirectoryInfo(cijeliPut)

        If dir_provjere.Exists = True Then
            fswIn = New FileSystemWatcher
            fswIn.Path = cijeliPut
            fswIn.IncludeSubdirectories = False
            ' Only the Created event is handled, so overwriting an existing ngenisi.txt starts
            ' nothing.
            fswIn.EnableRaisingEvents = True
            fswIn.Filter = "ngenisi.txt"
        Else
            ' logaj
            EventLog.WriteEntry(My.Application.Info.AssemblyName, "Skoro da je nemoguće ali nema MyDocuments foldera!", EventLogEntryType.Error, 101)
        End If

    End Sub

    Protected Overrides Sub OnStop()

    End Sub

#Region "Watcher dio"

    Private Sub fswIn_Created(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles fswIn.Created
        ' Waits about one second so the writer can finish before the file is read.
        Dim neki_cekanje As DateTime = DateAdd(DateInterval.Second, 1, DateTime.Now)
        Do
            Thread.Sleep(1)
        Loop While DateTime.Now <= neki_cekanje

        Dim x64Radi As Boolean = False

        EventLog.WriteEntry(My.Application.Info.AssemblyName, "Dosao fajl", EventLogEntryType.Information, 100)

        Dim bajtovi() As Byte
        Try
            bajtovi = File.ReadAllBytes(cijeliPut & "ngenisi.txt")
        Catch ex As Exception
            ' Any read failure becomes an empty stream. ReadLine then returns Nothing for both
            ' lines.
            bajtovi = New Byte() {}
        End Try

        Dim vezanKaMemylu As New MemoryStream(bajtovi)
        vezanKaMemylu.Position = 0
        Dim citacFajla As New StreamReader(vezanKaMemylu)

        Dim linijaSaPutanjom As String = ""
        Dim linijaSaVerzijomOS As String = ""

        Try
            linijaSaPutanjom = citacFajla.ReadLine
            linijaSaVerzijomOS = citacFajla.ReadLine

        Catch ex As Exception
            linijaSaPutanjom = ""
            linijaSaVerzijomOS = ""
        End Try

        ' VB string comparison treats Nothing as equal to "". A file with fewer than two lines, or
        ' an empty line, ends in the event 103 branch and is never deleted.
        If linijaSaPutanjom <> "" AndAlso linijaSaVerzijomOS <> "" Then

            If Not citacFajla Is Nothing Then
                citacFajla.Close()
                citacFajla.Dispose()
            End If

            If Not vezanKaMemylu Is Nothing Then
                vezanKaMemylu.Dispose()
            End If

            ' The match is case-sensitive, so "X64" does not count.
            If linijaSaVerzijomOS.Contains("x64") Then
                x64Radi = True
            End If

            ' The first line is a directory prefix: "D:\App\" gives "D:\App\NG.bat". Without a
            ' trailing backslash, the file name is joined onto the folder name.
            Dim punoIme As String = linijaSaPutanjom & "NG.bat"

            If File.Exists(punoIme) Then
                PokreniNgenProces(punoIme)
            Else
                EventLog.WriteEntry(My.Application.Info.AssemblyName, "Ne postoji NG.bat", EventLogEntryType.Information, 114)
            End If
        Else
            EventLog.WriteEntry(My.Application.Info.AssemblyName, "Nema LineWin puta ili verzije ", EventLogEntryType.Information, 103)
        End If

    End Sub

#End Region

    Friend Function VerzijaOSa() As String
        Dim verzijaOS As String = String.Empty
        ' This reflects the bitness of the running process, not of the OS. A 32-bit process gives
        ' an empty string.
        If IntPtr.Size = 8 Then
            verzijaOS = "x64"
        ElseIf IntPtr.Size = 4 Then
            verzijaOS = String.Empty
        End If
        Return verzijaOS
    End Function

    Private Sub PokreniNgenProces(ByVal tacnoImeFajla As String)

        Dim pokStvar As New ExecuteNGENDelegat(AddressOf BeginNgenisanje)
        ' Returns at once. NgenisanjeCallback runs after BeginNgenisanje finishes, with the
        ' delegate passed as state.
        pokStvar.BeginInvoke(tacnoImeFajla, AddressOf NgenisanjeCallback, pokStvar)

    End Sub

    Private Sub BeginNgenisanje(ByVal tacnoImeFajla As String)

        Dim begNgen As New Process()
        begNgen.StartInfo.FileName = tacnoImeFajla

        ' Major version 6 and above requests elevation through the runas verb, which works only
        ' with UseShellExecute set to True.
        If System.Environment.OSVersion.Version.Major >= 6 Then begNgen.StartInfo.Verb = "runas"

        begNgen.StartInfo.UseShellExecute = True
        begNgen.StartInfo.CreateNoWindow = True
        begNgen.StartInfo.WindowStyle = ProcessWindowStyle.Hidden

        Try
            If (begNgen.Start()) Then
                ' Blocks the worker thread until the batch exits, so the callback's deletion comes
                ' only after the batch ends or fails to start.
                begNgen.WaitForExit()
            End If
        Catch ex As Exception
            EventLog.WriteEntry(My.Application.Info.AssemblyName, "nesto nece Ngen" & ex.ToString, EventLogEntryType.Information, 110)
        Finally
            begNgen.Dispose()
        End Try

    End Sub

    Private Sub NgenisanjeCallback(ByVal rezultat As IAsyncResult)
        ' Deleting the trigger file lets a later drop of the same name raise Created again. A
        ' failed delete is logged and not retried.
        If File.Exists(cijeliPut & "ngenisi.txt") = True Then
            Try
                File.Delete(cijeliPut & "ngenisi.txt")
            Catch ex As Exception
                EventLog.WriteEntry(My.Application.Info.AssemblyName, "Ne moze se obrisati fajl ngenisi.txt!", EventLogEntryType.Error, 103)
            End Try
        End If
    End Sub

End Class
