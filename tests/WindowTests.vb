''' <summary>
''' Tests XLib's window helpers by running each one against a page through Html and asserting on the
''' script text it emits. Each helper registers a JavaScript function, such as jsWO777, jsWOA777,
''' jsOW777, jsMW777, jsMvW777 or jsSW777, and a call to that function. The call carries the URL,
''' the size and numeric flags. The tests therefore pin both the function bodies and the argument
''' encoding.
''' </summary>
Public Class WindowTests
    <Fact>
    Public Sub OpenWindowOpensUnderTheWindowNameMaximizedOrNot()
        ' The fifth argument True appears as the fourth call argument 1. The name wHelp becomes
        ' the JavaScript variable that receives focus.
        Dim sHtml As String = Html(Sub(p) XLib.OpenWindow(p, "a.aspx", 300, 200, True, "wHelp"))
        Assert.Contains("var wHelp = window.open(sURL, '_blank', sFeature);	wHelp.focus();", sHtml)
        Assert.Contains(">try { jsWO777('a.aspx',300,200,1); } catch(e) { alert('You must disable your PopUp blocker!'); }<", sHtml)
        ' With no name given, the variable falls back to wWindO and the flag renders as 0. Passing
        ' True in the seventh position leaves no focus call after window.open.
        sHtml = Html(Sub(p) XLib.OpenWindow(p, "a.aspx", 300, 200, , , True))
        Assert.Contains("var wWindO = window.open(sURL, '_blank', sFeature);}", sHtml)
        Assert.Contains("jsWO777('a.aspx',300,200,0);", sHtml)
    End Sub

    <Fact>
    Public Sub OpenWindowsMoveOnlyMaximizedWindowsToTheCorner()
        Dim sHtml As String = Html(Sub(p)
                                       XLib.OpenWindow(p, "a.aspx", 300, 200)
                                       XLib.OpenWindowAdv(p, "b.aspx", 300, 200)
                                   End Sub)
        Assert.Contains("function jsWO777(", sHtml)
        Assert.Contains("function jsWOA777(", sHtml)
        ' A single equals sign would assign rather than compare. Splitting on the correct form
        ' counts four comparisons across the two emitted functions.
        Assert.DoesNotContain("if (nMax = 1)", sHtml)
        Assert.Equal(4, Split(sHtml, "if (nMax == 1)").Length - 1)
    End Sub

    <Fact>
    Public Sub OpenWindowAdvOpensEachTargetWithTheFeaturesOfItsFlags()
        Dim aTargets() As String = {"_blank", "_media", "_parent", "_search", "_self", "_top"}
        For nTarget As Integer = 1 To 6
            ' Target values 1 to 6 map in order to the six names. The value goes through the query
            ' string t and is read back with p.Request.
            Assert.Contains(",'" & aTargets(nTarget - 1) & "');}", Html(Sub(p) XLib.OpenWindowAdv(p, "b.aspx", 1, 1, , CInt(p.Request("t"))), "t=" & nTarget))
        Next
        Dim sHtml As String = Html(Sub(p) XLib.OpenWindowAdv(p, "b.aspx", 640, 480, True, XLib.WINDOW_TARGET._Top, "wAdv", True, True, _
                                       False, True, False, True, False, True))
        Assert.Contains("var wAdv = window.open(sURL, sTarg, sFeature);}", sHtml)
        ' Each feature flag is written as yes or no, in this fixed order.
        Assert.Contains("jsWOA777('b.aspx',640,480,1,', resizable = yes, menubar = no, titlebar = yes, toolbar = no, status = yes, scrollbars = no, channelmode = yes, fullscreen = no','_top');", sHtml)
    End Sub

    <Fact>
    Public Sub OpenPopupOpensAModalOrModelessDialog()
        Dim sHtml As String = Html(Sub(p) XLib.OpenPopup(p, "pick.aspx", 200, 100))
        Assert.Contains("function jsOW777(sURL, nWdth, nHght, nType, sName) {", sHtml)
        ' Defaults are modal, rendered as 1, and the name NewChild. Passing False renders 0.
        Assert.Contains(">jsOW777('pick.aspx',200,100,1,'NewChild');<", sHtml)
        Assert.Contains(">jsOW777('pick.aspx',200,100,0,'wPick');<", Html(Sub(p) XLib.OpenPopup(p, "pick.aspx", 200, 100, False, "wPick")))
    End Sub

    <Fact>
    Public Sub LaunchEMailJoinsSubjectAndBody()
        Assert.Contains("jsWO777('mailto:a@b.c?subject=Subj&body=Body',50,50,0)", Html(Sub(p) XLib.LaunchEMail(p, "a@b.c", "Subj", "Body")))
        ' An omitted subject still leaves the ? before &body. Mail links open through jsWO777 at
        ' 50 by 50 and not maximized.
        Assert.Contains("jsWO777('mailto:a@b.c?&body=Body',50,50,0)", Html(Sub(p) XLib.LaunchEMail(p, "a@b.c", , "Body")))
    End Sub

    <Fact>
    Public Sub ParentWindowIsMaximizedMovedAndResized()
        Dim sHtml As String = Html(Sub(p)
                                       XLib.MaximizeWindow_ParentOnly(p)
                                       XLib.MoveWindow_ParentOnly(p, XLib.MOVE_TO.BottomRight)
                                       XLib.ResizeWindow_ParentOnly(p, 640, 480)
                                   End Sub)
        Assert.Contains("function jsMW777(){", sHtml)
        Assert.Contains(">jsMW777();<", sHtml)
        Assert.Contains("function jsMvW777(nPos){", sHtml)
        ' BottomRight is passed to the script as 9.
        Assert.Contains(">jsMvW777(9);<", sHtml)
        Assert.Contains("function jsSW777(nWdth, nHght) {", sHtml)
        Assert.Contains(">jsSW777(640,480);<", sHtml)
    End Sub
End Class
