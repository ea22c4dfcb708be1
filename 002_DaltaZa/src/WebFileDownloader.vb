' *** Downloads the updater's files from the web through the proxy that ProxySettings saved, else the system's
Public Class WebFileDownloader

    ''' <summary>
    ''' iFileSize is the response's ContentLength, which can be -1 when the server sends no length.
    ''' </summary>
    Public Event FileDownloadSizeObtained(ByVal iFileSize As Long)
    ''' <summary>
    ''' Carries the running total written so far, not the size of the last chunk.
    ''' </summary>
    Public Event AmountDownloadedChanged(ByVal iNewProgress As Long)
    Public Event FileDownloadComplete()
    Public Event FileDownloadFailed(ByVal ex As Exception)
    Public Event FileDownloadStopped()

    ' *** Where ProxySettings saves [ProxyAddress]
    Public Shared ReadOnly SettingsPath As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\RFTools Files\RFSettings.ini"

    ''' <summary>
    ''' Reset at the start of each DownloadFileWithProgress and checked only between chunks, so a
    ''' stop takes effect after the current read returns.
    ''' </summary>
    Private StopRequested As Boolean

    ''' <summary>
    ''' Raises no events and cannot be stopped; failures, including a bad proxy address, propagate
    ''' to the caller.
    ''' </summary>
    Public Sub DownloadFile(ByVal URL As String, ByVal Location As String)
        Using Client As New WebClient
            Client.Proxy = GetProxy()
            Client.DownloadFile(URL, Location)
        End Using
    End Sub

    Public Function DownloadFileWithProgress(ByVal URL As String, ByVal Location As String) As Boolean

        ' *** Streams the file to disk; False after FileDownloadFailed or FileDownloadStopped

        StopRequested = False
        Try
            Dim Request As WebRequest = WebRequest.Create(URL)
            Request.Proxy = GetProxy()
            ' FileMode.Create truncates an existing file; after a stop or failure the partial file
            ' stays at Location, and the Return inside Using still closes all three streams.
            Using Response As WebResponse = Request.GetResponse(), Source As Stream = Response.GetResponseStream(), Target As New FileStream(Location, FileMode.Create)
                RaiseEvent FileDownloadSizeObtained(Response.ContentLength)
                Dim Buffer(8191) As Byte
                Dim SoFar As Long = 0
                Dim Count As Integer = Source.Read(Buffer, 0, Buffer.Length)
                Do While Count > 0
                    If StopRequested Then
                        RaiseEvent FileDownloadStopped()
                        Return False
                    End If
                    Target.Write(Buffer, 0, Count)
                    SoFar += Count
                    RaiseEvent AmountDownloadedChanged(SoFar)
                    Count = Source.Read(Buffer, 0, Buffer.Length)
                Loop
            End Using
            ' Raised only after the Using block has closed the file, so the file is complete on
            ' disk.
            RaiseEvent FileDownloadComplete()
            Return True
        Catch ex As Exception
            RaiseEvent FileDownloadFailed(ex)
            Return False
        End Try
    End Function

    Public Sub StopDownload()
        StopRequested = True
    End Sub

    ''' <summary>
    ''' Example: 1536 gives "1.5 KB" and 5242880 gives "5.0 MB"; / divides as Double, and the
    ''' decimal separator follows the current culture.
    ''' </summary>
    Public Shared Function FormatFileSize(ByVal Size As Long) As String
        If Size < 1024 Then Return Size & " bytes"
        If Size < 1048576 Then Return (Size / 1024).ToString("0.0") & " KB"
        Return (Size / 1048576).ToString("0.0") & " MB"
    End Function

    Private Function GetProxy() As IWebProxy
        Dim ProxyAddress As String = GetValueFromUpdateIni("ProxyAddress", SettingsPath)
        ' The ini is read on every download, so a proxy saved in ProxySettings applies without a
        ' restart; an empty or missing value falls back to the system proxy.
        If ProxyAddress = "" Then Return WebRequest.DefaultWebProxy
        Return New WebProxy(ProxyAddress)
    End Function

End Class
