Imports Xunit

''' <summary>
''' Tests for miveTo.Tree, which adds a header row and chooses connector images by whether a node is
''' the last sibling. It writes on-demand URLs with JavaScript unicode escapes.
''' </summary>
Public Class MiveToTests

    ' "a" is expanded with two leaves; "b", the last top-level node, is closed with one leaf.
    Private Shared Function SampleTree(Optional ByVal iconsPath As String = "/tree") As miveTo.Tree
        Dim t As New miveTo.Tree
        ' Every image and the stylesheet asserted below come from this one path.
        t.TreeIcons_Path = iconsPath
        ' Parent "" makes this the header row.
        t.Add("", "top", "My tree", False, "top.gif")
        t.Add("root", "a", "Alpha", True)
        t.Add("a", "a1", "Alpha one")
        t.Add("a", "a2", "Alpha two", False, "doc.gif")
        t.Add("root", "b", "Beta")
        t.Add("b", "b1", "Beta one")
        Return t
    End Function

    <Fact>
    Public Sub RendersScriptHeaderStylesAndNestedRows()
        Dim t = SampleTree("/icons")
        t.Width = "200px" : t.Height = "300px" : t.BackgroundColor = "#eeeeee" : t.Width_ScrollWider = "400px"
        Dim html = t.HTML()

        Assert.Contains("<LINK REL=stylesheet HREF=""/icons/", html)
        Assert.True(html.IndexOf("function ob_wk(") < html.IndexOf("id=""divTree"""))
        ' Overflow is written as separate overflow-X and overflow-Y rules, and the header row is
        ' the first table inside the scroll div.
        Assert.Contains("style=""background:#eeeeee; width:200px; height:300px; overflow-X:auto; overflow-Y:auto;""><div style=""width:400px;""><table cellspacing=0 cellpadding=0 border=0><tr><td width=19 valign=top><img src='/icons/top.gif'></td><td onclick='ob_ft(this)' class=ob_td>My tree</td>", html)
        Assert.Contains("<img width=16 class=ob_ic src='/icons/doc.gif'></td><td id=a2 onclick='ob_ft(this)' class=ob_td>Alpha two</td>", html)
        Assert.Matches("id=a onclick='ob_ft\(this\)' class=ob_td>Alpha</td></tr></table><table [^>]*display:block;"">.*id=a1 .*id=a2 .*</table></td></tr><tr>.*id=b ", html)
        ' The header's id, top, is never written onto its cell.
        Assert.DoesNotContain("id=top", html)
        AssertEndsWithNotice(html)
    End Sub

    <Fact>
    Public Sub ExpandedNodeOpensClosedNodeStaysShutAndLastSiblingTurnsTheCorner()
        Dim html = SampleTree().HTML()

        ' a has a following sibling, so its expander cell gets the vertical.gif background and a
        ' plain minus. b is last, so its cell has an empty style and the plusik_l image.
        Assert.Contains("<td width=1 class=ob_ic style=""background-image: url('/tree/vertical.gif');""><img width=19 class=ob_ic src='/tree/minus.gif' onclick=""ob_wk(this, '')"">", html)
        Assert.Contains("<td width=1 class=ob_ic style=""""><img width=19 class=ob_ic src='/tree/plusik_l.gif' onclick=""ob_wk(this, '')"">", html)
        ' b1 is b's only child and so gets the corner hr_l. Under a, a1 gets hr and the last
        ' child, a2, gets hr_l.
        Assert.Matches("id=b onclick[^>]*>Beta</td></tr></table><table [^>]*display:none;""><tr><td width=1 class=ob_ic><img width=19 class=ob_ic src='/tree/hr_l.gif'>", html)
        Assert.Matches("src='/tree/hr.gif'>.*id=a1 .*src='/tree/hr_l.gif'>.*id=a2 ", html)
    End Sub

    <Fact>
    Public Sub ShowIconsOffLeavesNodeIconsOutAndScrollWidthNeedsAWidth()
        Dim t = SampleTree()
        t.ShowIcons = False
        t.Width_ScrollWider = "400px"
        Dim html = t.HTML()

        ' With icons off, no width=16 node icon is written and the label cell follows directly.
        Assert.DoesNotContain("width=16", html)
        Assert.Contains("<td id=a1 onclick", html)
        ' Width_ScrollWider without a Width leaves the inner div with no width.
        Assert.Contains("overflow-Y:auto;""><div><table", html)
    End Sub

    <Fact>
    Public Sub NodeUnderUnknownParentIsSkipped()
        Dim t = SampleTree()
        t.Add("nowhere", "lost", "Lost node")
        ' A child of a dropped node is dropped as well, and neither reaches the XML.
        t.Add("lost", "lost1", "Lost child")

        Assert.DoesNotContain("Lost", t.HTML())
        Assert.DoesNotContain("lost", t.XML_WriteToString())
    End Sub

    <Fact>
    Public Sub SelectedNodeOpensItsAncestorsAndIsSelectedOnLoad()
        Dim t = SampleTree()
        t.SelectedNode_Id = "b1"
        t.SelectedNode_Border = "2px dotted red"
        t.SelectedNode_Background_Color = "#ffee00"
        Dim html = t.HTML()

        ' Opening b for the selection switches its expander to minus_l, the last-sibling minus.
        Assert.Matches("src='/tree/minus_l.gif'[^>]*></td><td>.*id=b onclick[^>]*>Beta</td></tr></table><table [^>]*display:block;"">", html)
        Assert.Contains("os.style.backgroundColor = ""#ffee00"";" & vbCrLf & "    os.style.border = ""2px dotted red"";", html)
        ' On load the tail finds the node through getElementById and passes it to ob_ft.
        Assert.Contains("ob_ft(document.getElementById('b1'));", html.Substring(html.LastIndexOf("</div></div>")))
    End Sub

    <Fact>
    Public Sub DisabledSelectionLeavesTheClickOut()
        Dim t = SampleTree()
        t.SelectedNode_Enable = False

        Assert.DoesNotContain("onclick='ob_ft(this)'", t.HTML())
    End Sub

    <Fact>
    Public Sub OnDemandNodeLoadsItsSubtreeFromTheUrl()
        Dim t = SampleTree()
        t.Add("b", "b2", "Beta two", False, "", "/sub?id=b2")
        Dim html = t.HTML()

        Assert.Contains("src='/tree/plusik_l.gif' onclick=""ob_wk(this, '\u002fsub\u003fid\u003db2')""></td>", html)
        Assert.Contains("id=b2 onclick='ob_ft(this)' class=ob_td>Beta two</td></tr></table><table cellspacing=0 cellpadding=0 border=0 style=""display:NONE;""><TR><TD class=ob_td style=""color:#666666;"">Loading ...</TD></TR></table>", html)
        Assert.Contains("new ActiveXObject(""Microsoft.XMLHTTP"")", html)

        Dim answer = AssertAnswersSubTree(New miveTo.Tree)
        ' The subtree reply leaves out the valign=top header row.
        Assert.DoesNotContain("valign=top", answer)
    End Sub

    <Fact>
    Public Sub SavesAndLoadsTheTreeAsXmlStringAndFile()
        AssertSavesAndLoadsXml(SampleTree(), Function() New miveTo.Tree)
    End Sub

    <Fact>
    Public Sub EmptyXmlStringOrPathIsIgnored()
        AssertEmptyXmlStringOrPathIsIgnored(SampleTree())
    End Sub

End Class
