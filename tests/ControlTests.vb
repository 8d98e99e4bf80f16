Imports System.Drawing

''' <summary>
''' The button helpers attach client onclick script. Each check searches the decoded page HTML, so
''' an expected string must match the emitted markup exactly, tabs included.
''' </summary>
Public Class ButtonTests
    <Fact>
    Public Sub ButtonsConfirmOrHideOnClick()
        ' Single quotes are stripped from the message, so Save 'now'? becomes Save now? and the
        ' JavaScript string literal stays intact.
        Assert.Contains("onclick=""return confirm('Save now?');""", Html(Sub(p) XLib.ButtonConfirm(p, p.btnGo, "Save 'now'?")))
        ' This variant registers a shared function that hides the button only when the user
        ' confirms, so a second click cannot send the form again.
        Dim sHtml As String = Html(Sub(p) XLib.ButtonConfirmNoReClick(p, p.btnGo, "Sure?"))
        Assert.Contains("function NoReClick777(oBtn, sMsg) {	if (confirm(sMsg)) {		oBtn.style.visibility = 'hidden';", sHtml)
        Assert.Contains("onclick=""return NoReClick777(this, 'Sure?');""", sHtml)
        Assert.Contains("onclick=""this.style.visibility = 'hidden';""", Html(Sub(p) XLib.ButtonNoReClick(p, p.btnGo)))
    End Sub

    ''' <summary>
    ''' With the PostBack query none of the three helpers adds onclick, so the button renders with
    ''' only its plain attributes.
    ''' </summary>
    <Fact>
    Public Sub ButtonsGetNoHandlerOnAPostBack()
        Dim sHtml As String = Html(Sub(p)
                                       XLib.ButtonConfirm(p, p.btnGo)
                                       XLib.ButtonConfirmNoReClick(p, p.btnGo)
                                       XLib.ButtonNoReClick(p, p.btnGo)
                                   End Sub, PostBack)
        Assert.Contains("<input type=""submit"" name=""btnGo"" value=""Go"" id=""btnGo"" />", sHtml)
    End Sub
End Class

Public Class KeyAndMouseTests
    <Fact>
    Public Sub AllCapsRaisesTheKeysOfLowerCaseLetters()
        ' Key codes 97 to 122 are the lowercase letters. Subtracting 32 gives the uppercase code,
        ' for example 97 becomes 65.
        Assert.Contains("if (nKeyStrokeCode777  > 96 && nKeyStrokeCode777 < 123) {		nNewCode777 = nKeyStrokeCode777 - 32; ", Html(Sub(p) XLib.AllCaps(p)))
    End Sub

    <Fact>
    Public Sub CheckCapsWatchesTheFormsKeysForCapsLockOnOrOff()
        ' The handler is placed on the form with id Form1, so every key press in the page is
        ' checked.
        Dim sHtml As String = Html(Sub(p) XLib.CheckCaps(p, "Caps!"))
        Assert.Contains("id=""Form1"" onKeyPress=""jsCheckCapsLock777( event );""", sHtml)
        Assert.Contains("var sMsg='Caps!';", sHtml)
        ' By default the warning fires for an uppercase letter typed without Shift, which means
        ' Caps Lock is on. Passing False switches the check to lowercase letters without Shift,
        ' which means Caps Lock is off.
        Assert.Contains("if ( ( nKeyCode >= 65 && nKeyCode <= 90 ) && ! bShiftKey ) {", sHtml)
        Assert.Contains("if ( ( nKeyCode >= 97 && nKeyCode <= 122 ) && ! bShiftKey ) {", Html(Sub(p) XLib.CheckCaps(p, "Caps!", False)))
    End Sub

    ''' <summary>
    ''' MapKeyToButton and MapKeyToURL only queue their mappings. MapKeyWrite then emits one keydown
    ''' function with a branch per mapping, in the order they were added. F2 is key code 113 and ESC
    ''' is 27, and each branch cancels the key after acting.
    ''' </summary>
    <Fact>
    Public Sub MapKeyWriteRegistersEveryMappedKeyInOneFunction()
        Dim sHtml As String = Html(Sub(p)
                                       XLib.MapKeyToButton(p, p.btnGo, XLib.JAVASCRIPT_KEYCODES.F2)
                                       XLib.MapKeyToURL(p, "home.aspx", XLib.JAVASCRIPT_KEYCODES.ESC)
                                       XLib.MapKeyWrite(p)
                                   End Sub)
        Assert.Contains("<script language='javascript'>function jsKeyToAction777() {	var nKeyStrokeCode777;	nKeyStrokeCode777 = event.keyCode;" & _
            "	if (nKeyStrokeCode777  == 113) {		document.getElementById('btnGo').click(); 		event.keyCode = 0;		event.cancel = true;		return;	}" & _
            "	if (nKeyStrokeCode777  == 27) {		self.location = 'home.aspx'; 		event.keyCode = 0;		event.cancel = true;		return;	}" & _
            "}document.onkeydown = jsKeyToAction777;</script>", sHtml)
    End Sub

    <Fact>
    Public Sub NoRightClickAlertsAndNoRightClickSilentDropsTheMenu()
        Dim sHtml As String = Html(Sub(p)
                                       ' Quotes are stripped from the alert text as with other
                                       ' messages. The silent variant instead makes the context
                                       ' menu handler return false.
                                       XLib.NoRightClick(p, "Not 'here'")
                                       XLib.NoRightClickSilent(p)
                                   End Sub)
        Assert.Contains("} else if (bIE777 && (event.button >1)) {		alert('Not here');		return false;", sHtml)
        Assert.Contains("document.onmousedown = jsNRC777;", sHtml)
        Assert.Contains("document.oncontextmenu=new Function('return false');</script>", sHtml)
    End Sub
End Class

Public Class InputTests
    <Fact>
    Public Sub SetFocusFocusesAndSelectsWhenAsked()
        ' Without the flag only focus is called; with True the text is also selected. Both calls
        ' sit in try/catch, so a missing element does not raise a script error.
        Assert.Contains(">try { document.getElementById('txtAge').focus();} catch(e) {}<", Html(Sub(p) XLib.SetFocus(p, p.txtAge)))
        Assert.Contains(">try { document.getElementById('txtAge').focus(); document.getElementById('txtAge').select(); } catch(e) {}<", Html(Sub(p) XLib.SetFocus(p, p.txtAge, True)))
    End Sub

    <Fact>
    Public Sub SelStartSelectsFromTheGivenCharacter()
        ' Worked example: "Hello world" has 11 characters. Start 7 moves the range start by 6, and
        ' length 3 leaves 11 - 6 - 3 = 2 characters cut from the end. That gives moveEnd -2 and
        ' selects "wor".
        Assert.Contains("rngNew.moveStart('character', 6); rngNew.moveEnd('character', -2); rngNew.select();", Html(Sub(p)
                                                                                                               p.txtName.Text = "Hello world"
                                                                                                               XLib.SelStart(p, p.txtName, 7, 3)
                                                                                                           End Sub))
    End Sub

    <Fact>
    Public Sub SetupForCharOnlyAcceptsLettersAndRefusesDigits()
        Dim sHtml As String = Html(Sub(p) XLib.SetupForCharOnly(p, p.txtName))
        ' Codes 65 to 90 and 97 to 122 are A to Z and a to z. Any other key, digits included,
        ' fails this test. The handler's result is returned to onKeyPress, so a false result
        ' cancels the key.
        Assert.Contains("if ((charCode > 64 && charCode < 91) || (charCode > 96 && charCode < 123)) {", sHtml)
        Assert.Contains("id=""txtName"" onKeyPress=""return jsVC777(event);""", sHtml)
    End Sub

    <Fact>
    Public Sub SetupForNumberOnlyLetsTheMinusThroughOnlyWhenAllowed()
        Dim sHtml As String = Html(Sub(p) XLib.SetupForNumberOnly(p, p.txtAge))
        Assert.Contains("id=""txtAge"" onKeyPress=""return jsVN777(event);""", sHtml)
        ' Codes 48 to 57 are digits. 46 (the dot) always passes, while 45 (the minus) passes only
        ' by default; the False argument drops it. Codes up to 31 are control keys and are let
        ' through.
        Assert.Contains("if (charCode > 31 && (charCode < 48 || charCode > 57) && charCode != 46 && charCode != 45) {", sHtml)
        Assert.Contains("if (charCode > 31 && (charCode < 48 || charCode > 57) && charCode != 46) {", Html(Sub(p) XLib.SetupForNumberOnly(p, p.txtAge, False)))
    End Sub

    <Fact>
    Public Sub MaskedEditTurnsTheMaskIntoPlaceholdersAndAttributes()
        ' Each placeholder in the mask becomes an underscore in the box's value, while the literal
        ' characters stay. MEMaskLen counts the placeholders: "(###) &&-**" has 3 + 2 + 2 = 7.
        Dim sHtml As String = Html(Sub(p) XLib.MaskedEdit(p, p.txtName, "(###) &&-**"))
        Assert.Contains("value=""(___) __-__"" name=""txtName"" id=""txtName"" MEMask=""(×××) ºº-¤¤"" MEVal="""" MEMaskLen=""7"" onKeyDown=""return jsME777(this);""" & _
            " onFocus=""jsMEReload777(this); jsMESetPos777(this);"" onClick=""jsMEReload777(this); jsMESetPos777(this);""", sHtml)
        Assert.Contains("function jsME777(oTxt) {", sHtml)
    End Sub

    <Fact>
    Public Sub DescriptionTextFillsTheBoxAndClearsItOnFocus()
        ' The description is stored on the control and written as its value. Focus clears the box
        ' only while it still shows the description, and blur puts the description back only into
        ' an empty box, so typed text is kept.
        Assert.Contains("value=""Your age"" name=""txtAge"" id=""txtAge"" DescText777=""Your age"" onFocus=""var sDscTxt777 = this.DescText777; sCurTxt777 = this.value; if (sDscTxt777 == sCurTxt777) {this.value = '';};""" & _
            " onBlur=""var sDscTxt777 = this.DescText777; sCurTxt777 = this.value; if (sCurTxt777 == '') {this.value = sDscTxt777;};""", Html(Sub(p) XLib.DescriptionText(p, p.txtAge, "Your age")))
    End Sub

    <Fact>
    Public Sub DisableAutoCompleteTurnsItOffOnTheForm()
        Assert.Contains("id=""Form1"" autocomplete=""off""", Html(Sub(p) XLib.DisableAutoComplete(p)))
    End Sub
End Class

''' <summary>
''' Each REQUIRED_TYPE maps to a letter in RTyp777: both date types give D, e-mail gives E, number
''' gives N and the default string gives S. The second onBlur argument is 1 unless the fifth
''' argument is False. The last argument is true only for ReqAltDate. Quotes are stripped from a
''' given message; without one the default text is used.
''' </summary>
Public Class RequiredFieldTests
    <Fact>
    Public Sub RequiredFieldMarksEachTypeWithItsLetterAndValidatesOnBlur()
        Dim sHtml As String = Html(Sub(p)
                                       XLib.RequiredField(p, p.txtName, XLib.REQUIRED_TYPE.ReqAltDate, "A 'date'")
                                       XLib.RequiredField(p, p.txtAge, XLib.REQUIRED_TYPE.ReqDate)
                                       XLib.RequiredField(p, p.cmbColor, XLib.REQUIRED_TYPE.ReqEMail)
                                       XLib.RequiredField(p, p.lstItems, XLib.REQUIRED_TYPE.ReqNumber)
                                       ' Omitted arguments take their defaults, the string type
                                       ' and the standard message, and False writes 0 as the
                                       ' onBlur lock argument.
                                       XLib.RequiredField(p, p.btnGo, , , False)
                                   End Sub)
        Assert.Contains("id=""txtName"" Req777=""1"" RTyp777=""D"" RMsg777=""A date"" onBlur=""jsForceValid777(this, 1, '', true);""", sHtml)
        Assert.Contains("id=""txtAge"" Req777=""1"" RTyp777=""D"" RMsg777=""This is a required field!"" onBlur=""jsForceValid777(this, 1, '', false);""", sHtml)
        Assert.Contains("id=""cmbColor"" Req777=""1"" RTyp777=""E""", sHtml)
        Assert.Contains("id=""lstItems"" Req777=""1"" RTyp777=""N""", sHtml)
        Assert.Contains("id=""btnGo"" Req777=""1"" RTyp777=""S"" RMsg777=""This is a required field!"" onBlur=""jsForceValid777(this, 0, '', false);""", sHtml)
        Assert.Contains("function jsForceValid777(oCtl, bLock, sBuddy, bD2) {", sHtml)
    End Sub

    <Fact>
    Public Sub RequiredFieldWithValidatorShowsTheValidatorControl()
        ' The validator control's ID is passed as the third jsForceValid777 argument, in place of
        ' the empty string the plain version writes.
        Assert.Contains("id=""txtAge"" Req777=""1"" RTyp777=""N"" RMsg777=""This is a required field!"" onBlur=""jsForceValid777(this, 1, 'lblNote', false);""", _
            Html(Sub(p) XLib.RequiredFieldWithValidator(p, p.txtAge, p.lblNote, XLib.REQUIRED_TYPE.ReqNumber)))
    End Sub
End Class

Public Class ListWithTextTests
    <Fact>
    Public Sub SetupAutoCompleteMatchesTheTextOrTheValue()
        ' The defaults match on the list's text and force a match. The text box gets key handlers
        ' that reach the list through this.form, and the list's onChange copies the selected text
        ' back into the box.
        Dim sHtml As String = Html(Sub(p) XLib.SetupAutoComplete(p, p.txtAge, p.cmbColor))
        Assert.Contains("onKeyUp=""jsAC777(this, this.form.cmbColor, 'text', true);"" onKeyDown=""jsACA777(this, this.form.cmbColor, 'text');""", sHtml)
        Assert.Contains("id=""cmbColor"" onChange=""try {this.form.txtAge.value = this.form.cmbColor.options[this.form.cmbColor.selectedIndex].text;} catch(e) {}""", sHtml)
        Assert.Contains("function jsAC777(oTxt, oCmb, sType, bForceMatch) {", sHtml)
        ' Passing False, False switches matching to option values and turns off the forced match.
        sHtml = Html(Sub(p) XLib.SetupAutoComplete(p, p.txtAge, p.cmbColor, False, False))
        Assert.Contains("onKeyUp=""jsAC777(this, this.form.cmbColor, 'value', false);"" onKeyDown=""jsACA777(this, this.form.cmbColor, 'value');""", sHtml)
    End Sub

    <Fact>
    Public Sub SetupAutoDropComboOpensTheListOnFocus()
        Dim sHtml As String = Html(Sub(p) XLib.SetupAutoDropCombo(p, p.cmbColor))
        ' On focus the list's size is set to its option count, so it opens as a list box. On blur
        ' it shrinks back to size 1 only when the counter nADC777 has reached 3; otherwise the
        ' counter goes up.
        Assert.Contains("id=""cmbColor"" onFocus=""jsDL777(this);"" onBlur=""if (nADC777 == 3) { document.getElementById('cmbColor').size = '1'; nADC777 = 0;} else { nADC777++; }""", sHtml)
        Assert.Contains("var nADC777 = 0;function jsDL777(oCmb) {  oCmb.size = oCmb.options.length;}", sHtml)
    End Sub

    <Fact>
    Public Sub SetupWordCountPassesBothFlagsAsBooleans()
        ' The two Booleans come through as lowercase JavaScript false and true. They appear both
        ' in the keyup handler and in a startup call that fills in the count at load.
        Dim sHtml As String = Html(Sub(p) XLib.SetupWordCount(p, p.txtName, p.txtAge, False, True))
        Assert.Contains("onKeyUp=""jsCountWordChar777 (this, this.form.txtAge, false, true);""", sHtml)
        Assert.Contains("jsCountWordChar777 (document.getElementById('txtName'), document.getElementById('txtAge'), false, true);", sHtml)
        Assert.Contains("function jsCountWordChar777 (oTxt, oLbl, bShowWCount, bShowCCount) {", sHtml)
    End Sub
End Class

Public Class TabOrderTests
    ''' <summary>
    ''' Tab indexes follow the array starting at 1. Enter in each control focuses the next one and
    ''' selects it when it is a text box; the button gets no select call. The last control wraps to
    ''' the first. The highlight colour is written by its name.
    ''' </summary>
    <Fact>
    Public Sub SetupTabOrderChainsEveryControlAndWrapsAround()
        Dim sHtml As String = Html(Sub(p) XLib.SetupTabOrder(p, New String() {"txtName", "txtAge", "btnGo"}, Color.Yellow))
        Assert.Contains("id=""txtName"" tabindex=""1"" onkeydown=""if(event.keyCode == 13){ try { this.form.txtAge.focus();this.form.txtAge.select();event.cancel = true;return false;} catch(e) { }}"" onFocus=""jsHL777(this, 1);"" onBlur=""jsHL777(this, 0);""", sHtml)
        Assert.Contains("id=""txtAge"" tabindex=""2"" onkeydown=""if(event.keyCode == 13){ try { this.form.btnGo.focus();event.cancel", sHtml)
        Assert.Contains("id=""btnGo"" tabindex=""3"" onkeydown=""if(event.keyCode == 13){ try { this.form.txtName.focus();this.form.txtName.select();event.cancel", sHtml)
        Assert.Contains("var sHlColor = 'Yellow';", sHtml)
    End Sub

    <Fact>
    Public Sub SetupTabOrderSkipsEnterForALeadingSpaceAndHighlightWhenAsked()
        ' A name with a leading space keeps its place and tab index but gets no Enter handler. The
        ' fourth argument, True, leaves out the highlight handlers. Controls not in the list, such
        ' as btnGo, get tabindex -1 so Tab skips them.
        Dim sHtml As String = Html(Sub(p) XLib.SetupTabOrder(p, New String() {"txtName", " txtAge"}, Color.Yellow, True))
        Assert.Contains("id=""txtName"" tabindex=""1"" onkeydown=""if(event.keyCode == 13){ try { this.form.txtAge.focus();this.form.txtAge.select();event.cancel = true;return false;} catch(e) { }}"" />", sHtml)
        Assert.Contains("id=""txtAge"" tabindex=""2"" />", sHtml)
        Assert.Contains("id=""btnGo"" tabindex=""-1"" />", sHtml)
    End Sub
End Class

Public Class EffectTests
    <Fact>
    Public Sub BlinkControlBlinksTheControlInTheColour()
        ' Color.FromArgb(1, 2, 3) is written as the hex colour #010203, and 4 as the blink count.
        ' The blink starts from the control's element.
        Dim sHtml As String = Html(Sub(p) XLib.BlinkControl(p, p.txtName, Color.FromArgb(1, 2, 3), 4))
        Assert.Contains("var nBlinkCntTo = 4;var oBlinkObj;var sBlinkHoldColor = 'transparent';var sBlinkColor = '#010203';", sHtml)
        Assert.Contains(">jsBlink777(document.getElementById('txtName'))<", sHtml)
    End Sub

    <Fact>
    Public Sub MsgFaderAddsItsDivOnceAndShowsTheMessageOnFocus()
        Dim sHtml As String = Html(Sub(p)
                                       XLib.MsgFader(p, p.txtName, "Hi", Color.White, Color.Black)
                                       XLib.MsgFader(p, p.txtAge, "Ho", Color.White, Color.Black, 3)
                                   End Sub)
        ' Split gives one more piece than there are matches, so Length - 1 counts the DIV. Two
        ' MsgFader calls must still add it only once.
        Assert.Equal(1, Split(sHtml, "<DIV id=""MsgFader777"" style=""position:absolute;visibility:hidden;").Length - 1)
        ' The display time is given in seconds and written in milliseconds, so 3 becomes 3000.
        Assert.Contains("id=""txtAge"" onFocus=""jsShowMsgFade777('Ho', this, 3000);"" onBlur=""jsHideMsgFade777();"" onKeyDown=""jsHideMsgFade777();""", sHtml)
        Assert.Contains("function jsShowMsgFade777(text, oCtl, nDspSecs777){", sHtml)
    End Sub

    <Fact>
    Public Sub ToolTipsKeepTheOpacityWithinBoundsAndScrollInAMarquee()
        Dim sHtml As String = Html(Sub(p)
                                       XLib.ToolTipScroll(p, p.txtName, "Tip", Color.White, Color.Black, 12, "Arial", 150)
                                       XLib.ToolTipBottomScroll(p, p.txtName, "Low", Color.White, Color.Black, 12, "Arial", -5)
                                       XLib.ToolTipBottom(p, p.txtAge, "Low2", Color.White, Color.Black)
                                       XLib.ToolTip(p, p.txtAge, "Tip2", Color.White, Color.Black)
                                   End Sub)
        ' Each tooltip kind shares one DIV however many calls use it. Asking for 150 writes
        ' opacity 100 in the top template, and -5 writes 0 in the bottom one, so opacity is held
        ' within 0 to 100.
        Assert.Equal(1, Split(sHtml, "<DIV id=""tooltip777""").Length - 1)
        Assert.Contains("var sObj = '<DIV id=""tooltip777"" style=""position:absolute; top:0px; left:0px; z-index:2800; width:200; visibility:hidden; font: 12 Arial; color: Black; background-color: White; padding: 7px; border: 1px solid black; filter:alpha(opacity=100);"" >Test</DIV>';", sHtml)
        Assert.Equal(1, Split(sHtml, "<DIV id=""tooltipB777""").Length - 1)
        Assert.Contains("filter:alpha(opacity=0);""></DIV>", sHtml)
        ' The scroll variants wrap the text in a marquee. Handlers from several tooltips on one
        ' control are appended in call order.
        Assert.Contains("id=""txtName"" onMouseover=""jsShowTip777('<marquee>Tip</marquee>');jsShowTipB777('<marquee>Low</marquee>');"" onMouseout=""jsHideTip777();jsHideTipB777();""", sHtml)
        Assert.Contains("id=""txtAge"" onMouseover=""jsShowTipB777('Low2');jsShowTip777('Tip2');"" onMouseout=""jsHideTipB777();jsHideTip777();""", sHtml)
    End Sub

    <Fact>
    Public Sub ToolTipTopRightAddsItsDivOnce()
        Dim sHtml As String = Html(Sub(p)
                                       XLib.ToolTipTopRight(p, p.txtName, "One", Color.White, Color.Black)
                                       XLib.ToolTipTopRight(p, p.txtAge, "Two", Color.White, Color.Black)
                                   End Sub)
        Assert.Equal(1, Split(sHtml, "<DIV id=""tooltipTopRight777""").Length - 1)
        Assert.Contains("id=""txtAge"" onMouseover=""jsShowTipTR777('Two');"" onMouseout=""jsHideTipTR777();""", sHtml)
        Assert.Contains("function jsShowTipTR777(sTTTRText){", sHtml)
    End Sub
End Class

Public Class EnableTests
    <Fact>
    Public Sub DisableControlsLocksTextBoxesAndDisablesTheRestButLabelsAndLinks()
        Dim sHtml As String = Html(Sub(p) XLib.DisableControls(p))
        Assert.Contains("<input type=""text"" readonly=""ReadOnly"" name=""txtName""", sHtml)
        Assert.Contains("value=""Go"" disabled=""disabled"" id=""btnGo""", sHtml)
        Assert.Contains("<span id=""lblNote""></span>" & vbLf & "<a id=""lnkHome""></a>", sHtml)
        Assert.Contains("name=""txtName"" disabled=""disabled""", Html(Sub(p) XLib.DisableControls(p, False)))
    End Sub

    <Fact>
    Public Sub EnableControlsUndoesDisableControls()
        ' EnableControls, run after both kinds of lock, removes readonly and disabled alike, so
        ' the controls render with their plain attributes.
        Dim sHtml As String = Html(Sub(p)
                                       XLib.DisableControls(p)
                                       XLib.DisableControls(p, False)
                                       XLib.EnableControls(p)
                                   End Sub)
        Assert.Contains("<input type=""text"" name=""txtName"" id=""txtName"" />", sHtml)
        Assert.Contains("<input type=""submit"" name=""btnGo"" value=""Go"" id=""btnGo"" />", sHtml)
    End Sub
End Class
