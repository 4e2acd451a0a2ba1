' Downloads through AsyncDownloader from the download-server stand-in, and the installer's links.
Imports System.IO

Public Class DownloadTests

    Private Const Toad As String = "http://www.downloads.example/cogenet/toadfree6.exe"
    ''' <summary>
    ''' The tests treat a file named like the setup plus ".ran.txt" as the record of its runs, with
    ''' one line for each run.
    ''' </summary>
    Private ReadOnly temp As String = Path.Combine(Application.StartupPath, "Temp")

    ''' <summary>
    ''' Clicks the link through its handler; returns each distinct "status | downloader title" seen.
    ''' </summary>
    Private Function ClickLink(form As frmSetupServer, handlerName As String) As List(Of String)
        ' The list keeps distinct "status | title" pairs, so repeated progress reports at the same
        ' percentage add nothing; an empty list means no downloader window was open at any
        ' callback.
        Dim seen As New List(Of String)
        Dim status As Label = Find(Of Label)(form, "lblStato")
        ' The callback is given by name, leaving onTick empty, and it fires just before each
        ' progress or completion callback runs on this thread.
        Run(Sub() Handler(form, handlerName), onCallback:=Sub()
                                                             For Each downloader As AsyncDownloader In Application.OpenForms.OfType(Of AsyncDownloader)()
                                                                 Dim line As String = status.Text & " | " & downloader.Text
                                                                 If Not seen.Contains(line) Then seen.Add(line)
                                                             Next
                                                         End Sub)
        Return seen
    End Function

    <Theory>
    <InlineData("llScaricaToad_LinkClicked", "toadfree6.exe", "TOAD")>
    <InlineData("llScaricaExpressProfiler_LinkClicked", "setupexpressprofiler.exe", "EXPRESS PROFILER")>
    Public Sub LinkDownloadsAndRunsTheSetup(handlerName As String, file As String, product As String)
        Dim setup As String = Path.Combine(temp, file)
        ' Deleting the setup and its run record means the file and the single run checked below
        ' both come from this click.
        IO.File.Delete(setup)
        IO.File.Delete(setup & ".ran.txt")
        Dim form As frmSetupServer = ShownInstaller()
        Dim seen As List(Of String) = ClickLink(form, handlerName)
        ' At least one callback must show the status text together with a title that gives a
        ' nonzero percentage of this file. This proves that progress was shown during the download
        ' and not only when it started.
        Assert.Contains(seen, Function(line) line.StartsWith("Attendere: download di " & product & " in corso ... | ") AndAlso
                                            line.EndsWith("% di " & file & " completato.") AndAlso Not line.Contains("| 0%"))
        Assert.True(IO.File.Exists(setup))
        ' The downloaded setup ran exactly once.
        Assert.Single(IO.File.ReadAllLines(setup & ".ran.txt"))
        ' The status label is cleared once the download and run are finished.
        Assert.Equal("", Find(Of Label)(form, "lblStato").Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub ExistingSetupIsRunWithoutDownloadOnlyWhenChosen()
        Dim setup As String = Path.Combine(temp, "toadfree6.exe")
        Dim form As frmSetupServer = ShownInstaller()
        ' The first click downloads the setup and runs it, so the file now exists.
        ClickLink(form, "llScaricaToad_LinkClicked")
        IO.File.Delete(setup & ".ran.txt")
        ' Because the setup is on disk, the checkbox is checked.
        Assert.True(Find(Of CheckBox)(form, "chkSetupExists").Checked)
        ' While it is checked, the click opens no downloader, yet the existing setup still runs.
        Assert.Empty(ClickLink(form, "llScaricaToad_LinkClicked"))
        Find(Of CheckBox)(form, "chkSetupExists").Checked = False
        Assert.NotEmpty(ClickLink(form, "llScaricaToad_LinkClicked"))
        ' One run comes from the checked click and one from the click after unchecking; the first
        ' click's run was deleted.
        Assert.Equal(2, IO.File.ReadAllLines(setup & ".ran.txt").Length)
        form.Close()
    End Sub

    Private Function NewDownloader(remote As String, local As String, overwrite As Boolean, Optional autoStart As Boolean = False, Optional autoRun As Boolean = False, Optional parameters As String = "") As AsyncDownloader
        Dim owner As frmSetupServer = ShownInstaller()
        ' The positional arguments follow the constructor's order; the owner is an installer
        ' window.
        Dim downloader As New AsyncDownloader(remote, local, overwrite, autoStart, autoRun, False, owner, "", parameters)
        ' Closing the downloader also closes its owner, so no installer window stays open after
        ' the test.
        AddHandler downloader.FormClosed, Sub() owner.Close()
        downloader.Show()
        Return downloader
    End Function

    Private Function Fresh(name As String) As String
        Dim folder As String = Path.Combine(temp, "prove")
        ' The whole folder is deleted and not recreated, so callers that need it create it
        ' themselves.
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Return Path.Combine(folder, name)
    End Function

    <Fact>
    Public Sub MissingRemoteFileIsReportedAndNothingRuns()
        Dim local As String = Fresh("manca.exe")
        ' autoRun is set, so the check that nothing ran also shows that a missing remote file
        ' stops the run.
        Dim downloader As AsyncDownloader = NewDownloader("http://www.downloads.example/cogenet/manca.exe", local, True, autoRun:=True)
        ' The button's PerformClick becomes the action, and exactly one message box is expected.
        Dim messages As List(Of String) = Run(AddressOf Find(Of Button)(downloader, "btnStartDownload").PerformClick)
        Assert.StartsWith("Impossibile localizzare il file remoto 'http://www.downloads.example/cogenet/manca.exe'", Assert.Single(messages))
        Assert.False(IO.File.Exists(local))
        downloader.Close()
    End Sub

    <Fact>
    Public Sub StartDownloadsAndEseguiRunsTheFile()
        Dim local As String = Fresh("toadfree6.exe")
        Dim downloader As AsyncDownloader = NewDownloader(Toad, local, True)
        Dim start As Button = Find(Of Button)(downloader, "btnStartDownload")
        Dim messages As List(Of String) = Run(Sub()
                                                  start.PerformClick()
                                                  ' The Start button is enabled again when the
                                                  ' download ends. Waiting here keeps messages
                                                  ' pumping, so Run's timer can close the completion
                                                  ' box.
                                                  WaitFor(Function() start.Enabled)
                                              End Sub)
        Assert.Equal({"Download del file 'toadfree6.exe' completato."}, messages)
        Assert.Equal("100% di toadfree6.exe completato.", downloader.Text)
        Assert.True(Find(Of Button)(downloader, "btnEsegui").Visible)
        Assert.True(Find(Of Button)(downloader, "btnApriCartella").Visible)
        Find(Of Button)(downloader, "btnEsegui").PerformClick()
        WaitFor(Function() IO.File.Exists(local & ".ran.txt"))
        ' The run record's second space-separated field holds the arguments; it is empty because
        ' Esegui passes none.
        Assert.Equal("", IO.File.ReadAllText(local & ".ran.txt").Split(" "c)(1).Trim())
        downloader.Close()
    End Sub

    <Fact>
    Public Sub AutoRunStartsTheFileWithItsParameters()
        Dim local As String = Fresh("toadfree6.exe")
        ' With autoStart and autoRun set, no click is needed: the download begins when the window
        ' is shown, and the file then runs with the parameters.
        NewDownloader(Toad, local, True, autoStart:=True, autoRun:=True, parameters:="/silent")
        WaitFor(Function() IO.File.Exists(local & ".ran.txt"))
        Assert.EndsWith(" /silent", IO.File.ReadAllText(local & ".ran.txt").TrimEnd())
    End Sub

    <Fact>
    Public Sub StopInterruptsTheDownload()
        Dim downloader As AsyncDownloader = NewDownloader(Toad, Fresh("toadfree6.exe"), True)
        Dim start As Button = Find(Of Button)(downloader, "btnStartDownload")
        Dim messages As List(Of String) = Run(Sub()
                                                  start.PerformClick()
                                                  ' Stop is clicked straight after Start in the same
                                                  ' action. Posted callbacks run only while messages
                                                  ' are pumped, so no completion can arrive between
                                                  ' the two clicks.
                                                  Find(Of Button)(downloader, "btnStop").PerformClick()
                                                  WaitFor(Function() start.Enabled)
                                              End Sub)
        Assert.Equal({"Download del file 'toadfree6.exe' interrotto."}, messages)
        ' The interrupted download leaves the downloader in its blocked state.
        Assert.Equal(AsyncDownloader.downloadStates.downloadBloccato, downloader.downloadState)
        downloader.Close()
    End Sub

    <Fact>
    Public Sub ServerErrorIsReportedAsInterruptedAndNothingRuns()
        ' A download server that finds the file (HEAD) but fails to send it (GET answers 500).
        Dim server As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        ' Port 0 lets the system choose a free port, which is read back from LocalEndpoint for the
        ' proxy.
        server.Start()
        Dim answering As New Threading.Thread(Sub()
                                                 Try
                                                     Do
                                                         Using connection As Net.Sockets.TcpClient = server.AcceptTcpClient(), reader As New StreamReader(connection.GetStream())
                                                             ' Only the first request line decides the reply:
                                                             ' HEAD gets 200, so the existence check passes, and
                                                             ' any other method gets 500.
                                                             Dim status As String = If(reader.ReadLine().StartsWith("HEAD"), "200 OK", "500 Internal Server Error")
                                                             ' The request headers are read up to the blank line
                                                             ' and discarded before replying.
                                                             While reader.ReadLine() <> ""
                                                             End While
                                                             ' An empty body and Connection: close mean each
                                                             ' request is answered on its own connection.
                                                             Dim reply As Byte() = Text.Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & "Content-Length: 0" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                                                             connection.GetStream().Write(reply, 0, reply.Length)
                                                         End Using
                                                     Loop
                                                 Catch ex As Net.Sockets.SocketException
                                                 End Try
                                             End Sub) With {.IsBackground = True}
        ' The thread runs in the background so it cannot keep the process alive; when server.Stop
        ' ends AcceptTcpClient, the SocketException ends its loop.
        answering.Start()
        Dim proxy As Net.IWebProxy = Net.WebRequest.DefaultWebProxy
        ' Every WebRequest that uses the default proxy is sent to the local listener with the full
        ' address, so it answers for the download host too. The Finally block restores the proxy
        ' for other tests.
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("127.0.0.1", CType(server.LocalEndpoint, Net.IPEndPoint).Port)
        Try
            Dim local As String = Fresh("toadfree6.exe")
            Dim downloader As AsyncDownloader = NewDownloader(Toad, local, True, autoRun:=True)
            Dim start As Button = Find(Of Button)(downloader, "btnStartDownload")
            ' A failed GET is reported with the same single message as a stopped download.
            Assert.Equal({"Download del file 'toadfree6.exe' interrotto."}, Run(Sub()
                                                                                   start.PerformClick()
                                                                                   WaitFor(Function() start.Enabled)
                                                                               End Sub))
            Assert.False(IO.File.Exists(local & ".ran.txt"))
            downloader.Close()
        Finally
            Net.WebRequest.DefaultWebProxy = proxy
            server.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ExistingFileGetsAFreeNameUnlessOverwrittenAndAFileInUseIsNotOverwritten()
        Dim local As String = Fresh("toadfree6.exe")
        Directory.CreateDirectory(Path.GetDirectoryName(local))
        ' FileShare.None keeps the file in use for both downloaders below.
        Using open As New FileStream(local, FileMode.Create, FileAccess.ReadWrite, FileShare.None)
            Dim kept As AsyncDownloader = NewDownloader(Toad, local, False)
            ' Without overwrite, a free name is chosen as soon as the downloader is built, before
            ' any click.
            Assert.Equal(Path.Combine(Path.GetDirectoryName(local), "toadfree6(1).exe"), kept.NomeFileLocale)
            kept.Close()
            Dim overwriting As AsyncDownloader = NewDownloader(Toad, local, True)
            ' With overwrite, the start click finds the file in use and reports it in a single
            ' message instead of downloading.
            Assert.Equal({"Impossibile sovrascrivere il file " & local & " perchè è in uso."}, Run(AddressOf Find(Of Button)(overwriting, "btnStartDownload").PerformClick))
            overwriting.Close()
        End Using
    End Sub

    <Fact>
    Public Sub PathHelperRules()
        Assert.True(IOHelper.PathHelper.WebFileExists(Toad))
        Assert.False(IOHelper.PathHelper.WebFileExists("http://www.downloads.example/cogenet/manca.exe"))
        Dim local As String = Fresh("file.txt")
        ' This creates the folder that Fresh deleted.
        IOHelper.PathHelper.ForceExistsPath(Path.GetDirectoryName(local))
        ' While no file exists, the given name is returned unchanged.
        Assert.Equal(local, IOHelper.PathHelper.GetFileNameVerifingIfExists(local))
        IO.File.WriteAllText(local, "")
        IO.File.WriteAllText(Path.Combine(Path.GetDirectoryName(local), "file(1).txt"), "")
        ' Because file.txt and file(1).txt both exist, the first free counter in parentheses
        ' before the extension is 2.
        Assert.Equal(Path.Combine(Path.GetDirectoryName(local), "file(2).txt"), IOHelper.PathHelper.GetFileNameVerifingIfExists(local))
        Using open As New FileStream(local, FileMode.Open, FileAccess.Read, FileShare.Read)
            ' A file opened only for shared reading still counts as in use; once the stream is
            ' disposed it no longer does.
            Assert.True(IOHelper.PathHelper.IsFileInUse(local))
        End Using
        Assert.False(IOHelper.PathHelper.IsFileInUse(local))
    End Sub

End Class
