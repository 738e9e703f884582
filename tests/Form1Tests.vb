Imports System.Reflection
Imports Xunit
Imports 乌龟影视盒

''' <summary>
''' Drives Form1 as the program joins it, shown under Xvfb, with the stand-in site (stubs/) started
''' in this process and set as its http_proxy. A new Form1 for each test.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    Const Placeholder As String = "电影/电视......"
    Private ReadOnly form As New Form1

    Shared Sub New()
        StandIn.Site.Start(18089)
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:18089/")
    End Sub

    Public Sub New()
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    ''' <summary>Calls one of Form1's private members, or reads a private field when no args are given.</summary>
    Private Function Member(ByVal name As String, ParamArray args As Object()) As Object
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        If args.Length = 0 Then Return GetType(Form1).GetField(name, flags).GetValue(form)
        Return GetType(Form1).GetMethod(name, flags).Invoke(form, args)
    End Function

    ''' <summary>Raises a control's event the way a user's action does (OnClick, OnLeave, ...).</summary>
    Private Shared Sub Raise(ByVal control As Control, ByVal onEvent As String, ByVal e As EventArgs)
        control.GetType().GetMethod(onEvent, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(control, {e})
    End Sub

    ''' <summary>Pumps the form's messages until the condition holds or the seconds pass.</summary>
    Private Shared Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 10) As Boolean
        Dim deadline As Date = Now.AddSeconds(seconds)
        Do Until condition() OrElse Now > deadline
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return condition()
    End Function

    <Fact>
    Public Sub Start_BuildsTablesKeepsPlaceholderAndFetchesAdTime()
        Dim ds As DataSet = Member("ds")
        Assert.Equal({"Name", "Num", "Url"}, ds.Tables("TV").Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal({"Name", "Url"}, ds.Tables("Movie").Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal(Placeholder, form.TextBox1.Text)
        Assert.True(WaitFor(Function() CInt(Member("adtime")) = 5))
    End Sub

    <Fact>
    Public Sub Placeholder_ClearedOnClickRestoredWhenLeftEmptyOtherTextStays()
        Raise(form.TextBox1, "OnClick", EventArgs.Empty)
        Assert.Equal("", form.TextBox1.Text)
        Raise(form.TextBox1, "OnLeave", EventArgs.Empty)
        Assert.Equal(Placeholder, form.TextBox1.Text)
        form.TextBox1.Text = "龙城"
        Raise(form.TextBox1, "OnClick", EventArgs.Empty)
        Raise(form.TextBox1, "OnLeave", EventArgs.Empty)
        Assert.Equal("龙城", form.TextBox1.Text)
    End Sub

    <Fact>
    Public Sub TreeLook_SelectedNodeFilledDodgerBlueOthersDrawnByDefault()
        form.TabControl1.SelectedTab = form.TabPage2
        Dim node As TreeNode = form.TreeView1.Nodes.Add("龙城 2010")
        Using bmp As New Bitmap(form.TreeView1.Width, form.TreeView1.Height), g As Graphics = Graphics.FromImage(bmp)
            Dim selected As New DrawTreeNodeEventArgs(g, node, node.Bounds, TreeNodeStates.Selected)
            form.TreeViewDrawNode(form.TreeView1, selected)
            Assert.False(selected.DrawDefault)
            Assert.Equal(Color.DodgerBlue.ToArgb, bmp.GetPixel(node.Bounds.Right - 1, node.Bounds.Top).ToArgb)
            Dim other As New DrawTreeNodeEventArgs(g, node, node.Bounds, 0)
            form.TreeViewDrawNode(form.TreeView1, other)
            Assert.True(other.DrawDefault)
        End Using
    End Sub

    <Fact>
    Public Sub Search_FillsTreeWithFilmsAndEachSeriesOnce()
        form.TextBox1.Text = "龙"
        ' Enter pressed twice quickly: the two searches must not mix their rows or nodes.
        Raise(form.TextBox1, "OnKeyUp", New KeyEventArgs(Keys.Enter))
        Raise(form.TextBox1, "OnKeyUp", New KeyEventArgs(Keys.Enter))
        Assert.True(WaitFor(Function() form.TabControl1.SelectedTab Is form.TabPage2))
        WaitFor(Function() False, 1)
        Dim names As String() = form.TreeView1.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray
        ' 龙门客栈 has no link and is dropped; 大话西游 does not hold the keyword.
        Assert.Equal({"龙门飞甲 2011", "龙骑士 2012", "龙之谷 2014", "龙虎门 2006", "龙城 2010", "神龙侠侣 2006", "龙's 家 2013"}, names)
        Assert.Equal("http://v.youku.com/v_show/id_XMzI0MDQ0.html", form.TreeView1.Nodes(0).Tag)
        ' The 迅雷看看 block comes first and is passed over for the 优酷 one.
        Dim series As TreeNode = form.TreeView1.Nodes(5)
        Assert.Null(series.Tag)
        Assert.Equal({"第 1 集", "第 2 集", "第 3 集"}, series.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        Assert.Equal("http://v.youku.com/v_show/id_XMTI0.html", series.Nodes(1).Tag)
        ' Its episode links have no query part: each ends at its closing quote.
        Assert.Equal({"http://v.qq.com/cover/x/a1.html", "http://v.qq.com/cover/x/a2.html"}, form.TreeView1.Nodes(6).Nodes.Cast(Of TreeNode).Select(Function(n) n.Tag))
    End Sub

    <Fact>
    Public Sub Search_EmptyBoxStartsNoneAndNoResultKeepsTree()
        form.TreeView1.Nodes.Add("旧结果")
        ' An empty keyword would match every entry of the stand-in's catalogue.
        form.TextBox1.Text = "  "
        form.Button1.PerformClick()
        Assert.False(WaitFor(Function() form.TreeView1.Nodes.Count <> 1, 2))
        Member("SearchKey", "没有这部片")
        Assert.Equal("旧结果", form.TreeView1.Nodes.Cast(Of TreeNode).Single.Text)
        Assert.Same(form.TabPage1, form.TabControl1.SelectedTab)
    End Sub

    <Fact>
    Public Sub Play_GetPlayHtmlGivesEachSitesPlayerWithItsIds()
        Assert.Contains("qplayer.swf?VideoIDS=XMzI0MDQ0&", Member("GetPlayHtml", "http://v.youku.com/v_show/id_XMzI0MDQ0.html"))
        Assert.Contains("player.video.qiyi.com/a1b2c3/0/0/v_19rr1.swf", Member("GetPlayHtml", "http://www.iqiyi.com/v_19rr1.html"))
        Assert.Contains("tudou.com/a/Ab3/&iid=2213&", Member("GetPlayHtml", "http://www.tudou.com/albumplay/Ab3/Cd4.html"))
        Assert.Contains("TPout.swf?vid=a1&", Member("GetPlayHtml", "http://v.qq.com/cover/x/a1.html"))
        Assert.Contains("sohu.com/1357/v.swf&topBar=1&autoplay=true&plid=2468&", Member("GetPlayHtml", "http://tv.sohu.com/20140101/n1.shtml"))
        Assert.Contains("swfPlayer.swf?id=2031&", Member("GetPlayHtml", "http://www.letv.com/ptv/vplay/2031.html"))
        Assert.Equal("", Member("GetPlayHtml", "http://www.example.org/v/1.html"))
        ' Mono's player never gets a document: playing ends without writing the markup, and no error.
        Member("Play1", "http://v.qq.com/cover/x/a1.html")
        Assert.Null(form.WebBrowser1.Document)
    End Sub
End Class
