Imports Xunit

''' <summary>
''' Tests for mibeTro.Tree: an Add with parent "" becomes a header row above the nodes, and nodes
''' past the twenty-first are not kept.
''' </summary>
Public Class MibeTroTests

    <Fact>
    Public Sub FirstAddBecomesTheHeaderAndNodesNestUnderRoot()
        Dim t As New mibeTro.Tree
        ' Parent "" makes this the header row. It is rendered once, with its image under /tree.
        t.Add("", "top", "My tree", False, "top.gif")
        t.Add("root", "a", "Alpha", True)
        t.Add("a", "a1", "Alpha one", False, "doc.gif")
        t.Add("root", "b", "Beta")
        t.Add("nowhere", "lost", "Lost node")
        Dim html = t.HTML()

        Assert.Contains("<div id=""divTree"" name=""divTree"" style=""overflow:auto;""><div><table cellspacing=0 cellpadding=0 border=0><tr><td width=19 valign=top><img src='/tree/top.gif'></td><td onclick='ob_c(this)' class=ob_td>My tree</td></tr></table><table", html)
        Assert.Equal(1, Text.RegularExpressions.Regex.Matches(html, "My tree").Count)
        ' Expanded nodes use ob_wo on the minus image here, and the default node icon is spelled
        ' Folder.gif.
        Assert.Contains("<img width=19 class=ob_ic src='/tree/minus.gif' onclick=""ob_wo(this)""></td><td><table cellspacing=0 cellpadding=0 border=0 class=ob_zz><tr><td width=1 class=ob_ic><img width=16 class=ob_ic src='/tree/Folder.gif'></td><td onclick='ob_c(this)' class=ob_td>Alpha</td>", html)
        Assert.Matches("display:block;""><tr><td width=1 class=ob_ic><img width=19 class=ob_ic src='/tree/hr_l.gif'></td>.*src='/tree/doc.gif'></td><td onclick='ob_c\(this\)' class=ob_td>Alpha one</td>.*src='/tree/hr_l.gif'>.*>Beta</td>", html)
        Assert.DoesNotContain("Lost", html)
    End Sub

    <Fact>
    Public Sub EmptyImageFallsBackToTheFolderIcon()
        Dim t As New mibeTro.Tree
        ' An empty header image falls back to folder.gif, lower-case, unlike the Folder.gif
        ' default for nodes.
        t.Add("", "top", "My tree", False, "")

        Assert.Contains("<img src='/tree/folder.gif'>", t.HTML())
    End Sub

    <Fact>
    Public Sub KeepsTwentyOneNodesAndShowsTheNotice()
        Dim t As New mibeTro.Tree
        ' The trailing dot keeps one label from matching inside another; for example, "Node 2."
        ' does not match within "Node 21.".
        For n As Integer = 1 To 22
            t.Add("root", "n" & n, "Node " & n & ".")
        Next
        Dim html = t.HTML()

        Assert.Contains("Node 21.", html)
        Assert.DoesNotContain("Node 22.", html)
        ' Once the node limit is passed, the expiry notice still follows the container.
        Assert.Contains("Evaluation has expired.", html.Substring(html.LastIndexOf("</div></div>")))
    End Sub

End Class
