<%@ Page Language="C#" AutoEventWireup="false" Inherits="ReplaceHtmlVB.ReplaceHtmlVB.WebForm1" ValidateRequest="false" %>
<%@ Register TagPrefix="rad" Namespace="Telerik.WebControls" Assembly="RadEditor" %>
<html>
<body>
<form runat="server">
File: <asp:DropDownList id="ddlAvailableFiles" runat="server" />
Start tag: <asp:TextBox id="txtFromTag" runat="server" />
End tag: <asp:TextBox id="txtToTag" runat="server" />
<asp:Button id="btnLoad" runat="server" Text="Load" />
<br />
<rad:RadEditor id="editorMain" runat="server" />
<br />
Save as: <asp:TextBox id="txtNewFileName" runat="server" />
<asp:Button id="btnSave" runat="server" Text="Save" />
</form>
</body>
</html>
