Public Class ControlTests
    <Fact>
    Public Sub SetupForCharOnlyAcceptsLettersAndRefusesDigits()
        Dim sHtml As String = Html(Sub(p) XLib.SetupForCharOnly(p, p.txtName))
        Assert.Contains("if ((charCode > 64 && charCode < 91) || (charCode > 96 && charCode < 123)) {", sHtml)
        Assert.Contains("id=""txtName"" onKeyPress=""return jsVC777(event);""", sHtml)
    End Sub

    <Fact>
    Public Sub SetupWordCountPassesBothFlagsAsBooleans()
        Dim sHtml As String = Html(Sub(p) XLib.SetupWordCount(p, p.txtName, p.txtAge, False, True))
        Assert.Contains("onKeyUp=""jsCountWordChar777 (this, this.form.txtAge, false, true);""", sHtml)
        Assert.Contains("jsCountWordChar777 (document.getElementById('txtName'), document.getElementById('txtAge'), false, true);", sHtml)
        Assert.Contains("function jsCountWordChar777 (oTxt, oLbl, bShowWCount, bShowCCount) {", sHtml)
    End Sub

    <Fact>
    Public Sub SetupTabOrderChainsEveryControlAndWrapsAround()
        Dim sHtml As String = Html(Sub(p) XLib.SetupTabOrder(p, New String() {"txtName", "txtAge", "btnGo"}, Drawing.Color.Yellow))
        Assert.Contains("id=""txtName"" tabindex=""1"" onkeydown=""if(event.keyCode == 13){ try { this.form.txtAge.focus();this.form.txtAge.select();event.cancel = true;return false;} catch(e) { }}"" onFocus=""jsHL777(this, 1);"" onBlur=""jsHL777(this, 0);""", sHtml)
        Assert.Contains("id=""txtAge"" tabindex=""2"" onkeydown=""if(event.keyCode == 13){ try { this.form.btnGo.focus();event.cancel", sHtml)
        Assert.Contains("id=""btnGo"" tabindex=""3"" onkeydown=""if(event.keyCode == 13){ try { this.form.txtName.focus();this.form.txtName.select();event.cancel", sHtml)
        Assert.Contains("var sHlColor = 'Yellow';", sHtml)
    End Sub
End Class
