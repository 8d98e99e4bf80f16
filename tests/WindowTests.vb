Public Class WindowTests
    <Fact>
    Public Sub OpenWindowsMoveOnlyMaximizedWindowsToTheCorner()
        Dim sHtml As String = Html(Sub(p)
                                       XLib.OpenWindow(p, "a.aspx", 300, 200)
                                       XLib.OpenWindowAdv(p, "b.aspx", 300, 200)
                                   End Sub)
        Assert.Contains("function jsWO777(", sHtml)
        Assert.Contains("function jsWOA777(", sHtml)
        Assert.DoesNotContain("if (nMax = 1)", sHtml)
        Assert.Equal(4, Split(sHtml, "if (nMax == 1)").Length - 1)
    End Sub

    <Fact>
    Public Sub LaunchEMailJoinsSubjectAndBody()
        Assert.Contains("jsWO777('mailto:a@b.c?subject=Subj&body=Body',50,50,0)", Html(Sub(p) XLib.LaunchEMail(p, "a@b.c", "Subj", "Body")))
        Assert.Contains("jsWO777('mailto:a@b.c?&body=Body',50,50,0)", Html(Sub(p) XLib.LaunchEMail(p, "a@b.c", , "Body")))
    End Sub
End Class
