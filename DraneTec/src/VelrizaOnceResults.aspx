<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraneTec.VelrizaOnceResults" %>
<html>
<head><title>Once validator: results</title></head>
<body>
<form id="Form1" runat="server">
<h1>Submitted</h1>
<p>Name: <asp:Label id="lblName" runat="server" /></p>
<p>Time: <asp:Label id="lblTime" runat="server" /></p>
<p><a href="VelrizaOnceDemo.aspx">Again</a> | <a href="_default.aspx">All demos</a></p>
</form>
</body>
</html>
