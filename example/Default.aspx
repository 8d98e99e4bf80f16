<%@ Page Inherits="Example.DefaultPage" %>
<html>
<head><title>XLib example</title></head>
<body>
<form id="Form1" runat="server">
<p>Name: <asp:TextBox id="txtName" runat="server" /></p>
<p>Date: <asp:TextBox id="txtDate" runat="server" /></p>
<p>Notes: <asp:TextBox id="txtNotes" runat="server" TextMode="MultiLine" /></p>
<p><asp:TextBox id="txtCount" runat="server" ReadOnly="true" Width="300" /></p>
<p>Colour: <asp:DropDownList id="cmbColor" runat="server" /></p>
<p><asp:Button id="btnSave" runat="server" Text="Save" /></p>
</form>
</body>
</html>
