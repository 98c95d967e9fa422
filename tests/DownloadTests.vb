Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Threading
Imports Xunit

' The jobs through the stand-in update server that tests/run.sh starts and reaches by http_proxy;
' each test fills the builds folder that the server answers from as it needs.
Public Class DownloadTests

    Private Const FirstServer As String = "https://www.valvivo.vendor-b.example/valvivo10000/"
    Private Const SecondServer As String = "https://www.valvivo.vendor-a.example/valvivo10000/"
    Private ReadOnly Builds As String = Environment.GetEnvironmentVariable("TORVEREN_BUILDS")
    ''' <summary>
    ''' The file copied in as every build, so a finished download can be compared with it byte for
    ''' byte.
    ''' </summary>
    Private ReadOnly App As String = Environment.GetEnvironmentVariable("TORVEREN_APP")
    Private ReadOnly Exe As String = Path.Combine(GetAppPath(), ExeFile)
    ''' <summary>
    ''' Valvivo appends a line here when it is started; RunProgram deletes it first, so an absent
    ''' file means nothing was started during that run.
    ''' </summary>
    Private ReadOnly StartedLog As String = Path.Combine(GetAppPath(), "started.log")

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this empties the builds folder and resets the
    ''' shared module state (chosen server, test flag and NetStatus) that an earlier test may have
    ''' changed.
    ''' </summary>
    Public Sub New()
        For Each build As String In Directory.GetFiles(Builds)
            File.Delete(build)
        Next
        _domain_kb = FirstServer
        gTestFlag = False
        NetStatus = 0
    End Sub

    ''' <summary>
    ''' Age is in hours before now; the server picks the newest build by last write time, so
    ''' AddBuild("1.0.0", 2) and then AddBuild("1.1.0", 1) make 1.1.0 the newest.
    ''' </summary>
    Private Sub AddBuild(name As String, age As Integer)
        File.Copy(App, Path.Combine(Builds, name))
        File.SetLastWriteTimeUtc(Path.Combine(Builds, name), DateTime.UtcNow.AddHours(-age))
    End Sub

    ' Runs work with http_proxy pointing at another proxy, as the program reads it.
    Private Sub ThroughProxy(proxy As String, work As Action)
        Dim plain As String = Environment.GetEnvironmentVariable("http_proxy")
        Environment.SetEnvironmentVariable("http_proxy", proxy)
        ' DefaultWebProxy is rebuilt after each change of the variable so that new requests go
        ' through the proxy now named.
        WebRequest.DefaultWebProxy = WebRequest.GetSystemWebProxy()
        Try
            work()
        Finally
            Environment.SetEnvironmentVariable("http_proxy", plain)
            WebRequest.DefaultWebProxy = WebRequest.GetSystemWebProxy()
            ' Credentials a test has set are cleared as well, so they cannot carry over into later
            ' tests.
            ProxyUser = ""
            ProxyPass = ""
        End Try
    End Sub

    Private Function Posts() As Integer
        Return File.ReadAllLines(Environment.GetEnvironmentVariable("TORVEREN_SERVER_LOG")).Count(Function(line) line.Contains("get_new_exe.php"))
    End Function

    ' Runs TorveRen.exe as a user starts it, answers its message box with OK, and waits for the
    ' application that it starts.
    Private Sub RunProgram(ParamArray args As String())
        ' The log is removed first so only a start during this run counts; then, for up to 120
        ' waits of 500 ms (60 s in all), each wait that ends with the program still running is
        ' followed by a Return key sent to the window named exactly TorveRen.
        File.Delete(StartedLog)
        Dim program As Process = Process.Start(New ProcessStartInfo("mono", Path.Combine(GetAppPath(), "TorveRen.exe") & " " & String.Join(" ", args)) With {.UseShellExecute = False})
        For tries As Integer = 1 To 120
            If program.WaitForExit(500) Then Exit For
            Process.Start(New ProcessStartInfo("xdotool", "search --name ^TorveRen$ windowfocus sleep 0.3 key Return") With {.UseShellExecute = False}).WaitForExit()
        Next
        Assert.True(program.HasExited)
        ' The application runs apart from TorveRen, so its log may appear after TorveRen has
        ' exited; this waits up to 40 × 250 ms (10 s) and leaves the verdict to the caller, which
        ' may expect no log at all.
        For tries As Integer = 1 To 40
            If File.Exists(StartedLog) Then Exit For
            Thread.Sleep(250)
        Next
    End Sub

    <Fact>
    Public Sub CheckWebConnectFindsTheFirstServer()
        ' The chosen server is cleared so that the assertion on it shows what checkWebConnect set,
        ' not what the constructor left.
        _domain_kb = ""
        Assert.Equal(0, New Form1().checkWebConnect())
        Assert.Equal(FirstServer, _domain_kb)
    End Sub

    <Fact>
    Public Sub CheckWebConnectFailsWhenNoServerAnswers()
        ' The test expects that no check gets through a proxy at port 1 of loopback, and that
        ' checkWebConnect then returns -1.
        ThroughProxy("http://127.0.0.1:1", Sub() Assert.Equal(-1, New Form1().checkWebConnect()))
    End Sub

    <Fact>
    Public Sub ProxyCredentialsFromTheDialogReachTheServer()
        AddBuild("1.0.0", 1)
        ' Through the proxy that asks for credentials, the test expects status 2 and the second
        ' server to be chosen without them, and then, once ProxyUser and ProxyPass are set as the
        ' dialog would set them, the build URL on that server.
        ThroughProxy(Environment.GetEnvironmentVariable("TORVEREN_AUTH_PROXY"),
            Sub()
                _domain_kb = ""
                NetStatus = New Form1().checkWebConnect()
                Assert.Equal(2, NetStatus)
                Assert.Equal(SecondServer, _domain_kb)
                ProxyUser = "tester"
                ProxyPass = "secret"
                Dim pPath As String = ""
                Assert.True(getNewProgramFilePath({"TorveRen.exe"}, pPath))
                Assert.Equal(SecondServer & "1.0.0", pPath)
            End Sub)
    End Sub

    <Fact>
    Public Sub GetsTheNewestBuildOrTheNamedOne()
        AddBuild("1.0.0", 2)
        AddBuild("1.1.0", 1)
        Dim pPath As String = ""
        ' 1.1.0 is one hour old and 1.0.0 two, so with no version the newest build, 1.1.0, comes
        ' back.
        Assert.True(getNewProgramFilePath({"TorveRen.exe"}, pPath))
        Assert.Equal(FirstServer & "1.1.0", pPath)
        Assert.True(getNewProgramFilePath({"TorveRen.exe", "v=1.0.0"}, pPath))
        Assert.Equal(FirstServer & "1.0.0", pPath)
        ' "v=1.0.0" names a build; "x" lacks the v= prefix that the server looks for, so it gets
        ' the newest build again.
        Assert.True(getNewProgramFilePath({"TorveRen.exe", "x"}, pPath))
        Assert.Equal(FirstServer & "1.1.0", pPath)
    End Sub

    <Fact>
    Public Sub AsyncPostReportsAFailedPostAsAJsonError()
        Dim failed As New TaskCompletionSource(Of String)
        Dim com As New JsonMdl.HttpJsonCommunication()
        AddHandler com.JsonError, Sub(message, reply) failed.TrySetResult(message)
        com.doPostAsync("missing", New JsonMdl.ActionData(), FirstServer & "missing.php")
        Assert.True(failed.Task.Wait(10000))
        Assert.Contains("404", failed.Task.Result)
    End Sub

    <Fact>
    Public Sub TestModeAsksTheTestServer()
        AddBuild("1.0.0", 1)
        gTestFlag = True
        Dim pPath As String = ""
        ' With gTestFlag set and the TST argument, the URL must name the service-one host, which
        ' shows that this host was the one asked.
        Assert.True(getNewProgramFilePath({"TorveRen.exe", "TST"}, pPath))
        Assert.Equal("https://www.service-one.example/valvivo10000/1.0.0", pPath)
    End Sub

    <Fact>
    Public Sub AsksAgainWhileABuildIsBeingWritten()
        AddBuild("1.0.0", 1)
        ' While a .part file is in the folder, the server answers not ready; the call runs on
        ' another task so that this thread can watch it ask again.
        File.WriteAllText(Path.Combine(Builds, "1.1.0.part"), "")
        Dim asked As Integer = Posts()
        Dim pPath As String = ""
        Dim result As Task(Of Boolean) = Task.Run(Function() getNewProgramFilePath({"TorveRen.exe"}, pPath))
        ' The loop waits up to 200 × 50 ms (10 s) for at least two more POSTs; once the .part file
        ' is gone, the next answer names 1.0.0, the only build left.
        For tries As Integer = 1 To 200
            If Posts() >= asked + 2 Then Exit For
            Thread.Sleep(50)
        Next
        File.Delete(Path.Combine(Builds, "1.1.0.part"))
        Assert.True(result.Result)
        Assert.Equal(FirstServer & "1.0.0", pPath)
    End Sub

    <Fact>
    Public Sub ReturnsFalseWithTheServersMessageWhenThereIsNoBuild()
        Dim pPath As String = ""
        ' The builds folder is empty here; for v=9.9.9 the server sends its not-found message with
        ' no URL, so the test expects False with that message in pPath; with no version it sends
        ' no URL and an empty message, giving False and "".
        Assert.False(getNewProgramFilePath({"TorveRen.exe", "v=9.9.9"}, pPath))
        Assert.Equal("バージョン 9.9.9 はありません。", pPath)
        Assert.False(getNewProgramFilePath({"TorveRen.exe"}, pPath))
        Assert.Equal("", pPath)
    End Sub

    ' WebClient reports a download without Content-Length with TotalBytesToReceive -1.
    <Fact>
    Public Sub ProgressFollowsADownloadOfUnknownLength()
        Dim form As New Form1()
        ' The constructor of DownloadProgressChangedEventArgs is not public, so reflection builds
        ' one with 0 percent, no user state, 300000 bytes received and -1 total; the private
        ' handler is invoked directly, and the label must then show the received count as
        ' 300,000byte.
        Dim progress As Object = GetType(DownloadProgressChangedEventArgs).GetConstructors(BindingFlags.NonPublic Or BindingFlags.Instance)(0).Invoke({0, Nothing, 300000L, -1L})
        GetType(Form1).GetMethod("downloadClient_DownloadProgressChanged", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {form, progress})
        Assert.Contains("300,000byte", form.lblMSG.Text)
    End Sub

    <Fact>
    Public Sub ProgramDownloadsTheNewestBuildAndStartsIt()
        AddBuild("1.0.0", 1)
        ' With the application removed, TorveRen must fetch it: the newest build, a copy of App,
        ' has to land at Exe and be started with no arguments, which gives the lone "started "
        ' line.
        File.Delete(Exe)
        RunProgram()
        Assert.Equal(File.ReadAllBytes(App), File.ReadAllBytes(Exe))
        Assert.Equal({"started "}, File.ReadAllLines(StartedLog))
    End Sub

    <Fact>
    Public Sub ProgramStartsNothingWhenTheDownloadFails()
        AddBuild("1.0.0", 1)
        File.Delete(Exe)
        ' A directory in place of the file makes saving the download fail; Finally removes it so
        ' that later tests find the path free.
        Directory.CreateDirectory(Exe)
        Try
            RunProgram()
        Finally
            Directory.Delete(Exe)
        End Try
        Assert.False(File.Exists(StartedLog))
    End Sub

    <Fact>
    Public Sub ProgramStartsTheApplicationThatIsThereWithAnotherArgument()
        ' The application is already in place and TorveRen is given "x"; the test expects that
        ' application to be started without "x" passed on.
        File.Copy(App, Exe, True)
        RunProgram("x")
        Assert.Equal({"started "}, File.ReadAllLines(StartedLog))
    End Sub

End Class
