Public Class MessageTests
    <Fact>
    Public Sub MsgBoxBasicAlertsTheMessageWithoutQuotes()
        Dim sHtml As String = Html(Sub(p) XLib.MsgBoxBasic(p, "It's ""done"""))
        Assert.Contains("<script language='javascript'>alert('Its done');</script>", sHtml)
    End Sub
End Class
