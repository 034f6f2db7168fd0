<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraneTec.GridImagesDemo" %>
<%@ Register TagPrefix="qn" Namespace="QualeNex" Assembly="QualeNex" %>
<html>
<head><title>Grid with images</title></head>
<body>
<form id="Form1" runat="server">
<h1>Employees</h1>
<qn:VelrizaGrid id="VelrizaGrid1" runat="server" CellPadding="3" BorderWidth="1">
<HeaderStyle Font-Bold="True" BackColor="#DDDDEE" />
</qn:VelrizaGrid>
<p><a href="_default.aspx">All demos</a></p>
</form>
</body>
</html>
