Imports System.Xml

''' <summary>
''' Builds the same XML-backed tree as nested HTML tables. It adds a header row taken from the first
''' Add, corner and vertical-line images that depend on sibling position, and escaping for values
''' written into script.
''' </summary>
Public Class Tree

    ''' <summary>
    ''' Starts as a wrapper element holding a single root element. Top-level nodes use "root" as
    ''' ParentId, and HTML reads root as the wrapper's first child.
    ''' </summary>
    Private xDoc As XmlDocument = New XmlDocument
    Private NewNode As XmlElement
    Private xNode_SubTree As XmlNode
    ''' <summary>
    ''' xNode_Selected_Node and xNode_ParentNode are scratch references shared by Add and the
    ''' selection walk in HTML. Each use assigns them before reading.
    ''' </summary>
    Private xNode_Selected_Node As XmlNode

    Private xNode_ParentNode As XmlNode
    Public BackgroundColor As String
    Public BackgroundImage As String
    Public Height As String
    Public Width As String
    ''' <summary>
    ''' Inner div width, kept only when Width is set.
    ''' </summary>
    Public Width_ScrollWider As String
    ''' <summary>
    ''' The header row is split at the text cell's open tag, so HTML can put the selection onclick
    ''' between the two halves.
    ''' </summary>
    Private RootRowAdded As Boolean
    Private _RootRowStart As String
    Private _RootRowEnd As String
    ''' <summary>
    ''' Adds a 16-pixel icon cell before each node's text.
    ''' </summary>
    Public ShowIcons As Boolean
    Public TreeIcons_Path As String
    Public SelectedNode_Border As String = "1px solid #666666"
    Public SelectedNode_Background_Color As String = "#ccddee"
    Public SelectedNode_Enable As Boolean = True
    Public SelectedNode_Id As String
    ''' <summary>
    ''' Must be set before the first Add, which otherwise turns that node's text into the header
    ''' row.
    ''' </summary>
    Public NodeSubTree As Boolean = False
    ''' <summary>
    ''' Set by HTML before GetSubNodes runs and copied into every text cell.
    ''' </summary>
    Private _SelectOnClick As String
    Private ArrayHTML() As String
    ''' <summary>
    ''' Counts stored nodes, or all elements after a load, until HTML resets it and uses it as the
    ''' write cursor into ArrayHTML.
    ''' </summary>
    Private ArrayL As Long


    ''' <summary>
    ''' Adds an element named Id under the first element whose tag name is ParentId, with html, img,
    ''' exp and url attributes in that order, which GetSubNodes reads by position. An unknown parent
    ''' returns without counting, and an Id that is not a valid XML name makes CreateElement throw.
    ''' </summary>
    Public Sub Add(ByVal ParentId As Object, ByVal Id As Object, ByVal TextOrHTML As Object, Optional ByVal Expanded As Object = False, Optional ByVal ImgSrc As Object = "Folder.gif", Optional ByVal sNodeSubTreeURL As Object = "")
        ' An empty image falls back to Folder.gif.
        If ImgSrc = "" Then : ImgSrc = "Folder.gif" : End If
        Dim NodeExp As String
        Dim NodeParent As XmlNodeList

        If NodeSubTree = True Then : RootRowAdded = True : End If

        ' Only the first Add builds the header, from its own image and text, and it does so
        ' whether or not its parent exists and the node is stored.
        If RootRowAdded = False Then
            RootRowAdded = True
            _RootRowStart = "<table cellspacing=0 cellpadding=0 border=0><tr><td width=19 valign=top><img src='" & TreeIcons_Path & "/" & ImgSrc & "'></td><td "
            _RootRowEnd = "class=ob_td>" & TextOrHTML & "</td></tr></table>"
        End If

        If Expanded = True Then
            NodeExp = "1"
        Else
            NodeExp = "0"
        End If

        xNode_SubTree = xDoc.DocumentElement
        If Not xNode_Selected_Node Is Nothing Then : xNode_Selected_Node = Nothing : End If

        ' The earliest element in document order with this tag name becomes the parent, so with
        ' duplicate Ids the first one wins.
        NodeParent = xDoc.GetElementsByTagName(ParentId)
        xNode_Selected_Node = NodeParent.Item(0)

        If xNode_Selected_Node Is Nothing Then : Exit Sub : End If

        NewNode = xDoc.CreateElement(Id)
        NewNode.SetAttribute("html", TextOrHTML)
        ' AppendChild moves an element that is already a child, so the four appends leave the
        ' parent with a single copy, placed last.
        xNode_SubTree = xNode_Selected_Node.AppendChild(NewNode)
        NewNode.SetAttribute("img", ImgSrc)
        xNode_SubTree = xNode_Selected_Node.AppendChild(NewNode)
        NewNode.SetAttribute("exp", NodeExp)
        xNode_SubTree = xNode_Selected_Node.AppendChild(NewNode)
        NewNode.SetAttribute("url", sNodeSubTreeURL)
        xNode_SubTree = xNode_Selected_Node.AppendChild(NewNode)
        ' Counted only after the node is stored, because HTML sizes ArrayHTML from this count.
        ArrayL = ArrayL + 1

        If Not NodeParent Is Nothing Then : NodeParent = Nothing : End If
    End Sub

    ''' <summary>
    ''' Recursively writes rows for each child of xDoc_XmlElement, descending into children between
    ''' a node's opening and closing rows. NodeElements must be that element's own ChildNodes,
    ''' because the bound comes from the list while elements are taken by index. A node fills at
    ''' most two ArrayHTML slots.
    ''' </summary>
    Private Sub GetSubNodes(ByVal NodeElements As XmlNodeList, ByVal xDoc_XmlElement As XmlNode)

        Dim i_Count As Integer
        Dim xmlNode_html As String
        Dim vertical_style As String
        Dim node_display As String
        Dim toggle_img As String
        Dim icon_html As String
        Dim xmlNode_img As String
        Dim vertical_path As String
        Dim sNodeSubTreeURL As String
        Dim id_attribute As String
        Dim ChildNode As XmlNode
        Dim xml_ChildNodes As XmlNodeList

        For i_Count = 0 To NodeElements.Count - 1
            ChildNode = xDoc_XmlElement.ChildNodes(i_Count)
            ' Attributes 0 to 3 are html, img, exp and url, in Add's order. Loaded XML needs all
            ' four, in that order.
            xmlNode_html = ChildNode.Attributes(0).Value
            toggle_img = ChildNode.Attributes(2).Value
            xmlNode_img = ChildNode.Attributes(1).Value
            sNodeSubTreeURL = ChildNode.Attributes(3).Value

            ' The element name becomes the cell's unquoted id, which the selection call finds
            ' through getElementById.
            id_attribute = "id=" & ChildNode.Name & " "

            ' An exp of "1" shows minus and an open child table; any other value shows plusik and
            ' a hidden one.
            If toggle_img = "1" Then : toggle_img = "minus" : node_display = "block" : Else : toggle_img = "plusik" : node_display = "none" : End If
            xml_ChildNodes = ChildNode.ChildNodes

            ' The last sibling gets the "_l" corner image and no line. Earlier siblings draw
            ' vertical.gif behind their toggle cell, so the line continues down to the next
            ' sibling.
            If i_Count = NodeElements.Count - 1 Then
                vertical_path = "_l"
                vertical_style = ""
            Else
                vertical_path = ""
                vertical_style = "background-image: url('" & TreeIcons_Path & "/vertical.gif');"
            End If

            If ShowIcons Then
                icon_html = "<td width=1 class=ob_ic><img width=16 class=ob_ic src='" & TreeIcons_Path & "/" & xmlNode_img & "'></td>"
            Else
                icon_html = ""
            End If

            ' Children take precedence over a URL, and the children's table stays open until the
            ' recursive call returns.
            If xml_ChildNodes.Count > 0 Then
                ArrayHTML(ArrayL) = "<tr><td width=1 class=ob_ic style=""" & vertical_style & _
                                    """><img width=19 class=ob_ic src='" & _
                                    TreeIcons_Path & "/" & toggle_img & vertical_path & _
                                    ".gif' onclick=""ob_wk(this, '')""></td><td><table cellspacing=0 cellpadding=0 border=0 class=ob_zz><tr>" & _
                                    icon_html & "<td " & id_attribute & _SelectOnClick & "class=ob_td>" & xmlNode_html & _
                                    "</td></tr></table><table cellspacing=0 cellpadding=0 border=0 style=""display:" & _
                                    node_display & ";"">"
                ArrayL = ArrayL + 1
                GetSubNodes(xml_ChildNodes, ChildNode)
                ArrayHTML(ArrayL) = "</table></td></tr>"
                ArrayL = ArrayL + 1
            ElseIf xml_ChildNodes.Count = 0 And sNodeSubTreeURL = "" Then
                ' Both branches write the same hr image cell; the icon, if any, goes into the next
                ' piece with the text.
                If ShowIcons Then
                    ArrayHTML(ArrayL) = "<tr><td width=1 class=ob_ic><img width=19 class=ob_ic src='" & _
                                        TreeIcons_Path & "/hr" & vertical_path & ".gif'></td>"
                Else
                    ArrayHTML(ArrayL) = "<tr><td width=1 class=ob_ic><img width=19 class=ob_ic src='" & _
                                        TreeIcons_Path & "/hr" & vertical_path & ".gif'></td>"
                End If
                ArrayL = ArrayL + 1
                ArrayHTML(ArrayL) = "<td><table cellspacing=0 cellpadding=0 border=0 class=ob_zz><tr>" & _
                                    icon_html & "<td " & id_attribute & _SelectOnClick & "class=ob_td>" & xmlNode_html & _
                                    "</td></tr></table></td></tr>"
                ArrayL = ArrayL + 1
            ElseIf xml_ChildNodes.Count = 0 And sNodeSubTreeURL <> "" Then
                If ShowIcons Then
                    icon_html = "<td width=1 class=ob_ic><img width=16 class=ob_ic src='" & TreeIcons_Path & "/" & xmlNode_img & "'></td>"
                Else
                    icon_html = ""
                End If
                ' Always uses plusik_l.gif, whether or not the node is last, because only the
                ' "ik_l.gif" branch of ob_wk starts a load. The URL passes through JsEscape before
                ' going into the attribute.
                ArrayHTML(ArrayL) = "<tr><td width=1 class=ob_ic style=""" & vertical_style & _
                                    """><img width=19 class=ob_ic src='" & _
                                    TreeIcons_Path & "/plusik_l.gif' onclick=""ob_wk(this, '" & JsEscape(sNodeSubTreeURL) & _
                                    "')""></td><td><table cellspacing=0 cellpadding=0 border=0 class=ob_zz><tr>" & _
                                    icon_html & "<td " & id_attribute & _SelectOnClick & "class=ob_td>" & xmlNode_html & _
                                    "</td></tr></table><table cellspacing=0 cellpadding=0 border=0 style=""display:NONE;""><TR><TD class=ob_td style=""color:#666666;"">Loading ...</TD></TR></table></td></tr>"
                ArrayL = ArrayL + 1
            End If
        Next i_Count

        If Not ChildNode Is Nothing Then : ChildNode = Nothing : End If
        If Not xml_ChildNodes Is Nothing Then : xml_ChildNodes = Nothing : End If
    End Sub

    Private Function JsEscape(ByVal Value As String) As String
        Dim sb As New System.Text.StringBuilder
        Dim c As Char
        If Value Is Nothing Then : Return "" : End If
        For Each c In Value
            If Char.IsLetterOrDigit(c) Then
                sb.Append(c)
            Else
                sb.Append("\u" & AscW(c).ToString("x4"))
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Saves the document, including exp values set by HTML's selection walk. An empty path does
    ''' nothing.
    ''' </summary>
    Public Sub XML_WriteToFile(ByVal PathFile)
        If IsDBNull(PathFile) = True Or PathFile = "" Then : Exit Sub : End If
        xDoc.Save(PathFile)
    End Sub
    ''' <summary>
    ''' Replaces the tree, so the file needs the wrapper, root and attribute layout that Add writes.
    ''' ArrayL takes the count of every element, wrapper and root included, which keeps HTML's
    ''' buffer large enough.
    ''' </summary>
    Public Sub XML_LoadFromFile(ByVal PathFile)
        If IsDBNull(PathFile) = True Or PathFile = "" Then : Exit Sub : End If
        xDoc.Load(PathFile)
        ArrayL = xDoc.GetElementsByTagName("*").Count
    End Sub
    Public Sub New()
        ' Set before any load, so Load and LoadXml resolve no external resources.
        xDoc.XmlResolver = Nothing
        xDoc.LoadXml("<XML type=""text/xml""><root></root></XML>")
        ShowIcons = True
        TreeIcons_Path = "/tree"
    End Sub

    Public Function XML_WriteToString() As String
        Return xDoc.OuterXml()
    End Function
    ''' <summary>
    ''' Parses the text in place of the current tree. Empty text changes nothing.
    ''' </summary>
    Public Sub XML_LoadFromString(ByVal xmlStrings)
        If IsDBNull(xmlStrings) = True Or xmlStrings = "" Then : Exit Sub : End If
        xDoc.LoadXml(xmlStrings)
        ArrayL = xDoc.GetElementsByTagName("*").Count
    End Sub
    ''' <summary>
    ''' Joins the optional stylesheet and script, the selection walk, the header row, the rows from
    ''' GetSubNodes, the selection call and a trailing comment. ArrayL is reset and reused as the
    ''' cursor, so Add calls made afterwards count on from its final value.
    ''' </summary>
    Public Function HTML() As String
        Dim xml_ChildNodes As XmlNodeList
        ' Copies of the style fields: HTML() wraps these, so the fields keep what the page set.
        Dim Width_ScrollWider As String = Me.Width_ScrollWider, Width As String = Me.Width, Height As String = Me.Height
        Dim BackgroundImage As String = Me.BackgroundImage, BackgroundColor As String = Me.BackgroundColor

        ' A node takes at most two slots and the fixed pieces at most fifteen. For 5 nodes,
        ' ReDim(40) gives 41 slots against at most 25 used, and empty slots join as nothing.
        ReDim ArrayHTML(ArrayL * 2 + 30)
        ArrayL = 0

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
            _SelectOnClick = "onclick='ob_ft(this)' "
        Else
            _SelectOnClick = ""
        End If

        ' Skipped for NodeSubTree, so a fetched subtree brings only rows and wrapper.
        If Not NodeSubTree Then
            ArrayHTML(ArrayL) = "" & vbCrLf & "<!--   ASP TreeView component   http://www.vendor.example   -->" & vbCrLf & vbCrLf
            ArrayL = ArrayL + 1

            ArrayHTML(ArrayL) = "<LINK REL=stylesheet HREF=""" & TreeIcons_Path & "/obout_treeview.css"" > " & vbCrLf
            ArrayL = ArrayL + 1

            ' ob_wk reaches the children table through
            ' parentNode.nextSibling.firstChild.nextSibling and toggles by the last eight
            ' characters of the image src. The plusik, minus, plusik_l and minus_l file names must
            ' therefore keep their endings.
            ArrayHTML(ArrayL) = _
                    "<SCRIPT LANGUAGE=""JavaScript"">" & vbCrLf & _
                    "<!--" & vbCrLf & _
                    "var ob_tb, ob_url, selected_node_id;" & vbCrLf & _
                    "function ob_wk(os, url) {" & vbCrLf & _
                    "    var ot = os.parentNode.nextSibling.firstChild.nextSibling;" & vbCrLf & _
                    "    var lensrc = (os.src.length - 8);" & vbCrLf & _
                    "    var s = os.src.substr(lensrc, 8);" & vbCrLf & _
                    "    if (s == ""inus.gif"") {" & vbCrLf & _
                    "        ot.style.display = ""none"";" & vbCrLf & _
                    "        os.src = """ & TreeIcons_Path & "/plusik.gif"";" & vbCrLf & _
                    "    }" & vbCrLf & _
                    "    if (s == ""usik.gif"") {" & vbCrLf & _
                    "        ot.style.display = ""block"";" & vbCrLf & _
                    "        os.src = """ & TreeIcons_Path & "/minus.gif"";" & vbCrLf & _
                    "    }" & vbCrLf
            ArrayL = ArrayL + 1

            ' Opening a last-sibling node with a URL schedules ob_tm, but only while the hidden
            ' table still reads "Loading ...", so each placeholder loads once.
            ArrayHTML(ArrayL) = _
                    "    if (s == ""ik_l.gif"") {" & vbCrLf & _
                    "        ot.style.display = ""block"";" & vbCrLf & _
                    "        os.src = """ & TreeIcons_Path & "/minus_l.gif"";" & vbCrLf & _
                    "        if (url != """") {" & vbCrLf & _
                    "            var s = os.parentNode.nextSibling.firstChild.nextSibling.innerText;" & vbCrLf & _
                    "            if (s != ""Loading ..."") {" & vbCrLf & _
                    "                return;" & vbCrLf & _
                    "            }" & vbCrLf & _
                    "            ob_url = url;" & vbCrLf & _
                    "            ob_tb = os;" & vbCrLf & _
                    "            window.setTimeout(""ob_tm()"", 100);" & vbCrLf & _
                    "        }" & vbCrLf & _
                    "    }" & vbCrLf & _
                    "    if (s == ""us_l.gif"") {" & vbCrLf & _
                    "        ot.style.display = ""none"";" & vbCrLf & _
                    "        os.src = """ & TreeIcons_Path & "/plusik_l.gif"";" & vbCrLf & _
                    "    }" & vbCrLf & _
                    "}" & vbCrLf & vbCrLf
            ArrayL = ArrayL + 1

            ' ob_tm fetches ob_url synchronously and puts the response text in place of the
            ' placeholder table.
            ArrayHTML(ArrayL) = _
                    "function ob_tm() {" & vbCrLf & _
                    vbTab & "var xmlhttp = new ActiveXObject(""Microsoft.XMLHTTP"");" & vbCrLf & _
                    vbTab & "xmlhttp.open(""GET"", ob_url, false);" & vbCrLf & _
                    vbTab & "xmlhttp.send("""");" & vbCrLf & _
                    vbTab & "ob_tb.parentNode.nextSibling.firstChild.nextSibling.outerHTML = xmlhttp.responseText;" & vbCrLf & _
                    "}" & vbCrLf & vbCrLf
            ArrayL = ArrayL + 1

            ' ob_ft marks the clicked text cell itself and restores the previous cell's saved
            ' background. selected_node_id becomes the cell's id, which is the node's element
            ' name.
            ArrayHTML(ArrayL) = _
                    "function ob_ft(os) {" & vbCrLf & _
                    "    if (typeof op != ""undefined"") {" & vbCrLf & _
                    "        op.style.backgroundColor = bg;" & vbCrLf & _
                    "        op.style.border = ""none"";" & vbCrLf & _
                    "}" & vbCrLf & _
                    "    bg = os.style.backgroundColor;" & vbCrLf & _
                    "    os.style.backgroundColor = """ & SelectedNode_Background_Color & """;" & vbCrLf & _
                    "    os.style.border = """ & SelectedNode_Border & """;" & vbCrLf & _
                    "    selected_node_id = os.id;" & vbCrLf & _
                    "    op = os;" & vbCrLf & _
                    "}" & vbCrLf & vbCrLf
            ArrayL = ArrayL + 1

            ' ob_os climbs six parents to a row's first cell and clicks it if it holds any of the
            ' four toggle images; otherwise it retries from e's parent.
            ArrayHTML(ArrayL) = _
                    "function ob_os(e){" & vbCrLf & _
                    "    var os = e.parentNode.parentNode.parentNode.parentNode.parentNode.parentNode.firstChild.firstChild;" & vbCrLf & _
                    "    if (os != null) {" & vbCrLf & _
                    "    if ((typeof os != ""undefined"") && (os.tagName == ""IMG"")) {" & vbCrLf & _
                    "        var lensrc = (os.src.length - 8);" & vbCrLf & _
                    "        var s = os.src.substr(lensrc, 8);" & vbCrLf & _
                    "        if ((s == ""inus.gif"") || (s == ""usik.gif"") || (s == ""us_l.gif"") || (s == ""ik_l.gif"")) {" & vbCrLf & _
                    "            e.parentNode.parentNode.parentNode.parentNode.parentNode.parentNode.firstChild.firstChild.click();" & vbCrLf & _
                    "        }" & vbCrLf & _
                    "    }" & vbCrLf & _
                    "    else {" & vbCrLf & _
                    "        ob_os(e.parentNode);" & vbCrLf & _
                    "    }" & vbCrLf & _
                    "}}" & vbCrLf & vbCrLf & _
                    "//-->" & vbCrLf & _
                    "</SCRIPT>" & vbCrLf
            ArrayL = ArrayL + 1
        End If

        ' Sets exp to "1" on every ancestor of the selected node below root, so its path renders
        ' open; the document keeps the change. An unknown Id skips the loop.
        If SelectedNode_Id <> "" Then
            xml_ChildNodes = xDoc.GetElementsByTagName(SelectedNode_Id)
            xNode_ParentNode = xml_ChildNodes.Item(0)
            Do While Not xNode_ParentNode Is Nothing
                xNode_Selected_Node = xNode_ParentNode.ParentNode
                If xNode_Selected_Node.Name = "root" Then : Exit Do : End If
                xNode_Selected_Node.Attributes(2).Value = "1"
                xNode_ParentNode = xNode_Selected_Node
                xNode_Selected_Node = Nothing
            Loop
            If Not xNode_ParentNode Is Nothing Then : xNode_ParentNode = Nothing : End If
            If Not xml_ChildNodes Is Nothing Then : xml_ChildNodes = Nothing : End If
            If Not xNode_Selected_Node Is Nothing Then : xNode_Selected_Node = Nothing : End If
        End If

        ' The wrapper's first child is root, whose children are the top-level nodes.
        xNode_ParentNode = xDoc.DocumentElement.ChildNodes(0)
        xml_ChildNodes = xDoc.DocumentElement.ChildNodes(0).ChildNodes

        ArrayHTML(ArrayL) = "" & vbCrLf & "<!--   ASP TreeView component   http://www.vendor.example   -->" & vbCrLf & vbCrLf
        ArrayL = ArrayL + 1
        ' _RootRowStart ends inside an open td tag, so the next pieces must finish it: first the
        ' onclick, then _RootRowEnd.
        ArrayHTML(ArrayL) = "<div id=""divTree"" name=""divTree"" style=""" & _
                            BackgroundColor & BackgroundImage & Width & Height & _
                            "overflow-X:auto; overflow-Y:auto;""><div" & Width_ScrollWider & ">" & _RootRowStart
        ArrayL = ArrayL + 1

        ' Unset header strings are Nothing and join as empty, so a tree without a header writes
        ' none. A NodeSubTree render never gets the onclick.
        If Not NodeSubTree And _RootRowStart <> "" Then
            ArrayHTML(ArrayL) = _SelectOnClick
            ArrayL = ArrayL + 1
        End If

        ArrayHTML(ArrayL) = _RootRowEnd & "<table cellspacing=0 cellpadding=0 border=0 style=""display:block;"">"
        ArrayL = ArrayL + 1

        GetSubNodes(xml_ChildNodes, xNode_ParentNode)
        ArrayHTML(ArrayL) = "</table>" : ArrayL = ArrayL + 1

        ArrayHTML(ArrayL) = "</div></div>" & vbCrLf : ArrayL = ArrayL + 1

        If SelectedNode_Id <> "" And Not NodeSubTree Then
            ' Finds the cell by its id with the escaped Id, so the Id stays inside the string
            ' literal.
            ArrayHTML(ArrayL) = _
                    "<SCRIPT LANGUAGE=""JavaScript""><!--" & vbCrLf & _
                    "    ob_ft(document.getElementById('" & JsEscape(SelectedNode_Id) & "'));" & vbCrLf & _
                    "//--></script>" & vbCrLf
            ArrayL = ArrayL + 1
        End If

        If Not xml_ChildNodes Is Nothing Then : xml_ChildNodes = Nothing : End If

        ' Written without advancing ArrayL, so the notice below takes this same slot when it
        ' applies.
        ArrayHTML(ArrayL) = _
                        "" & vbCrLf & "<!--   ASP TreeView component   http://www.vendor.example   -->" & vbCrLf & vbCrLf
        ' Once the current time reaches the fixed cutoff in this test, an evaluation notice
        ' replaces the trailing comment.
        If System.DateTime.Now() >= #5/25/2004# Then
            ArrayHTML(ArrayL) = _
                           "<table cellspacing=5 cellpadding=5 border=1><tr>" & _
                                   "<td style=""font:11px verdana; background:ffffff;"" align=center>&nbsp;<br>" & _
                                   "<a href=""http://www.product.example"">product.example</a><br>&nbsp;<br>Evaluation has expired.<br>" & _
                                   "<a href=""http://www.vendor.example/treeview/purchase.asp"">Info...</a><br>" & _
                                   "&nbsp;</td></tr></td></tr></table>"
            ArrayL = ArrayL + 1
        End If
        Return Join(ArrayHTML, "")

    End Function
End Class
