<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraneTec.VelrizaImageDemo" %>
<%@ Register TagPrefix="qn" Namespace="QualeNex" Assembly="QualeNex" %>
<html>
<head><title>Image</title></head>
<body>
<form id="Form1" runat="server">
<h1>Employee photo</h1>
<p>Employee <asp:DropDownList id="ddlEmplID" runat="server">
<asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem>
<asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem>
</asp:DropDownList>
<asp:Button id="btnView" runat="server" Text="View" /></p>
<p><qn:VelrizaImage id="VelrizaImage1" runat="server" /></p>
<p><a href="_default.aspx">All demos</a></p>
</form>
</body>
</html>
