''' <summary>
''' Builds an HTML tree view from nodes stored in an in-memory XML document. Add stores each node as
''' an element named by its Id, nested under its parent's element. HTML walks that document and
''' emits a table-based tree, plus a small client script that expands, collapses and highlights
''' nodes. Each node element keeps its text, image and expanded flag as attributes, which are read
''' back by position. lineCount is shared: Add uses it to count nodes, and HTML uses it first to
''' size the line buffer and then as the write cursor for the recursive walk.
''' </summary>
Public Class Tree
    Dim xmlDoc As System.Xml.XmlDocument
    Dim xmlElem As System.Xml.XmlElement
    Dim xmlNode As System.Xml.XmlNode
    Dim xmlNodeRoot As System.Xml.XmlNode
    Public BackgroundColor As String
    Public BackgroundImage As String
    Public Height As String
    Public Width As String
    Public Width_ScrollWider As String

    Dim rootAdded As Boolean
    Dim rootHtml As String
    ''' <summary>
    ''' Counts Add calls once loadOK is set, including calls that were turned away; past 21, Add
    ''' adds nothing and HTML appends a notice block.
    ''' </summary>
    Dim addCount As Long
    Dim loadOK As Boolean
    ''' <summary>
    ''' Number of nodes placed by Add, used by HTML to size lines; during and after HTML it is the
    ''' index of the next line to write.
    ''' </summary>
    Dim lineCount As Long
    Dim lines() As String

    ' add a node to the Tree
    Public Sub Add(ByVal ParentId, ByVal Id, ByVal [TextOrHTML], Optional ByVal Expanded = False, Optional ByVal ImgSrc = "Folder.gif")
        ' Parents are found by element name, so Id must be a valid XML name and a parent must be
        ' added before its children. With duplicate Ids, a later child lookup only finds the first
        ' element with that name.
        Dim parentNode As System.Xml.XmlNode
        Dim parentList As System.Xml.XmlNodeList
        Dim expValue As String

        ' The counter runs only after New has set loadOK; from the 22nd call on, Add returns here.
        If loadOK Then
            addCount = addCount + 1
            If addCount > 21 Then Exit Sub
        End If

        If ImgSrc = "" Then
            ImgSrc = "folder.gif"
        End If

        ' Whichever node is added first supplies the header row drawn above the tree by HTML,
        ' whatever its parent.
        If Not rootAdded Then
            rootAdded = True
            rootHtml = "<table cellspacing=0 cellpadding=0 border=0><tr><td width=19 valign=top><img src='/tree/" & ImgSrc & "'></td><td onclick='ob_c(this)' class=ob_td>" & [TextOrHTML] & "</td></tr></table>"
        End If

        ' An empty parent maps to a fixed name, so the node is placed only if an element of that
        ' name exists; top-level nodes need ParentId "root".
        If ParentId = "" Then ParentId = "blablaBLAblabla"

        If Expanded = True Then
            expValue = "1"
        Else
            expValue = "0"
        End If

        xmlNode = xmlDoc.DocumentElement

        If Not (parentNode Is Nothing) Then parentNode = Nothing
        parentList = xmlDoc.GetElementsByTagName(ParentId)

        With parentList
            parentNode = .Item(0)
        End With

        ' An unknown parent makes the call return silently, with nothing added or counted.
        If parentNode Is Nothing Then Exit Sub

        ' The attributes must be set in this order (html, img, exp), because loadNodeChildren
        ' reads them as Attributes(0), (1) and (2).
        xmlElem = xmlDoc.CreateElement(Id)

        ' html = the node
        xmlElem.SetAttribute("html", [TextOrHTML])
        xmlNode = parentNode.AppendChild(xmlElem)

        xmlElem.SetAttribute("img", ImgSrc)
        ' Appending the same element again only moves it to the end of the parent's children, so
        ' the node ends up as one child carrying all three attributes.
        xmlNode = parentNode.AppendChild(xmlElem)

        xmlElem.SetAttribute("exp", expValue)
        xmlNode = parentNode.AppendChild(xmlElem)

        ' One count per placed node; HTML allows up to two lines per node.
        lineCount = lineCount + 1

        If Not (parentNode Is Nothing) Then parentNode = Nothing
        If Not (parentList Is Nothing) Then parentList = Nothing
    End Sub

    'parse the data Loaded
    Private Sub loadNodeChildren(ByVal ChildNodeList As System.Xml.XmlNodeList, ByVal ParentNode As System.Xml.XmlNode)
        ' Writes rows into lines at lineCount depth-first, so a branch's opening row, its children
        ' and its closing tags stay in order. ChildNodeList is used only for its count and is
        ' indexed alongside ParentNode.ChildNodes.
        Dim p As System.Xml.XmlNode = Nothing
        Dim cIL As System.Xml.XmlNodeList = Nothing
        Dim i As Integer
        Dim nodeHtml As String
        Dim nodeImg As String
        Dim vline As String
        Dim vlineSpace As String
        Dim nLevel As String
        Dim nDisplay As String
        For i = 0 To ChildNodeList.Count - 1
            p = ParentNode.ChildNodes(i)
            nodeHtml = p.Attributes(0).Value
            nLevel = p.Attributes(2).Value
            nodeImg = p.Attributes(1).Value
            ' An exp of "1" starts the branch open with the minus icon; anything else starts it
            ' closed with plusik.
            Select Case nLevel
                Case "1"
                    nLevel = "minus"
                    nDisplay = "block"
                Case Else
                    nLevel = "plusik"
                    nDisplay = "none"
            End Select
            cIL = p.ChildNodes
            ' The last sibling gets the "_l" icon variant and no vertical connector; earlier
            ' siblings draw the line down to the next one.
            If i = ChildNodeList.Count - 1 Then
                vline = "_l"
                vlineSpace = ""
            Else
                vline = ""
                vlineSpace = "background-image: url('/tree/vertical.gif');"
            End If
            ' A branch writes an opening row holding a nested table, which ob_wo shows or hides,
            ' then closes it after the recursion; the class ob_zz marks the row's inner table for
            ' ob_os.
            If cIL.Count > 0 Then
                lines(lineCount) = "<tr><td width=1 class=ob_ic style=""" & vlineSpace & """><img width=19 class=ob_ic src='/tree/" & nLevel & vline & ".gif' onclick=""ob_wo(this)""></td><td><table cellspacing=0 cellpadding=0 border=0 class=ob_zz><tr><td width=1 class=ob_ic><img width=16 class=ob_ic src='/tree/" & nodeImg & "'></td><td onclick='ob_c(this)' class=ob_td>" & nodeHtml & "</td></tr></table><table cellspacing=0 cellpadding=0 border=0 style=""display:" & nDisplay & ";"">"
                lineCount = lineCount + 1
                loadNodeChildren(cIL, p)
                lines(lineCount) = "</table></td></tr>"
                lineCount = lineCount + 1
            Else
                ' A leaf takes one line and uses hr.gif, or hr_l.gif when it is the last sibling.
                lines(lineCount) = "<tr><td width=1 class=ob_ic><img width=19 class=ob_ic src='/tree/hr" & vline & ".gif'></td><td><table cellspacing=0 cellpadding=0 border=0><tr><td width=1 class=ob_ic><img width=16 class=ob_ic src='/tree/" & nodeImg & "'></td><td onclick='ob_c(this)' class=ob_td>" & nodeHtml & "</td></tr></table></td></tr>"
                lineCount = lineCount + 1
            End If
        Next
        If Not (p Is Nothing) Then p = Nothing
        If Not (cIL Is Nothing) Then cIL = Nothing
    End Sub


    ' render html
    Public Function HTML() As String
        ' Turns each non-empty style field into a CSS fragment, sizes lines, and writes the
        ' stylesheet, script, container, header and recursive rows. It then joins everything;
        ' unused slots are Nothing and join as empty.
        Dim topList As System.Xml.XmlNodeList
        ' Copies of the style fields: HTML() wraps these, so the fields keep what the page set.
        Dim Width_ScrollWider As String = Me.Width_ScrollWider, Width As String = Me.Width, Height As String = Me.Height
        Dim BackgroundImage As String = Me.BackgroundImage, BackgroundColor As String = Me.BackgroundColor

        ' check if there is a width for the scroll container
        If Width_ScrollWider <> "" Then Width_ScrollWider = " style=""width:" & Width_ScrollWider & ";"""

        If Width <> "" Then
            Width = "width:" & Width & "; "
        Else
            ' The inner width applies only with an outer width; for example, Width "200px" with
            ' Width_ScrollWider "300px" gives a 200px scrolling box around a 300px div.
            Width_ScrollWider = ""
        End If

        If Height <> "" Then Height = "height:" & Height & "; "

        If BackgroundImage <> "" Then BackgroundImage = "background-image: url('" & BackgroundImage & "'); "

        If BackgroundColor <> "" Then BackgroundColor = "background:" & BackgroundColor & "; "

        ' Example: 3 nodes give 17 slots, enough for at most 6 node lines plus the 4 script lines,
        ' the opener, the closer and the notice.
        ReDim lines(lineCount * 2 + 10)
        lineCount = 0

        lines(lineCount) = vbCrLf & "<!--   ASP TreeView component   http://www.tree-vendor.example   -->" & vbCrLf & vbCrLf & "<LINK REL=stylesheet HREF=""/tree/obout_treeview.css"">" & vbCrLf
        lineCount = lineCount + 1
        ' ob_wo toggles by the last 8 characters of the icon's src; s is read once before the
        ' checks, so the src set by one branch cannot trigger the next.
        lines(lineCount) = "<SCRIPT LANGUAGE=""JavaScript""><!--" & vbCrLf & "var bg, op;" & vbCrLf & "function ob_wo(os) {" & vbCrLf & "    var ot = os.parentNode.nextSibling.firstChild.nextSibling;" & vbCrLf & "    var lensrc = (os.src.length - 8);" & vbCrLf & "    var s = os.src.substr(lensrc, 8);" & vbCrLf & "    if (s==""inus.gif"") {" & vbCrLf & "        ot.style.display = ""none"";" & vbCrLf & "        os.src = ""/tree/plusik.gif"";" & vbCrLf & "    }" & vbCrLf & "    if (s == ""usik.gif"") {" & vbCrLf & "        ot.style.display = ""block"";" & vbCrLf & "        os.src = ""/tree/minus.gif"";" & vbCrLf & "    }" & vbCrLf & "    if (s == ""ik_l.gif"") {" & vbCrLf & "        ot.style.display = ""block"";" & vbCrLf & "        os.src = ""/tree/minus_l.gif"";" & vbCrLf & "    }" & vbCrLf & "    if (s == ""us_l.gif"") {" & vbCrLf & "        ot.style.display = ""none"";" & vbCrLf & "        os.src = ""/tree/plusik_l.gif"";" & vbCrLf & "    }" & vbCrLf & "}" & vbCrLf & vbCrLf
        lineCount = lineCount + 1
        lines(lineCount) = "function ob_os(e){" & vbCrLf & "    if (e != null) {" & vbCrLf & "    if (e.tagName == ""TABLE"" && e.className == ""ob_zz"") {" & vbCrLf & "            ob_wo(e.parentNode.parentNode.firstChild.firstChild);" & vbCrLf & "    }" & vbCrLf & "    else {" & vbCrLf & "        ob_os(e.parentNode);" & vbCrLf & "    }" & vbCrLf & "}}" & vbCrLf & vbCrLf
        lineCount = lineCount + 1
        ' ob_c highlights the clicked cell and restores the previously clicked cell's background
        ' from bg.
        lines(lineCount) = "function ob_c(os) {" & vbCrLf & "    if (typeof op != ""undefined"") {" & vbCrLf & "        op.style.backgroundColor = bg;" & vbCrLf & "        op.style.border = ""none"";" & vbCrLf & "}" & vbCrLf & "    bg = os.style.backgroundColor;" & vbCrLf & "    os.style.backgroundColor = ""#ccddee"";" & vbCrLf & "    os.style.border = ""1px solid #999999"";" & vbCrLf & "    op = os;" & vbCrLf & "}" & vbCrLf & "//-->" & vbCrLf & "</SCRIPT>" & vbCrLf
        lineCount = lineCount + 1

        ' The document element is <XML>, and its first child is the <root> element created in New.
        xmlNodeRoot = xmlDoc.DocumentElement.ChildNodes(0)

        topList = xmlDoc.DocumentElement.ChildNodes(0).ChildNodes

        lines(lineCount) = vbCrLf & "<!--   ASP TreeView component   http://www.tree-vendor.example   -->" & vbCrLf & vbCrLf & "<div id=""divTree"" name=""divTree"" style=""" & BackgroundColor & BackgroundImage & Width & Height & "overflow:auto;""><div" & Width_ScrollWider & ">" & rootHtml & "<table cellspacing=0 cellpadding=0 border=0 style=""display:block;"">"
        lineCount = lineCount + 1
        loadNodeChildren(topList, xmlNodeRoot)
        lines(lineCount) = "</table></div></div>" & vbCrLf & vbCrLf & "<!--   ASP TreeView component   http://www.tree-vendor.example   -->" & vbCrLf & vbCrLf
        lineCount = lineCount + 1

        If Not (topList Is Nothing) Then topList = Nothing

        If addCount > 21 Then
            lines(lineCount) = "<div style=""width:160; font:10px verdana; border:1px solid #999999; background:eeeeee; text-align:center;"">&nbsp;<br><a href=""http://www.tree-vendor.example"">tree-vendor.example</a><br>&nbsp;<br>Evaluation has expired.<br><a href=""http://www.tree-vendor.example/treeview/purchase.asp"">Info...</a><br>&nbsp;</div>" & vbCrLf & "<!--   ASP TreeView component   http://www.tree-vendor.example   -->" & vbCrLf & vbCrLf
            lineCount = lineCount + 1
        End If

        Return Join(lines, "")

    End Function

    ' constructor :: initialize
    Public Sub New()

        ' Creates the document with an empty <root> that top-level nodes attach to; the date check
        ' then decides whether Add counts calls.
        xmlDoc = New System.Xml.XmlDocument

        xmlDoc.LoadXml("<XML type=""text/xml"">" & "<root></root></XML>")

        If (DateTime.Now >= New DateTime(2004, 5, 25)) Then loadOK = True

    End Sub

End Class
