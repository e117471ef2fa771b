''' <summary>
''' Runs the built quaviZo.exe as a daemon under mono-service in a fresh temporary directory with
''' its own quaviZo.ini. It talks to the daemon over loopback TCP, stops it with SIGTERM and reads
''' the event log files it leaves. The pid from the lock file links starting, stopping and cleanup,
''' and a second test inspects the installer class.
''' </summary>
Public Class ServiceTests

    Private Shared Function Run(ByVal file As String, ByVal args As String, Optional ByVal eventLog As String = Nothing) As Process
        Dim info As New ProcessStartInfo(file, args) With {.UseShellExecute = False}
        ' With this variable, Mono's EventLog writes entries as files below the given directory.
        If eventLog IsNot Nothing Then info.EnvironmentVariables("MONO_EVENTLOG_TYPE") = "local:" & eventLog
        Return Process.Start(info)
    End Function

    Private Shared Function Ask(ByVal client As TcpClient, ByVal message As String) As String
        Dim data As Byte() = Text.Encoding.ASCII.GetBytes(message)
        client.GetStream().Write(data, 0, data.Length)
        ' The message is sent with no line end, and the reply is read up to the next line break.
        ' The 10-second ReceiveTimeout from Connect makes a missing reply fail instead of hang.
        Return New StreamReader(client.GetStream()).ReadLine()
    End Function

    Private Shared Function Connect(ByVal port As Integer) As TcpClient
        Dim client As New TcpClient()
        client.ReceiveTimeout = 10000
        client.Connect(IPAddress.Loopback, port)
        Return client
    End Function

    <Fact>
    Public Sub StartsAnswersEachMessageAndStopsOnSigterm()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "quaviZo-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "quaviZo.exe"), Path.Combine(dir, "quaviZo.exe"))
        ' Port 0 lets the system pick a free port, and the listener is stopped so the service can
        ' take it.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        File.WriteAllText(Path.Combine(dir, "quaviZo.ini"), "[Softwareschutz]" & vbCrLf & "ServerPort-BIM=" & port & vbCrLf)
        Dim lockFile As String = Path.Combine(dir, "service.lock")
        Dim pid As String = Nothing

        Try
            ' Only the launcher is awaited. -l names the file that receives the daemon's pid, and
            ' -d sets its working directory.
            Run("mono-service", "-l:" & lockFile & " -d:" & dir & " " & Path.Combine(dir, "quaviZo.exe"), Path.Combine(dir, "events")).WaitForExit(10000)
            Dim first As TcpClient = Nothing
            ' Retries up to 100 times, 200 ms apart (about 20 seconds), until the service accepts
            ' a connection.
            For i As Integer = 1 To 100
                Try
                    first = Connect(port)
                    Exit For
                Catch ex As SocketException
                    Threading.Thread.Sleep(200)
                End Try
            Next
            Assert.NotNull(first)
            pid = File.ReadAllText(lockFile).Trim()

            ' Repeated messages on one connection, a client that closes at once and a concurrent
            ' second client all get answers, and the first connection must still answer
            ' afterwards.
            Assert.Equal("False", Ask(first, "first"))
            Assert.Equal("False", Ask(first, "second"))
            Connect(port).Close()
            Using second As TcpClient = Connect(port)
                Assert.Equal("False", Ask(second, "other client"))
            End Using
            Assert.Equal("False", Ask(first, "after the others closed"))
            first.Close()

            Run("kill", "-TERM " & pid).WaitForExit(10000)
            ' Polls /proc for up to about 20 seconds until the process has ended.
            For i As Integer = 1 To 100
                If Not Directory.Exists("/proc/" & pid) Then Exit For
                Threading.Thread.Sleep(200)
            Next
            Assert.False(Directory.Exists("/proc/" & pid), "the service did not end on SIGTERM")
            Assert.Throws(Of SocketException)(Function() Connect(port))

            ' Joins every .log file written under events/Application.
            Dim log As String = String.Join(vbLf, Directory.GetFiles(Path.Combine(dir, "events", "Application"), "*.log").Select(Function(f) File.ReadAllText(f)))
            Assert.Contains("Source: QUALEVIA BIM Kopierschutzdienst" & vbLf & "Category: 0", log)
            Assert.Contains("Init des Thread Systems", log)
            Assert.Contains("Kopierschutzdienst läuft auf Port:" & port, log)
            Assert.Contains("Die Funktion >StopStreamServer< wird beendet", log)
            Assert.Contains("Der QUALEVIA Kopierschutzdienst wurde beendet um", log)
        Finally
            ' If an assertion failed before the pid was read, it is read here, and a still-running
            ' daemon is killed so the directory can be deleted.
            If pid Is Nothing AndAlso File.Exists(lockFile) Then pid = File.ReadAllText(lockFile).Trim()
            If pid IsNot Nothing AndAlso Directory.Exists("/proc/" & pid) Then Run("kill", "-KILL " & pid).WaitForExit(10000)
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub InstallerRegistersTheServiceUnderItsOwnName()
        ' Picks the single type in the service assembly marked RunInstaller(True).
        Dim installerType As Type = GetType(KopierschutzdienstBIM).Assembly.GetTypes().Single(
            Function(t) t.GetCustomAttributes(GetType(ComponentModel.RunInstallerAttribute), False).Cast(Of ComponentModel.RunInstallerAttribute)().Any(Function(a) a.RunInstaller))
        Dim installer As System.Configuration.Install.Installer = Activator.CreateInstance(installerType)
        Dim process As ServiceProcess.ServiceProcessInstaller = installer.Installers.OfType(Of ServiceProcess.ServiceProcessInstaller)().Single()
        Dim service As ServiceProcess.ServiceInstaller = process.Installers.OfType(Of ServiceProcess.ServiceInstaller)().Single()

        Assert.Equal(New KopierschutzdienstBIM().ServiceName, service.ServiceName)
        Assert.Equal(ServiceProcess.ServiceStartMode.Automatic, service.StartType)
        Assert.Equal(ServiceProcess.ServiceAccount.LocalService, process.Account)
    End Sub

End Class
