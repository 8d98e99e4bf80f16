Imports System.Web.UI.WebControls

Public Class ScriptTests
    <Fact>
    Public Sub WriteJavaAndWriteJavaFunctionRegisterOneBlockUnderEachNameAndNothingWhenEmpty()
        Dim sHtml As String = Html(Sub(p)
                                       XLib.WriteJavaFunction(p, "function f() {}", "F")
                                       XLib.WriteJava(p, "f();", "F")
                                       XLib.WriteJava(p, "g();", "F")
                                       XLib.WriteJava(p, "")
                                   End Sub)
        ' The position of the form's first control splits the page into the part before the form
        ' and the part after it.
        Dim nForm As Integer = sHtml.IndexOf("id=""txtName""")
        Assert.InRange(sHtml.IndexOf("<script language='javascript'>function f() {}</script>"), 0, nForm)
        Assert.True(sHtml.IndexOf("<script language='javascript'>f();</script>") > nForm)
        Assert.DoesNotContain("g();", sHtml)
        Assert.DoesNotContain("<script language='javascript'></script>", sHtml)
    End Sub

    <Fact>
    Public Sub AddJavaScriptEventEndsTheCodeWithASemicolonAndAppendsToTheHandler()
        ' The first snippet has no semicolon, so one is added. The second snippet is appended to
        ' the existing onclick rather than replacing it.
        Dim sHtml As String = Html(Sub(p)
                                       XLib.AddJavaScriptEvent(p.btnGo, XLib.JAVASCRIPT_EVENT.onClick, "a()")
                                       XLib.AddJavaScriptEvent(p.btnGo, XLib.JAVASCRIPT_EVENT.onClick, "b();")
                                   End Sub)
        Assert.Contains("onclick=""a();b();""", sHtml)
    End Sub
End Class

Public Class MessageTests
    <Fact>
    Public Sub MsgBoxBasicAlertsTheMessageWithoutQuotes()
        ' Both single and double quotes are removed, so It's "done" alerts Its done.
        Dim sHtml As String = Html(Sub(p) XLib.MsgBoxBasic(p, "It's ""done"""))
        Assert.Contains("<script language='javascript'>alert('Its done');</script>", sHtml)
    End Sub

    <Fact>
    Public Sub MsgBoxBasicShowsANumberAndNothingForDBNull()
        ' Non-string values are turned into text, and DBNull becomes an empty message.
        Assert.Contains("alert('12.5');", Html(Sub(p) XLib.MsgBoxBasic(p, 12.5)))
        Assert.Contains("alert('');", Html(Sub(p) XLib.MsgBoxBasic(p, DBNull.Value)))
    End Sub

    <Fact>
    Public Sub MsgBoxThenChangeURLAlertsThenMoves()
        Assert.Contains("alert('Saved'); self.location = 'next.aspx';", Html(Sub(p) XLib.MsgBoxThenChangeURL(p, "Saved", "next.aspx")))
    End Sub

    <Fact>
    Public Sub ValidateNamesTheControlLessItsPrefixUnlessGivenAMessage()
        ' Without a message, the alert names the control by its ID less its prefix, so txtName
        ' gives Name, and the control is then focused and selected. A given message replaces that
        ' text, and True drops the select call.
        Assert.Contains("alert('Name must have a value.');document.getElementById('txtName').focus(); document.getElementById('txtName').select()</script>", _
            Html(Sub(p) XLib.Validate(p, p.txtName)))
        Assert.Contains("alert('Too old');document.getElementById('txtAge').focus(); </script>", Html(Sub(p) XLib.Validate(p, p.txtAge, "Too old", True)))
    End Sub
End Class

Public Class PageActionTests
    <Fact>
    Public Sub ClosePageAlertsRunsTheExtraScriptAndCloses()
        ' The alert comes first, then the extra script, then self.close. With no arguments only
        ' the close is written.
        Assert.Contains(">alert('Bye'); done();self.close();<", Html(Sub(p) XLib.ClosePage(p, "Bye", "done();")))
        Assert.Contains(">self.close();<", Html(Sub(p) XLib.ClosePage(p)))
    End Sub

    <Fact>
    Public Sub PrintWindowPreventFramingAndSetTimerRegisterTheirScripts()
        Dim sHtml As String = Html(Sub(p)
                                       XLib.PrintWindow(p)
                                       XLib.PreventFraming(p)
                                       XLib.SetTimer(p, 500)
                                   End Sub)
        ' Printing tries the parent frame first and falls back to the page itself. The timer
        ' submits Form1 after the given number of milliseconds.
        Assert.Contains(">try { parent.print(); } catch(e) { self.print(); }<", sHtml)
        Assert.Contains(">if (self.location.href != top.window.location.href) { top.window.location.href = self.location.href; }<", sHtml)
        Assert.Contains(">self.setTimeout('document.Form1.submit();', 500);<", sHtml)
    End Sub

    <Fact>
    Public Sub AddToFavoritesAlertsOnFailureOnlyWhenAsked()
        ' The title's quotes are stripped. The else branch with its alert is added only when the
        ' last argument is True.
        Dim sAdd As String = "if (window.external) {	window.external.AddFavorite('http://x.org/','My site');} "
        Assert.Contains(">" & sAdd & "<", Html(Sub(p) XLib.AddToFavorites(p, "http://x.org/", "My 'site'")))
        Assert.Contains(">" & sAdd & "else {	alert('Your browser does not support adding to favorites.');}<", _
            Html(Sub(p) XLib.AddToFavorites(p, "http://x.org/", "My site", True)))
    End Sub
End Class
