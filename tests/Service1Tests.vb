<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Run with MONO_IOMAP=all, so that Service1's backslashed settings path is the same file here.
Public Class Service1Tests
    Implements IDisposable

    ''' <summary>
    ''' Dispose deletes the settings file after every test, so each test starts without settings
    ''' unless it writes its own with WriteSettings.
    ''' </summary>
    Private ReadOnly SettingsFolder As String = Environment.SystemDirectory & "\H1T5_7\ENG"
    Private ReadOnly SettingsFile As String = SettingsFolder & "\MainVars.lts7"
    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so each test gets its own random
    ''' event folder, which Dispose removes along with its contents.
    ''' </summary>
    Private ReadOnly EventFolder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly Service As Service1

    Public Sub New()
        ' Mono's local event log: each test reads only its own entries.
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & EventFolder)
        Service = New Service1
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The service is disposed before its files are removed.
        Service.Dispose()
        If File.Exists(SettingsFile) Then File.Delete(SettingsFile)
        If Directory.Exists(EventFolder) Then Directory.Delete(EventFolder, True)
    End Sub

    Private Sub WriteSettings(ParamArray lines() As String)
        Directory.CreateDirectory(SettingsFolder)
        File.WriteAllLines(SettingsFile, lines)
    End Sub

    ' The host's calls, which are protected in ServiceBase.
    Private Sub CallHost(name As String, ParamArray args() As Object)
        ' GetMethod with Instance and NonPublic finds the protected host methods such as OnStart
        ' and OnStop, and Invoke passes args as their parameters.
        GetType(ServiceBase).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Service, args)
    End Sub

    Private Sub Tick()
        ' Binds OnTimedEvent on this service by name to a TimerCallback and calls it once with a
        ' null state, as one timer tick would.
        DirectCast([Delegate].CreateDelegate(GetType(TimerCallback), Service, "OnTimedEvent"), TimerCallback)(Nothing)
    End Sub

    Private Function Logged() As String()
        Using log As New EventLog("Application")
            ' Entries is a non-generic collection, so Cast is needed before Select.
            Return log.Entries.Cast(Of EventLogEntry)().Select(Function(e) e.Message).ToArray()
        End Using
    End Function

    <Fact>
    Public Sub Start_WithoutSettingsFile_LogsThatItIsMissing()
        If File.Exists(SettingsFile) Then File.Delete(SettingsFile)

        ' The empty String() is wrapped in an Object() so it reaches OnStart as its single
        ' argument; passed bare, it would be taken as the whole ParamArray and no argument would
        ' be passed.
        CallHost("OnStart", New Object() {New String() {}})

        ' Comparing with a one-element array also checks that nothing else was logged.
        Assert.Equal({"The Local Time Sync service cannot locate the system variables file."}, Logged())
    End Sub

    <Theory>
    <InlineData("^TimeInterval~60000|^RegCode~XXXX", "Did not recognize the computer name.")>
    <InlineData("^CompName~localhost|^RegCode~XXXX", "The time interval is not set correctly.")>
    <InlineData("^CompName~localhost|^TimeInterval~60000", "The registration code is not valid.")>
    <InlineData("^CompName~localhost|^TimeInterval~60000|^RegCode~XXXX-XXXX", "The registration code is not valid.")>
    <InlineData("^CompName~localhost|^TimeInterval~60000|^RegCode~XXXX-XXXX-XXXX-XXXX-XXXX-XXXX", "The registration code is not valid.")>
    <InlineData("^CompName~localhost|^TimeInterval~60000|^RegCode~ZAZX-P05V-PV1X-G0W9-J577-0YPF", "The registration code is not valid.")>
    Public Sub Start_WithSettingsThatFailTheCheck_LogsTheReason(settings As String, reason As String)
        ' The test requires that this file not exist before the service starts.
        Assert.False(File.Exists(Environment.SystemDirectory & "\m4yt2_uu2.txt"))
        ' Each "|" separates one line of the file, so "^CompName~localhost|^RegCode~XXXX" writes
        ' two lines.
        WriteSettings(settings.Split("|"c))

        CallHost("OnStart", New Object() {New String() {}})

        Assert.Equal({"The Local Time Sync service failed - " & reason & " - Please reinstall the service."}, Logged())
    End Sub

    <Fact>
    Public Sub Stop_LogsThatTheServiceStopped()
        CallHost("OnStop")

        Assert.Equal({"The Local Time Sync service has been stopped."}, Logged())
    End Sub

    <Fact>
    Public Sub Tick_SetsTheClockToTheServersTime()
        ' This machine's smbd (stubs/smb.conf) is the server, so its time is this clock's.
        Service.myCompName = "localhost"

        Tick()

        Assert.Equal({"The Local Time Sync service has updated the local time."}, Logged())
        ' Allows five seconds either side of the present time.
        Assert.InRange(Clock.TimeOfDay, Date.Now.AddSeconds(-5), Date.Now.AddSeconds(5))
    End Sub

    <Fact>
    Public Sub Tick_WhenNoServerAnswers_LogsTheErrorAndKeepsThePresentTime()
        ' A server on this machine that takes the call and never answers; dropped after 2 s.
        Dim silent As New TcpListener(IPAddress.Parse("127.0.0.2"), 445)
        silent.Start()
        ' The continuation is not awaited, so the listener stops two seconds later whether or not
        ' the tick has finished.
        Task.Delay(2000).ContinueWith(Sub(t) silent.Stop())
        Service.myCompName = "127.0.0.2"

        Tick()

        Assert.Equal({"ERROR: Local Time Sync service - Error retrieving time..."}, Logged())
        ' The clock must read within the last second before this assertion.
        Assert.InRange(Clock.TimeOfDay, Date.Now.AddSeconds(-1), Date.Now)
    End Sub
End Class
