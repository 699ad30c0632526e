Imports Xunit

''' <summary>
''' Tests for dalvoRa.Tree that compare its rendered HTML as exact substrings and regexes, so any
''' change to the emitted markup, spacing or quote style breaks them. The shared XML and subtree
''' checks come from TreeChecks.
''' </summary>
Public Class DalvoRaTests

    ' "a" is expanded with two leaves; "b", the last top-level node, is closed with one leaf.
    Private Shared Function SampleTree() As dalvoRa.Tree
        Dim t As New dalvoRa.Tree
        ' Parent "root" puts a node at the top level, and True as the fourth argument marks it
        ' expanded. A fifth argument, as in a2, replaces the default folder icon with another
        ' image.
        t.Add("root", "a", "Alpha", True)
        t.Add("a", "a1", "Alpha one")
        t.Add("a", "a2", "Alpha two", False, "doc.gif")
        t.Add("root", "b", "Beta")
        t.Add("b", "b1", "Beta one")
        Return t
    End Function

    <Fact>
    Public Sub RendersScriptStylesAndNestedRowsUnderBothPaths()
        Dim t = SampleTree()
        ' The asserts below tell the two paths apart by prefix: node icons come from
        ' TreeIcons_Path, while the stylesheet and the plus/minus images come from TreeStyle_Path.
        t.TreeIcons_Path = "/icons"
        t.TreeStyle_Path = "/styles/x"
        t.Width = "200px" : t.Height = "300px" : t.BackgroundColor = "#eeeeee" : t.Width_ScrollWider = "400px"
        Dim html = t.HTML()

        Assert.Contains("<LINK REL=stylesheet HREF=""/styles/x/", html)
        ' This checks order only: the ob_wk definition appears earlier in the page than the
        ' divTree container.
        Assert.True(html.IndexOf("function ob_wk(") < html.IndexOf("id=""divTree"""))
        Assert.Contains("os.src = ""/styles/x/plusik.gif"";", html)
        ' The container style is written as background, width, height and then overflow:auto.
        ' Width_ScrollWider becomes an inner div of that width wrapping the rows table.
        Assert.Contains("style=""background:#eeeeee; width:200px; height:300px; overflow:auto;""><div style=""width:400px;""><table", html)
        ' Expanded node a gets the minus image with an empty ob_wk URL argument, then a nested
        ' table holding the folder icon and a label cell whose id is the node id.
        Assert.Contains("<img class=ob_ic src='/styles/x/minus.gif' onclick=""ob_wk(this, '')""></td><td><table cellspacing=0 cellpadding=0 border=0 class=ob_zz><tr><td class=ob_ic><img class=ob_ic src='/icons/folder.gif'></td><td id=a onclick='ob_ft(this)' class=ob_td>Alpha</td>", html)
        Assert.Contains("<img class=ob_ic src='/icons/doc.gif'></td><td id=a2 ", html)
        ' a's children sit inside a's row, and that table closes before b's row opens, so b
        ' follows as a sibling of a, not as its child.
        Assert.Matches("id=a1 .*id=a2 .*</table></td></tr><tr>.*id=b ", html)
        AssertEndsWithNotice(html)
    End Sub

    <Fact>
    Public Sub ExpandedNodeOpensAndClosedNodeStaysShut()
        ' With no paths set, the style images resolve under /tree/treeStyle_Explorer.
        Dim html = SampleTree().HTML()

        Assert.Matches("src='/tree/treeStyle_Explorer/minus.gif'[^>]*>.*>Alpha</td></tr></table><table [^>]*display:block;"">", html)
        ' The closed node b shows plusik, its child table is display:none, and its child rows
        ' start with an &nbsp; spacer cell.
        Assert.Matches("src='/tree/treeStyle_Explorer/plusik.gif'[^>]*>.*>Beta</td></tr></table><table [^>]*display:none;""><tr><td class=ob_ic>&nbsp;</td>", html)
    End Sub

    <Fact>
    Public Sub ShowIconsOffPutsTheLeafImageInPlaceOfTheIcon()
        Dim t = SampleTree()
        t.ShowIcons = False
        Dim html = t.HTML()

        Assert.DoesNotContain("folder.gif", html)
        ' With icons off, the icon column holds n.gif from the style path, and a1's label table
        ' has no icon cell before the id cell.
        Assert.Contains("<tr><td class=ob_ic><img class=ob_ic src='/tree/treeStyle_Explorer/n.gif'></td><td><table cellspacing=0 cellpadding=0 border=0 class=ob_zz><tr><td id=a1 ", html)
        ' The selection script reads the id from childNodes[0] to match that one-cell label
        ' layout.
        Assert.Contains("selected_node_id = e.firstChild.firstChild.childNodes[0].id;", html)
    End Sub

    <Fact>
    Public Sub NodeUnderUnknownParentIsSkipped()
        Dim t = SampleTree()
        ' Parent "nowhere" was never added, so the node is dropped rather than placed at the top.
        t.Add("nowhere", "lost", "Lost node")

        Assert.DoesNotContain("Lost", t.HTML())
    End Sub

    <Fact>
    Public Sub SelectedNodeOpensItsAncestorsAndIsSelectedOnLoad()
        Dim t = SampleTree()
        ' Selecting b1 forces its closed parent b open, and the tail of the page calls ob_ft(b1)
        ' to select it on load.
        t.SelectedNode_Id = "b1"
        t.SelectedNode_Border = "2px dotted red"
        t.SelectedNode_Background_Color = "#ffee00"
        Dim html = t.HTML()

        Assert.Matches(">Beta</td></tr></table><table [^>]*display:block;"">", html)
        ' The chosen colour and border go into the selection script together with margin 0px,
        ' while the op2 reset uses 1px.
        Assert.Contains("e.style.backgroundColor = ""#ffee00"";" & vbCrLf & "        e.style.border = ""2px dotted red"";" & vbCrLf & "        e.style.margin = ""0px"";", html)
        Assert.Contains("op2.style.margin = ""1px"";", html)
        Assert.Contains("ob_ft(b1);", html.Substring(html.LastIndexOf("</div></div>")))
    End Sub

    <Fact>
    Public Sub CondensedSelectionLeavesBorderAndMarginOutAndDisabledLeavesTheClickOut()
        Dim t = SampleTree()
        t.Condensed = True
        Dim html = t.HTML()

        ' Condensed keeps the default #ccddee background but drops every border and margin line
        ' from the script.
        Assert.Contains("e.style.backgroundColor = ""#ccddee"";", html)
        Assert.DoesNotContain(".style.border", html)
        Assert.DoesNotContain(".style.margin", html)

        ' A fresh tree is used so that Condensed does not carry over into the disabled-selection
        ' check.
        t = SampleTree()
        t.SelectedNode_Enable = False
        Assert.DoesNotContain("onclick='ob_ft(this)'", t.HTML())
    End Sub

    <Fact>
    Public Sub OnDemandNodeLoadsItsSubtreeFromTheUrl()
        Dim t = SampleTree()
        ' The sixth argument is a URL. b2 gets a plusik expander passing that URL to ob_wk, plus a
        ' hidden Loading ... table, and the page carries the XMLHTTP script.
        t.Add("b", "b2", "Beta two", False, "folder.gif", "/sub?id=b2")
        Dim html = t.HTML()

        Assert.Contains("src='/tree/treeStyle_Explorer/plusik.gif' onclick=""ob_wk(this, '/sub?id=b2')""></td>", html)
        Assert.Contains("id=b2 onclick='ob_ft(this)' class=ob_td>Beta two</td></tr></table><table cellspacing=0 cellpadding=0 border=0 style=""display:NONE;""><TR><TD class=ob_td style=""color:#666666;"">Loading ...</TD></TR></table>", html)
        Assert.Contains("new ActiveXObject(""Microsoft.XMLHTTP"")", html)

        ' The reply to that URL is checked with a fresh tree rendered in NodeSubTree mode.
        AssertAnswersSubTree(New dalvoRa.Tree)
    End Sub

    <Fact>
    Public Sub SavesAndLoadsTheTreeAsXmlStringAndFile()
        AssertSavesAndLoadsXml(SampleTree(), Function() New dalvoRa.Tree)
    End Sub

    <Fact>
    Public Sub EmptyXmlStringOrPathIsIgnored()
        AssertEmptyXmlStringOrPathIsIgnored(SampleTree())
    End Sub

End Class
