<%@ Page Inherits="XLibTests.TestPage" %>
<html><body>
<form id="Form1" runat="server">
<asp:TextBox id="txtName" runat="server" />
<asp:TextBox id="txtAge" runat="server" />
<asp:Button id="btnGo" runat="server" Text="Go" />
<asp:DropDownList id="cmbColor" runat="server" />
<asp:ListBox id="lstItems" runat="server" />
<asp:Label id="lblNote" runat="server" />
<asp:HyperLink id="lnkHome" runat="server" />
</form>
</body></html>
