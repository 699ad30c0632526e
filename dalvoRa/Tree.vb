Imports System.Xml

''' <summary>
''' Builds a tree in an XmlDocument, with one element per node named by its Id. HTML renders it as
''' nested HTML tables, together with the script that expands, collapses, selects and loads nodes on
''' demand. Add must run before HTML, because HTML sizes its buffer from the count that Add keeps.
''' </summary>
Public Class Tree

    ''' <summary>
    ''' Starts as an XML wrapper element holding a single root element. Each node Add creates sits
    ''' below root, and HTML reads root as the first child of the document element.
    ''' </summary>
    Private doc As New XmlDocument
    Private nod As XmlElement
    Private node_new As XmlNode
    ''' <summary>
    ''' nod_find and nod_parent are scratch references shared by Add and the selection walk in HTML.
    ''' Each use assigns them afresh before reading them.
    ''' </summary>
    Private nod_find As XmlNode
    Private nod_parent As XmlNode

    ''' <summary>
    ''' Raw CSS values. HTML turns each non-empty one into a declaration on the outer scrolling div;
    ''' for example, Width "320px" becomes "width:320px; ".
    ''' </summary>
    Public BackgroundColor As String
    Public BackgroundImage As String
    Public Height As String
    Public Width As String

    ''' <summary>
    ''' Width of the inner div, so content can scroll wider than the outer box. HTML drops it when
    ''' Width is empty.
    ''' </summary>
    Public Width_ScrollWider As String
    ''' <summary>
    ''' ShowIcons puts an icon cell before each node's text, which moves the text cell to index 1 in
    ''' its row; the ob_ft script depends on that index.
    ''' </summary>
    Public ShowIcons As Boolean
    ''' <summary>
    ''' TreeIcons_Path serves the node icons. TreeStyle_Path serves the toggle images, n.gif and the
    ''' stylesheet.
    ''' </summary>
    Public TreeIcons_Path As String
    Public TreeStyle_Path As String
    ''' <summary>
    ''' Written into the ob_ft script as the selected table's border and background.
    ''' SelectedNode_Enable decides whether text cells get the ob_ft onclick at all.
    ''' </summary>
    Public SelectedNode_Border As String = "1px solid #666666"
    Public SelectedNode_Background_Color As String = "#ccddee"
    Public SelectedNode_Enable As Boolean = True
    ''' <summary>
    ''' HTML opens every ancestor of this node and emits a call to ob_ft with it.
    ''' </summary>
    Public SelectedNode_Id As String
    ''' <summary>
    ''' When set, ob_ft changes only the background and leaves border and margin alone.
    ''' </summary>
    Public Condensed As Boolean = False
    ''' <summary>
    ''' Leaves out the stylesheet, the script and the selection call, so the output carries only the
    ''' wrapper and rows.
    ''' </summary>
    Public NodeSubTree As Boolean = False

    ''' <summary>
    ''' HTML sets this before ob_node_r runs, and ob_node_r copies it into every text cell.
    ''' </summary>
    Private html_onclick As String

    Private arrString() As String
    ''' <summary>
    ''' Counts stored nodes while Add runs, or all elements after a load. During HTML it becomes the
    ''' write cursor into arrString.
    ''' </summary>
    Private i As Long


    ''' <summary>
    ''' Creates an element named Id under the first element whose tag name is ParentId; top-level
    ''' nodes use "root". The attributes html, img, exp and url are stored in that order, and
    ''' ob_node_r reads them by position. An unknown parent returns without counting, and an Id that
    ''' is not a valid XML name makes CreateElement throw.
    ''' </summary>
    Public Sub Add(ByVal ParentId, ByVal Id, ByVal TextOrHTML, Optional ByVal Expanded = False, Optional ByVal ImgSrc = "folder.gif", Optional ByVal sNodeSubTreeURL = "")
        Dim val As String
        Dim nodes As XmlNodeList
        If Expanded = True Then
            val = "1"
        Else
            val = "0"
        End If

        node_new = doc.DocumentElement

        If Not nod_parent Is Nothing Then
            nod_parent = Nothing
        End If
        ' GetElementsByTagName searches in document order, so nodes(0) is the earliest match, or
        ' Nothing when there is none. With duplicate Ids, the first one becomes the parent.
        nodes = doc.GetElementsByTagName(ParentId)
        nod_parent = nodes(0)
        If nod_parent Is Nothing Then Exit Sub
        nod = doc.CreateElement(Id)
        nod.SetAttribute("html", TextOrHTML)
        ' The same element is appended four times. AppendChild moves a node that is already a
        ' child, so the parent ends with one copy, placed last.
        node_new = nod_parent.AppendChild(nod)
        nod.SetAttribute("img", ImgSrc)
        node_new = nod_parent.AppendChild(nod)
        nod.SetAttribute("exp", val)
        node_new = nod_parent.AppendChild(nod)
        nod.SetAttribute("url", sNodeSubTreeURL)
        node_new = nod_parent.AppendChild(nod)
        ' Counted only after the node is stored, because HTML sizes arrString from this count.
        i = i + 1
        If Not nodes Is Nothing Then
            nodes = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Recursively writes table rows for each child of node, descending into children between a
    ''' node's opening and closing rows. node_list must be node's own ChildNodes, because the loop
    ''' bound comes from the list while elements are taken from node by index. Each node fills at
    ''' most two arrString slots.
    ''' </summary>
    Private Sub ob_node_r(ByVal node_list As XmlNodeList, ByVal node As XmlNode)
        Dim j As Int32
        Dim node_html As XmlNode
        Dim child_nodes As XmlNodeList
        Dim img, TextOrHTML, display, imgT, id, sUrl, icon As String

        For j = 0 To node_list.Count - 1

            node_html = node.ChildNodes(j)

            ' Attributes 0 to 3 are html, img, exp and url, as Add sets them. Elements loaded from
            ' XML need all four, in that order.
            TextOrHTML = node_html.Attributes(0).Value
            imgT = node_html.Attributes(2).Value
            img = node_html.Attributes(1).Value
            sUrl = node_html.Attributes(3).Value
            If img = "" Or IsDBNull(img) Then
                img = "folder.gif"
            End If

            ' The element name becomes the text cell's unquoted id, which the selection call at
            ' the end of HTML refers to.
            id = "id=" & node_html.Name & " "

            ' An exp of "1" shows minus.gif and an open child table; any other value shows
            ' plusik.gif and a hidden one. ob_wk tells the two apart by the end of the image src.
            If imgT = "1" Then
                imgT = "minus"
                display = "block"
            Else
                imgT = "plusik"
                display = "none"
            End If

            child_nodes = node_html.ChildNodes

            If ShowIcons Then
                icon = "<td class=ob_ic><img class=ob_ic src='" & TreeIcons_Path & "/" & img & "'></td>"
            Else
                icon = ""
            End If

            ' Children take precedence over a URL: a node with both renders its children and
            ' passes an empty URL to ob_wk.
            If child_nodes.Count > 0 Then

                ' The children's table opened here stays open until the recursive call returns, so
                ' the closing row must come after it.
                arrString(i) = "<tr><td class=ob_ic><img class=ob_ic src='" & TreeStyle_Path & "/" & imgT & ".gif' onclick=""ob_wk(this, '')""></td><td><table cellspacing=0 cellpadding=0 border=0 class=ob_zz><tr>" & icon & "<td " & id & html_onclick & "class=ob_td>" & TextOrHTML & "</td></tr></table><table cellspacing=0 cellpadding=0 border=0 style=""display:" & display & ";"">"
                i = i + 1

                ob_node_r(child_nodes, node_html)

                arrString(i) = "</table></td></tr>"
                i = i + 1

            ElseIf child_nodes.Count = 0 And sUrl = "" Then

                ' With icons on, the toggle column is a blank cell; without them it shows n.gif.
                If ShowIcons Then
                    arrString(i) = "<tr><td class=ob_ic>&nbsp;</td>"
                Else
                    arrString(i) = "<tr><td class=ob_ic><img class=ob_ic src='" & TreeStyle_Path & "/n.gif'></td>"
                End If
                i = i + 1

                arrString(i) = "<td><table cellspacing=0 cellpadding=0 border=0 class=ob_zz><tr>" & icon & "<td " & id & html_onclick & "class=ob_td>" & TextOrHTML & "</td></tr></table></td></tr>"
                i = i + 1

            ElseIf child_nodes.Count = 0 And sUrl <> "" Then

                If ShowIcons Then
                    icon = "<td class=ob_ic><img class=ob_ic src='" & TreeIcons_Path & "/" & img & "'></td>"
                Else
                    icon = ""
                End If
                ' Advances before writing, so this case also spans two slots; the first stays
                ' empty and joins as nothing.
                i = i + 1

                ' Starts collapsed with plusik.gif, whose src ends in "usik.gif". The first click
                ' in ob_wk opens it and, while the hidden table still reads "Loading ...", fetches
                ' sUrl to replace that table.
                arrString(i) = "<tr><td class=ob_ic><img class=ob_ic src='" & TreeStyle_Path & "/plusik.gif' onclick=""ob_wk(this, '" & sUrl & "')""></td><td><table cellspacing=0 cellpadding=0 border=0 class=ob_zz><tr>" & icon & "<td " & id & html_onclick & "class=ob_td>" & TextOrHTML & "</td></tr></table><table cellspacing=0 cellpadding=0 border=0 style=""display:NONE;""><TR><TD class=ob_td style=""color:#666666;"">Loading ...</TD></TR></table></td></tr>"
                i = i + 1

            End If

        Next j
        If Not node_html Is Nothing Then
            node_html = Nothing
        End If
        If Not child_nodes Is Nothing Then
            child_nodes = Nothing
        End If

    End Sub


    ''' <summary>
    ''' Saves the document as it stands, including exp values set by the selection walk in HTML. An
    ''' empty path does nothing.
    ''' </summary>
    Public Sub XML_WriteToFile(ByVal PathFile)
        If IsDBNull(PathFile) Or PathFile = "" Then
            Exit Sub
        Else
            doc.Save(PathFile)
        End If
    End Sub

    ''' <summary>
    ''' Replaces the whole tree, so the file must keep the wrapper, root and attribute layout that
    ''' Add writes. i becomes the count of every element, wrapper and root included, which keeps the
    ''' buffer in HTML large enough for the loaded nodes.
    ''' </summary>
    Public Sub XML_LoadFromFile(ByVal PathFile)
        If IsDBNull(PathFile) Or PathFile = "" Then
            Exit Sub
        Else
            doc.Load(PathFile)
            i = doc.GetElementsByTagName("*").Count
        End If
    End Sub


    Public Function XML_WriteToString() As String
        XML_WriteToString = doc.OuterXml
    End Function

    ''' <summary>
    ''' Same as XML_LoadFromFile, but parses the text itself; empty text leaves the current tree.
    ''' </summary>
    Public Sub XML_LoadFromString(ByVal s)
        If IsDBNull(s) Or s = "" Then
            Exit Sub
        Else
            doc.LoadXml(s)
            i = doc.GetElementsByTagName("*").Count
        End If
    End Sub

    Sub New()
        ' Set before any load, so Load and LoadXml resolve no external resources.
        doc.XmlResolver = Nothing
        doc.LoadXml("<XML type=""text/xml""><root></root></XML>")
        ShowIcons = True
        TreeIcons_Path = "/tree"
        TreeStyle_Path = "/tree/treeStyle_Explorer"
    End Sub


    ''' <summary>
    ''' Builds the fragment as pieces in arrString and joins them: the optional stylesheet and
    ''' script, the selection walk, the rows from ob_node_r, the selection call and a trailing
    ''' comment. Because i is reset and used as the cursor, a later Add keeps counting from where
    ''' the cursor ended.
    ''' </summary>
    Public Function HTML() As String
        Dim ind As Integer
        Dim k_size As XmlNodeList
        ' Copies of the style fields: HTML() wraps these, so the fields keep what the page set.
        Dim Width_ScrollWider As String = Me.Width_ScrollWider, Width As String = Me.Width, Height As String = Me.Height
        Dim BackgroundImage As String = Me.BackgroundImage, BackgroundColor As String = Me.BackgroundColor

        ' Each node takes at most two slots and the fixed pieces at most fifteen. For 5 nodes,
        ' ReDim(40) gives 41 slots against at most 25 used, and unused slots join as empty text.
        ReDim arrString(i * 2 + 30)
        i = 0

        If Width_ScrollWider <> "" Then
            Width_ScrollWider = " style=""width:" & Width_ScrollWider & ";"""
        End If
        If Width <> "" Then
            Width = "width:" & Width & "; "
        Else
            ' Without a Width, the inner scroll width is dropped as well.
            Width_ScrollWider = ""
        End If
        If Height <> "" Then
            Height = "height:" & Height & "; "
        End If
        If BackgroundImage <> "" Then
            BackgroundImage = "background-image: url('" & BackgroundImage & "'); "
        End If
        If BackgroundColor <> "" Then
            BackgroundColor = "background:" & BackgroundColor & "; "
        End If

        If SelectedNode_Enable Then
            html_onclick = "onclick='ob_ft(this)' "
        Else
            html_onclick = ""
        End If

        ' Skipped for NodeSubTree, so a fetched subtree carries only its rows and wrapper.
        If Not NodeSubTree Then
            arrString(i) = vbCrLf & "<!--   ASP TreeView component   http://www.vendor.example   -->" & vbCrLf & vbCrLf & "<LINK REL=stylesheet HREF=""" & TreeStyle_Path & "/obout_treeview.css"" > " & vbCrLf
            i = i + 1
            ' ob_wk gets from the toggle image to the children table through
            ' parentNode.nextSibling.firstChild.nextSibling, so the rows from ob_node_r must keep
            ' that shape. It compares the src's last eight characters: "inus.gif" for minus,
            ' "usik.gif" for plusik.
            arrString(i) = "<SCRIPT LANGUAGE=""JavaScript"">" & vbCrLf & _
                "<!--" & vbCrLf & _
                "var op2, ob_tb, ob_url, selected_node_id;" & vbCrLf & _
                "function ob_wk(os, url) {" & vbCrLf & _
                "    var ot = os.parentNode.nextSibling.firstChild.nextSibling;" & vbCrLf & _
                "    var lensrc = (os.src.length - 8);" & vbCrLf & _
                "    var s = os.src.substr(lensrc, 8);" & vbCrLf & _
                "    if (s == ""inus.gif"") {" & vbCrLf & _
                "        ot.style.display = ""none"";" & vbCrLf & _
                "        os.src = """ & TreeStyle_Path & "/plusik.gif"";" & vbCrLf & _
                "    }" & vbCrLf & _
                "    if (s == ""usik.gif"") {" & vbCrLf & _
                "        ot.style.display = ""block"";" & vbCrLf & _
                "        os.src = """ & TreeStyle_Path & "/minus.gif"";" & vbCrLf & _
                "    if (url != """") {" & vbCrLf & _
                "        var s = os.parentNode.nextSibling.firstChild.nextSibling.innerText;" & vbCrLf & _
                "        if (s != ""Loading ..."") {" & vbCrLf & _
                "            return;" & vbCrLf & _
                "        }" & vbCrLf & _
                "        ob_url = url;" & vbCrLf & _
                "        ob_tb = os;" & vbCrLf & _
                "        window.setTimeout(""ob_tm()"", 100);" & vbCrLf & _
                "    }" & vbCrLf & _
                "    }" & vbCrLf & _
                "}" & vbCrLf & vbCrLf
            i = i + 1
            ' ob_tm fetches ob_url synchronously through an XMLHTTP ActiveX object. It then
            ' replaces the placeholder table with the response text.
            arrString(i) = "function ob_tm() {" & vbCrLf & _
                vbTab & "var xmlhttp = new ActiveXObject(""Microsoft.XMLHTTP"");" & vbCrLf & _
                vbTab & "xmlhttp.open(""GET"", ob_url, false);" & vbCrLf & _
                vbTab & "xmlhttp.send("""");" & vbCrLf & _
                vbTab & "ob_tb.parentNode.nextSibling.firstChild.nextSibling.outerHTML = xmlhttp.responseText;" & vbCrLf & _
                "}" & vbCrLf & vbCrLf
            i = i + 1
            ' ob_ft climbs from the clicked cell to the enclosing ob_zz table, resets the previous
            ' table held in op2, then marks this one.
            arrString(i) = "function ob_ft(e) {" & vbCrLf & _
                "    if (e.tagName == ""TABLE"" && e.className == ""ob_zz"") {" & vbCrLf & _
                "        if (typeof op2 != ""undefined"") {" & vbCrLf & _
                "            op2.style.backgroundColor = ""transparent"";" & vbCrLf
            i = i + 1
            If Not Condensed Then
                arrString(i) = "            op2.style.border = ""0px solid #999999"";" & vbCrLf & _
                    "            op2.style.margin = ""1px"";" & vbCrLf
                i = i + 1
            End If
            arrString(i) = "        }" & vbCrLf & "        e.style.backgroundColor = """ & SelectedNode_Background_Color & """;" & vbCrLf
            i = i + 1
            If Not Condensed Then
                arrString(i) = "        e.style.border = """ & SelectedNode_Border & """;" & vbCrLf & "        e.style.margin = ""0px"";" & vbCrLf
                i = i + 1
            End If
            ' The text cell is second in the ob_zz row when an icon cell precedes it.
            ' selected_node_id therefore reads child index 1 with icons and index 0 without.
            If ShowIcons Then
                ind = 1
            Else
                ind = 0
            End If
            arrString(i) = "        op2 = e;" & vbCrLf & "        selected_node_id = e.firstChild.firstChild.childNodes[" & ind & "].id;" & vbCrLf & _
                "    }" & vbCrLf & _
                "    else {" & vbCrLf & _
                "        ob_ft(e.parentNode);" & vbCrLf & _
                "    }" & vbCrLf & _
                "}" & vbCrLf & vbCrLf
            i = i + 1
            ' ob_os climbs six parents from e to a row's first cell and clicks it if that cell
            ' holds a toggle image; otherwise it retries from e's parent.
            arrString(i) = "function ob_os(e){" & vbCrLf & _
                "    var os = e.parentNode.parentNode.parentNode.parentNode.parentNode.parentNode.firstChild.firstChild;" & vbCrLf & _
                "    if (os != null) {" & vbCrLf & _
                "    if ((typeof os != ""undefined"") && (os.tagName == ""IMG"")) {" & vbCrLf & _
                "        var lensrc = (os.src.length - 8);" & vbCrLf & _
                "        var s = os.src.substr(lensrc, 8);" & vbCrLf & _
                "        if ((s == ""inus.gif"") || (s == ""usik.gif"")) {" & vbCrLf & _
                "            e.parentNode.parentNode.parentNode.parentNode.parentNode.parentNode.firstChild.firstChild.click();" & vbCrLf & _
                "        }" & vbCrLf & _
                "    }" & vbCrLf & _
                "    else {" & vbCrLf & _
                "        ob_os(e.parentNode);" & vbCrLf & _
                "    }" & vbCrLf & _
                "}}" & vbCrLf & vbCrLf & _
                "//-->" & vbCrLf & _
                "</SCRIPT>" & vbCrLf
            i = i + 1
        End If

        ' Opens the path to the selected node by setting exp to "1" on each ancestor below root,
        ' and the change stays in the document. An Id with no matching element skips the loop.
        If SelectedNode_Id <> "" Then
            k_size = doc.GetElementsByTagName(SelectedNode_Id)
            nod_find = k_size(0)

            Do Until nod_find Is Nothing
                nod_parent = nod_find.ParentNode
                If nod_parent.Name = "root" Then Exit Do
                ' Attribute 2 is exp in Add's order.
                nod_parent.Attributes(2).Value = "1"
                nod_find = nod_parent
                nod_parent = Nothing
            Loop

            If Not nod_find Is Nothing Then
                nod_find = Nothing
            End If
            If Not nod_parent Is Nothing Then
                nod_parent = Nothing
            End If
            If Not k_size Is Nothing Then
                k_size = Nothing
            End If
        End If

        ' The wrapper's first child is root, whose children are the top-level nodes.
        nod_find = doc.DocumentElement.ChildNodes(0)
        k_size = doc.DocumentElement.ChildNodes(0).ChildNodes

        arrString(i) = vbCrLf & "<!--   ASP TreeView component   http://www.vendor.example   -->" & vbCrLf & vbCrLf
        i = i + 1
        arrString(i) = "<div id=""divTree"" name=""divTree"" style=""" & BackgroundColor & BackgroundImage & Width & Height & "overflow:auto;""><div" & Width_ScrollWider & "><table cellspacing=0 cellpadding=0 border=0 style=""display:block;"">"
        i = i + 1

        ob_node_r(k_size, nod_find)

        arrString(i) = "</table>"
        i = i + 1
        arrString(i) = "</div></div>" & vbCrLf
        i = i + 1
        If SelectedNode_Id <> "" And NodeSubTree = False Then
            ' The Id is written unquoted, so the script names it as a bare identifier rather than
            ' looking it up by id.
            arrString(i) = "<SCRIPT LANGUAGE=""JavaScript""><!--" & vbCrLf & "ob_ft(" & SelectedNode_Id & ");" & vbCrLf & "//--></script>" & vbCrLf
            i = i + 1
        End If

        If Not k_size Is Nothing Then
            k_size = Nothing
        End If

        ' Written without advancing i, so the notice below takes this same slot when it applies.
        arrString(i) = vbCrLf & "<!--   ASP TreeView component   http://www.vendor.example   -->" & vbCrLf & vbCrLf

        ' Once the current time reaches the fixed cutoff in this test, an evaluation notice
        ' replaces the trailing comment.
        If Date.Now >= #5/25/2004# Then
            arrString(i) = "<table cellspacing=5 cellpadding=5 border=1><tr><td style=""font:11px verdana; background:ffffff;"" align=center>&nbsp;<br><a href=""http://www.component.example"">component.example</a><br>&nbsp;<br>Evaluation has expired.<br><a href=""http://www.vendor.example/purchase.asp"">Info...</a><br>&nbsp;</td></tr></td></tr></table>"
            i = i + 1
        End If

        ' Slots never written are Nothing and join as empty text.
        HTML = Join(arrString, "")

    End Function

End Class
