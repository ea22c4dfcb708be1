' Tests WebFileDownloader against a local HttpListener instead of a real server. The constructor
' finds a free loopback port, starts listening and queues Serve, which answers each request and
' then queues the next one; Dispose closes the listener. Each test downloads into the same temp
' file and checks both the return value and the events raised.
Imports DaltaZa

Public Class UpdaterTests
    Implements IDisposable

    Private ReadOnly Server As New HttpListener
    Private ReadOnly BaseUrl As String
    Private ReadOnly Target As String = Path.Combine(Path.GetTempPath(), "UpdaterTests.dll")

    Public Sub New()
        ' Port 0 lets the system pick a free port; the probe is stopped so the listener can take
        ' that port.
        Dim Probe As New TcpListener(IPAddress.Loopback, 0)
        Probe.Start()
        BaseUrl = "http://127.0.0.1:" & CType(Probe.LocalEndpoint, IPEndPoint).Port & "/"
        Probe.Stop()
        Server.Prefixes.Add(BaseUrl)
        Server.Start()
        Server.BeginGetContext(AddressOf Serve, Nothing)
    End Sub

    ' *** Serves 20000 bytes for /2018AddIns.dll and 404 for anything else
    Private Sub Serve(ByVal Request As IAsyncResult)
        Dim Context = Server.EndGetContext(Request)
        ' The next wait is queued before answering so that later requests are still accepted; the
        ' second test makes two downloads.
        Server.BeginGetContext(AddressOf Serve, Nothing)
        If Context.Request.Url.AbsolutePath = "/2018AddIns.dll" Then
            ' This declared length is the value the size event is expected to report.
            Context.Response.ContentLength64 = 20000
            Context.Response.OutputStream.Write(New Byte(19999) {}, 0, 20000)
        Else
            Context.Response.StatusCode = 404
        End If
        Context.Response.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Close()
    End Sub

    <Fact>
    Public Sub DownloadWithProgressReportsSizeProgressAndCompletion()
        Dim Downloader As New WebFileDownloader
        Dim Size As Long, Progress As Long, Completed As Boolean
        AddHandler Downloader.FileDownloadSizeObtained, Sub(Bytes) Size = Bytes
        AddHandler Downloader.AmountDownloadedChanged, Sub(Bytes) Progress = Bytes
        AddHandler Downloader.FileDownloadComplete, Sub() Completed = True

        Assert.True(Downloader.DownloadFileWithProgress(BaseUrl & "2018AddIns.dll", Target))
        Assert.Equal(20000, Size)
        Assert.Equal(20000, Progress)
        Assert.True(Completed)
        Assert.Equal(20000, New FileInfo(Target).Length)
    End Sub

    <Fact>
    Public Sub DownloadWithProgressReturnsFalseWhenStoppedOrFailed()
        Dim Downloader As New WebFileDownloader
        Dim Stopped As Boolean, Failure As Exception = Nothing
        ' Stopping at the first progress report makes the download end early.
        AddHandler Downloader.AmountDownloadedChanged, Sub(Bytes) Downloader.StopDownload()
        AddHandler Downloader.FileDownloadStopped, Sub() Stopped = True
        AddHandler Downloader.FileDownloadFailed, Sub(ex) Failure = ex

        Assert.False(Downloader.DownloadFileWithProgress(BaseUrl & "2018AddIns.dll", Target))
        Assert.True(Stopped)
        ' A stop is not reported as a failure.
        Assert.Null(Failure)

        ' The 404 from Serve comes back as a WebException through the failed event.
        Assert.False(Downloader.DownloadFileWithProgress(BaseUrl & "missing.dll", Target))
        Assert.IsType(Of WebException)(Failure)
    End Sub

End Class
