Imports System.IO
Imports Microsoft.AspNetCore.Builder
Imports Microsoft.AspNetCore.Http
Imports Microsoft.Extensions.FileProviders

' Example page host: one page a part, each writing out the HTML() of a Tree that it fills with Add,
' and the subtree URL that an on-demand node fetches. "dotnet run" takes example/ as its content
' root, so tree/ and stubs/ beside it are served at /tree and /stubs.
Module Program

    Sub Main(ByVal args As String())
        Dim app = WebApplication.Create(args)
        ServeFolder(app, "tree")
        ServeFolder(app, "stubs")

        MapPage(app, "/miveTo", Function() Page("miveTo", MiveToTree()))
        MapPage(app, "/miveTo/sub", Function() SubTree(New miveTo.Tree))
        MapPage(app, "/dalvoRa", Function() Page("dalvoRa", SampleTree(New dalvoRa.Tree, "/dalvoRa/sub")))
        MapPage(app, "/dalvoRa/sub", Function() SubTree(New dalvoRa.Tree))
        MapPage(app, "/mibeTro", Function() Page("mibeTro", MibeTroTree()))
        app.Run()
    End Sub

    Private Sub ServeFolder(ByVal app As WebApplication, ByVal folder As String)
        app.UseStaticFiles(New StaticFileOptions With {
            .FileProvider = New PhysicalFileProvider(Path.GetFullPath(Path.Combine(app.Environment.ContentRootPath, "..", folder))),
            .RequestPath = "/" & folder})
    End Sub

    Private Sub MapPage(ByVal app As WebApplication, ByVal url As String, ByVal html As Func(Of String))
        app.MapGet(url, Function(context As HttpContext)
                            context.Response.ContentType = "text/html; charset=utf-8"
                            Return context.Response.WriteAsync(html())
                        End Function)
    End Sub

    ' No doctype: the parts' script and styles are written for a page in quirks mode.
    Private Function Page(ByVal title As String, ByVal treeHtml As String) As String
        Return "<html><head><title>" & title & "</title><script src=""/stubs/ActiveXObject.js""></script></head><body>" & treeHtml & "</body></html>"
    End Function

    ' The nodes of every page, alike in the three parts' Add: "a" is expanded.
    Private Sub AddNodes(ByVal tree As Object)
        tree.Add("root", "a", "Documents", True)
        tree.Add("a", "a1", "Letters")
        tree.Add("a", "a2", "Reports")
        tree.Add("root", "b", "Pictures")
        tree.Add("b", "b1", "Holidays")
    End Sub

    ' miveTo.Tree and dalvoRa.Tree: "b1" is selected, so "b" opens, and "c" loads its children from
    ' the subtree URL.
    Private Function SampleTree(ByVal tree As Object, ByVal subTreeUrl As String) As String
        tree.Width = "320px"
        tree.Height = "240px"
        tree.SelectedNode_Id = "b1"
        AddNodes(tree)
        tree.Add("root", "c", "Archive (loaded on demand)", False, "", subTreeUrl)
        Return tree.HTML()
    End Function

    ' miveTo.Tree, like mibeTro.Tree, makes its header row of the first Add.
    Private Function MiveToTree() As String
        Dim tree As New miveTo.Tree
        tree.Add("", "top", "miveTo tree")
        Return SampleTree(tree, "/miveTo/sub")
    End Function

    Private Function SubTree(ByVal tree As Object) As String
        tree.NodeSubTree = True
        tree.Add("root", "c1", "2003")
        tree.Add("root", "c2", "2004")
        Return tree.HTML()
    End Function

    Private Function MibeTroTree() As String
        Dim tree As New mibeTro.Tree
        tree.Add("", "top", "mibeTro tree")
        AddNodes(tree)
        Return tree.HTML()
    End Function

End Module
