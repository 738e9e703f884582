Imports System.IO
Imports System.Net
Imports System.Text

''' <summary>
''' Stand-in for the outside sites that Form1 fetches from and that can't be reached here: the
''' search site, the ad server and the video sites' play pages. It is an HTTP proxy on loopback;
''' with http_proxy pointing at it, every request arrives with its full URL. A search is answered
''' from catalogue.txt in the markup that SearchKey and GetYouku read, anything else from the file
''' site/HOST/PATH, else 404.
''' </summary>
Public Module Site
    ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory

    ''' <summary>Run as a program: the port is the first argument.</summary>
    Sub Main(ByVal args As String())
        Start(CInt(args(0)))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Sub Start(ByVal port As Integer)
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://*:" & port & "/")
        listener.Start()
        Dim t As New Threading.Thread(Sub() Serve(listener))
        t.IsBackground = True
        t.Start()
    End Sub

    Private Sub Serve(ByVal listener As HttpListener)
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim url As New Uri(context.Request.RawUrl)
            Dim local As String = Path.Combine(Folder, "site", url.Host & url.AbsolutePath)
            Dim body As Byte()
            If url.Host = "www.soku.com" AndAlso url.AbsolutePath.StartsWith("/search_video/q_") Then
                body = Encoding.UTF8.GetBytes(Search(Uri.UnescapeDataString(url.AbsolutePath.Substring(16))))
            ElseIf File.Exists(local) Then
                body = File.ReadAllBytes(local)
            Else
                context.Response.StatusCode = 404
                body = {}
            End If
            context.Response.OutputStream.Write(body, 0, body.Length)
            context.Response.Close()
        Loop
    End Sub

    ''' <summary>
    ''' The entries of catalogue.txt whose name holds the keyword. A line is NAME|YEAR|LINK for a
    ''' film (an empty link gives a film with none), or NAME|YEAR|SOURCE=LINK LINK ...|... for a
    ''' series, one field a source with its episodes in order, each link written as it is given.
    ''' </summary>
    Private Function Search(ByVal keyword As String) As String
        Dim items As New StringBuilder
        For Each line As String In File.ReadAllLines(Path.Combine(Folder, "catalogue.txt"))
            Dim f As String() = line.Split("|"c)
            If f.Length < 3 OrElse Not f(0).Contains(keyword) Then Continue For
            items.AppendFormat("<div class=""item""><a title=""{0}"">{0}</a><span class=""base_pub"">{1}</span>", f(0), f(1))
            If f(2).Contains("=") Then
                For Each source As String In f.Skip(2)
                    Dim parts As String() = source.Split({"="c}, 2)
                    Dim links As String() = parts(1).Split(" "c)
                    items.Append("<div class=""group1"">" & parts(0))
                    For i As Integer = 0 To links.Length - 1
                        items.AppendFormat(" <a href=""{0}"">{1}</a>", links(i), i + 1)
                    Next
                    items.Append("</div><div class=""clear""></div>")
                Next
            ElseIf f(2) <> "" Then
                items.AppendFormat("<div class=""playarea""><a href=""{0}?from=soku"">播放</a></div>", f(2))
            Else
                items.Append("<div class=""playarea""></div>")
            End If
            items.AppendLine("<!-- item end --></div>")
        Next
        If items.Length = 0 Then Return "<html><body>没有找到相关视频</body></html>"
        Return "<html><body><div class=""sk-express"">" & items.ToString & "<!-- dir end --></div></body></html>"
    End Function
End Module
