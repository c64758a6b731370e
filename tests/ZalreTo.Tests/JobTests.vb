' The program keeps its files beside its executable and its menu entry in the machine's registry,
' so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The jobs of the program, each through FileShellExtension as the program joins it: a started
''' ZalreTo.exe where Load decides, the form's handlers (Private, so by reflection) for the buttons.
''' The form reads Regist.txt and TransList.txt beside Application.StartupPath, the test host's
''' folder; a started ZalreTo.exe reads them beside itself.
''' </summary>
Public Class JobTests
    Implements IDisposable

    ''' <summary>
    ''' The registry key under ClassesRoot that holds the program's menu entry; its command subkey
    ''' carries the command line, and Dispose removes the whole tree after every test.
    ''' </summary>
    Private Const MenuKey As String = "*\shell\AlranoUpload"
    ' The test's build folder, where ZalreTo.exe and the stand-in's UploadServer.exe are copied.
    Private Shared ReadOnly Output As String = AppDomain.CurrentDomain.BaseDirectory
    Private Shared ReadOnly Exe As String = Path.Combine(Output, "ZalreTo.exe")
    ''' <summary>
    ''' Every process a test starts is kept here so Dispose can kill those still running, such as
    ''' the upload server, whose loop never ends by itself.
    ''' </summary>
    Private ReadOnly Processes As New List(Of Process)
    ''' <summary>
    ''' A random temp folder for each test instance; xUnit makes a new instance per test, so files
    ''' sent and server folders never carry over between tests.
    ''' </summary>
    Private ReadOnly Work As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Public Sub New()
        Directory.CreateDirectory(Work)
    End Sub

    ''' <summary>
    ''' Both folders are cleared because the form reads its files beside Application.StartupPath,
    ''' while a started ZalreTo.exe reads beside itself; File.Delete does nothing on a missing file,
    ''' and the False argument keeps DeleteSubKeyTree from throwing when the key is absent.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each process In Processes
            ' Kill on a process that has already exited throws, hence the check.
            If Not process.HasExited Then process.Kill()
        Next
        For Each folder In {Application.StartupPath, Output}
            File.Delete(Path.Combine(folder, "Regist.txt"))
            File.Delete(Path.Combine(folder, "TransList.txt"))
        Next
        Registry.ClassesRoot.DeleteSubKeyTree(MenuKey, False)
        ' Deleted last, after the processes are killed, since the server writes into a folder
        ' under Work.
        Directory.Delete(Work, True)
    End Sub

    <Fact>
    Public Sub DirectStartRegistersTheMenuEntry()
        ' Removed first so the wait below can end only on a value this start writes.
        Registry.ClassesRoot.DeleteSubKeyTree(MenuKey, False)
        Start("mono", """" & Exe & """")
        Dim command As Object = Nothing
        ' The started program registers on its own schedule, so this polls; key? yields Nothing
        ' while the subkey is absent, and the loop goes on until the default value appears or the
        ' deadline passes.
        WaitUntil(Function()
                      Using key = Registry.ClassesRoot.OpenSubKey(MenuKey & "\command")
                          command = key?.GetValue(Nothing)
                      End Using
                      Return command IsNot Nothing
                  End Function)
        ' Both parts quoted, e.g. "/out/ZalreTo.exe" "%L", so paths with spaces stay one argument.
        Assert.Equal(String.Format("""{0}"" ""%L""", Exe), command)
    End Sub

    <Fact>
    Public Sub SaveSettingsWritesIdAndUrl()
        Dim form As New FileShellExtension()
        Control(form, "txtID").Text = "user1"
        Control(form, "txtURL").Text = "http://127.0.0.1:1/upload/"
        Handle(form, "RegistBtn_Click")
        ' The saved settings are the ID, one space, then the URL.
        Assert.Equal("user1 http://127.0.0.1:1/upload/", File.ReadAllText(Beside("Regist.txt")))
    End Sub

    <Fact>
    Public Sub SendFromTheMenuUploadsTheQueuedFile()
        Dim server = StartServer()
        File.WriteAllText(Path.Combine(Output, "Regist.txt"), "user1 " & server.Url)
        Dim list = Path.Combine(Output, "TransList.txt")
        ' Cleared so the only line afterwards is the one this start appends.
        File.Delete(list)
        ' A name with a space checks that the quoted path reaches the program as one argument.
        Dim sent = NewFile("a b.txt")
        Start("mono", String.Format("""{0}"" ""{1}""", Exe, sent))
        ' Each list line is path|date as yyyyMMdd|status; status 1 marks a file the server
        ' accepted.
        Dim expected = sent & "|" & Date.Today.ToString("yyyyMMdd") & "|1"
        WaitUntil(Function() File.Exists(list) AndAlso File.ReadAllText(list).Contains(expected))
        Assert.Equal({expected}, File.ReadAllLines(list))
        ' The server saves under the last path segment, so the bytes must match exactly.
        Assert.Equal(File.ReadAllBytes(sent), File.ReadAllBytes(Path.Combine(server.Folder, "a b.txt")))
    End Sub

    <Fact>
    Public Sub SendAgainPostsEveryRowNotSentAndMarksWhatTheServerAnswers()
        Dim server = StartServer()
        File.WriteAllText(Beside("Regist.txt"), "user1 " & server.Url)
        Dim waiting = NewFile("w.txt"), failed = NewFile("f.txt")
        ' Status 0 and status 2 are both resent; each becomes 1 when the server answers code 00.
        File.WriteAllLines(Beside("TransList.txt"), {waiting & "|20261201|0", failed & "|20261130|2"})
        Dim form = LoadedForm()
        Handle(form, "ReTransBtn_Click")
        Assert.Equal({waiting & "|20261201|1", failed & "|20261130|1"}, File.ReadAllLines(Beside("TransList.txt")))
        ' Column 3 shows the server's text after its code.
        Assert.Equal({"성공", "성공"}, Column(form, 3))
        Assert.Equal(File.ReadAllBytes(failed), File.ReadAllBytes(Path.Combine(server.Folder, "f.txt")))

        ' Lines queued after the list was read, whose paths hold a sent one, keep their status.
        File.WriteAllLines(Beside("TransList.txt"), {waiting & "|20261201|0"})
        form = LoadedForm()
        ' Each appended path contains the waiting path as a substring, so marking by containment
        ' rather than by whole path would wrongly change them to 1.
        Dim longer = {waiting & ".bak|20261201|0", Path.Combine(Work, "x") & waiting & "|20261201|0"}
        File.AppendAllLines(Beside("TransList.txt"), longer)
        Handle(form, "ReTransBtn_Click")
        Assert.Equal({waiting & "|20261201|1"}.Concat(longer), File.ReadAllLines(Beside("TransList.txt")))

        ' An ID the server refuses: the row shows the server's error and the line fails.
        File.WriteAllText(Beside("Regist.txt"), "nobody " & server.Url)
        File.WriteAllLines(Beside("TransList.txt"), {waiting & "|20261201|0"})
        form = LoadedForm()
        Handle(form, "ReTransBtn_Click")
        ' The server answers 92 for an unknown ID, so the line gets status 2 and the row shows
        ' that text.
        Assert.Equal({waiting & "|20261201|2"}, File.ReadAllLines(Beside("TransList.txt")))
        Assert.Equal({"ID가 올바르지 않습니다."}, Column(form, 3))
    End Sub

    <Fact>
    Public Sub DropTheSentKeepsWaitingAndFailedLines()
        File.WriteAllLines(Beside("TransList.txt"), {"a|20261201|0", "b|20261202|1", "c|20261203|2"})
        Dim form = LoadedForm()
        Handle(form, "SucessDelBtn_Click")
        Assert.Equal({"a|20261201|0", "c|20261203|2"}, File.ReadAllLines(Beside("TransList.txt")))
        ' The two rows left are numbered again from 1.
        Assert.Equal({"1", "2"}, Column(form, 0))
        Assert.Equal({"대기", "실패"}, Column(form, 3))
    End Sub

    <Fact>
    Public Sub DropAllEmptiesListAndGrid()
        File.WriteAllLines(Beside("TransList.txt"), {"a|20261201|0", "b|20261202|1"})
        Dim form = LoadedForm()
        Handle(form, "TotalDelBtn_Click")
        ' The list file stays, but with no content.
        Assert.Equal("", File.ReadAllText(Beside("TransList.txt")))
        Assert.Empty(Column(form, 0))
    End Sub

    <Fact>
    Public Sub UnregisterRemovesTheMenuEntry()
        Dim form As New FileShellExtension()
        form.Register("*", "AlranoUpload", "AlraNo전송", "command")
        form.Unregister("*", "AlranoUpload")
        ' Must not throw once the key is gone.
        form.Unregister("*", "AlranoUpload")  ' a second time, with the key gone
        Using key = Registry.ClassesRoot.OpenSubKey(MenuKey)
            Assert.Null(key)
        End Using
    End Sub

    Private Shared Function Beside(ByVal name As String) As String
        Return Path.Combine(Application.StartupPath, name)
    End Function

    Private Function NewFile(ByVal name As String) As String
        Dim full = Path.Combine(Work, name)
        File.WriteAllBytes(full, New Byte() {104, 105, 0, 13, 10, 255, 10})
        Return full
    End Function

    ' The form with its list read, as the direct start leaves it.
    Private Shared Function LoadedForm() As FileShellExtension
        Dim form As New FileShellExtension()
        ' FileLead reads TransList.txt into the grid, the state a direct start leaves the form in.
        GetType(FileShellExtension).GetMethod("FileLead", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, Nothing)
        Return form
    End Function

    Private Shared Sub Handle(ByVal form As FileShellExtension, ByVal handler As String)
        ' Handlers take (sender, EventArgs); the form itself is passed as sender.
        GetType(FileShellExtension).GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, {form, EventArgs.Empty})
    End Sub

    Private Shared Function Control(ByVal form As FileShellExtension, ByVal name As String) As Control
        ' The designer's controls are reached as non-public instance properties.
        Return GetType(FileShellExtension).GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form)
    End Function

    Private Shared Function Column(ByVal form As FileShellExtension, ByVal index As Integer) As String()
        Dim grid As DataGridView = Control(form, "GV")
        Return grid.Rows.Cast(Of DataGridViewRow)().Select(Function(row) CStr(row.Cells(index).Value)).ToArray()
    End Function

    Private Function Start(ByVal program As String, ByVal arguments As String) As Process
        ' Standard output is redirected so StartServer can read the server's first line.
        Dim info As New ProcessStartInfo(program, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        ' Makes mono map Windows-style paths and case-insensitive file names.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Processes.Add(Process.Start(info))
        Return Processes.Last()
    End Function

    ' The upload server's stand-in, on a free port of this machine, saving into a folder of its own
    ' and accepting the ID user1.
    Private Function StartServer() As (Url As String, Folder As String)
        ' Port 0 lets the system pick a free port; the probe is stopped so the server can bind it.
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim url = String.Format("http://127.0.0.1:{0}/upload/", CType(probe.LocalEndpoint, Net.IPEndPoint).Port)
        probe.Stop()
        Dim folder = Path.Combine(Work, "server")
        Dim server = Start("mono", String.Format("""{0}"" {1} ""{2}"" user1", Path.Combine(Output, "UploadServer.exe"), url, folder))
        ' Blocks until the server prints, which happens only after its listener has started, so no
        ' post arrives before it listens.
        server.StandardOutput.ReadLine()  ' "listening on ..."
        Return (url, folder)
    End Function

    Private Shared Sub WaitUntil(ByVal done As Func(Of Boolean))
        ' On timeout this returns silently, leaving the following assertion to fail.
        Dim deadline = Date.Now.AddSeconds(60)
        While Not done() AndAlso Date.Now < deadline
            Threading.Thread.Sleep(250)
        End While
    End Sub

End Class
