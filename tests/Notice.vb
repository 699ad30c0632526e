Imports Xunit

' The evaluation date in the parts is past, so every page a test renders ends with the notice.
Module Notice
    Public Sub AssertEndsWithNotice(ByVal html As String)
        Dim tail As String = html.Substring(html.LastIndexOf("</div></div>"))
        Assert.Contains("Evaluation has expired.", tail)
        Assert.EndsWith("</table>", html)
    End Sub
End Module
