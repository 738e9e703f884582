' Searches a video search site for a keyword on a worker thread, scrapes the result page into
' episode and movie rows in a shared DataSet, and lists them in a tree. Clicking a node with a Tag
' starts playback on another worker thread: the adurl page is shown for adtime seconds, then embed
' markup built for the video's host is written into WebBrowser1. Form1_Load must create the
' DataSet tables before any search runs. Worker threads reach controls through Invoke. A second
' browser shows a live page whenever its tab is selected.
Imports System.Net
Imports System.IO
Imports System.Text
Imports System.Drawing.Drawing2D
Imports System.Text.RegularExpressions


Public Class Form1
    ''' <summary>
    ''' Created in Form1_Load. SearchKey locks on it, clears the TV and Movie tables, fills them in
    ''' GetYouku and reads them in SetToTreeView.
    ''' </summary>
    Dim ds As DataSet
    Dim TVList As String
    ''' <summary>
    ''' Seconds that ShowAD waits. It is set from Val of downloaded text, so it stays 0 when the
    ''' download fails or the text has no leading number, and then the pause is skipped.
    ''' </summary>
    Dim adtime As Integer
    ''' <summary>
    ''' Shown before every play. It is also the only page whose pop-up windows WebBrowser1_NewWindow
    ''' lets open.
    ''' </summary>
    Dim adurl As String = "http://ads.example/ad/guanggao.html"

    ''' <summary>
    ''' Each Player_ constant is filled by String.Format in GetPlayHtml. The {0} and {1} slots
    ''' receive HTML-encoded ids taken from the play URL or from its page.
    ''' </summary>
    Const Player_youku As String = "<embed src='http://static.youku.com/v/swf/qplayer.swf?VideoIDS={0}&isAutoPlay=true&isShowRelatedVideo=false&showAd=0' allowFullScreen='true' quality='high' width='100%' height='100%' align='middle' allowScriptAccess='always' mode='transparent' type='application/x-shockwave-flash'></embed>"
    Const Player_iqiyi As String = "<embed src='http://player.video.qiyi.com/{0}/0/0/{1}.swf' allowFullScreen='true' quality='high' width='100%' height='100%' align='middle' allowScriptAccess='always' flashvars ='isAutoPlay=true' type='application/x-shockwave-flash'></embed>"
    Const Player_tudou As String = "<embed src='http://www.tudou.com/a/{0}/&iid={1}&bid=0/v.swf&autoPlay=true' type='application/x-shockwave-flash' allowscriptaccess='always' allowfullscreen='true' wmode='opaque' width='100%' height='100%'></embed>"
    Const Player_QQ As String = "<embed src='http://static.video.qq.com/TPout.swf?vid={0}&auto=1' allowFullScreen='true' quality='high' width='100%' height='100%' align='middle' allowScriptAccess='always' type='application/x-shockwave-flash'></embed>"
    Const Player_sohu As String = "<embed src='http://share.vrs.sohu.com/{0}/v.swf&topBar=1&autoplay=true&plid={1}&pub_catecode=0&from=page' allowFullScreen='true' quality='high' width='100%' height='100%' align='middle' allowScriptAccess='always' type='application/x-shockwave-flash'></embed>"
    Const Player_letv As String = "<embed src='http://www.letv.com/player/swfPlayer.swf?id={0}&autoplay=1' allowFullScreen='true' quality='high' width='100%' height='100%' align='middle' allowScriptAccess='always' type='application/x-shockwave-flash'></embed>"

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Ignores blank input and the placeholder text that TextBox1_Leave puts back.
        If TextBox1.Text.Trim = "" Or TextBox1.Text = "电影/电视......" Then Exit Sub
        ' The search runs off the UI thread because GetHtml can block for up to 30 seconds.
        Dim t As New Threading.Thread(AddressOf SearchKey)
        t.Start(TextBox1.Text)
    End Sub
    Private Sub SetToTreeView(ByVal xds As DataSet)
        TreeView1.Invoke(New EventHandler(Sub() TreeView1.Nodes.Clear()))

        ' Each movie becomes a flat node whose Tag holds the URL that a click later passes to
        ' Play1.
        For Each dr As DataRow In xds.Tables("Movie").Rows
            Dim NewNode As New TreeNode(dr("Name"))
            NewNode.Tag = dr("Url")
            TreeView1.Invoke(New EventHandler(Sub() TreeView1.Nodes.Add(NewNode)))
        Next
        ' Episode rows are grouped into one parent per distinct name; ContainsKey skips names
        ' already added. For rows (A,1), (A,2), (B,1) the tree gets parent A with two children and
        ' parent B with one.
        For Each dr As DataRow In xds.Tables("TV").Rows
            If TreeView1.Nodes.ContainsKey(dr("Name")) Then
                Continue For
            End If
            Dim ParentNode As New TreeNode(dr("Name"))
            ParentNode.Name = dr("Name")
            ' Single quotes are doubled so that a name containing an apostrophe still forms a
            ' valid Select filter expression.
            Dim ChildNodes As DataRow() = xds.Tables("TV").Select("Name='" & Replace(dr("Name").ToString, "'", "''") & "'")
            For Each chdr As DataRow In ChildNodes
                Dim NewNode As New TreeNode("第 " & chdr("Num") & " 集")
                NewNode.Tag = chdr("Url")
                ParentNode.Nodes.Add(NewNode)
            Next
            TreeView1.Invoke(New EventHandler(Sub() TreeView1.Nodes.Add(ParentNode)))
        Next
        TabControl1.Invoke(New EventHandler(Sub() TabControl1.SelectedTab = TabPage2))
    End Sub
    Private Sub SearchKey(ByVal Keystr As String)
        ' GetHtml returns an empty string on failure, so the match below fails and the previous
        ' results stay untouched.
        Dim sr As String = GetHtml("http://www.soku.com/search_video/q_" & Uri.EscapeDataString(Keystr.Trim), 30, "UTF-8")
        If Regex.IsMatch(sr, "sk-express.*?dir end", RegexOptions.Singleline Or RegexOptions.IgnoreCase) Then
            Dim srTV As String = Regex.Match(sr, "sk-express.*?dir end", RegexOptions.Singleline Or RegexOptions.IgnoreCase).Value
            ' Rows are cleared only after a result slice is found, so a failed or empty search
            ' keeps the previous list and tree. One search at a time clears, fills and shows ds.
            SyncLock ds
                ds.Tables("TV").Rows.Clear()
                ds.Tables("Movie").Rows.Clear()

                GetYouku(srTV)
                SetToTreeView(ds)
            End SyncLock
        End If
    End Sub
    Private Sub GetYouku(ByVal TVstr As String)
        ' Each non-greedy item…item end block is treated as one title.
        If Not Regex.IsMatch(TVstr, "item.*?item end", RegexOptions.Singleline Or RegexOptions.IgnoreCase) Then Exit Sub
        Dim sm As MatchCollection = Regex.Matches(TVstr, "item.*?item end", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        For Each m As Match In sm
            Dim PName As String = Regex.Match(m.Value, "title=""(.*?)""", RegexOptions.Singleline Or RegexOptions.IgnoreCase).Groups(1).Value

            If Regex.IsMatch(m.Value, "base_pub"">(.*?)<", RegexOptions.Singleline Or RegexOptions.IgnoreCase) Then
                PName &= " " & Regex.Match(m.Value, "base_pub"">(.*?)<", RegexOptions.Singleline Or RegexOptions.IgnoreCase).Groups(1).Value
            End If

            ' Several group1 blocks can list episodes; the first one that does not contain the
            ' excluded label is used.
            Dim smA As MatchCollection = Regex.Matches(m.Value, "group1.*?<div class=""clear"">", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Dim Inner As String = ""
            For Each mA As Match In smA
                If InStr(mA.Value, "迅雷看看") = 0 Then
                    Inner = mA.Value
                    Exit For
                End If
            Next

            If Inner <> "" Then
                Dim smALink As MatchCollection = Regex.Matches(Inner, "(http://.*?(?=\?|""|'|&)).*?>(\d*)</a>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
                For i As Integer = 0 To smALink.Count - 1
                    ds.Tables("TV").Rows.Add(PName, smALink(i).Groups(2).Value, smALink(i).Groups(1).Value)
                Next

            Else
                ' With no episode list, the item is taken as a movie using the first http link
                ' after playarea. Items with neither are dropped.
                Inner = Regex.Match(m.Value, "playarea.*?(http://.*?)(?=\?|""|'|&)", RegexOptions.Singleline Or RegexOptions.IgnoreCase).Groups(1).Value
                If Inner <> "" Then
                    ds.Tables("Movie").Rows.Add(PName, Inner)
                End If
            End If

        Next
    End Sub
    Private Sub GetADTime()
        Dim s As String = GetHtml("http://ads.example/ad/shijian.txt").Trim
        ' Val reads only a leading number: "15" gives 15, and "" gives 0.
        adtime = Val(s)
    End Sub
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Turns off the error for cross-thread control access, so any control touched from a
        ' worker thread without Invoke does not throw.
        Control.CheckForIllegalCrossThreadCalls = False
        ds = New DataSet("PlayList")
        Dim dt As New DataTable("TV")
        dt.Columns.Add("Name", GetType(String))
        dt.Columns.Add("Num", GetType(String))
        dt.Columns.Add("Url", GetType(String))
        ds.Tables.Add(dt)
        Dim dt1 As New DataTable("Movie")
        dt1.Columns.Add("Name", GetType(String))
        dt1.Columns.Add("Url", GetType(String))
        ds.Tables.Add(dt1)

        Dim dt2 As New DataTable("TVList")
        dt2.Columns.Add("Type", GetType(String))
        dt2.Columns.Add("Name", GetType(String))
        dt2.Columns.Add("TVID", GetType(String))
        ds.Tables.Add(dt2)
        Me.Show()
        ' The ad duration is fetched in the background. Until it arrives, adtime is 0 and plays
        ' start without the pause.
        Dim t As New Threading.Thread(AddressOf GetADTime)
        t.Start()

        TreeView1.HideSelection = False
        ' Only node text is owner-drawn, through TreeViewDrawNode, so selection keeps its colour
        ' even when the tree loses focus (HideSelection is False).
        TreeView1.DrawMode = TreeViewDrawMode.OwnerDrawText
        AddHandler TreeView1.DrawNode, AddressOf TreeViewDrawNode
        WebBrowser1.Navigate("about:blank")
        WebBrowser2.Navigate("about:blank")
        LoadFirst()
    End Sub
    ''' <summary>
    ''' Tout is in seconds (30 becomes 30000 ms) and Code names the text encoding. Any exception,
    ''' such as a bad URI, a timeout, an HTTP error or an unknown encoding, yields an empty string.
    ''' </summary>
    Private Function GetHtml(ByVal Url As String, Optional ByVal Tout As Integer = 30, Optional ByVal Code As String = "UTF-8") As String
        Try
            Dim htmlUri As New Uri(Url)
            Dim request As HttpWebRequest = WebRequest.Create(htmlUri)
            request.Timeout = Tout * 1000
            request.Method = "GET"
            Using resp As HttpWebResponse = request.GetResponse()
                Dim sr As New StreamReader(resp.GetResponseStream(), Encoding.GetEncoding(Code))
                Return sr.ReadToEnd
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Private Function GetPlayHtml(ByVal Url As String) As String
        ' The host is chosen by substring tests in this order, and the first hit wins. An
        ' unrecognised URL returns an empty string, which leaves the player page blank.
        If InStr(Url, "youku.com") > 0 Then
            ' The id is the text between id_ and the next dot, so ".../id_XABC.html" gives XABC.
            Dim vid As String = Regex.Match(Url, "id_(.*?)\.", RegexOptions.IgnoreCase).Groups(1).Value
            Return String.Format(Player_youku, WebUtility.HtmlEncode(vid))
        ElseIf InStr(Url, "iqiyi.com") > 0 Then
            Dim vid As String = Regex.Match(Url, "(v_.*?)\.", RegexOptions.IgnoreCase).Groups(1).Value
            ' This host needs two ids: one from the URL and one scraped from the downloaded page.
            Dim HtmlString As String = GetHtml(Url)
            Dim EID = Regex.Match(HtmlString, "videoid=""(.*?)""", RegexOptions.IgnoreCase).Groups(1).Value
            Return String.Format(Player_iqiyi, WebUtility.HtmlEncode(EID), WebUtility.HtmlEncode(vid))
        ElseIf InStr(Url, "tudou.com") > 0 Then
            Dim vid As String = Regex.Match(Url, "albumplay/(.*?)/", RegexOptions.IgnoreCase).Groups(1).Value
            Dim HtmlString As String = GetHtml(Url)
            Dim IID As String = Regex.Match(HtmlString, "iid: (\d+)", RegexOptions.IgnoreCase).Groups(1).Value
            Return String.Format(Player_tudou, WebUtility.HtmlEncode(vid), WebUtility.HtmlEncode(IID))
        ElseIf InStr(Url, "qq.com") > 0 Then
            ' Takes the last path segment before .html.
            Dim vid As String = Regex.Match(Url, "/([^/]*?)\.html", RegexOptions.IgnoreCase).Groups(1).Value
            Return String.Format(Player_QQ, WebUtility.HtmlEncode(vid))
        ElseIf InStr(Url, "sohu.com") > 0 Then
            ' This page is decoded as GBK, and both ids come from its content rather than from the
            ' URL.
            Dim HtmlString As String = GetHtml(Url, 30, "GBK")
            Dim vid As String = Regex.Match(HtmlString, "vid=""(\d*)", RegexOptions.IgnoreCase).Groups(1).Value
            Dim plid As String = Regex.Match(HtmlString, "playlistId=""(\d*)", RegexOptions.IgnoreCase).Groups(1).Value
            Return String.Format(Player_sohu, WebUtility.HtmlEncode(vid), WebUtility.HtmlEncode(plid))
        ElseIf InStr(Url, "letv.com") > 0 Then
            ' Takes the first run of digits anywhere in the URL.
            Dim vid As String = Regex.Match(Url, "\d+", RegexOptions.IgnoreCase).Value
            Return String.Format(Player_letv, WebUtility.HtmlEncode(vid))
        End If
        Return ""
    End Function
    Private Sub TreeView1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView1.MouseClick
        Application.DoEvents()
        Dim mtn As TreeNode = TreeView1.GetNodeAt(e.X, e.Y)
        ' TV parent nodes have no Tag, so only movie and episode nodes start playback.
        If mtn IsNot Nothing AndAlso Not mtn.Tag Is Nothing Then
            Dim tag As String = mtn.Tag.ToString
            ' Playback runs on a worker thread because ShowAD sleeps for the ad duration.
            Dim t As New Threading.Thread(AddressOf Play1)
            t.Start(tag)
        End If

    End Sub
    Private Sub Play1(ByVal PlayUrl As String)
        ' The current time is appended as a query so that each ad load uses a different URL.
        ShowAD(adtime, adurl & "?" & Now.ToString)
        Dim Code As String = GetPlayHtml(PlayUrl)
        ' The player is reset to a blank page and given a short wait; the embed markup is written
        ' only if Document.Body exists by then.
        WebBrowser1.Invoke(New EventHandler(Sub() WebBrowser1.Navigate("about:blank")))
        Threading.Thread.Sleep(200)
        Application.DoEvents()
        WebBrowser1.Invoke(New EventHandler(Sub() If WebBrowser1.Document IsNot Nothing AndAlso WebBrowser1.Document.Body IsNot Nothing Then WebBrowser1.Document.Body.Style = "margin:0; padding:0"))
        WebBrowser1.Invoke(New EventHandler(Sub() If WebBrowser1.Document IsNot Nothing AndAlso WebBrowser1.Document.Body IsNot Nothing Then WebBrowser1.Document.Body.InnerHtml = Code))
    End Sub

    ''' <summary>
    ''' Shows the ad, then navigates WebBrowser1 straight to the page instead of writing embed
    ''' markup.
    ''' </summary>
    Private Sub Play2(ByVal PlayUrl As String)
        ShowAD(adtime, adurl & "?" & Now.ToString)
        WebBrowser1.Invoke(New EventHandler(Sub() WebBrowser1.Navigate(PlayUrl)))
    End Sub
    ''' <summary>
    ''' A value of 0 skips both the navigation and the wait. Otherwise seconds become milliseconds
    ''' (15 becomes 15000) and the calling thread sleeps that long.
    ''' </summary>
    Private Sub ShowAD(ByVal t As Integer, ByVal url As String)
        If t = 0 Then
            Exit Sub
        Else
            t *= 1000
        End If
        WebBrowser1.Invoke(New EventHandler(Sub() WebBrowser1.Navigate(url)))
        Threading.Thread.Sleep(t)
    End Sub
    Public Sub TreeViewDrawNode(ByVal sender As Object, _
    ByVal e As DrawTreeNodeEventArgs)
        ' A selected node gets a blue fill and white text. Other nodes are left to default
        ' drawing.
        If (e.State And TreeNodeStates.Selected) <> 0 Then
            e.Graphics.FillRectangle(Brushes.DodgerBlue, e.Node.Bounds)
            Dim nodeFont As Font = e.Node.NodeFont
            ' A node without its own font uses the tree's font.
            If nodeFont Is Nothing Then nodeFont = DirectCast(sender, TreeView).Font
            e.Graphics.DrawString(e.Node.Text, nodeFont, _
                Brushes.White, Rectangle.Inflate(e.Bounds, 2, 0))
        Else
            e.DrawDefault = True
        End If
        ' The focus rectangle is shrunk by one pixel so its right and bottom edges stay inside the
        ' node bounds.
        If (e.State And TreeNodeStates.Focused) <> 0 Then
            Using focusPen As New Pen(Color.Black)
                focusPen.DashStyle = DashStyle.Dot
                Dim focusBounds As Rectangle = e.Node.Bounds
                focusBounds.Size = New Size(focusBounds.Width - 1, _
                focusBounds.Height - 1)
                e.Graphics.DrawRectangle(focusPen, focusBounds)
            End Using
        End If
    End Sub
    Private Sub TextBox1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyUp
        ' Enter runs the same search as the button; Button1_Click never reads its arguments.
        If e.KeyCode = Keys.Enter Then Button1_Click(Nothing, Nothing)
    End Sub

    Private Sub WebBrowser1_NewWindow(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles WebBrowser1.NewWindow
        ' GetLeftPart drops the query that Play1 appends, so pop-ups are allowed only while the ad
        ' page is shown.
        If WebBrowser1.Url.GetLeftPart(UriPartial.Path) <> adurl Then
            e.Cancel = True
        End If
    End Sub

    Private Sub TextBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Click
        ' Clears the placeholder on click so the user can type.
        If TextBox1.Text = "电影/电视......" Then
            TextBox1.Text = ""
        End If
    End Sub

    Private Sub TextBox1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Leave
        If TextBox1.Text = "" Then
            TextBox1.Text = "电影/电视......"
        End If
    End Sub

    Private Sub TabControl1_Selecting(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles TabControl1.Selecting
        ' Selecting the live tab reloads it. Any other tab blanks WebBrowser2 so the live page
        ' stops.
        If e.TabPage.Text = "电视直播" Then
            LoadFirst()
        Else
            WebBrowser2.Navigate("about:blank")
        End If
    End Sub
    ''' <summary>
    ''' Also blanks WebBrowser1, which stops any video that is playing.
    ''' </summary>
    Private Sub LoadFirst()
        WebBrowser1.Navigate("about:blank")
        WebBrowser2.Navigate("http://ads.example/ad/live.html")
    End Sub
End Class
