Imports System.Drawing
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

''' <summary>
''' Shared helpers for ASP.NET pages. Most of them work by writing client-side script into the page
''' or by adding script to control attributes. Script that only defines functions goes through
''' WriteJavaFunction, and script that should run once the page loads goes through WriteJava.
''' Attributes added to a WebControl are kept in view state when view state is enabled, so many
''' helpers add handlers only when IsPostBack is false. The function blocks those handlers call are
''' registered again on every request, because registered script blocks do not persist.
''' </summary>
Public Class XLib
    ''' <summary>
    ''' Event names used as HTML attribute keys. AddJavaScriptEvent turns a member into its name
    ''' with ToString, so onClick becomes the attribute "onClick".
    ''' </summary>
    Public Enum JAVASCRIPT_EVENT
        onAbort
        onBlur
        onChange
        onClick
        onDblClick
        onDragDrop
        onError
        onFocus
        onKeyDown
        onKeyPress
        onKeyUp
        onLoad
        onMouseDown
        onMouseMove
        onMouseOut
        onMouseOver
        onMouseUp
        onMove
        onReset
        onResize
        onSelect
        onSubmit
        onUnload
    End Enum

    ''' <summary>
    ''' Browser keyCode numbers. MapKeyToButton and MapKeyToURL emit a member through CStr, which
    ''' yields the number (ENTER-like CARRIGE_RETURN gives "13"). That number is then compared
    ''' against event.keyCode in the generated handler.
    ''' </summary>
    Public Enum JAVASCRIPT_KEYCODES
        CANCEL = 3
        BACKSPACE = 8
        TAB = 9
        CLEAR = 12
        CARRIGE_RETURN = 13
        SHIFT = 16
        CONTROL = 17
        ALT = 18
        PAUSE = 19
        CAPS_LOCK = 20
        ESC = 27
        SPACE_BAR = 32
        PAGE_UP = 33
        PAGE_DOWN = 34
        [END_KEY] = 35
        HOME = 36
        LEFT_ARROW = 37
        [UP_ARROW] = 38
        RIGHT_ARROW = 39
        [DOWN_ARROW] = 40
        PRINT_SCREEN = 44
        INSERT = 45
        [DELETE] = 46
        NUM_0 = 48
        NUM_1 = 49
        NUM_2 = 50
        NUM_3 = 51
        NUM_4 = 52
        NUM_5 = 53
        NUM_6 = 54
        NUM_7 = 55
        NUM_8 = 56
        NUM_9 = 57
        A = 65
        B = 66
        C = 67
        D = 68
        E = 69
        F = 70
        G = 71
        H = 72
        I = 73
        J = 74
        K = 75
        L = 76
        M = 77
        N = 78
        O = 79
        P = 80
        Q = 81
        R = 82
        S = 83
        T = 84
        U = 85
        V = 86
        W = 87
        X = 88
        Y = 89
        Z = 90
        LEFT_WINDOWS_KEY = 91
        RIGHT_WINDOWS_KEY = 92
        MENU_KEY = 93
        NUM_PAD_0 = 96
        NUM_PAD_1 = 97
        NUM_PAD_2 = 98
        NUM_PAD_3 = 99
        NUM_PAD_4 = 100
        NUM_PAD_5 = 101
        NUM_PAD_6 = 102
        NUM_PAD_7 = 103
        NUM_PAD_8 = 104
        NUM_PAD_9 = 105
        NUM_PAD_MULTIPLY = 106
        NUM_PAD_ADD = 107
        NUM_PAD_SUBTRACT = 109
        NUM_PAD_DECIMAL = 110
        NUM_PAD_DIVIDE = 111
        F1 = 112
        F2 = 113
        F3 = 114
        F4 = 115
        F5 = 116
        F6 = 117
        F7 = 118
        F8 = 119
        F9 = 120
        F10 = 121
        F11 = 122
        F12 = 123
        F13 = 124
        F14 = 125
        F15 = 126
        F16 = 127
        F17 = 128
        F18 = 129
        F19 = 130
        F20 = 131
        F21 = 132
        F22 = 133
        F23 = 134
        F24 = 135
        NUM_LOCK = 144
        SCROLL_LOCK = 145
        SEMICOLON = 186
        EQUAL_SIGN = 187
        COMMA = 188
        HYPHEN = 189
        PERIOD = 190
        SLASH = 191
        LEFT_QUOTE = 192
        LEFT_BRACKED = 219
        VIRGULE = 220
        RIGHT_BRACKET = 221
        SINGLE_QUOTE = 222
    End Enum

    ''' <summary>
    ''' Screen positions whose numbers 1 to 9 are passed straight to jsMvW777. Its switch cases use
    ''' the same numbers, so renumbering a member changes where the window goes.
    ''' </summary>
    Public Enum MOVE_TO
        TopLeft = 1
        TopCenter = 2
        TopRight = 3
        CenterLeft = 4
        CenterCenter = 5
        CenterRight = 6
        BottomLeft = 7
        BottomCenter = 8
        BottomRight = 9
    End Enum

    ''' <summary>
    ''' Selects the check RequiredField applies. The two date members share the letter "D" and
    ''' differ only in the bD2 flag: ReqAltDate reads day before month, ReqDate reads month before
    ''' day.
    ''' </summary>
    Public Enum REQUIRED_TYPE
        ReqAltDate
        ReqDate
        ReqEMail
        ReqNumber
        ReqString
    End Enum

    ''' <summary>
    ''' Window targets that OpenWindowAdv maps to the lower-case names window.open expects. A value
    ''' outside 1 to 6 leaves the target string empty.
    ''' </summary>
    Public Enum WINDOW_TARGET
        _Blank = 1
        _Media = 2
        _Parent = 3
        _Search = 4
        _Self = 5
        _Top = 6
    End Enum



    ''' <summary>
    ''' Appends script to a control's event attribute rather than replacing it, so several helpers
    ''' can share one event. Re-adding an existing key replaces its value, which is why the old text
    ''' is read and concatenated first.
    ''' </summary>
    Public Shared Sub AddJavaScriptEvent _
            (ByRef oCtl As WebControl, ByVal nEvent As JAVASCRIPT_EVENT, ByVal sCode As String)
        Dim sTmpCode As String = nEvent.ToString
        ' A trailing semicolon is forced so the next appended statement parses. For example, "a()"
        ' followed by "b();" becomes "a();b();".
        If Microsoft.VisualBasic.Right(Trim(sCode), 1) <> ";" Then
            sCode += ";"
        End If
        If oCtl.Attributes(sTmpCode) Is Nothing Then
            oCtl.Attributes.Add(sTmpCode, sCode)
        Else
            oCtl.Attributes.Add(sTmpCode, (oCtl.Attributes(sTmpCode).ToString & sCode))
        End If
    End Sub

    ''' <summary>
    ''' Emits a startup script that calls window.external.AddFavorite when the browser exposes
    ''' window.external. Quotes are stripped from the URL and title so they cannot end the
    ''' single-quoted literals.
    ''' </summary>
    Public Shared Sub AddToFavorites _
            (ByRef pgSender As Page, _
            ByVal sURL As String, ByVal sNameInFavorites As String, _
            Optional ByVal bAlertOnFail As Boolean = False)
        Dim sJava As String
        sJava += "if (window.external) {"
        sJava += "	window.external.AddFavorite('" + JavaSafeString(sURL) + "','" + JavaSafeString(sNameInFavorites) + "');"
        sJava += "} "
        ' Without bAlertOnFail, browsers lacking window.external simply do nothing.
        If bAlertOnFail Then
            sJava += "else {"
            sJava += "	alert('Your browser does not support adding to favorites.');"
            sJava += "}"
        End If
        WriteJava(pgSender, sJava, "A2F")
    End Sub

    ''' <summary>
    ''' Installs a document-wide keypress handler that rewrites lower-case key codes to upper case
    ''' before the character is inserted.
    ''' </summary>
    Public Shared Sub AllCaps(ByRef pgSender As Page)
        Dim sJava As String
        sJava += "function jsAllCaps777() {"
        sJava += "	var nKeyStrokeCode777;"
        sJava += "	var nNewCode777;"
        sJava += "	nKeyStrokeCode777 = event.keyCode;"
        ' Codes 97 to 122 are a to z; subtracting 32 gives the upper-case code, for example 97
        ' ('a') becomes 65 ('A'). Every other code passes through unchanged.
        sJava += "	if (nKeyStrokeCode777  > 96 && nKeyStrokeCode777 < 123) {"
        sJava += "		nNewCode777 = nKeyStrokeCode777 - 32; "
        sJava += "	} else {"
        sJava += "		nNewCode777 = nKeyStrokeCode777; "
        sJava += "	}"
        sJava += "	event.keyCode = nNewCode777;"
        sJava += "}"
        ' Assigns document.onkeypress directly, so any page-level keypress handler set earlier is
        ' replaced.
        sJava += "document.onkeypress = jsAllCaps777;"
        WriteJava(pgSender, sJava, "ACPS777")
    End Sub

    ''' <summary>
    ''' Flashes a control's background on the client once the page has loaded. It registers the
    ''' blink functions, then a startup call that targets the element whose id equals the control's
    ''' server ID.
    ''' </summary>
    Public Shared Sub BlinkControl _
            (ByRef pgSender As Page, ByRef oCtl As Control, _
            ByVal cHLColor As Color, Optional ByVal nBlinkTimes As Integer = 2)
        DemoMark(pgSender)
        Dim sObjID As String = oCtl.ID
        ' Controls with no ID cannot be found by getElementById, so nothing is emitted for them.
        If Len(sObjID) > 0 Then
            BlinkControl_WriteJava(pgSender, ColorTranslator.ToHtml(cHLColor), nBlinkTimes)

            Dim sJava As String
            sJava += "jsBlink777(document.getElementById('" & sObjID & "'))"
            ' The startup key "Blinker" is fixed, so only the first BlinkControl call in a request
            ' produces a blink.
            WriteJava(pgSender, sJava, "Blinker")
        End If
    End Sub

    ''' <summary>
    ''' Writes the blink state and three chained timer functions. Each step waits 200 ms, then
    ''' either applies the highlight color or restores the saved one.
    ''' </summary>
    Private Shared Sub BlinkControl_WriteJava _
            (ByRef pgSender As Page, _
            Optional ByVal sHLColor As String = "#C0C0FF", _
            Optional ByVal nBlinkTimes As Integer = 2)
        Dim sJava As String
        sJava += "var nBlinkCnt = 0;"
        sJava += "var nBlinkCntTo = " & CStr(nBlinkTimes) & ";"
        sJava += "var oBlinkObj;"
        sJava += "var sBlinkHoldColor = 'transparent';"
        sJava += "var sBlinkColor = '" & sHLColor & "';"
        sJava += "function jsBlink777(oObj){"
        sJava += "	oBlinkObj = oObj;"
        sJava += "	nBlinkCnt = 0;"
        ' The current background is saved before the first flash, so the last step returns the
        ' element to its original color.
        sJava += "	sBlinkHoldColor = oBlinkObj.style.backgroundColor;"
        sJava += "	setTimeout('jsBlinkA777()', 200);"
        sJava += "}"
        sJava += "function jsBlinkA777() {"
        sJava += "	oBlinkObj.style.backgroundColor = sBlinkColor;"
        sJava += "	setTimeout('jsBlinkB777()', 200);"
        sJava += "}"
        sJava += "function jsBlinkB777() {"
        sJava += "	oBlinkObj.style.backgroundColor = sBlinkHoldColor;"
        sJava += "	nBlinkCnt++;"
        ' The count check comes after each restore. With nBlinkTimes = 2, the count reaches 1, 2
        ' and 3, so the highlight shows three times before the chain stops.
        sJava += "	if (nBlinkCnt <= nBlinkCntTo) {"
        sJava += "		setTimeout('jsBlinkA777()', 200);"
        sJava += "	}"
        sJava += "}"
        ' Registered under the fixed key "BL777". Color and blink count therefore come from the
        ' first call in a request, and later calls reuse that block.
        WriteJavaFunction(pgSender, sJava, "BL777")
    End Sub

    ''' <summary>
    ''' Makes the button's client click return the result of a confirm dialog. A false result
    ''' cancels the click, so the form is not submitted.
    ''' </summary>
    Public Shared Sub ButtonConfirm _
            (ByRef pgSender As Page, ByRef oButton As WebControls.Button, _
            Optional ByVal sMsg As String = "Do you wish to submit?")
        ' Added only on the first request. On postbacks the attribute is still present from view
        ' state, and adding it again would append a second confirm.
        If Not pgSender.IsPostBack Then
            AddJavaScriptEvent(oButton, JAVASCRIPT_EVENT.onClick, "return confirm('" & JavaSafeString(sMsg) & "');")
        End If
    End Sub

    ''' <summary>
    ''' Like ButtonConfirm, but also hides the button once the user confirms, so it cannot be
    ''' clicked a second time while the post is in progress.
    ''' </summary>
    Public Shared Sub ButtonConfirmNoReClick _
            (ByRef pgSender As Page, ByRef oButton As WebControls.Button, _
            Optional ByVal sMsg As String = "Do you wish to submit?")
        ' The function is registered on every request, postbacks included, because the persisted
        ' onclick attribute calls it by name.
        ButtonConfirmNoReClick_WriteJava(pgSender)
        If Not pgSender.IsPostBack Then
            AddJavaScriptEvent(oButton, JAVASCRIPT_EVENT.onClick, _
              "return NoReClick777(this, '" & JavaSafeString(sMsg) & "');")
        End If
    End Sub

    ''' <summary>
    ''' Defines NoReClick777. It returns the confirm result and hides the button only when the user
    ''' agrees.
    ''' </summary>
    Private Shared Sub ButtonConfirmNoReClick_WriteJava _
            (ByRef pgSender As Page)
        Dim sJava As String
        sJava += "function NoReClick777(oBtn, sMsg) {"
        sJava += "	if (confirm(sMsg)) {"
        sJava += "		oBtn.style.visibility = 'hidden';"
        sJava += "		return true;"
        sJava += "	} else {"
        sJava += "		return false;"
        sJava += "	}"
        sJava += "}"
        WriteJavaFunction(pgSender, sJava, "NRC777")
    End Sub

    ''' <summary>
    ''' Hides the button as soon as it is clicked, with no confirm. It relies on the same
    ''' persisted-attribute pattern as ButtonConfirm.
    ''' </summary>
    Public Shared Sub ButtonNoReClick(ByRef pgSender As Page, ByRef oButton As WebControls.Button)
        If Not pgSender.IsPostBack Then
            AddJavaScriptEvent(oButton, JAVASCRIPT_EVENT.onClick, _
              "this.style.visibility = 'hidden';")
        End If
    End Sub

    ''' <summary>
    ''' Warns about the Caps Lock state. A keypress handler on the page's form infers Caps Lock by
    ''' comparing each letter's case with the Shift key.
    ''' </summary>
    Public Shared Sub CheckCaps _
            (ByRef pgSender As Page, _
            Optional ByVal sMsg As String = "Please change the state of the Caps Lock Key!", _
            Optional ByVal bCheckIfOn As Boolean = True)
        DemoMark(pgSender)
        Dim frmTrgt As HtmlForm
        ' GetFormFromPage leaves frmTrgt as Nothing when the page has no HtmlForm child, and the
        ' attribute access below then fails.
        GetFormFromPage(pgSender, frmTrgt)
        CheckCaps_WriteJava(pgSender, sMsg, bCheckIfOn)
        ' The check call is appended after any existing form-level onKeyPress script.
        If frmTrgt.Attributes("onKeyPress") Is Nothing Then
            frmTrgt.Attributes.Add("onKeyPress", "jsCheckCapsLock777( event );")
        Else
            frmTrgt.Attributes.Add("onKeyPress", frmTrgt.Attributes("onKeyPress").ToString() & "jsCheckCapsLock777( event );")
        End If
    End Sub

    ''' <summary>
    ''' Builds jsCheckCapsLock777. The branch taken while the string is built decides whether the
    ''' alert fires when Caps Lock is on or when it is off.
    ''' </summary>
    Private Shared Sub CheckCaps_WriteJava _
            (ByRef pgSender As Page, Optional ByVal sMsg As String = "", _
            Optional ByVal bCheckIfOn As Boolean = True)
        Dim sJava As String
        sJava += "function jsCheckCapsLock777( e ) {"
        sJava += "	var nKeyCode=0;"
        sJava += "	var bShiftKey=false;"
        sJava += "	var sMsg='" & sMsg & "';"
        ' The test runs only in browsers exposing document.all; elsewhere the function does
        ' nothing.
        sJava += "	if ( document.all ) {"
        sJava += "		nKeyCode = e.keyCode;"
        sJava += "		bShiftKey = e.shiftKey;"
        ' With bCheckIfOn, an upper-case code (65 to 90) without Shift means Caps Lock is on, and
        ' so does a lower-case code (97 to 122) with Shift. The other branch reverses both tests
        ' to catch Caps Lock being off.
        If bCheckIfOn Then
            sJava += "		if ( ( nKeyCode >= 65 && nKeyCode <= 90 ) && ! bShiftKey ) {"
            sJava += "			alert( sMsg );"
            sJava += "		} else if ( ( nKeyCode >= 97 && nKeyCode <= 122 ) && bShiftKey ) {"
        Else
            sJava += "		if ( ( nKeyCode >= 97 && nKeyCode <= 122 ) && ! bShiftKey ) {"
            sJava += "			alert( sMsg );"
            sJava += "		} else if ( ( nKeyCode >= 65 && nKeyCode <= 90 ) && bShiftKey ) {"
        End If
        sJava += "			alert( sMsg );"
        sJava += "		}"
        sJava += "	}"
        sJava += "}"
        WriteJavaFunction(pgSender, sJava, "CC777")
    End Sub

    ''' <summary>
    ''' Removes every named direct child of the form from the tab sequence by setting TabIndex to
    ''' -1. SetupTabOrder calls it first, so only its listed controls keep positive indexes.
    ''' </summary>
    Private Shared Sub ClearTabOrder(ByRef pgSender As Page)
        ' Errors are resumed past, so children that are not WebControls fail on the cast or the
        ' TabIndex assignment and are skipped.
        On Error Resume Next
        Dim nLoopCnt As Integer, nFormLoc As Integer
        Dim oCtl As WebControl
        For nLoopCnt = 0 To pgSender.Controls.Count - 1
            ' The form is found by the ID "Form1". If no child has that ID, nFormLoc stays 0 and
            ' the first page child is used.
            If pgSender.Controls(nLoopCnt).ID = "Form1" Then
                nFormLoc = nLoopCnt
                Exit For
            End If
        Next
        For nLoopCnt = 0 To pgSender.Controls(nFormLoc).Controls.Count - 1
            If Trim(pgSender.Controls(nFormLoc).Controls(nLoopCnt).ID) <> "" Then
                oCtl = pgSender.Controls(nFormLoc).Controls(nLoopCnt)
                oCtl.TabIndex = -1
                oCtl = Nothing
            End If
        Next
    End Sub

    ''' <summary>
    ''' Emits startup script that optionally alerts sMsg, runs sExtraJava, and then closes the
    ''' window with self.close().
    ''' </summary>
    Public Shared Sub ClosePage _
            (ByRef pgSender As Page, Optional ByVal sMsg As String = "", _
            Optional ByVal sExtraJava As String = "")
        DemoMark(pgSender)
        Dim sbJava As New StringBuilder
        Dim sJava As String
        ' With sMsg "Saved" and no extra script, the result is "alert('Saved'); self.close();".
        ' Both parts are inserted verbatim without stripping quotes.
        sJava = CType(IIf(sMsg <> "", "alert('" & sMsg & "'); ", "") + _
                IIf(sExtraJava <> "", sExtraJava, "") + _
                "self.close();", String)
        WriteJava(pgSender, sJava, "Closing")
    End Sub

    ''' <summary>
    ''' Materializes a DataView into a new DataSet holding one table. The table has the source
    ''' schema and only the view's rows, in the view's current order.
    ''' </summary>
    Public Shared Function DataViewToDataSet _
            (ByVal dvToConvert As DataView) As Data.DataSet
        Dim dtToConvert As New Data.DataTable
        Dim dsRtn As New Data.DataSet
        Dim drNew As Data.DataRow
        ' Copy brings the columns and constraints, and clearing the rows leaves an empty table
        ' with the same schema. An empty view therefore yields an empty table.
        dtToConvert = dvToConvert.Table.Copy
        dtToConvert.Rows.Clear()
        Dim nRowCnt As Integer
        Dim nColCnt As Integer
        ' Rows are read through the view, so its RowFilter and Sort decide which rows are copied
        ' and in what order. Columns are matched by ordinal position.
        For nRowCnt = 0 To dvToConvert.Count - 1
            drNew = dtToConvert.NewRow
            For nColCnt = 0 To dvToConvert.Table.Columns.Count - 1
                drNew(nColCnt) = dvToConvert(nRowCnt)(nColCnt)
            Next
            dtToConvert.Rows.Add(drNew)
            drNew = Nothing
        Next
        dsRtn.Tables.Add(dtToConvert)
        DataViewToDataSet = dsRtn
    End Function

    ''' <summary>
    ''' Adds or refreshes a positioned evaluation banner label on the form. It does this unless the
    ''' request host is one of three hard-coded names. Nearly every public helper calls it, directly
    ''' or through WriteJava, so the banner appears on any page using this class.
    ''' </summary>
    Private Shared Sub DemoMark(ByRef pgSender As Page)
        Dim sHost As String = pgSender.Request.Url.Host
        Dim frmTrgt As HtmlForm
        ' The first comparison uses the host as given; the other two lower-case it first.
        If sHost <> "localhost" And LCase(sHost) <> "www.aspose.com" And LCase(sHost) <> "aspose.com" Then
            Dim lblCopyNote As New Label
            Dim lblCopy As Label
            GetFormFromPage(pgSender, frmTrgt)
            ' The fixed ID "MustHave777" keeps the label to one per page even though this runs
            ' many times per request. A repeat call only resets the existing label's look and
            ' click handler.
            If frmTrgt.FindControl("MustHave777") Is Nothing Then
                lblCopy = lblCopyNote
                lblCopy.ID = "MustHave777"
                lblCopy.Visible = True
                lblCopy.BackColor = Color.DarkBlue
                lblCopy.ForeColor = Color.Cyan
                lblCopy.Style("Position") = "Absolute"
                lblCopy.Style("Top") = "25px"
                lblCopy.Style("Left") = "25px"
                lblCopy.Text = "ASPXpand - Evaluation Version"
                lblCopy.Attributes.Add("onClick", "self.location = 'http://www.aspose.com/Products/Aspose.ASPXpand/';")
                lblCopy = Nothing
                frmTrgt.Controls.Add(lblCopyNote)
            Else
                lblCopyNote = frmTrgt.FindControl("MustHave777")
                With lblCopyNote
                    .Visible = True
                    .BackColor = Color.DarkBlue
                    .ForeColor = Color.Cyan
                    .Style("Position") = "Absolute"
                    .Style("Top") = "25px"
                    .Style("Left") = "25px"
                    .Text = "ASPXpand - Evaluation Version"
                    .Attributes.Add("onClick", "self.location = 'http://www.aspose.com/Products/Aspose.ASPXpand/';")
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns a TextBox into a placeholder field. The description text is shown until the box gains
    ''' focus and comes back when the box is left empty.
    ''' </summary>
    Public Shared Sub DescriptionText _
            (ByRef pgSender As Page, ByRef oTxt As TextBox, ByVal sDescriptionText As String)
        DemoMark(pgSender)
        ' The description is stored as a custom attribute, and the client handlers read it back as
        ' this.DescText777 to compare with the current value.
        oTxt.Attributes.Add("DescText777", sDescriptionText)
        If Not pgSender.IsPostBack Then
            ' Set only on the first request, so a value typed before a postback is not
            ' overwritten. An untouched box posts the description text itself as its value.
            oTxt.Text = sDescriptionText
            ' On focus the box is cleared only if it still holds exactly the description, so real
            ' input is kept.
            AddJavaScriptEvent(oTxt, JAVASCRIPT_EVENT.onFocus, "var sDscTxt777 = this.DescText777; sCurTxt777 = this.value; if (sDscTxt777 == sCurTxt777) {this.value = '';}")
            ' On blur an empty box gets the description back.
            AddJavaScriptEvent(oTxt, JAVASCRIPT_EVENT.onBlur, "var sDscTxt777 = this.DescText777; sCurTxt777 = this.value; if (sCurTxt777 == '') {this.value = sDscTxt777;}")
        End If
    End Sub

    ''' <summary>
    ''' Disables the form's direct children that have IDs, choosing the action by the text of each
    ''' control's type name. Nested children (inside panels, for instance) are not visited.
    ''' </summary>
    Public Shared Sub DisableControls _
            (ByRef pgSender As Page, Optional ByVal bReadOnlyTextBoxes As Boolean = True)
        DemoMark(pgSender)
        ' Errors are resumed past, so a control whose type name matches "Text" but is not a
        ' TextBox fails the cast and is skipped. HtmlInputText is one such case.
        On Error Resume Next
        Dim frmTrgt As HtmlForm
        Dim nLoopCnt As Integer
        GetFormFromPage(pgSender, frmTrgt)
        Dim oCtl As WebControl
        Dim oTypeShallWe As Type, sCtlFullName As String
        Dim oTxt As TextBox
        For nLoopCnt = 0 To frmTrgt.Controls.Count - 1
            ' Controls without an ID, such as literal markup between tags, are skipped.
            If Trim(frmTrgt.Controls(nLoopCnt).ID) <> "" Then
                oTypeShallWe = frmTrgt.Controls(nLoopCnt).GetType()
                sCtlFullName = oTypeShallWe.FullName
                ' The match is case-insensitive. Text boxes become read-only, or disabled when
                ' bReadOnlyTextBoxes is False; "Link" types are left untouched; any type without
                ' "Label" in its name is disabled.
                If InStr(sCtlFullName, "Text", CompareMethod.Text) > 0 Then
                    oTxt = frmTrgt.Controls(nLoopCnt)
                    If bReadOnlyTextBoxes Then
                        oTxt.ReadOnly = True
                    Else
                        oTxt.Enabled = False
                    End If
                ElseIf InStr(sCtlFullName, "Link", CompareMethod.Text) > 0 Then
                ElseIf InStr(sCtlFullName, "Label", CompareMethod.Text) = 0 Then
                    oCtl = frmTrgt.Controls(nLoopCnt)
                    oCtl.Enabled = False
                End If
            End If
        Next
        oCtl = Nothing
        oTxt = Nothing
        oTypeShallWe = Nothing
    End Sub

    ''' <summary>
    ''' Sets autocomplete="off" on the page's form so browsers do not offer remembered values for
    ''' its fields.
    ''' </summary>
    Public Shared Sub DisableAutoComplete(ByRef pgSender As Page)
        On Error Resume Next
        DemoMark(pgSender)
        Dim frmTrgt As HtmlForm
        GetFormFromPage(pgSender, frmTrgt)
        frmTrgt.Attributes.Add("autocomplete", "off")
    End Sub

    ''' <summary>
    ''' Undoes DisableControls for the same set of direct, named form children, using the same
    ''' type-name matching.
    ''' </summary>
    Public Shared Sub EnableControls(ByRef pgSender As Page)
        DemoMark(pgSender)
        On Error Resume Next
        Dim frmTrgt As HtmlForm
        Dim nLoopCnt As Integer
        GetFormFromPage(pgSender, frmTrgt)
        Dim oCtl As WebControl
        Dim oTypeShallWe As Type, sCtlFullName As String
        Dim oTxt As TextBox
        For nLoopCnt = 0 To frmTrgt.Controls.Count - 1
            If Trim(frmTrgt.Controls(nLoopCnt).ID) <> "" Then
                oTypeShallWe = frmTrgt.Controls(nLoopCnt).GetType()
                sCtlFullName = oTypeShallWe.FullName
                ' Both flags are cleared because DisableControls may have set either one,
                ' depending on its bReadOnlyTextBoxes argument.
                If InStr(sCtlFullName, "Text", CompareMethod.Text) > 0 Then
                    oTxt = frmTrgt.Controls(nLoopCnt)
                    oTxt.ReadOnly = False
                    oTxt.Enabled = True
                ElseIf InStr(sCtlFullName, "Link", CompareMethod.Text) > 0 Then
                ElseIf InStr(sCtlFullName, "Label", CompareMethod.Text) = 0 Then
                    oCtl = frmTrgt.Controls(nLoopCnt)
                    oCtl.Enabled = True
                End If
            End If
        Next
        oCtl = Nothing
        oTxt = Nothing
        oTypeShallWe = Nothing
    End Sub

    ''' <summary>
    ''' Writes a DataSet to an XML file at a virtual path. It returns True on success and the
    ''' default False when the DataSet is Nothing or any step throws.
    ''' </summary>
    Public Shared Function ExportDataSetToXML _
            (ByRef pgSender As Page, _
            ByVal dsToExport As DataSet, ByVal sExpPath As String, _
            Optional ByVal bSchema As Boolean = True) As Boolean
        DemoMark(pgSender)
        If Not dsToExport Is Nothing Then
            Try
                ' MapPath turns the virtual path into a physical file path. FileMode.Create
                ' overwrites an existing file.
                Dim sFullPathToExportTo As String = pgSender.MapPath(sExpPath)
                Dim fsNew As New System.IO.FileStream(sFullPathToExportTo, IO.FileMode.Create)
                ' The XML is written with Unicode (UTF-16) encoding. With bSchema, the schema is
                ' written inline ahead of the data.
                Dim xwNew As New System.Xml.XmlTextWriter(fsNew, System.Text.Encoding.Unicode)
                If bSchema Then
                    dsToExport.WriteXml(xwNew, XmlWriteMode.WriteSchema)
                Else
                    dsToExport.WriteXml(xwNew, XmlWriteMode.IgnoreSchema)
                End If
                ' Closing the XmlTextWriter also closes the FileStream it wraps.
                xwNew.Close()
                Return True
            Catch
                Err.Clear()
            Finally
            End Try
        End If
    End Function

    ''' <summary>
    ''' Replaces the current response with a file from the server. It sets the suggested name and
    ''' content type, writes the file, then ends the response. It may delete the file afterwards.
    ''' </summary>
    Public Shared Sub ForceDownload _
            (ByRef pgSender As Page, ByVal sServerPath As String, ByVal sSendName As String, _
            Optional ByVal sSendType As String = "Unknown / Unknown", _
            Optional ByVal bRemoveFromServer As Boolean = False)
        pgSender.Response.ClearContent()
        pgSender.Response.ClearHeaders()
        ' "inline" lets the browser display the content rather than forcing a save dialog;
        ' filename is the suggested name.
        pgSender.Response.AppendHeader _
                ("Content-Disposition", "inline;filename = " & sSendName)
        pgSender.Response.ContentType = sSendType
        pgSender.Response.WriteFile(sServerPath)
        pgSender.Response.Flush()
        pgSender.Response.Close()
        ' The file is deleted only after its contents have been written and the response closed.
        If bRemoveFromServer Then
            System.IO.File.Delete(sServerPath)
        End If

    End Sub

    ''' <summary>
    ''' Sends a MemoryStream's contents as the response, decoding its bytes as UTF-8 text first.
    ''' </summary>
    Public Shared Sub ForceDownloadFromStream _
            (ByRef pgSender As Page, ByRef msStream As IO.MemoryStream, ByVal sSendName As String, _
            Optional ByVal sSendType As String = "Unknown / Unknown")
        Dim dChars(msStream.Length) As Char
        Dim d As System.Text.Decoder = System.Text.Encoding.UTF8.GetDecoder()
        ' Only the first Length bytes are decoded, because GetBuffer can return unused capacity
        ' beyond Length.
        d.GetChars(msStream.GetBuffer(), 0, msStream.Length, dChars, 0)
        Dim sFileString As String = New String(dChars)
        pgSender.Response.ClearContent()
        pgSender.Response.ClearHeaders()
        pgSender.Response.AppendHeader _
                ("Content-Disposition", "inline;filename = " & sSendName)
        pgSender.Response.ContentType = sSendType

        ' Content-Length carries the stream's byte count.
        pgSender.Response.AddHeader("content-length", _
                    Convert.ToString(msStream.Length))
        pgSender.Response.Write(sFileString)
        pgSender.Response.Flush()
        pgSender.Response.Close()
    End Sub

    ''' <summary>
    ''' Sends a string as the whole response body, with the suggested name and content type headers.
    ''' </summary>
    Public Shared Sub ForceDownloadFromString _
            (ByRef pgSender As Page, ByRef sFileData As String, ByVal sSendName As String, _
            Optional ByVal sSendType As String = "Unknown / Unknown")
        pgSender.Response.ClearContent()
        pgSender.Response.ClearHeaders()
        pgSender.Response.AppendHeader _
                ("Content-Disposition", "inline;filename = " & sSendName)
        pgSender.Response.ContentType = sSendType
        ' Content-Length is set from the string's character count.
        pgSender.Response.AddHeader("content-length", _
                    Convert.ToString(sFileData.Length))
        pgSender.Response.Write(sFileData)
        pgSender.Response.Flush()
        pgSender.Response.Close()
    End Sub


    ''' <summary>
    ''' Detects a PDF reader plug-in on the client and reports its version back to the server. It
    ''' does this by reloading the page with an extra AcroVer query parameter holding the version,
    ''' or "0.0" when nothing was found.
    ''' </summary>
    Public Shared Sub GetAcrobatVersion(ByRef pgSender As Page)
        Dim sJava As String
        ' Runs only on a first request without AcroVer. The reloaded request carries AcroVer,
        ' which stops the page from redirecting again.
        If Not pgSender.IsPostBack AndAlso pgSender.Request("AcroVer") Is Nothing Then
            sJava += "var acrobat=new Object();" & vbCrLf
            sJava += "acrobat.installed=false;" & vbCrLf
            sJava += "acrobat.version='0.0';" & vbCrLf
            sJava += "" & vbCrLf
            ' In plug-in-list browsers, it takes the first plug-in whose description contains the
            ' fixed name and parses the number after "Version ".
            sJava += "if (navigator.plugins && navigator.plugins.length)" & vbCrLf
            sJava += "{" & vbCrLf
            sJava += "	for (x=0; x<navigator.plugins.length; x++)" & vbCrLf
            sJava += "	{"
            sJava += "		if (navigator.plugins[x].description.indexOf('Adobe Acrobat') != -1)" & vbCrLf
            sJava += "		{" & vbCrLf
            sJava += "			acrobat.version=parseFloat(navigator.plugins[x].description.split('Version ')[1]);" & vbCrLf
            sJava += "" & vbCrLf
            ' parseFloat drops ".0", so a description ending in "Version 6.0" gives 6; a
            ' one-character result is padded back to "6.0".
            sJava += "			if (acrobat.version.toString().length == 1) acrobat.version+='.0';" & vbCrLf
            sJava += "" & vbCrLf
            sJava += "			acrobat.installed=true;" & vbCrLf
            sJava += "			break;" & vbCrLf
            sJava += "		}" & vbCrLf
            sJava += "	}" & vbCrLf
            sJava += "}" & vbCrLf
            ' In browsers with ActiveXObject, it tries to create the control for each numbered
            ' ProgID suffix. Each success overwrites the version, so the highest working suffix
            ' wins.
            sJava += "else if (window.ActiveXObject)" & vbCrLf
            sJava += "{" & vbCrLf
            sJava += "	for (x=2; x<10; x++)" & vbCrLf
            sJava += "	{" & vbCrLf
            sJava += "		try" & vbCrLf
            sJava += "		{" & vbCrLf
            sJava += "			oAcro=eval(""new ActiveXObject('PDF.PdfCtrl." & """+x+""" & "');"");" & vbCrLf
            sJava += "			if (oAcro)" & vbCrLf
            sJava += "			{" & vbCrLf
            sJava += "				acrobat.installed=true;" & vbCrLf
            sJava += "				acrobat.version=x+'.0';" & vbCrLf
            sJava += "			}" & vbCrLf
            sJava += "		}" & vbCrLf
            sJava += "		catch(e) {}" & vbCrLf
            sJava += "	}" & vbCrLf
            sJava += "" & vbCrLf
            sJava += "	try" & vbCrLf
            sJava += "	{" & vbCrLf
            ' Suffix 1 is tried last and, when it exists, reports "4.0", overriding any result
            ' found in the loop.
            sJava += "		oAcro4=new ActiveXObject('PDF.PdfCtrl.1');" & vbCrLf
            sJava += "		if (oAcro4)" & vbCrLf
            sJava += "		{" & vbCrLf
            sJava += "			acrobat.installed=true;" & vbCrLf
            sJava += "			acrobat.version='4.0';" & vbCrLf
            sJava += "		}" & vbCrLf
            sJava += "	}" & vbCrLf
            sJava += "	catch(e) {}" & vbCrLf
            sJava += "}" & vbCrLf
            WriteJava(pgSender, sJava, "AcroVer")
            ' Rebuilds the current path and query. With an empty query this gives "page.aspx?", so
            ' the redirect becomes "page.aspx?AcroVer=6.0"; otherwise "&" separates the new
            ' parameter.
            Dim sSwitchSelf As String = pgSender.Request.ServerVariables("SCRIPT_NAME") & "?" & _
                    pgSender.Request.ServerVariables("QUERY_STRING")
            ' JavaStringLiteral escapes the URL so quotes or other characters in it cannot end the
            ' script literal, and JavaScript decodes the escapes back.
            sJava = CStr("self.location = '" & JavaStringLiteral(sSwitchSelf) & _
                    IIf(pgSender.Request.ServerVariables("QUERY_STRING").ToString = "", "", "&") & _
                    "AcroVer=' + acrobat.version;")
            ' Registered after the detection block under a separate key, so acrobat.version is set
            ' before this redirect reads it.
            WriteJava(pgSender, sJava, "AcroVerGetIt")
        End If
    End Sub


    ''' <summary>
    ''' Returns through the ByRef argument the first direct child of the page whose type name
    ''' contains "HTMLFORM". If there is none, the argument is left unchanged, which is Nothing for
    ''' the callers here.
    ''' </summary>
    Private Shared Sub GetFormFromPage(ByRef pgSender As Page, ByRef frmTrgt As HtmlForm)
        Dim nFormCnt As Integer, oType As Type
        For nFormCnt = 0 To pgSender.Controls.Count - 1
            oType = pgSender.Controls(nFormCnt).GetType()
            If InStr(UCase(oType.FullName), "HTMLFORM", CompareMethod.Text) <> 0 Then
                frmTrgt = pgSender.Controls(nFormCnt)
                Exit For
            End If
            oType = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Returns the trimmed, upper-cased text after sKey in the control's style attribute, up to the
    ''' next semicolon or the end. It returns an empty result when the key is absent.
    ''' </summary>
    Private Shared Function GetItemFromStyle _
            (ByVal oCtl As WebControl, ByVal sKey As String) As String
        Dim sStyle As String = UCase(oCtl.Attributes("style").ToString())
        Dim nLoc As Integer, nVLoc As Integer, sRet As String
        ' For "left: 10px; top: 20px" and key "TOP:", the key is found at 13 and there is no later
        ' ";". So the last 5 characters, " 20PX", are taken and trimmed to "20PX".
        nLoc = InStr(sStyle, sKey, CompareMethod.Text)
        If nLoc > 0 Then
            nVLoc = InStr(nLoc + 1, sStyle, ";", CompareMethod.Text)
            If nVLoc = 0 Then
                sRet = Right(sStyle, Len(sStyle) - (nLoc + Len(sKey)) + 1)
            Else
                sRet = Mid(sStyle, nLoc + Len(sKey), nVLoc - (nLoc + Len(sKey)))
            End If
        End If
        GetItemFromStyle = Trim(sRet)
    End Function

    ''' <summary>
    ''' Reads the numeric part of the control's inline LEFT style.
    ''' </summary>
    Public Shared Function GetLeft(ByVal oCtl As WebControl) As Long
        GetLeft = GetValFromItem(oCtl, "LEFT:")
    End Function

    ''' <summary>
    ''' Reads the numeric part of the control's inline TOP style.
    ''' </summary>
    Public Shared Function GetTop(ByVal oCtl As WebControl) As Long
        GetTop = GetValFromItem(oCtl, "TOP:")
    End Function

    ''' <summary>
    ''' Extracts a style value and keeps only its digits before converting, so "20PX" becomes 20. A
    ''' missing key yields 0.
    ''' </summary>
    Private Shared Function GetValFromItem _
            (ByVal oCtl As WebControl, ByVal sKey As String) As Long
        Dim nVal As Long, sVal As String

        sVal = GetItemFromStyle(oCtl, sKey)
        sVal = RtnNumOnly(sVal)
        nVal = Val(sVal)
        GetValFromItem = nVal
    End Function

    ''' <summary>
    ''' Reads the numeric part of the control's inline Z-INDEX style.
    ''' </summary>
    Public Shared Function GetZOrder(ByVal oCtl As WebControl) As Long
        GetZOrder = GetValFromItem(oCtl, "Z-INDEX:")
    End Function

    ''' <summary>
    ''' Defines jsHL777, which saves a control's background when highlighting and puts it back when
    ''' un-highlighting. SetupTabOrder wires it to focus and blur.
    ''' </summary>
    Private Shared Sub HighLightControl_WriteJava _
            (ByRef pgSender As Page, Optional ByVal sHLColor As String = "#C0C0FF")
        Dim sJava As String
        sJava += "var sHlColor = '" & sHLColor & "';"
        sJava += "var sHlHoldColor = '';"
        sJava += "function jsHL777(oObj, bH){"
        sJava += "	if (!bH) {"
        ' A single shared variable holds the saved color, so it fits the focus/blur pairing where
        ' only one control is highlighted at a time.
        sJava += "		oObj.style.backgroundColor = sHLHoldColor;"
        sJava += "	} else {"
        sJava += "		sHLHoldColor = oObj.style.backgroundColor;"
        sJava += "		oObj.style.backgroundColor = sHlColor;"
        sJava += "	}"
        sJava += "}"
        WriteJavaFunction(pgSender, sJava, "HC777")
    End Sub

    Private Shared Function JavaStringLiteral _
            (ByVal sV As String) As String
        Dim sbRtn As New StringBuilder
        Dim nLoopCnt As Integer
        Dim cChr As Char
        For nLoopCnt = 0 To Len(sV) - 1
            cChr = sV.Chars(nLoopCnt)
            If (cChr >= "a"c And cChr <= "z"c) Or (cChr >= "A"c And cChr <= "Z"c) Or (cChr >= "0"c And cChr <= "9"c) Then
                sbRtn.Append(cChr)
            Else
                sbRtn.Append("\u" & AscW(cChr).ToString("x4"))
            End If
        Next
        Return sbRtn.ToString()
    End Function

    ''' <summary>
    ''' Removes every single and double quote from a string so it can sit inside a quoted script
    ''' literal. It does not escape other characters.
    ''' </summary>
    Private Shared Function JavaSafeString _
            (ByVal sV As String) As String
        Dim sTmp As String, sNewVar As String
        Dim nLoopCnt As Integer
        For nLoopCnt = 1 To Len(sV)
            sTmp = Mid(sV, nLoopCnt, 1)
            If sTmp <> """" And sTmp <> "'" Then
                sNewVar += sTmp
            End If
        Next
        JavaSafeString = sNewVar
    End Function

    ''' <summary>
    ''' Opens a mailto: URL in a small named window so the client's mail program starts with the
    ''' address, subject and body filled in.
    ''' </summary>
    Public Shared Sub LaunchEMail _
            (ByRef pgSender As Page, ByVal sEMail As String, Optional ByVal sSubj As String = "", _
            Optional ByVal sBody As String = "")
        DemoMark(pgSender)
        Dim sURL As String
        ' Subject "S" with body "Hi" gives "mailto:x?subject=S&body=Hi". Body alone gives
        ' "mailto:x?&body=Hi". Quotes are stripped from every part.
        sURL = CStr("mailto:" + JavaSafeString(sEMail) & _
                IIf(Trim(JavaSafeString(sSubj)) = "", "", "?subject=" + JavaSafeString(sSubj)) & _
                IIf(Trim(JavaSafeString(sBody)) = "", "", IIf(Trim(JavaSafeString(sSubj)) = "", "?", "") & "&body=" + JavaSafeString(sBody)))
        ' Uses a 50 by 50 window named oEMWind, with bNoFocus set so the popup is not focused or
        ' moved.
        OpenWindow(pgSender, sURL, 50, 50, , "oEMWind", True)
    End Sub

    ''' <summary>
    ''' Appends five export format entries whose text and value are the same. Existing items are
    ''' kept, so every call adds another five.
    ''' </summary>
    Public Shared Sub LoadSmartReportExportTypes _
            (ByRef oCmb As DropDownList)
        With oCmb
            .Items.Add(New ListItem("EXCEL", "EXCEL"))
            .Items.Add(New ListItem("HTML", "HTML"))
            .Items.Add(New ListItem("PDF", "PDF"))
            .Items.Add(New ListItem("RTF", "RTF"))
            .Items.Add(New ListItem("XML", "XML"))
        End With
    End Sub

    ''' <summary>
    ''' Builds up one document-wide keydown function, stored as the form's "KeyToAction" attribute,
    ''' across several calls. MapKeyWrite later emits the stored text as script.
    ''' </summary>
    Private Shared Sub MapKeyTo _
            (ByRef pgSender As Page, ByVal sNewWatch As String)
        Dim frmUs As HtmlForm
        GetFormFromPage(pgSender, frmUs)
        Dim sFunc As String
        ' The first call creates the whole function with a shared keyCode variable, followed by
        ' the handler assignment.
        If frmUs.Attributes("KeyToAction") Is Nothing Then
            sFunc += "function jsKeyToAction777() {"
            sFunc += "	var nKeyStrokeCode777;"
            sFunc += "	nKeyStrokeCode777 = event.keyCode;"
            sFunc += sNewWatch
            sFunc += "}"
            sFunc += "document.onkeydown = jsKeyToAction777;"
            frmUs.Attributes.Add("KeyToAction", sFunc)
        Else
            sFunc = frmUs.Attributes("KeyToAction").ToString
            ' Later calls cut the trailing 39 characters, which are "}" plus "document.onkeydown =
            ' jsKeyToAction777;". They then append the new key test and write that tail back, so
            ' each mapping becomes one more if block inside the same function.
            sFunc = Microsoft.VisualBasic.Left(sFunc, Len(sFunc) - 39)
            sFunc += sNewWatch
            sFunc += "}"
            sFunc += "document.onkeydown = jsKeyToAction777;"
            frmUs.Attributes("KeyToAction") = sFunc
        End If
    End Sub

    ''' <summary>
    ''' Maps a key to a client-side click of a button. The mapping becomes active only after
    ''' MapKeyWrite is called.
    ''' </summary>
    Public Shared Sub MapKeyToButton _
            (ByRef pgSender As Page, _
            ByRef oButton As WebControls.Button, ByVal nKey As JAVASCRIPT_KEYCODES)
        Dim sNewWatch As String
        If Not pgSender.IsPostBack Then
            ' On postbacks sNewWatch stays empty, so MapKeyTo leaves the persisted function
            ' unchanged or creates an empty one.
            sNewWatch += "	if (nKeyStrokeCode777  == " & CStr(nKey) & ") {"
            sNewWatch += "		document.getElementById('" & oButton.ID & "').click(); "
            ' Zeroing keyCode and setting cancel stop the browser's own handling of the key after
            ' the click.
            sNewWatch += "		event.keyCode = 0;"
            sNewWatch += "		event.cancel = true;"
            sNewWatch += "		return;"
            sNewWatch += "	}"
        End If
        MapKeyTo(pgSender, sNewWatch)
    End Sub

    ''' <summary>
    ''' Maps a key to navigating the current window to sURL, with quotes stripped from the URL.
    ''' </summary>
    Public Shared Sub MapKeyToURL _
            (ByRef pgSender As Page, _
            ByVal sURL As String, ByVal nKey As JAVASCRIPT_KEYCODES)
        Dim sNewWatch As String
        If Not pgSender.IsPostBack Then
            sNewWatch += "	if (nKeyStrokeCode777  == " & CStr(nKey) & ") {"
            sNewWatch += "		self.location = '" & JavaSafeString(sURL) & "'; "
            sNewWatch += "		event.keyCode = 0;"
            sNewWatch += "		event.cancel = true;"
            sNewWatch += "		return;"
            sNewWatch += "	}"
        End If
        MapKeyTo(pgSender, sNewWatch)
    End Sub

    ''' <summary>
    ''' Emits the keydown function collected by MapKeyTo as a startup script. Call it after every
    ''' MapKeyToButton and MapKeyToURL call; it does nothing when no mapping exists.
    ''' </summary>
    Public Shared Sub MapKeyWrite(ByRef pgSender As Page)
        Dim frmUs As HtmlForm
        GetFormFromPage(pgSender, frmUs)
        Dim sJava As String
        If frmUs.Attributes("KeyToAction") Is Nothing Then
            Exit Sub
        End If
        sJava = frmUs.Attributes("KeyToAction").ToString
        WriteJava(pgSender, sJava, "KEY2ACTN777")
    End Sub

    ''' <summary>
    ''' Turns a TextBox into a masked input. '#' means a digit, '&amp;' a letter and '*' any
    ''' character; any other mask character is shown literally.
    ''' </summary>
    Public Shared Sub MaskedEdit _
            (ByRef pgSender As Page, ByRef oTxt As TextBox, Optional ByVal sMask As String = "##/##/####")
        DemoMark(pgSender)
        MaskedEdit_WriteJava(pgSender)
        Dim nLoopCnt As Integer, nNumSpCt As Integer
        Dim sTmpChar As String, sCharToUse As String
        Dim sMaskString As String, sSpaceString As String, sNumSpaces As String
        Dim sLowerCase As String
        If Not pgSender.IsPostBack Then
            ' Each slot is replaced by a marker character in MEMask and by "_" in the display
            ' text. "##/##/####" gives the mask "××/××/××××", the display "__/__/____" and 8
            ' slots.
            For nLoopCnt = 1 To Len(sMask)
                sTmpChar = Mid(sMask, nLoopCnt, 1)
                sLowerCase = sTmpChar.ToUpper
                If sLowerCase = "#" Then
                    sCharToUse = "×"
                    sSpaceString = "_"
                ElseIf sLowerCase = "&" Then
                    sCharToUse = "º"
                    sSpaceString = "_"
                ElseIf sLowerCase = "*" Then
                    sCharToUse = "¤"
                    sSpaceString = "_"
                Else
                    sCharToUse = sTmpChar
                    sSpaceString = sTmpChar
                End If
                sMaskString += sCharToUse
                sNumSpaces += sSpaceString
                nNumSpCt += IIf(sSpaceString = "_", 1, 0)
            Next
            ' The initial text shows blanks and separators. MEVal holds only the characters typed
            ' so far, without the separators.
            oTxt.Text = sNumSpaces
            oTxt.Attributes.Add("MEMask", sMaskString)
            oTxt.Attributes.Add("MEVal", "")
            oTxt.Attributes.Add("MEMaskLen", CStr(nNumSpCt))
            ' Handlers are appended to existing ones. Keydown does the editing, while focus and
            ' click rebuild MEVal from the current text and place the caret on the first blank.
            If oTxt.Attributes("onKeyDown") Is Nothing Then
                oTxt.Attributes.Add("onKeyDown", "return jsME777(this);")
            Else
                oTxt.Attributes.Add("onKeyDown", oTxt.Attributes("onKeyDown").ToString() & "return jsME777(this);")
            End If
            If oTxt.Attributes("onFocus") Is Nothing Then
                oTxt.Attributes.Add("onFocus", "jsMEReload777(this); jsMESetPos777(this);")
            Else
                oTxt.Attributes.Add("onFocus", oTxt.Attributes("onFocus").ToString() & "jsMEReload777(this); jsMESetPos777(this);")
            End If
            If oTxt.Attributes("onClick") Is Nothing Then
                oTxt.Attributes.Add("onClick", "jsMEReload777(this); jsMESetPos777(this);")
            Else
                oTxt.Attributes.Add("onClick", oTxt.Attributes("onClick").ToString() & "jsMEReload777(this); jsMESetPos777(this);")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Defines the client masked-edit functions. Keydown decides which character is allowed in the
    ''' next blank; jsMEProc777 redraws the whole text from MEVal and the mask.
    ''' </summary>
    Private Shared Sub MaskedEdit_WriteJava _
            (ByRef pgSender As Page)
        Dim sJava As String
        sJava += "function jsME777(oTxt) {"
        sJava += "	var cCode = event.keyCode;"
        sJava += "	var nTyp = jsMEGetType777(oTxt);"
        sJava += "	var sChr = '';"
        ' Tab returns true so focus can leave the field; every other path returns false, so the
        ' script, not the browser, changes the text.
        sJava += "	if (cCode == 9) {"
        sJava += "		return true;"
        sJava += "	}"
        ' Digit slots accept the top-row codes 48 to 57 and the numpad codes 96 to 105. Numpad
        ' codes are moved down by 48, so 97 (numpad 1) becomes 49, the code for "1".
        sJava += "	if (nTyp == 1 && ((cCode > 47 && cCode < 58) || (cCode > 95 && cCode < 106))) {"
        sJava += "		if (cCode > 95 && cCode < 106) {"
        sJava += "			cCode -= 48;"
        sJava += "		}"
        sJava += "		sChr = String.fromCharCode(cCode);"
        ' Letter slots accept key codes 65 to 90, which String.fromCharCode turns into upper-case
        ' letters.
        sJava += "	} else if (nTyp == 2 && (cCode > 64 && cCode < 91)) {"
        sJava += "		sChr = String.fromCharCode(cCode);"
        sJava += "	} else if (nTyp == 3 && (cCode > 47 && cCode < 112)) {"
        sJava += "		if (cCode > 95 && cCode < 106) {"
        sJava += "			cCode -= 48;"
        sJava += "		}"
        sJava += "		sChr = String.fromCharCode(cCode);"
        ' Backspace (8) and left arrow (37) both become the marker '§', which jsMEProc777 treats
        ' as delete-last.
        sJava += "	} else if (cCode == 8 || cCode == 37) {"
        sJava += "		sChr = '§';"
        sJava += "	} else {"
        sJava += "		event.cancel = true; return false;"
        sJava += "	}"
        sJava += "	if (sChr == '') {"
        sJava += "		event.cancel = true; return false;"
        sJava += "	} else {"
        sJava += "		jsMEProc777(sChr, oTxt);"
        sJava += "	}"
        sJava += "	event.cancel = true; return false;"
        sJava += "}"
        ' Finds the first "_" in the displayed text and reads the mask marker at that position to
        ' decide which keys are valid: 1 digit, 2 letter, 3 any.
        sJava += "function jsMEGetType777(oTxt) {"
        sJava += "	var sMask = oTxt.MEMask;"
        sJava += "	var nPos = oTxt.value.indexOf('_');"
        sJava += "	var sCurChr = sMask.substr(nPos, 1);"
        sJava += "	if (sCurChr == '×') {"
        sJava += "		return 1;"
        sJava += "	} else if (sCurChr == 'º') {"
        sJava += "		return 2;"
        sJava += "	} else {"
        sJava += "		return 3;"
        sJava += "	}"
        sJava += "}"
        ' Adds or removes the last character of MEVal, keeping it no longer than MEMaskLen, then
        ' rebuilds the display and moves the caret.
        sJava += "function jsMEProc777(sChr, oTxt) {"
        sJava += "	var nMaskLen = oTxt.MEMaskLen;"
        sJava += "	var nCurVal = 0;"
        sJava += "	var sMask = oTxt.MEMask;"
        sJava += "	var sVal = oTxt.MEVal;"
        sJava += "	var sNewVal = '';"
        sJava += "	var sCurChr = '';"
        sJava += "	if (sChr == '§') {"
        sJava += "		if (sVal.length > 0) {"
        sJava += "			sVal = sVal.substr(0, (sVal.length - 1));"
        sJava += "			oTxt.MEVal = sVal;"
        sJava += "		}"
        sJava += "	} else {"
        sJava += "		if (sVal.length < nMaskLen) {"
        sJava += "			sVal += sChr;"
        sJava += "			oTxt.MEVal = sVal;"
        sJava += "		}"
        sJava += "	}"
        ' Slots are filled from MEVal in order and literals are copied. MEVal "1225" on
        ' "××/××/××××" displays as "12/25/____".
        sJava += "	for (var nCnt = 0; nCnt < sMask.length; nCnt++) {"
        sJava += "		sCurChr = sMask.substr(nCnt, 1);"
        sJava += "		if (sCurChr == '×' || sCurChr == 'º' || sCurChr == '¤') {"
        sJava += "			if (nCurVal < sVal.length) {"
        sJava += "				sCurChr = sVal.substr(nCurVal, 1);"
        sJava += "				nCurVal++;"
        sJava += "			} else {"
        sJava += "				sCurChr = '_';"
        sJava += "			}"
        sJava += "		}"
        sJava += "		sNewVal += sCurChr;"
        sJava += "	}"
        sJava += "	oTxt.value = sNewVal;"
        sJava += "	jsMESetPos777(oTxt);"
        sJava += "}"
        ' Rebuilds MEVal from the displayed text by collecting the characters at slot positions
        ' that are not "_". This resyncs it after a postback or outside changes.
        sJava += "function jsMEReload777(oTxt) {"
        sJava += "	var sMask = oTxt.MEMask;"
        sJava += "	var sVal = oTxt.value;"
        sJava += "	var sNewVal = '';"
        sJava += "	var sCurChr = '';"
        sJava += "	for (var nCnt = 0; nCnt < sMask.length; nCnt++) {"
        sJava += "		sCurChr = sMask.substr(nCnt, 1);"
        sJava += "		if (sCurChr == '×' || sCurChr == 'º' || sCurChr == '¤') {"
        sJava += "			sCurChr = sVal.substr(nCnt, 1);"
        sJava += "		} else {"
        sJava += "			sCurChr = '_';"
        sJava += "		}"
        sJava += "		if (sCurChr != '_') {"
        sJava += "			sNewVal += sCurChr;"
        sJava += "		}"
        sJava += "	}"
        sJava += "	oTxt.MEVal = sNewVal;"
        sJava += "}"
        ' Places the caret on the first "_" by collapsing a text range there. In "12/__/____",
        ' nPos is 3 and moveEnd -7 collapses the range to position 3. A full field puts the caret
        ' at the end.
        sJava += "function jsMESetPos777(oTxt) {"
        sJava += "	var sTxt = oTxt.value;"
        sJava += "	var nLen = sTxt.length;"
        sJava += "	var nPos = sTxt.indexOf('_');"
        sJava += "	if (nPos > -1) {"
        sJava += "		var rngME = oTxt.createTextRange();"
        sJava += "		rngME.moveStart('character', nPos);"
        sJava += "		rngME.moveEnd('character', ((nLen - nPos) * -1));"
        sJava += "		rngME.select();"
        sJava += "	} else {"
        sJava += "		var rngME = oTxt.createTextRange();"
        sJava += "		rngME.moveStart('character', nLen);"
        sJava += "		rngME.moveEnd('character', 0);"
        sJava += "		rngME.select();"
        sJava += "	}"
        sJava += "}"
        WriteJavaFunction(pgSender, sJava, "ME777")
    End Sub

    ''' <summary>
    ''' Emits startup script that resizes the current browser window to the screen size and moves it
    ''' to the top-left corner.
    ''' </summary>
    Public Shared Function MaximizeWindow_ParentOnly(ByRef pgSender As Page)
        DemoMark(pgSender)
        Dim sFunction As String
        MaximizeWindow_ParentOnly_WriteJava(pgSender)
        sFunction = "jsMW777();"
        WriteJava(pgSender, sFunction, "MaximizeWindow_ParentOnly")

    End Function
    Private Shared Sub MaximizeWindow_ParentOnly_WriteJava(ByRef pgSender As Page)
        Dim sJava As String
        sJava += "function jsMW777(){"
        sJava += "	nWdth = screen.width;"
        sJava += "	tHght = screen.height;"
        ' The height is the screen height minus 25 pixels.
        sJava += "	nHght = tHght - 25;"
        sJava += "	resizeTo(nWdth, nHght);"
        sJava += "	window.moveTo(0,0);"
        sJava += "}"
        WriteJavaFunction(pgSender, sJava, "MW777")
    End Sub

    ''' <summary>
    ''' Emits startup script that moves the current window to one of nine screen positions. CStr on
    ''' the enum emits its number, for example "5" for CenterCenter.
    ''' </summary>
    Public Shared Function MoveWindow_ParentOnly(ByRef pgSender As Page, ByVal nPos As MOVE_TO)
        DemoMark(pgSender)
        Dim sFunction As String
        MoveWindow_ParentOnly_WriteJava(pgSender)
        sFunction = "jsMvW777(" & CStr(nPos) & ");"
        WriteJava(pgSender, sFunction, "MoveWindow_ParentOnly")

    End Function
    ''' <summary>
    ''' Defines jsMvW777. It works out the window's inner size from whichever API the browser
    ''' offers, then computes the top-left point for the chosen position.
    ''' </summary>
    Private Shared Sub MoveWindow_ParentOnly_WriteJava(ByRef pgSender As Page)
        Dim sJava As String
        sJava += "function jsMvW777(nPos){"
        sJava += "	nSWdth = screen.width;"
        sJava += "	nSTHght = screen.height;"
        sJava += "	nSHght = nSTHght - 25;"
        sJava += "	nWWdth = 0;"
        sJava += "	nWHght = 0;"
        ' Sizes are taken from innerWidth/innerHeight, then documentElement, then body. If none of
        ' them gives a value, the size stays 0.
        sJava += "	if( typeof( window.innerWidth ) == 'number' ) {"
        sJava += "		nWWdth = window.innerWidth;"
        sJava += "		nWHght = window.innerHeight;"
        sJava += "	} else {"
        sJava += "	if( document.documentElement &&"
        sJava += "		( document.documentElement.clientWidth || document.documentElement.clientHeight ) ) {"
        sJava += "		nWWdth = document.documentElement.clientWidth;"
        sJava += "		nWHght = document.documentElement.clientHeight;"
        sJava += "	} else {"
        sJava += "		if( document.body && ( document.body.clientWidth || document.body.clientHeight ) ) {"
        sJava += "		nWWdth = document.body.clientWidth;"
        sJava += "		nWHght = document.body.clientHeight;"
        sJava += "		}"
        sJava += "	}"
        sJava += "	}"
        sJava += "	switch(nPos){"
        sJava += "		case 1:"
        sJava += "			nNTop = 0;"
        sJava += "			nNLeft = 0;"
        sJava += "			break;"
        sJava += "		case 2:"
        sJava += "			nNTop = 0;"
        sJava += "			nNLeft = (nSWdth / 2) - (nWWdth / 2);"
        sJava += "			break;"
        sJava += "		case 3:"
        sJava += "			nNTop = 0;"
        sJava += "			nNLeft = nSWdth - nWWdth;"
        sJava += "			break;"
        sJava += "		case 4:"
        sJava += "			nNTop = (nSHght / 2) - (nWHght / 2);"
        sJava += "			nNLeft = 0;"
        sJava += "			break;"
        ' On a 1024 by 768 screen (usable height 743) with an 800 by 600 window, case 5 gives top
        ' 371.5 - 300 = 71.5 and left 512 - 400 = 112.
        sJava += "		case 5:"
        sJava += "			nNTop = (nSHght / 2) - (nWHght / 2);"
        sJava += "			nNLeft = (nSWdth / 2) - (nWWdth / 2);"
        sJava += "			break;"
        sJava += "		case 6:"
        sJava += "			nNTop = (nSHght / 2) - (nWHght / 2);"
        sJava += "			nNLeft = nSWdth - nWWdth;"
        sJava += "			break;"
        sJava += "		case 7:"
        sJava += "			nNTop = nSHght - nWHght;"
        sJava += "			nNLeft = 0;"
        sJava += "			break;"
        sJava += "		case 8:"
        sJava += "			nNTop = nSHght - nWHght;"
        sJava += "			nNLeft = (nSWdth / 2) - (nWWdth / 2);"
        sJava += "			break;"
        sJava += "		case 9:"
        sJava += "			nNTop = nSHght - nWHght;"
        sJava += "			nNLeft = nSWdth - nWWdth;"
        sJava += "			break;"
        sJava += "	}"
        sJava += "	window.moveTo(nNLeft,nNTop);"
        sJava += "}"
        WriteJavaFunction(pgSender, sJava, "MvW777")
    End Sub

    ''' <summary>
    ''' Shows a server-side value in a client alert after load. DBNull becomes an empty message,
    ''' other non-strings are converted with CStr, and quotes are stripped.
    ''' </summary>
    Public Shared Sub MsgBoxBasic _
            (ByRef pgSender As Page, ByVal sMsg As Object)
        DemoMark(pgSender)
        ' sMsg must not be Nothing, because GetType is called before the DBNull test.
        Dim oType As Type = sMsg.GetType()
        Dim sJava As String, sTmpMsg As String

        If IsDBNull(sMsg) Then
            sTmpMsg = ""
        ElseIf InStr(oType.FullName, "String") = 0 Then
            sTmpMsg = CStr(sMsg)
        Else
            sTmpMsg = sMsg
        End If
        sTmpMsg = JavaSafeString(sTmpMsg)
        sJava = CStr("alert('" & sTmpMsg & "');")
        ' Registered under the default key "CommonJava", so only the first such script in a
        ' request is emitted.
        WriteJava(pgSender, sJava)
    End Sub

    ''' <summary>
    ''' Alerts a message and then navigates to sURL; the navigation runs after the alert is
    ''' dismissed.
    ''' </summary>
    Public Shared Sub MsgBoxThenChangeURL _
            (ByRef pgSender As Page, ByVal sMsg As Object, ByVal sURL As String)
        DemoMark(pgSender)
        Dim oType As Type = sMsg.GetType()
        Dim sJava As String, sTmpMsg As String

        If IsDBNull(sMsg) Then
            sTmpMsg = ""
        ElseIf InStr(oType.FullName, "String") = 0 Then
            sTmpMsg = CStr(sMsg)
        Else
            sTmpMsg = sMsg
        End If
        sTmpMsg = JavaSafeString(sTmpMsg)
        sJava = CStr("alert('" & sTmpMsg & "'); " & _
                     "self.location = '" & JavaSafeString(sURL) & "';")
        WriteJava(pgSender, sJava)
    End Sub

    ''' <summary>
    ''' Opens sURL in a new window once the page loads. bMax sizes the window to nearly the whole
    ''' screen.
    ''' </summary>
    Public Shared Function OpenWindow _
            (ByRef pgSender As Page, ByVal sURL As String, _
            ByVal nWdth As Integer, ByVal nHght As Integer, _
            Optional ByVal bMax As Boolean = False, _
            Optional ByVal sWindowName As String = "wWindO", _
            Optional ByVal bNoFocus As Boolean = False)
        DemoMark(pgSender)
        ' The window function is registered under the fixed key "WO777". The window name and focus
        ' setting therefore come from the first call in a request.
        OpenWindow_WriteJava(pgSender, sWindowName, bNoFocus)
        Dim sJava As String, sMax As String
        sMax = CType(IIf(bMax, "1", "0"), String)
        sURL = JavaSafeString(sURL)
        sWindowName = JavaSafeString(sWindowName)
        ' The try/catch shows a popup-blocker alert when opening or focusing throws. With bNoFocus
        ' nothing touches the returned window, so a blocked popup produces no alert.
        sJava = "try { jsWO777('" & sURL & "'," & CStr(nWdth) & "," & CStr(nHght) & "," & sMax & "); } " & _
                "catch(e) { alert('You must disable your PopUp blocker!'); }"
        WriteJava(pgSender, sJava, "OpenWindow")
    End Function

    ''' <summary>
    ''' Defines jsWO777. bMax replaces the requested size with the screen width minus 10 and the
    ''' screen height minus 135.
    ''' </summary>
    Private Shared Sub OpenWindow_WriteJava _
            (ByRef pgSender As Page, ByVal sWindowName As String, ByVal bNoFocus As Boolean)
        Dim sjava As New StringBuilder
        Dim sFunction As String
        sFunction += "function jsWO777(sURL, nWdth, nHght, nMax) {"
        sFunction += "	if (nMax == 1) {"
        sFunction += "		nWdth = screen.width - 10;"
        sFunction += "		tHght = screen.height;"
        sFunction += "		nHght = tHght - 135;"
        sFunction += "	}"
        sFunction += "	var sFeature = 'height=' + nHght + ',width=' + nWdth + ',menubar=yes,scrollbars=yes';"
        ' sWindowName becomes a JavaScript variable name, so it has to be a valid identifier.
        sFunction += "	var " & sWindowName & " = window.open(sURL, '_blank', sFeature);"
        ' Focus and the move to the corner are emitted only when bNoFocus is False.
        If Not bNoFocus Then
            sFunction += "	" & sWindowName & ".focus();"
            sFunction += "	if (nMax == 1) {"
            sFunction += "		" & sWindowName & ".moveTo(0,0);"
            sFunction += "	}"
        End If
        sFunction += "}"
        sjava.Append("<script language='javascript'>")
        sjava.Append(sFunction)
        sjava.Append("</script>")
        pgSender.RegisterClientScriptBlock("WO777", sjava.ToString)
    End Sub

    ''' <summary>
    ''' Like OpenWindow, but also chooses the target frame and each window feature. It shares the
    ''' startup key "OpenWindow", so only one of the two opens a window per request.
    ''' </summary>
    Public Shared Function OpenWindowAdv _
            (ByRef pgSender As Page, ByVal sURL As String, _
            ByVal nWdth As Integer, ByVal nHght As Integer, _
            Optional ByVal bMax As Boolean = False, _
            Optional ByVal nTarget As WINDOW_TARGET = WINDOW_TARGET._Blank, _
            Optional ByVal sWindowName As String = "wWindO", _
            Optional ByVal bResizable As Boolean = False, _
            Optional ByVal bNoFocus As Boolean = False, _
            Optional ByVal bShowMenuBar As Boolean = False, _
            Optional ByVal bShowTitleBar As Boolean = False, _
            Optional ByVal bShowToolBar As Boolean = False, _
            Optional ByVal bShowStatusBar As Boolean = False, _
            Optional ByVal bShowScrollBars As Boolean = False, _
            Optional ByVal bChannelMode As Boolean = False, _
            Optional ByVal bFullScreenMode As Boolean = False)
        DemoMark(pgSender)
        OpenWindowAdv_WriteJava(pgSender, sWindowName, bNoFocus)
        Dim sFeatures As String, sJava As String, sMax As String, sTarget As String
        Select Case nTarget
            Case WINDOW_TARGET._Blank : sTarget = "_blank"
            Case WINDOW_TARGET._Media : sTarget = "_media"
            Case WINDOW_TARGET._Parent : sTarget = "_parent"
            Case WINDOW_TARGET._Search : sTarget = "_search"
            Case WINDOW_TARGET._Self : sTarget = "_self"
            Case WINDOW_TARGET._Top : sTarget = "_top"
        End Select
        ' Features form a string beginning with a comma, which jsWOA777 appends after the size,
        ' for example "height = 400, width = 600, resizable = no, menubar = no, ...".
        sFeatures += ", resizable = " & CType(IIf(bResizable, "yes", "no"), String)
        sFeatures += ", menubar = " & CType(IIf(bShowMenuBar, "yes", "no"), String)
        sFeatures += ", titlebar = " & CType(IIf(bShowTitleBar, "yes", "no"), String)
        sFeatures += ", toolbar = " & CType(IIf(bShowToolBar, "yes", "no"), String)
        sFeatures += ", status = " & CType(IIf(bShowStatusBar, "yes", "no"), String)
        sFeatures += ", scrollbars = " & CType(IIf(bShowScrollBars, "yes", "no"), String)
        sFeatures += ", channelmode = " & CType(IIf(bChannelMode, "yes", "no"), String)
        sFeatures += ", fullscreen = " & CType(IIf(bFullScreenMode, "yes", "no"), String)
        sMax = CType(IIf(bMax, "1", "0"), String)
        sURL = JavaSafeString(sURL)
        sWindowName = JavaSafeString(sWindowName)
        sJava = "try { jsWOA777('" & sURL & "'," & CStr(nWdth) & "," & CStr(nHght) & "," & sMax & ",'" & sFeatures & "','" & sTarget & "');} " & _
                "catch(e) { alert('You must disable your PopUp blocker!'); }"
        WriteJava(pgSender, sJava, "OpenWindow")
    End Function

    ''' <summary>
    ''' Defines jsWOA777 under the key "WOA777", taking the target and the extra features as
    ''' arguments.
    ''' </summary>
    Private Shared Sub OpenWindowAdv_WriteJava _
            (ByRef pgSender As Page, ByVal sWindowName As String, ByVal bNoFocus As Boolean)
        Dim sjava As New StringBuilder
        Dim sFunction As String
        sFunction += "function jsWOA777(sURL, nWdth, nHght, nMax, sFeat, sTarg) {"
        sFunction += "	if (nMax == 1) {"
        sFunction += "		nWdth = screen.width - 10;"
        sFunction += "		tHght = screen.height;"
        sFunction += "		nHght = tHght - 135;"
        sFunction += "	}"
        sFunction += "	var sFeature = 'height = ' + nHght + ', width = ' + nWdth + sFeat;"
        sFunction += "	var " & sWindowName & " = window.open(sURL, sTarg, sFeature);"
        If Not bNoFocus Then
            sFunction += "	" & sWindowName & ".focus();"
            sFunction += "	if (nMax == 1) {"
            sFunction += "		" & sWindowName & ".moveTo(0,0);"
            sFunction += "	}"
        End If
        sFunction += "}"
        sjava.Append("<script language='javascript'>")
        sjava.Append(sFunction)
        sjava.Append("</script>")
        pgSender.RegisterClientScriptBlock("WOA777", sjava.ToString)
    End Sub

    ''' <summary>
    ''' Shows a message above a control when it gains focus. The message then fades out after a
    ''' delay and is hidden on blur or the next keystroke.
    ''' </summary>
    Public Shared Function MsgFader _
            (ByRef pgSender As Page, ByRef oCtl As WebControl, ByVal sMsg As String, _
             ByVal cBackColor As Color, ByVal cForeColor As Color, _
             Optional ByVal nDisplaySeconds As Integer = 2)
        DemoMark(pgSender)
        MsgFader_WriteJava(pgSender)
        Dim frmTrgt As HtmlForm
        Dim lblCopyNote As New HtmlGenericControl
        Dim lblCopy As HtmlGenericControl
        GetFormFromPage(pgSender, frmTrgt)
        ' The message DIV is added on every request if missing, because added controls are not
        ' recreated on postback. Its colors come from the first call in a request.
        If frmTrgt.FindControl("MsgFader777") Is Nothing Then
            lblCopy = lblCopyNote
            lblCopy.TagName = "DIV"
            lblCopy.ID = "MsgFader777"
            lblCopy.Attributes.Add("style", "position:absolute;" & _
                    "visibility:hidden;" & _
                    "clip:rect(0 150 50 0);" & _
                    "width:150px;" & _
                    "background-color:" & ColorTranslator.ToHtml(cBackColor) & ";" & _
                    "color:" & ColorTranslator.ToHtml(cForeColor) & ";" & _
                    "z-index:2100;" & _
                    "filter:alpha(opacity=100)" & ";" & _
                    "border:1px solid black")
            lblCopy = Nothing
            frmTrgt.Controls.Add(lblCopyNote)
        End If
        If Not pgSender.IsPostBack Then
            If oCtl.Attributes("onFocus") Is Nothing Then
                ' nDisplaySeconds becomes milliseconds for setTimeout; the default 2 gives 2000.
                ' The text goes inside quotes unchanged, so it must not contain a single quote.
                oCtl.Attributes.Add("onFocus", "jsShowMsgFade777('" & sMsg & "', this, " & CStr(nDisplaySeconds * 1000) & ");")
            Else
                oCtl.Attributes.Add("onFocus", oCtl.Attributes("onFocus").ToString() & "jsShowMsgFade777('" & sMsg & "', this, " & CStr(nDisplaySeconds * 1000) & ");")
            End If
            If oCtl.Attributes("onBlur") Is Nothing Then
                oCtl.Attributes.Add("onBlur", "jsHideMsgFade777();")
            Else
                oCtl.Attributes.Add("onBlur", oCtl.Attributes("onBlur").ToString() & "jsHideMsgFade777();")
            End If
            ' Any keystroke hides the message at once.
            If oCtl.Attributes("onKeyDown") Is Nothing Then
                oCtl.Attributes.Add("onKeyDown", "jsHideMsgFade777();")
            Else
                oCtl.Attributes.Add("onKeyDown", oCtl.Attributes("onKeyDown").ToString() & "jsHideMsgFade777();")
            End If
        End If
    End Function


    ''' <summary>
    ''' Defines the fader functions, which share the global opacity counter nMsgFader777 and the
    ''' timer timMsgFader.
    ''' </summary>
    Private Shared Sub MsgFader_WriteJava _
            (ByRef pgSender As Page)
        Dim sjava As New StringBuilder
        Dim sFunction As String
        sFunction += "var nMsgFader777 = 0;"
        sFunction += "function jsShowMsgFade777(text, oCtl, nDspSecs777){"
        sFunction += "	nMsgFader777 = 100;"
        sFunction += "	if (document.all&&document.readyState == 'complete'){"
        sFunction += "		document.all.MsgFader777.filters.alpha.opacity=100;"
        sFunction += "		document.all.MsgFader777.innerHTML = '<b>' + text + '</b>';"
        ' The DIV is placed at the control's style pixelLeft and 20 pixels above its style
        ' pixelTop.
        sFunction += "		document.all.MsgFader777.style.pixelLeft = oCtl.style.pixelLeft;"
        sFunction += "		document.all.MsgFader777.style.pixelTop = oCtl.style.pixelTop - 20;"
        sFunction += "		document.all.MsgFader777.style.visibility = 'visible';"
        sFunction += "	} else if (document.layers){"
        sFunction += "		document.MsgFader777.filters.alpha.opacity=100;"
        sFunction += "		document.MsgFader777.document.nstip.document.write('<b>' + text + '</b>');"
        sFunction += "		document.MsgFader777.document.nstip.document.close();"
        sFunction += "		document.MsgFader777.document.nstip.left = 0;"
        sFunction += "		document.MsgFader777.left = oCtl.left;"
        sFunction += "		document.MsgFader777.top = oCtl.top - 20;"
        sFunction += "		document.MsgFader777.visibility = 'show';"
        sFunction += "	}"
        sFunction += "	timMsgFader=setTimeout('jsFadeMsgFade777()',nDspSecs777);"
        sFunction += "}"
        ' Each step lowers the opacity by 10 every 100 ms, so a full fade from 100 takes ten
        ' steps, about one second.
        sFunction += "function jsFadeMsgFade777(){"
        sFunction += "	nMsgFader777 -= 10;"
        sFunction += "	if (document.all) {"
        sFunction += "		document.all.MsgFader777.filters.alpha.opacity=nMsgFader777;"
        sFunction += "	} else if (document.layers){"
        sFunction += "		document.MsgFader777.filters.alpha.opacity=nMsgFader777;"
        sFunction += "	}"
        sFunction += "	if (nMsgFader777 > 0) {"
        sFunction += "		timMsgFader=setTimeout('jsFadeMsgFade777()',100);"
        sFunction += "	} else {"
        sFunction += "		clearTimeout(timMsgFader);"
        sFunction += "	}"
        sFunction += "}"
        ' Hiding cancels the pending fade timer so a later step does not run against the hidden
        ' DIV.
        sFunction += "function jsHideMsgFade777(){"
        sFunction += "	clearTimeout(timMsgFader);"
        sFunction += "	nMsgFader777 = 0;"
        sFunction += "	if (document.all) {"
        sFunction += "		document.all.MsgFader777.style.visibility = 'hidden';"
        sFunction += "	} else if (document.layers){"
        sFunction += "		document.MsgFader777.visibility = 'hidden';"
        sFunction += "	}"
        sFunction += "}"
        sjava.Append("<script language='javascript'>")
        sjava.Append(sFunction)
        sjava.Append("</script>")
        pgSender.RegisterClientScriptBlock("MFDR777", sjava.ToString)
    End Sub

    ''' <summary>
    ''' Blocks mouse buttons other than the primary one in the page and shows sMsg instead, using
    ''' the event model the browser exposes.
    ''' </summary>
    Public Shared Sub NoRightClick _
            (ByRef pgSender As Page, Optional ByVal sMsg As String = "This function is not allowed.")
        Dim sJava As String
        sJava += "bV777  = parseInt(navigator.appVersion);"
        sJava += "bNS777 = navigator.appName=='Netscape';"
        sJava += "bIE777 = navigator.appName=='Microsoft Internet Explorer';"
        sJava += "function jsNRC777(oEvt777) {"
        ' Buttons are numbered from 1 in one model (which) and in another (event.button), so a
        ' value above 1 in either means a non-primary button.
        sJava += "	if (bNS777 && oEvt777.which > 1){"
        sJava += "		alert('" + JavaSafeString(sMsg) + "');"
        sJava += "		return false;"
        sJava += "	} else if (bIE777 && (event.button >1)) {"
        sJava += "		alert('" + JavaSafeString(sMsg) + "');"
        sJava += "		return false;"
        sJava += "	}"
        sJava += "}"
        sJava += "document.onmousedown = jsNRC777;"
        sJava += "if (document.layers) window.captureEvents(Event.MOUSEDOWN);"
        sJava += "if (bNS777 && bV777 < 5) window.onmousedown = jsNRC777;"
        WriteJava(pgSender, sJava, "NRC777")
    End Sub

    ''' <summary>
    ''' Suppresses the context menu with no message.
    ''' </summary>
    Public Shared Sub NoRightClickSilent _
            (ByRef pgSender As Page)
        Dim sJava As String
        sJava += "var message='';"
        sJava += "function jsNRCS777_IE() {if (document.all) {(message);return false;}}"
        sJava += "function jsNRCS777_NS(e) {if"
        sJava += "(document.layers||(document.getElementById&&!document.all)) {"
        sJava += "if (e.which==2||e.which==3) {(message);return false;}}}"
        sJava += "if (document.layers)"
        sJava += "{document.captureEvents(Event.MOUSEDOWN);document.onmousedown=jsNRCS777_NS;}"
        sJava += "else{document.onmouseup=jsNRCS777_NS;document.oncontextmenu=jsNRCS777_IE;}"
        ' This final assignment replaces the oncontextmenu handler set just above, so the menu is
        ' suppressed by a function that returns false.
        sJava += "document.oncontextmenu=new Function('return false');"
        WriteJava(pgSender, sJava, "NRCS777")
    End Sub

    ''' <summary>
    ''' Opens sURL in a modal or modeless dialog after the page loads. The dialog's boolean return
    ''' value is passed back to the startup call, which ignores it.
    ''' </summary>
    Public Shared Function OpenPopup _
            (ByRef pgSender As Page, ByVal sURL As String, _
            ByVal nWdth As Integer, ByVal nHght As Integer, _
            Optional ByVal bModal As Boolean = True, _
            Optional ByVal sWindowName As String = "NewChild")
        DemoMark(pgSender)
        OpenPopup_WriteJava(pgSender)
        Dim sJava As String, sType As String
        sType = CType(IIf(bModal, "1", "0"), String)
        sURL = JavaSafeString(sURL)
        sWindowName = JavaSafeString(sWindowName)
        sJava = "jsOW777('" & sURL & "'," & CStr(nWdth) & "," & CStr(nHght) & "," & sType & _
                ",'" & sWindowName & "');"
        WriteJava(pgSender, sJava, "OpenPopup")
    End Function

    ''' <summary>
    ''' Defines jsOW777, which opens either a modeless or a modal dialog with fixed dialog features.
    ''' </summary>
    Private Shared Sub OpenPopup_WriteJava _
            (ByRef pgSender As Page)
        Dim sjava As New StringBuilder
        Dim sFunction As String
        sFunction += "function jsOW777(sURL, nWdth, nHght, nType, sName) {"
        sFunction += "	var sFeature = 'status:no;dialogWidth:' + nWdth + 'px;dialogHeight:' + nHght + 'px;dialogHide:true;help:no;scroll:no';"
        sFunction += "	var vVar = false;"
        ' A missing or 0 type becomes '0'. The loose != comparison treats numeric 1 and '1' as
        ' equal, so passing 1 takes the modal branch.
        sFunction += "	if(!nType){nType='0'}"
        sFunction += "		if(nType!='1'){"
        sFunction += "			winChild = window.showModelessDialog(sURL, window, sFeature);"
        sFunction += "			winChild.opener = self;"
        sFunction += "			winChild.name = sName;"
        ' The result is returned only when it is a boolean; anything else gives false.
        sFunction += "			if (typeof(winChild.returnValue) == 'boolean') {"
        sFunction += "				return winChild.returnValue;"
        sFunction += "			} else {"
        sFunction += "				return false;"
        sFunction += "			}"
        sFunction += "			winChild = null;"
        sFunction += "		} else {"
        sFunction += "			vVar = window.showModalDialog(sURL, window, sFeature);"
        sFunction += "			if (typeof(vVar) == 'boolean') {"
        sFunction += "				return vVar;"
        sFunction += "			} else {"
        sFunction += "				return false;"
        sFunction += "			}"
        sFunction += "		}"
        sFunction += "	}"
        sjava.Append("<script language='javascript'>")
        sjava.Append(sFunction)
        sjava.Append("</script>")
        pgSender.RegisterClientScriptBlock("OW777", sjava.ToString)
    End Sub

    ''' <summary>
    ''' Emits startup script that replaces the top window's location with this page's URL whenever
    ''' the page is shown inside a frame.
    ''' </summary>
    Public Shared Sub PreventFraming _
            (ByRef pgSender As Page)
        Dim sJava As String
        sJava += "if (self.location.href != top.window.location.href) { top.window.location.href = self.location.href; }"
        WriteJava(pgSender, sJava, "PVFR777")
    End Sub

    ''' <summary>
    ''' Prints the parent window, falling back to the current window if that throws.
    ''' </summary>
    Public Shared Sub PrintWindow _
            (ByRef pgSender As Page)
        Dim sJava As String
        sJava = "try { parent.print(); } catch(e) { self.print(); }"
        WriteJava(pgSender, sJava, "PrintWindow")
    End Sub

    ''' <summary>
    ''' Marks a control as required and validates it on the client on blur, with an alert. With
    ''' bLockUntilCorrect, focus is held on the control until its value passes.
    ''' </summary>
    Public Shared Sub RequiredField _
            (ByRef pgSender As Page, ByRef oCtl As WebControl, _
            Optional ByVal nType As REQUIRED_TYPE = REQUIRED_TYPE.ReqString, _
            Optional ByVal sMsg As String = "This is a required field!", _
            Optional ByVal bLockUntilCorrect As Boolean = True)
        RequiredField_WriteJava(pgSender)
        If Not pgSender.IsPostBack Then
            Dim sLocked As String, sCtlType As String
            sLocked = CType(IIf(bLockUntilCorrect, "1", "0"), String)
            Select Case nType
                ' The enum is reduced to one letter the script tests: D date, E e-mail, N number,
                ' S string.
                Case REQUIRED_TYPE.ReqDate, REQUIRED_TYPE.ReqAltDate
                    sCtlType = "D"
                Case REQUIRED_TYPE.ReqEMail
                    sCtlType = "E"
                Case REQUIRED_TYPE.ReqNumber
                    sCtlType = "N"
                Case REQUIRED_TYPE.ReqString
                    sCtlType = "S"
            End Select
            ' The settings travel as custom attributes that jsForceValid777 reads back as element
            ' properties (Req777, RTyp777, RMsg777).
            oCtl.Attributes.Add("Req777", CStr(1))
            oCtl.Attributes.Add("RTyp777", sCtlType)
            oCtl.Attributes.Add("RMsg777", JavaSafeString(sMsg))
            ' The call passes the lock flag, an empty validator ID and bD2, which is true only for
            ' ReqAltDate (day-first dates).
            AddJavaScriptEvent(oCtl, JAVASCRIPT_EVENT.onBlur, "jsForceValid777(this, " & sLocked & ", '', " & IIf(nType = REQUIRED_TYPE.ReqAltDate, "true", "false") & ");")
        End If
    End Sub

    ''' <summary>
    ''' Same as RequiredField, but also shows the given validator control when the value fails and
    ''' hides it when the value passes.
    ''' </summary>
    Public Shared Sub RequiredFieldWithValidator _
            (ByRef pgSender As Page, ByRef oCtl As WebControl, _
            ByVal oValidatorCtl As WebControl, _
            Optional ByVal nType As REQUIRED_TYPE = REQUIRED_TYPE.ReqString, _
            Optional ByVal sMsg As String = "This is a required field!", _
            Optional ByVal bLockUntilCorrect As Boolean = True)
        RequiredField_WriteJava(pgSender)
        If Not pgSender.IsPostBack Then
            Dim sLocked As String, sCtlType As String
            sLocked = CType(IIf(bLockUntilCorrect, "1", "0"), String)
            Select Case nType
                Case REQUIRED_TYPE.ReqDate, REQUIRED_TYPE.ReqAltDate
                    sCtlType = "D"
                Case REQUIRED_TYPE.ReqEMail
                    sCtlType = "E"
                Case REQUIRED_TYPE.ReqNumber
                    sCtlType = "N"
                Case REQUIRED_TYPE.ReqString
                    sCtlType = "S"
            End Select
            oCtl.Attributes.Add("Req777", CStr(1))
            oCtl.Attributes.Add("RTyp777", sCtlType)
            oCtl.Attributes.Add("RMsg777", JavaSafeString(sMsg))
            AddJavaScriptEvent(oCtl, JAVASCRIPT_EVENT.onBlur, "jsForceValid777(this, " & sLocked & ", '" & oValidatorCtl.ID & "', " & IIf(nType = REQUIRED_TYPE.ReqAltDate, "true", "false") & ");")
        End If
    End Sub

    ''' <summary>
    ''' Defines the client validation functions: validate on blur, trim, date check and
    ''' normalization, leap-year test, e-mail shape test and character removal.
    ''' </summary>
    Private Shared Sub RequiredField_WriteJava _
            (ByRef pgSender As Page)
        Dim sJava As String
        ' sLocked777 holds the id of the control that currently owns focus after a failed, locking
        ' check.
        sJava += "var sLocked777 = '';"
        sJava += "function jsForceValid777(oCtl, bLock, sBuddy, bD2) {"
        ' While one control is locked, blur validation on every other control returns early, so
        ' only the locked control's rule runs.
        sJava += "	if (sLocked777 != '' && sLocked777 != oCtl.id) {"
        sJava += "		return;"
        sJava += "	}"
        sJava += "	var nReq = oCtl.Req777;"
        sJava += "	if (nReq == 0) {"
        sJava += "		return;"
        sJava += "	} else {"
        sJava += "		var sRTyp = oCtl.RTyp777;"
        sJava += "		var sRVal = jsForceValidTrim777(oCtl.value);"
        ' A value fails when S or E is empty, N is empty or "0", D fails jsDCheck777, or E fails
        ' jsECheck777. Values are compared after trimming.
        sJava += "		if ((sRTyp == 'S' && sRVal == '') || (sRTyp == 'N' && sRVal == '') || (sRTyp == 'N' && sRVal == '0') || (sRTyp == 'D' && ! jsDCheck777(oCtl, bD2)) || (sRTyp == 'E' && sRVal == '') || (sRTyp == 'E' && ! jsECheck777(sRVal))) {"
        sJava += "			if (oCtl.RMsg777 != '') {alert(oCtl.RMsg777);}"
        ' Locking records the control and puts focus and selection back on it, so the user cannot
        ' move on until the value passes.
        sJava += "			if (bLock == 1) {"
        sJava += "				sLocked777 = oCtl.id;"
        sJava += "				oCtl.focus();"
        sJava += "				oCtl.select();"
        sJava += "			}"
        sJava += "			if (sBuddy != '') {"
        sJava += "				var oBuddyCtl = document.getElementById(sBuddy);"
        sJava += "				oBuddyCtl.style.visibility = 'visible';"
        sJava += "			}"
        sJava += "			return;"
        sJava += "		}"
        sJava += "		if (sBuddy != '') {"
        sJava += "			var oBuddyCtl = document.getElementById(sBuddy);"
        sJava += "			oBuddyCtl.style.visibility = 'hidden';"
        sJava += "		}"
        ' A passing value clears the lock and hides the validator.
        sJava += "		sLocked777 = '';"
        sJava += "		return;"
        sJava += "	}"
        sJava += "}"
        ' Trims leading and trailing spaces and collapses runs of spaces, so "  a   b " becomes "a
        ' b". Non-strings are returned as given.
        sJava += "function jsForceValidTrim777(sToTrim) {"
        sJava += "	if (typeof sToTrim != 'string') { return sToTrim; }"
        sJava += "	var sToTrimRtn = sToTrim;"
        sJava += "	var sToTrimChr = sToTrimRtn.substring(0, 1);"
        sJava += "	while (sToTrimChr == ' ') {"
        sJava += "		sToTrimRtn = sToTrimRtn.substring(1, sToTrimRtn.length);"
        sJava += "		sToTrimChr = sToTrimRtn.substring(0, 1);"
        sJava += "	}"
        sJava += "	sToTrimChr = sToTrimRtn.substring(sToTrimRtn.length-1, sToTrimRtn.length);"
        sJava += "	while (sToTrimChr == ' ') {"
        sJava += "		sToTrimRtn = sToTrimRtn.substring(0, sToTrimRtn.length-1);"
        sJava += "		sToTrimChr = sToTrimRtn.substring(sToTrimRtn.length-1, sToTrimRtn.length);"
        sJava += "	}"
        sJava += "	while (sToTrimRtn.indexOf('  ') != -1) {"
        sJava += "		sToTrimRtn = sToTrimRtn.substring(0, sToTrimRtn.indexOf('  ')) + sToTrimRtn.substring(sToTrimRtn.indexOf('  ')+1, sToTrimRtn.length);"
        sJava += "	}"
        sJava += "	return sToTrimRtn;"
        sJava += "}"
        ' Checks a typed date and, when valid, rewrites the field in full form. It returns false
        ' on the first failed check and sets a numeric code in the global err.
        sJava += "function jsDCheck777(oTxt, bD2) {"
        sJava += "	var strDate;"
        sJava += "	var strDay;"
        sJava += "	var strMonth;"
        sJava += "	var strRtn;"
        sJava += "	var strRtnSep;"
        sJava += "	var strYear;"
        sJava += "	var intday;"
        sJava += "	var intMonth;"
        sJava += "	var intYear;"
        sJava += "	strDate = oTxt.value;"
        ' The character at index 2 of the original text is kept as the separator for the rewritten
        ' value. Input with 2 or fewer characters is rejected before that separator is used.
        sJava += "	if (strDate.length > 2) {"
        sJava += "		strRtnSep = strDate.substr(2, 1);"
        sJava += "	}"
        ' Blanks and common separators are removed, so "01/02/03" becomes "010203". Fewer than 6
        ' remaining characters fails.
        sJava += "	strDate = jsRmvChr777('_', strDate);"
        sJava += "	strDate = jsRmvChr777('/', strDate);"
        sJava += "	strDate = jsRmvChr777('-', strDate);"
        sJava += "	strDate = jsRmvChr777(' ', strDate);"
        sJava += "	strDate = jsRmvChr777('.', strDate);"
        sJava += "	if (strDate.length < 1) {"
        sJava += "		return false;"
        sJava += "	}"
        ' The first two pairs are day then month when bD2 is set, otherwise month then day; the
        ' rest is the year.
        sJava += "	if (strDate.length > 5) {"
        sJava += "		if (bD2) {"
        sJava += "			strDay = strDate.substr(0, 2);"
        sJava += "			strMonth = strDate.substr(2, 2);"
        sJava += "			strYear = strDate.substr(4);"
        sJava += "		} else {"
        sJava += "			strDay = strDate.substr(2, 2);"
        sJava += "			strMonth = strDate.substr(0, 2);"
        sJava += "			strYear = strDate.substr(4);"
        sJava += "		}"
        sJava += "	} else {"
        sJava += "		return false;"
        sJava += "	}"
        ' Short years are widened: "03" becomes 2003, "75" becomes 1975. Values above 50 go to the
        ' 1900s.
        sJava += "	if (strYear.length == 1) { strYear = '0' + strYear }"
        sJava += "	if (strYear.length == 2) {"
        sJava += "		intYear = parseInt(strYear, 10);"
        sJava += "		if (intYear > 50) {"
        sJava += "			strYear = '19' + strYear;"
        sJava += "		} else {"
        sJava += "			strYear = '20' + strYear;"
        sJava += "		}"
        sJava += "	}"
        sJava += "	if (bD2) {"
        sJava += "		strRtn = strDay + strRtnSep + strMonth + strRtnSep + strYear;"
        sJava += "	} else {"
        sJava += "		strRtn = strMonth + strRtnSep + strDay + strRtnSep + strYear;"
        sJava += "	}"
        sJava += "	intday = parseInt(strDay, 10);"
        sJava += "	if (isNaN(intday)) {"
        sJava += "		err = 2;"
        sJava += "		return false;"
        sJava += "	}"
        sJava += "	intMonth = parseInt(strMonth, 10);"
        sJava += "	if (isNaN(intMonth)) {"
        sJava += "		for (i = 0;i<12;i++) {"
        sJava += "			if (strMonth.toUpperCase() == strMonthArray[i].toUpperCase()) {"
        sJava += "				intMonth = i+1;"
        sJava += "				strMonth = strMonthArray[i];"
        sJava += "				i = 12;"
        sJava += "			}"
        sJava += "		}"
        sJava += "		if (isNaN(intMonth)) {"
        sJava += "			err = 3;"
        sJava += "			return false;"
        sJava += "		}"
        sJava += "	}"
        sJava += "	intYear = parseInt(strYear, 10);"
        sJava += "	if (isNaN(intYear)) {"
        sJava += "		err = 4;"
        sJava += "		return false;"
        sJava += "	}"
        sJava += "	if (intMonth>12 || intMonth<1) {"
        sJava += "		err = 5;"
        sJava += "		return false;"
        sJava += "	}"
        ' Day limits are 31 or 30 by month; February allows 29 in leap years and 28 otherwise.
        ' "02/30/2001" therefore fails.
        sJava += "	if ((intMonth == 1 || intMonth == 3 || intMonth == 5 || intMonth == 7 || intMonth == 8 || intMonth == 10 || intMonth == 12) && (intday > 31 || intday < 1)) {"
        sJava += "		err = 6;"
        sJava += "		return false;"
        sJava += "	}"
        sJava += "	if ((intMonth == 4 || intMonth == 6 || intMonth == 9 || intMonth == 11) && (intday > 30 || intday < 1)) {"
        sJava += "		err = 7;"
        sJava += "		return false;"
        sJava += "	}"
        sJava += "	if (intMonth == 2) {"
        sJava += "		if (intday < 1) {"
        sJava += "			err = 8;"
        sJava += "			return false;"
        sJava += "		}"
        sJava += "		if (jsLYCheck777(intYear) == true) {"
        sJava += "			if (intday > 29) {"
        sJava += "				err = 9;"
        sJava += "				return false;"
        sJava += "			}"
        sJava += "		} else {"
        sJava += "			if (intday > 28) {"
        sJava += "				err = 10;"
        sJava += "				return false;"
        sJava += "			}"
        sJava += "		}"
        sJava += "	}"
        ' On success the field shows the normalized date, for example "01/02/03" becomes
        ' "01/02/2003".
        sJava += "	oTxt.value = strRtn;"
        sJava += "	return true;"
        sJava += "}"
        ' Gregorian leap rule: years divisible by 100 must also divide by 400, so 2000 is a leap
        ' year, 1900 is not, and 2024 is.
        sJava += "function jsLYCheck777(intYear) {"
        sJava += "	if (intYear % 100 == 0) {"
        sJava += "		if (intYear % 400 == 0) { return true; }"
        sJava += "	} else {"
        sJava += "		if ((intYear % 4) == 0) { return true; }"
        sJava += "	}"
        sJava += "	return false;"
        sJava += "}"
        sJava += "function jsECheck777(sToCheck) {"
        sJava += "	var nLAT = sToCheck.indexOf('@');"
        sJava += "	var nLStr = sToCheck.length;"
        sJava += "	var nLDot = sToCheck.indexOf('.');"
        sJava += "	if (sToCheck.indexOf('@')==-1){"
        sJava += "		return false;"
        sJava += "	}"
        sJava += "	if (sToCheck.indexOf('@')==-1 || sToCheck.indexOf('@')==0 || sToCheck.indexOf('@')==nLStr){"
        sJava += "		return false;"
        sJava += "	}"
        sJava += "	if (sToCheck.indexOf('.')==-1 || sToCheck.indexOf('.')==0 || sToCheck.indexOf('.')==nLStr){"
        sJava += "		return false;"
        sJava += "	}"
        sJava += "	if (sToCheck.indexOf('@',(nLAT+1))!=-1){"
        sJava += "		return false;"
        sJava += "	}"
        sJava += "	if (sToCheck.substring(nLAT-1,nLAT)=='.' || sToCheck.substring(nLAT+1,nLAT+2)=='.'){"
        sJava += "		return false;"
        sJava += "	}"
        sJava += "	if (sToCheck.indexOf('.',(nLAT+2))==-1){"
        sJava += "		return false;"
        sJava += "	}"
        sJava += "	if (sToCheck.indexOf(' ')!=-1){"
        sJava += "		return false;"
        sJava += "	}"
        sJava += "	return true;"
        sJava += "}"
        ' Returns sStr with every occurrence of the one-character sChr removed.
        sJava += "function jsRmvChr777(sChr, sStr){"
        sJava += "	var sCChr = '';"
        sJava += "	var sRtn = '';"
        sJava += "	for (var nCnt = 0; nCnt < sStr.length; nCnt++) {"
        sJava += "		sCChr = sStr.substr(nCnt, 1);"
        sJava += "		if (sCChr != sChr) {"
        sJava += "			sRtn += sCChr;"
        sJava += "		}	"
        sJava += "	}"
        sJava += "	return sRtn;"
        sJava += "}"
        WriteJavaFunction(pgSender, sJava, "FV777")
    End Sub

    ''' <summary>
    ''' Emits startup script that resizes the current window to the given outer size.
    ''' </summary>
    Public Shared Function ResizeWindow_ParentOnly(ByRef pgSender As Page, ByVal nWdth As Integer, ByVal nHght As Integer)
        DemoMark(pgSender)
        Dim sFunction As String
        ResizeWindow_ParentOnly_WriteJava(pgSender)
        sFunction = "jsSW777(" & CStr(nWdth) & "," & CStr(nHght) & ");"
        WriteJava(pgSender, sFunction, "ResizeWindow_ParentOnly")

    End Function
    Private Shared Sub ResizeWindow_ParentOnly_WriteJava(ByRef pgSender As Page)
        Dim sJava As String
        sJava += "function jsSW777(nWdth, nHght) {"
        sJava += "		resizeTo(nWdth, nHght);"
        sJava += "}"
        WriteJavaFunction(pgSender, sJava, "SW777")
    End Sub

    ''' <summary>
    ''' Keeps only the ASCII digits 0 to 9. Signs, decimal points and units are dropped, and empty
    ''' input gives an empty result.
    ''' </summary>
    Public Shared Function RtnNumOnly _
            (ByVal sVar As String) As String
        Dim nLoopCnt As Integer
        Dim sTmp As String, sRtn As String
        For nLoopCnt = 1 To Len(sVar)
            sTmp = Mid(sVar, nLoopCnt, 1)
            If Asc(sTmp) >= 48 And Asc(sTmp) <= 57 Then
                sRtn += sTmp
            End If
        Next
        RtnNumOnly = sRtn
    End Function

    ''' <summary>
    ''' Returns the current script path, with "?" and the raw query string when bParams is True. A
    ''' request with no query still ends in "?".
    ''' </summary>
    Public Shared Function RtnURL _
            (ByRef pgSender As Page, Optional ByVal bParams As Boolean = True) As String
        DemoMark(pgSender)
        Dim sRtn As String
        sRtn = CType(pgSender.Request.ServerVariables("SCRIPT_NAME") & _
                IIf(bParams, "?" & pgSender.Request.ServerVariables("QUERY_STRING"), ""), String)
        RtnURL = sRtn
    End Function

    ''' <summary>
    ''' Selects part of a TextBox's text once the page loads. nSelStart is 1-based and is converted
    ''' to the 0-based offset the text range API needs.
    ''' </summary>
    Public Shared Sub SelStart _
            (ByRef pgSender As Page, ByRef oTxt As TextBox, _
            nSelStart As Integer, nSelLength As Integer)
        DemoMark(pgSender)
        Dim sJava As String
        nSelStart = nSelStart - 1
        Dim sObjName As String = oTxt.ID
        ' The end is moved back from the end of the server-side text. For "Hello World" (11
        ' characters) with start 7 and length 5, moveStart is 6 and moveEnd is -11 + 11 = 0, which
        ' selects "World".
        sJava = CType("var rngNew = document.getElementById('" & sObjName & "')" & _
            ".createTextRange(); rngNew.moveStart('character', " & CStr(nSelStart) & _
            "); rngNew.moveEnd('character', " & CStr((Len(oTxt.Text) * -1) + (nSelStart + nSelLength)) & _
            "); rngNew.select();", String)
        WriteJava(pgSender, sJava, "SelStart")
    End Sub

    ''' <summary>
    ''' Focuses a control after the page loads and optionally selects its text. getElementById is
    ''' given the server ID, so the rendered id has to match it.
    ''' </summary>
    Public Shared Sub SetFocus _
            (ByRef pgSender As Page, ByRef oCtl As Control, _
            Optional ByVal bSel As Boolean = False)
        DemoMark(pgSender)
        Dim sJava As String, sObjName As String
        sObjName = oCtl.ID
        ' Controls without an ID are skipped; the try/catch hides failures such as a missing
        ' element.
        If Len(sObjName) > 0 Then
            sJava = CType("try { document.getElementById('" & sObjName & "').focus();" + _
                    IIf(bSel, " document.getElementById('" & sObjName & "').select(); } catch(e) {}", _
                    "} catch(e) {}"), String)
            WriteJava(pgSender, sJava, "SetFocus")
        End If
    End Sub

    ''' <summary>
    ''' Writes an inline LEFT style in pixels; GetLeft reads it back.
    ''' </summary>
    Public Shared Sub SetLeft _
            (ByRef oCtl As WebControls.WebControl, ByVal nVal As Long)
        oCtl.Style("LEFT") = CStr(nVal) + "px"
    End Sub

    ''' <summary>
    ''' Emits startup script that submits the form named Form1 after nMilSecs milliseconds. The
    ''' page's form has to have that name.
    ''' </summary>
    Public Shared Sub SetTimer _
            (ByRef pgSender As Page, Optional ByVal nMilSecs As Long = 100)
        DemoMark(pgSender)
        Dim sJava As String
        sJava += "self.setTimeout('document.Form1.submit();', " & CStr(nMilSecs) & ");"
        WriteJava(pgSender, sJava, "jsTimer")
    End Sub

    ''' <summary>
    ''' Writes an inline TOP style in pixels; GetTop reads it back.
    ''' </summary>
    Public Shared Sub SetTop _
            (ByRef oCtl As WebControls.WebControl, ByVal nVal As Long)
        oCtl.Style("TOP") = nVal.ToString() + "px"
    End Sub

    ''' <summary>
    ''' Links a TextBox and a DropDownList into a type-ahead box. Typing selects and completes the
    ''' first matching option, the arrow keys walk the list, and choosing in the list copies into
    ''' the box.
    ''' </summary>
    Public Shared Sub SetupAutoComplete _
            (ByRef pgSender As Page, ByRef oTxt As TextBox, ByRef oCmb As DropDownList, _
            Optional ByVal bText As Boolean = True, Optional ByVal bForceMatch As Boolean = True)
        DemoMark(pgSender)
        SetupAutoComplete_WriteJava(pgSender)
        If Not pgSender.IsPostBack Then
            ' bText picks whether options are matched and copied by their text or by their value
            ' property; bForceMatch rejects keystrokes that match no option.
            Dim sBTxt As String = CType(IIf(bText, "text", "value"), String), sFMtch As String
            sFMtch = CType(IIf(bForceMatch, "true", "false"), String)
            If oTxt.Attributes("onKeyUp") Is Nothing Then
                ' Script refers to this.form.<ID>, so both controls' rendered names have to equal
                ' their server IDs.
                oTxt.Attributes.Add("onKeyUp", "jsAC777(this, this.form." & _
                            oCmb.ID & ", '" & sBTxt & "', " & sFMtch & ");")
            Else
                oTxt.Attributes.Add("onKeyUp", oTxt.Attributes("onKeyUp").ToString() & _
                            "jsAC777(this, this.form." & oCmb.ID & ", '" & sBTxt & "', " & _
                            sFMtch & ");")
            End If
            AddJavaScriptEvent(oTxt, JAVASCRIPT_EVENT.onKeyDown, "jsACA777(this, this.form." & _
                        oCmb.ID & ", '" & sBTxt & "');")
            ' Changing the list copies the selected option's text or value into the box, with
            ' failures caught.
            If oCmb.Attributes("onChange") Is Nothing Then
                oCmb.Attributes.Add("onChange", "try {this.form." & _
                        oTxt.ID & ".value = this.form." & oCmb.ID & ".options[this.form." & _
                        oCmb.ID & ".selectedIndex]." & sBTxt & ";} catch(e) {}")
            Else
                oCmb.Attributes.Add("onChange", oCmb.Attributes("onChange").ToString() & _
                        "try {this.form." & oTxt.ID & ".value = this.form." & oCmb.ID & _
                        ".options[this.form." & oCmb.ID & ".selectedIndex]." & sBTxt & _
                        ";} catch(e) {}")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Defines jsAC777 (match and complete on keyup) and jsACA777 (up/down arrows step through the
    ''' list on keydown).
    ''' </summary>
    Private Shared Sub SetupAutoComplete_WriteJava _
            (ByRef pgSender As Page)
        Dim sJava As String
        sJava += "function jsAC777(oTxt, oCmb, sType, bForceMatch) {"
        sJava += "	var found = false;"
        sJava += "	for (var i = 0; i < oCmb.options.length; i++) {"
        ' Matching is a case-insensitive prefix test, and the first matching option wins.
        sJava += "	if (oCmb.options[i][sType].toUpperCase().indexOf(oTxt.value.toUpperCase()) == 0) {"
        sJava += "		found=true; break;"
        sJava += "		}"
        sJava += "	}"
        sJava += "	if (found) { oCmb.selectedIndex = i; }"
        sJava += "	else { oCmb.selectedIndex = -1; }"
        sJava += "	if (oTxt.createTextRange) {"
        ' With bForceMatch, a value that matches nothing loses its last character, which undoes
        ' the keystroke.
        sJava += "		if (bForceMatch && !found) {"
        sJava += "			oTxt.value=oTxt.value.substring(0,oTxt.value.length-1);"
        sJava += "			return;"
        sJava += "			}"
        ' Completion is skipped for Backspace, Delete, arrows, Page Up/Down, End, Home and Insert,
        ' so deleting is not immediately refilled.
        sJava += "		var cursorKeys ='8;46;37;38;39;40;33;34;35;36;45;';"
        sJava += "		if (cursorKeys.indexOf(event.keyCode+';') == -1) {"
        sJava += "			var r1 = oTxt.createTextRange();"
        sJava += "			var oldValue = r1.text;"
        ' With options "Apple" and "Apricot", typing "Apr" sets the text to "Apricot" and selects
        ' "icot", so the next keystroke overwrites the completed part.
        sJava += "			var newValue = found ? oCmb.options[i][sType] : oldValue;"
        sJava += "			if (newValue != oTxt.value) {"
        sJava += "				oTxt.value = newValue;"
        sJava += "				var rNew = oTxt.createTextRange();"
        sJava += "				rNew.moveStart('character', oldValue.length);"
        sJava += "				rNew.select();"
        sJava += "			}"
        sJava += "		}"
        sJava += "	}"
        sJava += "}"
        ' Up (38) and Down (40) move the selection one option within bounds and copy the option's
        ' upper-cased text or value into the box.
        sJava += "function jsACA777(oTxt, oCmb, sType) {"
        sJava += "	var nKey777 = event.keyCode;"
        sJava += "	var nPos777 = oCmb.selectedIndex;"
        sJava += "	if (nKey777 == 38) {"
        sJava += "		if (nPos777 > 0) {"
        sJava += "			oCmb.selectedIndex = (nPos777 - 1);"
        sJava += "			oTxt.value = oCmb.options[(nPos777 - 1)][sType].toUpperCase();"
        sJava += "			oTxt.select();"
        sJava += "		}"
        sJava += "	} else if (nKey777 == 40) {"
        sJava += "		if (nPos777 < (oCmb.options.length - 1)) {"
        sJava += "			oCmb.selectedIndex = (nPos777 + 1);"
        sJava += "			oTxt.value = oCmb.options[(nPos777 + 1)][sType].toUpperCase();"
        sJava += "			oTxt.select();"
        sJava += "		}"
        sJava += "	}"
        sJava += "}"
        WriteJavaFunction(pgSender, sJava, "AC777")
    End Sub

    ''' <summary>
    ''' Makes a DropDownList open as a full-height list on focus and shrink back to one row on a
    ''' later blur.
    ''' </summary>
    Public Shared Sub SetupAutoDropCombo _
            (ByRef pgSender As Page, ByRef oCmb As DropDownList)
        SetupAutoDropCombo_WriteJava(pgSender)
        If Not pgSender.IsPostBack Then
            If oCmb.Attributes("onFocus") Is Nothing Then
                oCmb.Attributes.Add("onFocus", "jsDL777(this);")
            Else
                oCmb.Attributes.Add("onFocus", oCmb.Attributes("onFocus").ToString() & "jsDL777(this);")
            End If
            If oCmb.Attributes("onBlur") Is Nothing Then
                ' Blur increments the shared counter nADC777 and collapses the list only when the
                ' counter is 3, then resets it. The list shrinks on every fourth blur, and the
                ' counter is shared by all such lists on the page.
                oCmb.Attributes.Add("onBlur", "if (nADC777 == 3) { document.getElementById('" & oCmb.ID & _
                        "').size = '1'; nADC777 = 0;} else { nADC777++; }")
            Else
                oCmb.Attributes.Add("onBlur", oCmb.Attributes("onBlur").ToString() & _
                        "if (nADC777 == 3) { document.getElementById('" & oCmb.ID & _
                        "').size = '1'; nADC777 = 0;} else { nADC777++; }")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Defines the shared blur counter and jsDL777, which sets the list's size to its option count.
    ''' </summary>
    Private Shared Sub SetupAutoDropCombo_WriteJava _
            (ByRef pgSender As Page)
        Dim sJava As String
        sJava += "var nADC777 = 0;"
        sJava += "function jsDL777(oCmb) {"
        sJava += "  oCmb.size = oCmb.options.length;"
        sJava += "}"
        WriteJavaFunction(pgSender, sJava, "SetupAutoDropCombo")
    End Sub

    ''' <summary>
    ''' Restricts a TextBox to letters by rejecting other keypresses with an alert.
    ''' </summary>
    Public Shared Sub SetupForCharOnly _
            (ByRef pgSender As Page, ByRef oTxt As TextBox)
        DemoMark(pgSender)
        SetupForCharOnly_WriteJava(pgSender)
        If Not pgSender.IsPostBack Then
            If oTxt.Attributes("onKeyPress") Is Nothing Then
                oTxt.Attributes.Add("onKeyPress", "return jsVC777(event);")
            Else
                oTxt.Attributes.Add("onKeyPress", oTxt.Attributes("onKeyPress").ToString() & _
                         "return jsVC777(event);")
            End If
        End If
    End Sub
    ''' <summary>
    ''' The character code is read from charCode, keyCode or which, whichever the browser supplies.
    ''' </summary>
    Private Shared Sub SetupForCharOnly_WriteJava _
            (ByRef pgSender As Page)
        Dim sJava As String
        sJava += "function jsVC777(evt) {"
        sJava += "	evt = (evt) ? evt : event;"
        sJava += "	var charCode = (evt.charCode) ? evt.charCode : ((evt.keyCode) ? evt.keyCode:"
        sJava += "		((evt.which) ? evt.which : 0));"
        ' Only codes 65 to 90 and 97 to 122 (A to Z, a to z) pass; all others alert and return
        ' false.
        sJava += "	if ((charCode > 64 && charCode < 91) || (charCode > 96 && charCode < 123)) {"
        sJava += "		return true;"
        sJava += "	} else {"
        sJava += "		alert('This is a character only field.');"
        sJava += "		return false;"
        sJava += "	}"
        sJava += "}"
        WriteJavaFunction(pgSender, sJava, "VC777")
    End Sub

    ''' <summary>
    ''' Restricts a TextBox to digits, the decimal point and, optionally, the minus sign.
    ''' </summary>
    Public Shared Sub SetupForNumberOnly _
            (ByRef pgSender As Page, ByRef oTxt As TextBox, Optional ByVal bAllowMinus As Boolean = True)
        DemoMark(pgSender)
        ' The function is registered under the fixed key "VN777", so the minus setting of the
        ' first call applies to every number-only box on the page.
        SetupForNumberOnly_WriteJava(pgSender, bAllowMinus)
        If Not pgSender.IsPostBack Then
            If oTxt.Attributes("onKeyPress") Is Nothing Then
                oTxt.Attributes.Add("onKeyPress", "return jsVN777(event);")
            Else
                oTxt.Attributes.Add("onKeyPress", oTxt.Attributes("onKeyPress").ToString() & _
                         "return jsVN777(event);")
            End If
        End If
    End Sub
    Private Shared Sub SetupForNumberOnly_WriteJava _
            (ByRef pgSender As Page, ByVal bAllowMinus As Boolean)
        Dim sJava As String
        sJava += "function jsVN777(evt) {"
        sJava += "	evt = (evt) ? evt : event;"
        sJava += "	var charCode = (evt.charCode) ? evt.charCode : ((evt.keyCode) ? evt.keyCode:"
        sJava += "		((evt.which) ? evt.which : 0));"
        If bAllowMinus Then
            ' Control codes up to 31 pass, as do digits 48 to 57 and '.' (46). '-' (45) passes
            ' only when bAllowMinus is set.
            sJava += "	if (charCode > 31 && (charCode < 48 || charCode > 57) && charCode != 46 && charCode != 45) {"
        Else
            sJava += "	if (charCode > 31 && (charCode < 48 || charCode > 57) && charCode != 46) {"
        End If
        sJava += "		alert('This is a number only field.');"
        sJava += "		return false;"
        sJava += "	}"
        sJava += "	return true;"
        sJava += "}"
        WriteJavaFunction(pgSender, sJava, "VN777")
    End Sub


    ''' <summary>
    ''' Applies a tab order from an array of control IDs. It sets TabIndex by array position, makes
    ''' Enter move to the next listed control, and can highlight the focused control.
    ''' </summary>
    Public Shared Sub SetupTabOrder _
            (ByRef pgSender As Page, _
             ByVal aControls As Array, ByVal cHLColor As Color, Optional ByVal bNoHL As Boolean = False)
        ' Errors are resumed past, so a bad entry or a control of the wrong type is skipped
        ' instead of stopping the loop.
        On Error Resume Next
        DemoMark(pgSender)
        Dim nLoopCnt As Integer
        Dim frmUs As HtmlForm
        GetFormFromPage(pgSender, frmUs)
        HighLightControl_WriteJava(pgSender, ColorTranslator.ToHtml(cHLColor))
        If aControls.Length > 0 And Not pgSender.IsPostBack Then
            ' All named direct form children are taken out of the tab sequence first, so only the
            ' listed controls get positive indexes.
            ClearTabOrder(pgSender)
            Dim oCtl As WebControl
            For nLoopCnt = 0 To UBound(aControls, 1)
                oCtl = pgSender.FindControl(Trim(aControls(nLoopCnt)))
                If Not oCtl Is Nothing Then
                    ' An ID written with a leading space gets a tab index and highlighting but no
                    ' Enter-to-next handler.
                    If Left(aControls(nLoopCnt), 1) <> " " Then
                        oCtl = pgSender.FindControl(aControls(nLoopCnt))
                        If oCtl.Attributes("onKeyDown") Is Nothing Then
                            ' Enter focuses the next entry, and the last entry wraps to the first.
                            ' When that ID starts with "txt", its text is also selected. For
                            ' ("txtName", "btnGo"), Enter in txtName focuses btnGo, and Enter in
                            ' btnGo focuses and selects txtName.
                            oCtl.Attributes.Add("onkeydown", _
                                "if(event.keyCode == 13){ try { this.form." & _
                                Trim(aControls(IIf(nLoopCnt = UBound(aControls, 1), 0, nLoopCnt + 1))) & _
                                ".focus();" & _
                                IIf(Left(Trim(aControls(IIf(nLoopCnt = UBound(aControls, 1), 0, nLoopCnt + 1))), 3) = "txt", _
                                    "this.form." & Trim(aControls(IIf(nLoopCnt = UBound(aControls, 1), 0, nLoopCnt + 1))) & ".select();", _
                                    "") & _
                                "event.cancel = true;return false;} catch(e) { }}")
                        Else
                            oCtl.Attributes.Add("onKeyDown", _
                                oCtl.Attributes("onKeyDown").ToString() & _
                                "if(event.keyCode == 13){ try { this.form." & _
                                Trim(aControls(IIf(nLoopCnt = UBound(aControls, 1), 0, nLoopCnt + 1))) & _
                                ".focus();" & _
                                IIf(Left(Trim(aControls(IIf(nLoopCnt = UBound(aControls, 1), 0, nLoopCnt + 1))), 3) = "txt", _
                                    "this.form." & Trim(aControls(IIf(nLoopCnt = UBound(aControls, 1), 0, nLoopCnt + 1))) & ".select();", _
                                    "") & _
                                "event.cancel = true;return false;} catch(e) { }}")
                        End If
                    End If
                    ' Highlighting saves and changes the background on focus and restores it on
                    ' blur, using the color registered by HighLightControl_WriteJava.
                    If Not bNoHL Then
                        If oCtl.Attributes("onFocus") Is Nothing Then
                            oCtl.Attributes.Add("onFocus", "jsHL777(this, 1);")
                        Else
                            oCtl.Attributes.Add("onFocus", oCtl.Attributes("onFocus").ToString() & "jsHL777(this, 1);")
                        End If
                    End If
                    If Not bNoHL Then
                        If oCtl.Attributes("onBlur") Is Nothing Then
                            oCtl.Attributes.Add("onBlur", "jsHL777(this, 0);")
                        Else
                            oCtl.Attributes.Add("onBlur", oCtl.Attributes("onBlur").ToString() & "jsHL777(this, 0);")
                        End If
                    End If
                    ' Tab indexes follow array order from 1, so the first entry is reached first.
                    oCtl.TabIndex = CShort(nLoopCnt + 1)
                End If

            Next
        End If
    End Sub
    ''' <summary>
    ''' Keeps a second TextBox filled with a live word and character count of the first, updated on
    ''' keyup.
    ''' </summary>
    Public Shared Sub SetupWordCount _
            (ByRef pgSender As Page, ByRef oTxt As TextBox, ByRef oTxt2 As TextBox, _
            Optional ByVal bShowWords As Boolean = True, _
            Optional ByVal bShowChars As Boolean = True)
        DemoMark(pgSender)
        SetupWordCount_WriteJava(pgSender)
        If Not pgSender.IsPostBack Then
            Dim sBTxt As String = CType(IIf(bShowWords, "true", "false"), String)
            Dim sFMtch As String = CType(IIf(bShowChars, "true", "false"), String)

            If oTxt.Attributes("onKeyUp") Is Nothing Then
                oTxt.Attributes.Add("onKeyUp", "jsCountWordChar777 (this, this.form." & _
                            oTxt2.ID & ", " & sBTxt & ", " & sFMtch & ");")
            Else
                oTxt.Attributes.Add("onKeyUp", oTxt.Attributes("onKeyUp").ToString() & _
                            "jsCountWordChar777 (this, this.form." & oTxt2.ID & ", " & sBTxt & ", " & _
                            sFMtch & ");")
            End If
            ' The count is also run once at load so the display is filled at once. Its startup key
            ' is fixed, so only the first pair on a page gets this initial run.
            WriteJava(pgSender, "jsCountWordChar777 (document.getElementById('" & oTxt.ID & _
                    "'), document.getElementById('" & oTxt2.ID & "'), " & sBTxt & ", " & _
                    sFMtch & ");", "WordCharCount")
        End If
    End Sub
    ''' <summary>
    ''' Defines jsCountWordChar777, which counts characters by length and words by splitting on runs
    ''' of non-alphanumeric characters.
    ''' </summary>
    Private Shared Sub SetupWordCount_WriteJava _
            (ByRef pgSender As Page)
        Dim sJava As String
        sJava += "function jsCountWordChar777 (oTxt, oLbl, bShowWCount, bShowCCount) {"
        sJava += "	if (bShowWCount == null) {"
        sJava += "		bShowWCount = true;"
        sJava += "	}"
        sJava += "	if (bShowCCount == null) {"
        sJava += "		bShowCCount = false;"
        sJava += "	}"
        sJava += "	var nCharCnt = oTxt.value.length;"
        ' "Hello, world" gets a trailing space, leading symbols are stripped, and each run of
        ' other characters becomes one space, giving "Hello world ". Splitting gives three pieces,
        ' and the trailing empty one is subtracted, leaving 2.
        sJava += "	var fullStr = oTxt.value + ' ';"
        sJava += "	var initial_whitespace_rExp = /^[^A-Za-z0-9]+/gi;"
        sJava += "	var left_trimmedStr = fullStr.replace(initial_whitespace_rExp, '');"
        sJava += "	var non_alphanumerics_rExp = rExp = /[^A-Za-z0-9]+/gi;"
        sJava += "	var cleanedStr = left_trimmedStr.replace(non_alphanumerics_rExp, ' ');"
        sJava += "	var splitString = cleanedStr.split(' ');"
        sJava += "	var nWordCnt = splitString.length -1;"
        ' An empty box becomes a single space, so the word count is forced to 0.
        sJava += "	if (fullStr.length < 2 ) {"
        sJava += "		nWordCnt = 0;"
        sJava += "	}"
        sJava += "	if (nWordCnt == 1) {"
        sJava += "		sVarW = ' word';"
        sJava += "	}"
        sJava += "	else {"
        sJava += "		sVarW = ' words';"
        sJava += "	}"
        sJava += "	if (nCharCnt == 1) {"
        sJava += "		sVarC = ' character';"
        sJava += "	} else {"
        sJava += "		sVarC = ' characters';"
        sJava += "	}"
        ' Both flags show "Word Count: 2 words, 12 characters"; one flag shows only its part;
        ' neither leaves the display untouched.
        sJava += "	if (bShowWCount && bShowCCount) {"
        sJava += "		oLbl.value = 'Word Count: ' + nWordCnt + sVarW + ', ' + nCharCnt + sVarC;"
        sJava += "	}"
        sJava += "	else {"
        sJava += "	if (bShowWCount) {"
        sJava += "		oLbl.value = 'Word Count: ' + nWordCnt + sVarW;"
        sJava += "	}"
        sJava += "	else {"
        sJava += "	if (bShowCCount) {"
        sJava += "		oLbl.value = 'Character Count: ' + nCharCnt + sVarC;"
        sJava += "		}"
        sJava += "	}"
        sJava += "	}"
        sJava += "}"
        WriteJavaFunction(pgSender, sJava, "CWC777")
    End Sub

    ''' <summary>
    ''' Writes an inline Z-INDEX style without a unit; GetZOrder reads it back.
    ''' </summary>
    Public Shared Sub SetZOrder _
            (ByRef oCtl As WebControls.WebControl, ByVal nVal As Long)
        oCtl.Style("Z-INDEX") = nVal.ToString()
    End Sub

    ''' <summary>
    ''' Sorts a DropDownList's items by text through SortListControl.
    ''' </summary>
    Public Shared Sub SortComboBox _
            (ByRef oCmb As DropDownList, Optional ByVal bDesc As Boolean = False)
        SortListControl(oCmb, bDesc)
    End Sub

    ''' <summary>
    ''' Sorts a ListBox's items by text through SortListControl.
    ''' </summary>
    Public Shared Sub SortListBox _
            (ByRef oLst As ListBox, Optional ByVal bDesc As Boolean = False)
        SortListControl(oLst, bDesc)
    End Sub

    ''' <summary>
    ''' Rebuilds a list control with its items ordered by display text, ascending or descending.
    ''' Value follows text, so the text/value pairs are kept.
    ''' </summary>
    Public Shared Sub SortListControl _
            (ByRef oLst As ListControl, Optional ByVal bDesc As Boolean = False)
        Dim aListTextSorting As New ArrayList
        Dim aValuesReSorted As New ArrayList
        Dim nLoopCnt As Integer
        Dim nDescending As Integer = CType(IIf(bDesc, -1, 1), Integer)
        For nLoopCnt = 0 To oLst.Items.Count - 1
            aListTextSorting.Add(oLst.Items(nLoopCnt).Text)
        Next
        ' ArrayList.Sort uses the default comparer, which compares strings by the current culture.
        aListTextSorting.Sort()
        For nLoopCnt = 0 To aListTextSorting.Count - 1
            ' Each value is found again by its text. If two items share a text, both come back
            ' with the first item's value.
            aValuesReSorted.Add(oLst.Items.FindByText(aListTextSorting(nLoopCnt)).Value)
        Next
        ' The items are replaced by new ListItems, so selection and per-item attributes are not
        ' carried over.
        oLst.Items.Clear()
        If nDescending > 0 Then
            ' Ascending walks the sorted lists forward; descending walks them from the end, so
            ' items ("b","2"),("a","1") give a/1, b/2 ascending and b/2, a/1 descending.
            For nLoopCnt = 0 To aListTextSorting.Count - 1 Step nDescending
                oLst.Items.Add( _
                        New ListItem _
                        (aListTextSorting(nLoopCnt), aValuesReSorted(nLoopCnt)))
            Next
        Else
            For nLoopCnt = aListTextSorting.Count - 1 To 0 Step nDescending
                oLst.Items.Add( _
                        New ListItem _
                        (aListTextSorting(nLoopCnt), aValuesReSorted(nLoopCnt)))
            Next
        End If
        aListTextSorting.Clear()
        aValuesReSorted.Clear()
        aListTextSorting = Nothing
        aValuesReSorted = Nothing
    End Sub

    ''' <summary>
    ''' Shows a tooltip that follows the mouse while it is over the control. The optional scroll
    ''' setting wraps the text in a marquee.
    ''' </summary>
    Public Shared Function ToolTip _
            (ByRef pgSender As Page, ByRef oCtl As WebControl, ByVal sToolTip As String, _
             ByVal cBackColor As Color, ByVal cForeColor As Color, _
             Optional ByVal nFontSize As Integer = 10, _
             Optional ByVal sFont As String = "Verdana,Tahoma", _
             Optional ByVal nOpacity As Integer = 100, _
             Optional ByVal bScroll As Boolean = False)
        DemoMark(pgSender)
        ' Opacity is clamped to 0 to 100 before it is put into the alpha filter.
        If nOpacity > 100 Then
            nOpacity = 100
        End If
        If nOpacity < 0 Then
            nOpacity = 0
        End If
        Dim sStyle As String
        sStyle = CType("position:absolute; top:0px; left:0px; z-index:2800; width:200; visibility:hidden; " & _
            "font: " & CStr(nFontSize) & " " & sFont & _
            "; color: " & ColorTranslator.ToHtml(cForeColor) & "; background-color: " & _
            ColorTranslator.ToHtml(cBackColor) & "; padding: 7px; " & _
            "border: 1px solid black; " & _
            "filter:alpha(opacity=" & CStr(nOpacity) & ");", String)
        ' The style is baked into a function block registered under "TT77", so every tooltip on
        ' the page uses the first call's colors and font.
        ToolTip_WriteJava(pgSender, sStyle)
        If Not pgSender.IsPostBack Then
            If bScroll Then
                sToolTip = CType("<marquee>" & sToolTip & "</marquee>", String)
            End If
            If oCtl.Attributes("onMouseover") Is Nothing Then
                ' The tip text goes inside a single-quoted script literal unchanged, so it must
                ' not contain a single quote.
                oCtl.Attributes.Add("onMouseover", "jsShowTip777('" & sToolTip & "');")
            Else
                oCtl.Attributes.Add("onMouseover", oCtl.Attributes("onMouseover").ToString() & _
                        "jsShowTip777('" & sToolTip & "');")
            End If
            If oCtl.Attributes("onMouseout") Is Nothing Then
                oCtl.Attributes.Add("onMouseout", "jsHideTip777();")
            Else
                oCtl.Attributes.Add("onMouseout", oCtl.Attributes("onMouseout").ToString() & _
                        "jsHideTip777();")
            End If
        End If
    End Function

    ''' <summary>
    ''' Writes the tooltip DIV into the page with document.write and installs a document-wide
    ''' mousemove handler that keeps the DIV next to the pointer.
    ''' </summary>
    Private Shared Sub ToolTip_WriteJava _
            (ByRef pgSender As Page, ByVal sStyle As String)
        Dim sjava As New StringBuilder
        Dim sFunction As String
        sFunction += "var sObj = '<DIV id=" + Chr(34) + "tooltip777" + Chr(34) + " style=" + Chr(34) + sStyle + Chr(34) + " >Test</DIV>';"
        sFunction += "document.write(sObj);"
        sFunction += "Xoffset=-60;"
        sFunction += "Yoffset= 20;"
        ' A vertical offset of -1000 pushes the hidden tip off-screen; showing it sets the offset
        ' to Yoffset (20 pixels below the pointer).
        sFunction += "var oTTObj,nOffSet777=-1000;"
        sFunction += "var isNS4=document.layers;"
        sFunction += "var isNS6=document.getElementById&&!document.all;"
        sFunction += "var isIE4=document.all;"
        sFunction += "if (isNS4) {"
        sFunction += "	oTTObj=document.tooltip777;"
        sFunction += "} else if (isNS6) {"
        sFunction += "	oTTObj=document.getElementById('tooltip777').style;"
        sFunction += "} else if (isIE4) {"
        sFunction += "	oTTObj=document.all.tooltip777.style;"
        sFunction += "}	"
        sFunction += "if(isNS4) { "
        sFunction += "	document.captureEvents(Event.MOUSEMOVE);"
        sFunction += "} else {"
        ' Outside the layers model, the DIV is made visible but not displayed, so showing and
        ' hiding only switch display.
        sFunction += "	oTTObj.visibility='visible';"
        sFunction += "	oTTObj.display='none';"
        sFunction += "}"
        sFunction += "document.onmousemove=jsMouseTip777;"
        sFunction += "function jsShowTip777(sTipText777){"
        sFunction += "	nOffSet777=Yoffset;"
        sFunction += "	if(isNS4){oTTObj.document.write(sTipText777);oTTObj.document.close();oTTObj.visibility='visible'}"
        sFunction += "	if(isNS6){document.getElementById('tooltip777').innerHTML=sTipText777;oTTObj.display=''}"
        sFunction += "	if(isIE4){document.all('tooltip777').innerHTML=sTipText777;oTTObj.display=''}"
        sFunction += "}"
        sFunction += "function jsMouseTip777 (e) {"
        ' The position comes from the page coordinates of the event, or from the event plus the
        ' body scroll, depending on which event model is present.
        sFunction += "	var x=(isNS4||isNS6)?e.pageX:event.x+document.body.scrollLeft;"
        sFunction += "	oTTObj.left=x+Xoffset;"
        sFunction += "	var y=(isNS4||isNS6)?e.pageY:event.y+document.body.scrollTop;"
        sFunction += "	oTTObj.top=y+nOffSet777;"
        sFunction += "}"
        sFunction += "function jsHideTip777 () {"
        sFunction += "	nOffSet777=-1000;"
        sFunction += "	if(isNS4){"
        sFunction += "		oTTObj.visibility='hidden';"
        sFunction += "	} else if (isNS6||isIE4) {"
        sFunction += "		oTTObj.display='none';"
        sFunction += "	}"
        sFunction += "}"
        WriteJavaFunction(pgSender, sFunction, "TT77")
    End Sub

    ''' <summary>
    ''' Shows a tooltip that slides up from the bottom of the viewport while the mouse is over the
    ''' control.
    ''' </summary>
    Public Shared Function ToolTipBottom _
            (ByRef pgSender As Page, ByRef oCtl As WebControl, ByVal sToolTip As String, _
             ByVal cBackColor As Color, ByVal cForeColor As Color, _
             Optional ByVal nFontSize As Integer = 10, _
             Optional ByVal sFont As String = "Verdana,Tahoma", _
             Optional ByVal nOpacity As Integer = 100, _
             Optional ByVal bScroll As Boolean = False)
        Dim frmTrgt As HtmlForm
        Dim lblCopyNote As New HtmlGenericControl
        Dim lblCopy As HtmlGenericControl
        DemoMark(pgSender)
        ToolTipBottom_WriteJava(pgSender)
        GetFormFromPage(pgSender, frmTrgt)
        ' The DIV is created once per request and its style is fixed then, so opacity is clamped
        ' only when the DIV is built.
        If frmTrgt.FindControl("tooltipB777") Is Nothing Then
            If nOpacity > 100 Then
                nOpacity = 100
            End If
            If nOpacity < 0 Then
                nOpacity = 0
            End If
            lblCopy = lblCopyNote
            lblCopy.TagName = "DIV"
            lblCopy.ID = "tooltipB777"
            lblCopy.Attributes.Add("style", CType("position:absolute; top:0px; left:0px; z-index:2800; width:300; visibility:hidden; " & _
                "font: " & CStr(nFontSize) & " " & sFont & _
                "; color: " & ColorTranslator.ToHtml(cForeColor) & "; background-color: " & _
                ColorTranslator.ToHtml(cBackColor) & "; padding: 3px; " & _
                "border: 1px solid black; " & _
                "filter:alpha(opacity=" & CStr(nOpacity) & ");", String))
            lblCopy = Nothing
            frmTrgt.Controls.Add(lblCopyNote)
        End If
        If Not pgSender.IsPostBack Then
            If bScroll Then
                sToolTip = CType("<marquee>" & sToolTip & "</marquee>", String)
            End If
            If oCtl.Attributes("onMouseover") Is Nothing Then
                oCtl.Attributes.Add("onMouseover", "jsShowTipB777('" & sToolTip & "');")
            Else
                oCtl.Attributes.Add("onMouseover", oCtl.Attributes("onMouseover").ToString() & _
                        "jsShowTipB777('" & sToolTip & "');")
            End If
            If oCtl.Attributes("onMouseout") Is Nothing Then
                oCtl.Attributes.Add("onMouseout", "jsHideTipB777();")
            Else
                oCtl.Attributes.Add("onMouseout", oCtl.Attributes("onMouseout").ToString() & _
                        "jsHideTipB777();")
            End If
        End If
        lblCopyNote = Nothing
    End Function

    ''' <summary>
    ''' Defines the slide-up functions, which share the height counter nStartHght and the active
    ''' flag nBTT777.
    ''' </summary>
    Private Shared Sub ToolTipBottom_WriteJava _
            (ByRef pgSender As Page)
        Dim sjava As New StringBuilder
        Dim sFunction As String
        sFunction += "var nStartHght=2;"
        sFunction += "var nCurHght=20;"
        sFunction += "var nBTT777=1;"
        sFunction += "var sTipText = '';"
        sFunction += "function jsShowTipB777(text){"
        sFunction += "	sTipText = text;"
        sFunction += "  nBTT777=1;"
        sFunction += "	if (document.all&&document.readyState == 'complete'){"
        sFunction += "		document.all.tooltipB777.style.top=jsIETrueBody().scrollTop+jsIETrueBody().clientHeight+'px';"
        sFunction += "	} else if (document.layers){"
        sFunction += "		document.tooltipB777.top = window.pageYOffset+jsIETrueBody().clientHeight+'px';"
        sFunction += "	}"
        sFunction += "	jsScrollTipB777();"
        sFunction += "}"
        ' In standards mode the scroll and client sizes come from documentElement, otherwise from
        ' body.
        sFunction += "function jsIETrueBody(){"
        sFunction += "return (document.compatMode && document.compatMode!='BackCompat')? document.documentElement : document.body"
        sFunction += "}"
        ' Each step raises the height by 2 pixels every 10 ms while keeping the bottom edge on the
        ' viewport bottom. From 2 to 20 this is ten steps, about 100 ms, before the text is
        ' written.
        sFunction += "function jsScrollTipB777() {"
        sFunction += "	if(nBTT777 == 0) {"
        sFunction += "		clearTimeout(timScroll);"
        sFunction += "		return false;"
        sFunction += "	}"
        sFunction += "	if(nStartHght<=nCurHght) {"
        sFunction += "		if(document.all) {"
        sFunction += "		    document.all.tooltipB777.style.visibility='visible';"
        sFunction += "			document.all.tooltipB777.style.top=(jsIETrueBody().scrollTop+jsIETrueBody().clientHeight)-nStartHght+'px';"
        sFunction += "	        document.all.tooltipB777.style.height=nStartHght+'px';"
        sFunction += "		}"
        sFunction += "		if(document.layers) {"
        sFunction += "		    document.tooltipB777.visibility='visible';"
        sFunction += "			document.tooltipB777.top=(window.pageYOffset+jsIETrueBody().clientHeight)-nStartHght+'px';"
        sFunction += "		    document.tooltipB777.height=nStartHght+'px';"
        sFunction += "		}"
        sFunction += "		nStartHght+=2;"
        sFunction += "		timScroll=setTimeout('jsScrollTipB777()',10);"
        sFunction += "	} else {"
        sFunction += "		clearTimeout(timScroll);"
        sFunction += "		jsDispTipB777();"
        sFunction += "	}"
        sFunction += "}"
        ' The text is written only after the slide finishes, so it does not appear in a half-open
        ' box.
        sFunction += "function jsDispTipB777(){"
        sFunction += "	if (document.all&&document.readyState == 'complete'){"
        sFunction += "		document.all.tooltipB777.innerHTML = sTipText;"
        sFunction += "		document.all.tooltipB777.style.visibility = 'visible';"
        sFunction += "	} else if (document.layers){"
        sFunction += "		document.tooltipB777.document.nstip.document.write(sTipText);"
        sFunction += "		document.tooltipB777.document.nstip.document.close();"
        sFunction += "		document.tooltipB777.document.nstip.left = 0;"
        sFunction += "		document.tooltipB777.visibility = 'show';"
        sFunction += "	}"
        sFunction += "}"
        ' Hiding clears the active flag so a pending slide step stops, and resets the start height
        ' for the next show.
        sFunction += "function jsHideTipB777(){"
        sFunction += "	if (document.all) {"
        sFunction += "		document.all.tooltipB777.style.visibility = 'hidden';"
        sFunction += "	} else if (document.layers){"
        sFunction += "		clearInterval(currentscroll);"
        sFunction += "		document.tooltipB777.visibility = 'hidden';"
        sFunction += "	}"
        sFunction += "  nBTT777=0;"
        sFunction += "  nStartHght=2;"
        sFunction += "}"
        sjava.Append("<script language='javascript'>")
        sjava.Append(sFunction)
        sjava.Append("</script>")
        pgSender.RegisterClientScriptBlock("SBTT777", sjava.ToString)
    End Sub

    ''' <summary>
    ''' Bottom tooltip with scrolling text; it calls ToolTipBottom with bScroll True.
    ''' </summary>
    Public Shared Function ToolTipBottomScroll _
            (ByRef pgSender As Page, ByRef oCtl As WebControl, ByVal sToolTip As String, _
             ByVal cBackColor As Color, ByVal cForeColor As Color, _
             Optional ByVal nFontSize As Integer = 10, _
             Optional ByVal sFont As String = "Verdana,Tahoma", _
             Optional ByVal nOpacity As Integer = 100)
        ToolTipBottom(pgSender, oCtl, sToolTip, cBackColor, cForeColor, nFontSize, sFont, nOpacity, True)
    End Function

    ''' <summary>
    ''' Mouse-following tooltip with scrolling text; it calls ToolTip with bScroll True.
    ''' </summary>
    Public Shared Function ToolTipScroll _
            (ByRef pgSender As Page, ByRef oCtl As WebControl, ByVal sToolTip As String, _
             ByVal cBackColor As Color, ByVal cForeColor As Color, _
             Optional ByVal nFontSize As Integer = 10, _
             Optional ByVal sFont As String = "Verdana,Tahoma", _
             Optional ByVal nOpacity As Integer = 100)
        ToolTip(pgSender, oCtl, sToolTip, cBackColor, cForeColor, nFontSize, sFont, nOpacity, True)
    End Function

    ''' <summary>
    ''' Shows a tooltip in the top-right corner of the visible page while the mouse is over the
    ''' control.
    ''' </summary>
    Public Shared Function ToolTipTopRight _
            (ByRef pgSender As Page, ByRef oCtl As WebControl, ByVal sToolTip As String, _
             ByVal cBackColor As Color, ByVal cForeColor As Color, _
             Optional ByVal nFontSize As Integer = 10, _
             Optional ByVal sFont As String = "Verdana,Tahoma", _
             Optional ByVal nOpacity As Integer = 100)
        Dim frmTrgt As HtmlForm
        Dim lblCopyNote As New HtmlGenericControl
        Dim lblCopy As HtmlGenericControl
        DemoMark(pgSender)
        ToolTipTopRight_WriteJava(pgSender)
        GetFormFromPage(pgSender, frmTrgt)
        If frmTrgt.FindControl("tooltipTopRight777") Is Nothing Then
            If nOpacity > 100 Then
                nOpacity = 100
            End If
            If nOpacity < 0 Then
                nOpacity = 0
            End If
            lblCopy = lblCopyNote
            lblCopy.TagName = "DIV"
            lblCopy.ID = "tooltipTopRight777"
            lblCopy.Attributes.Add("style", CType("position:absolute; top:0px; left:0px; z-index:2800; width:300; visibility:hidden; " & _
                "font: " & CStr(nFontSize) & " " & sFont & _
                "; color: " & ColorTranslator.ToHtml(cForeColor) & "; background-color: " & _
                ColorTranslator.ToHtml(cBackColor) & "; padding: 8px; " & _
                "border: 1px solid black; " & _
                "filter:alpha(opacity=" & CStr(nOpacity) & ");", String))
            lblCopy = Nothing
            frmTrgt.Controls.Add(lblCopyNote)
        End If
        If Not pgSender.IsPostBack Then
            If oCtl.Attributes("onMouseover") Is Nothing Then
                oCtl.Attributes.Add("onMouseover", "jsShowTipTR777('" & sToolTip & "');")
            Else
                oCtl.Attributes.Add("onMouseover", oCtl.Attributes("onMouseover").ToString() & _
                        "jsShowTipTR777('" & sToolTip & "');")
            End If
            If oCtl.Attributes("onMouseout") Is Nothing Then
                oCtl.Attributes.Add("onMouseout", "jsHideTipTR777();")
            Else
                oCtl.Attributes.Add("onMouseout", oCtl.Attributes("onMouseout").ToString() & _
                        "jsHideTipTR777();")
            End If

        End If
        lblCopyNote = Nothing
    End Function

    ''' <summary>
    ''' Defines the top-right show and hide functions, which find the DIV by its fixed ID and do
    ''' nothing if it is missing.
    ''' </summary>
    Private Shared Sub ToolTipTopRight_WriteJava _
            (ByRef pgSender As Page)
        Dim sjava As New StringBuilder
        Dim sFunction As String
        sFunction += "function jsShowTipTR777(sTTTRText)"
        sFunction += "{"
        sFunction += "	var tooltipOBJ = (document.getElementById) ? document.getElementById('tooltipTopRight777') : eval(" & Chr(34) & "document.all['tooltipTopRight777']" & Chr(34) & ");"
        sFunction += "	if (tooltipOBJ != null) {"
        ' Left is the body width minus the tip width minus 30. If the tip width is unknown, 380 is
        ' used.
        sFunction += "		var tooltipLft = (document.body.offsetWidth?document.body.offsetWidth:document.body.style.pixelWidth) - (tooltipOBJ.offsetWidth?tooltipOBJ.offsetWidth:(tooltipOBJ.style.pixelWidth?tooltipOBJ.style.pixelWidth:380)) - 30;"
        sFunction += "		if (navigator.appName != 'Netscape') {"
        sFunction += "			var tooltipTop = (document.body.scrollTop>=0?document.body.scrollTop+10:event.clientY+10);"
        ' If the pointer is inside the corner area the tip would cover, the tip is moved to 20
        ' pixels below the pointer.
        sFunction += "			if ((event.clientX > tooltipLft) && (event.clientY < (tooltipOBJ.scrollHeight?tooltipOBJ.scrollHeight:tooltipOBJ.style.pixelHeight) + 10)) {"
        sFunction += "				tooltipTop = (document.body.scrollTop?document.body.scrollTop:document.body.offsetTop) + event.clientY + 20;"
        sFunction += "			}"
        sFunction += "			tooltipOBJ.innerHTML = sTTTRText;"
        sFunction += "			tooltipOBJ.style.pixelLeft = tooltipLft; tooltipOBJ.style.pixelTop = tooltipTop;"
        sFunction += "		}"
        sFunction += "		else {"
        sFunction += "			var tooltipTop = 10;"
        sFunction += "			tooltipOBJ.document.nstip.document.write(sTTTRText);"
        sFunction += "			tooltipOBJ.style.left = tooltipLft; tooltipOBJ.style.top = tooltipTop;"
        sFunction += "		}"
        sFunction += "		tooltipOBJ.style.visibility = " & Chr(34) & "visible" & Chr(34) & ";"
        sFunction += "	}"
        sFunction += "}"
        sFunction += "function jsHideTipTR777()"
        sFunction += "{"
        sFunction += "	var tooltipOBJ = (document.getElementById) ? document.getElementById('tooltipTopRight777') : eval(" & Chr(34) & "document.all['tooltipTopRight777']" & Chr(34) & ");"
        sFunction += "	if (tooltipOBJ != null) {"
        sFunction += "		tooltipOBJ.style.visibility = " & Chr(34) & "hidden" & Chr(34) & ";"
        sFunction += "	}"
        sFunction += "}"
        WriteJavaFunction(pgSender, sFunction, "TTTR777")
    End Sub

    ''' <summary>
    ''' Alerts a validation message after load, then focuses the control and selects its text unless
    ''' bNoSel is set.
    ''' </summary>
    Public Shared Sub Validate _
            (ByRef pgSender As Page, ByRef oCtl As WebControl, _
            Optional ByVal sUErr As String = "", _
            Optional ByVal bNoSel As Boolean = False)
        DemoMark(pgSender)
        Dim sJava As String, sObjName As String
        sObjName = oCtl.ID
        If Len(sObjName) > 0 Then
            Dim sbJava As New StringBuilder
            ' The default message drops the first three characters of the ID, so "txtName" gives
            ' "Name must have a value.". The ID needs at least three characters when no message is
            ' given.
            sUErr = CType(IIf(sUErr = "", Microsoft.VisualBasic.Right(sObjName, _
                    Len(sObjName) - 3) & " must have a value.", sUErr), String)
            sUErr = JavaSafeString(sUErr)
            sJava = CStr("alert('" & sUErr & "');")
            sJava += CType("document.getElementById('" & sObjName & "').focus(); " & _
                                          IIf(bNoSel, "", "document.getElementById('" & sObjName & "').select()"), String)
            WriteJava(pgSender, sJava, "Validate")
        End If
    End Sub

    ''' <summary>
    ''' Wraps script in a script tag and registers it as startup script, which ASP.NET renders near
    ''' the end of the form so the elements it uses already exist.
    ''' </summary>
    Public Shared Sub WriteJava _
            (ByRef pgSender As Page, ByVal sJava As String, _
            Optional ByVal sBlockName As String = "CommonJava")
        DemoMark(pgSender)
        If Len(sJava) > 0 Then
            Dim sjava2 As New StringBuilder
            sjava2.Append("<script language='javascript'>")
            sjava2.Append(sJava)
            sjava2.Append("</script>")
            ' Registration is keyed. A second block with the same key in one request is ignored,
            ' so callers that share a key get one block per request.
            pgSender.RegisterStartupScript(sBlockName, sjava2.ToString)
        End If
    End Sub
    ''' <summary>
    ''' Wraps script in a script tag and registers it as a client script block, rendered near the
    ''' start of the form. Function definitions placed here exist before any startup call or
    ''' attribute handler uses them.
    ''' </summary>
    Public Shared Sub WriteJavaFunction _
            (ByRef pgSender As Page, ByVal sJava As String, _
            Optional ByVal sBlockName As String = "CommonJava")
        DemoMark(pgSender)
        If Len(sJava) > 0 Then
            Dim sjava2 As New StringBuilder
            sjava2.Append("<script language='javascript'>")
            sjava2.Append(sJava)
            sjava2.Append("</script>")
            pgSender.RegisterClientScriptBlock(sBlockName, sjava2.ToString)
        End If
    End Sub

End Class
