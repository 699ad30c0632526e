Imports System.IO
Imports Xunit

' Checks that miveTo.Tree and dalvoRa.Tree share: both take the same calls, bound late here.
Module TreeChecks

    ' The evaluation date in the parts is past, so every page a test renders ends with the notice.
    Public Sub AssertEndsWithNotice(ByVal html As String)
        Dim tail As String = html.Substring(html.LastIndexOf("</div></div>"))
        Assert.Contains("Evaluation has expired.", tail)
        Assert.EndsWith("</table>", html)
    End Sub

    ' The answer to a subtree URL: the rows of a NodeSubTree tree, without the script block.
    Public Function AssertAnswersSubTree(ByVal subTree As Object) As String
        subTree.NodeSubTree = True
        subTree.Add("root", "b2x", "Beta two child")
        subTree.Add("root", "b2y", "Beta two second child")
        Dim answer As String = subTree.HTML()

        Assert.DoesNotContain("<SCRIPT", answer)
        Assert.DoesNotContain("<LINK", answer)
        Assert.Matches("id=b2x .*id=b2y ", answer)
        AssertEndsWithNotice(answer)
        Return answer
    End Function

    ' sample holds nodes a1 and b1; newTree makes an empty tree of the same part.
    Public Sub AssertSavesAndLoadsXml(ByVal sample As Object, ByVal newTree As Func(Of Object))
        Dim xml As String = sample.XML_WriteToString()
        Dim fromString = newTree()
        fromString.XML_LoadFromString(xml)
        Dim reloaded As String = fromString.XML_WriteToString()
        Assert.Equal(xml, reloaded)
        Assert.Matches("id=a1 .*id=b1 ", fromString.HTML())

        Dim path = System.IO.Path.GetTempFileName()
        Try
            fromString.XML_WriteToFile(path)
            Dim fromFile = newTree()
            fromFile.XML_LoadFromFile(path)
            reloaded = fromFile.XML_WriteToString()
            Assert.Equal(xml, reloaded)
        Finally
            File.Delete(path)
        End Try
    End Sub

    Public Sub AssertEmptyXmlStringOrPathIsIgnored(ByVal tree As Object)
        Dim xml As String = tree.XML_WriteToString()
        tree.XML_LoadFromString("")
        tree.XML_LoadFromFile("")
        tree.XML_WriteToFile("")
        Dim kept As String = tree.XML_WriteToString()

        Assert.Equal(xml, kept)
    End Sub

End Module
