Public Class ServerTests
    <Fact>
    Public Sub PositionsReadBackWhatSetWroteAndTheDesignersStyle()
        Dim sHtml As String = Html(Sub(p)
                                       XLib.SetLeft(p.txtName, 10)
                                       XLib.SetTop(p.txtName, 20)
                                       XLib.SetZOrder(p.txtName, 5)
                                       p.txtAge.Attributes("style") = "Z-INDEX: 101; LEFT: 8px; POSITION: absolute; TOP: 16px"
                                       p.lblNote.Text = Join(New Object() {XLib.GetLeft(p.txtName), XLib.GetTop(p.txtName), XLib.GetZOrder(p.txtName), _
                                           XLib.GetLeft(p.txtAge), XLib.GetTop(p.txtAge), XLib.GetZOrder(p.txtAge)}, ",")
                                   End Sub)
        Assert.Contains("id=""txtName"" style=""LEFT:10px;TOP:20px;Z-INDEX:5;""", sHtml)
        Assert.Contains("<span id=""lblNote"">10,20,5,8,16,101</span>", sHtml)
    End Sub
End Class
