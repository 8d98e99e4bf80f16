Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls

' Code-behind of Default.aspx: a page author's use of XLib.
Public Class DefaultPage
    Inherits Page
    Protected txtName, txtDate, txtNotes, txtCount As TextBox
    Protected cmbColor As DropDownList
    Protected btnSave As Button

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        ' The names are control IDs in tab order. Enter in each control moves to the next, and the
        ' last wraps back to txtName. The focused control is highlighted light yellow, as the
        ' tab-order tests show.
        XLib.SetupTabOrder(Me, New String() {"txtName", "txtDate", "txtNotes", "cmbColor", "btnSave"}, Color.LightYellow)
        XLib.RequiredField(Me, txtName, XLib.REQUIRED_TYPE.ReqString, "Please enter your name.")
        XLib.MaskedEdit(Me, txtDate, "##/##/####")
        XLib.SetupWordCount(Me, txtNotes, txtCount)
        XLib.ButtonConfirm(Me, btnSave, "Save these details?")
        If IsPostBack Then
            XLib.MsgBoxBasic(Me, "Hello, " & txtName.Text & "!")
        Else
            ' Items are added only on the first request. On postbacks the list comes back from
            ' view state, so adding them again would repeat every colour.
            For Each sColor As String In New String() {"Red", "Green", "Blue", "Orange", "Black"}
                cmbColor.Items.Add(sColor)
            Next
            ' Sorting by text after filling puts Black first.
            XLib.SortComboBox(cmbColor)
        End If
    End Sub
End Class
