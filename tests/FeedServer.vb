''' <summary>
''' Test helper: serves feeds, art and MP3s from memory on 127.0.0.1 at a free port, on its own
''' thread, and records the paths asked for. Names starting "slow" come in 20 parts over 2 s.
''' </summary>
Public Class FeedServer
    Implements IDisposable

    Private ReadOnly m_listener As New HttpListener()
    Public ReadOnly Files As New Concurrent.ConcurrentDictionary(Of String, Byte())
    Public ReadOnly Asked As New Concurrent.ConcurrentQueue(Of String)
    Public ReadOnly Root As String

    Public Sub New()
        ' Port 0 lets the system pick a free port. The probe is then stopped so that HttpListener
        ' can bind that port.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        ' This prefix is both what the listener serves and the base of every URL that AddFeed
        ' returns.
        Root = "http://127.0.0.1:" & port & "/"
        m_listener.Prefixes.Add(Root)
        m_listener.Start()
        ' A background thread does not keep the test process alive after the tests end.
        Dim t As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        t.Start()
    End Sub

    ''' <summary>A feed whose items are given as {title, pubDate, enclosure file} in file order.</summary>
    Public Function AddFeed(ByVal name As String, ByVal title As String, ByVal art As String, ByVal ParamArray items()() As String) As String
        ' The art text goes into the channel as it is given, so callers pass ready-made XML or an
        ' empty string.
        Dim xml As String = "<?xml version=""1.0""?><rss version=""2.0"" xmlns:itunes=""http://www.itunes.com/dtds/podcast-1.0.dtd""><channel><title>" & title & "</title><description>About</description>" & art
        For Each it As String() In items
            ' The length attribute is the real byte count when the file was added before the feed,
            ' and 5000 otherwise.
            Dim len As Integer = If(Files.ContainsKey(it(2)), Files(it(2)).Length, 5000)
            xml &= "<item><title>" & it(0) & "</title><pubDate>" & it(1) & "</pubDate><enclosure url=""" & Root & it(2) & """ type=""audio/mpeg"" length=""" & len & """/></item>"
        Next
        Files(name) = Text.Encoding.UTF8.GetBytes(xml & "</channel></rss>")
        Return Root & name
    End Function

    Private Sub Serve()
        While m_listener.IsListening
            ' Errors from a dropped client, or from GetContext after Dispose closes the listener,
            ' are swallowed. The While test then ends the loop once listening has stopped.
            Try
                Dim c As HttpListenerContext = m_listener.GetContext()
                ' The path without its leading slash is the Files key, and any query string is
                ' ignored.
                Dim name As String = c.Request.Url.AbsolutePath.TrimStart("/"c)
                Dim body As Byte() = Nothing
                ' Every request is recorded, including ones that get a 404.
                Asked.Enqueue(name)
                If Files.TryGetValue(name, body) Then
                    c.Response.ContentLength64 = body.Length
                    ' A 1000-byte "slow" file gives 51-byte parts: 20 writes, each followed by a
                    ' 100 ms pause, about 2 s in all.
                    Dim part As Integer = If(name.StartsWith("slow"), body.Length \ 20 + 1, body.Length)
                    For i As Integer = 0 To body.Length - 1 Step part
                        c.Response.OutputStream.Write(body, i, Math.Min(part, body.Length - i))
                        ' Whole-body sends have part equal to the length, so they make one write
                        ' with no pause.
                        If part < body.Length Then Threading.Thread.Sleep(100)
                    Next
                Else
                    c.Response.StatusCode = 404
                End If
                c.Response.Close()
            Catch
            End Try
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing stops listening, which ends the Serve loop.
        m_listener.Close()
    End Sub
End Class
