<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraneTec.GridSimpleDemo" %>
<%@ Register TagPrefix="qn" Namespace="QualeNex" Assembly="QualeNex" %>
<html>
<head><title>Simple grid</title></head>
<body>
<form id="Form1" runat="server">
<h1>Customers</h1>
<p><asp:LinkButton id="lbtnExcelThisPage" runat="server">Spreadsheet of this page</asp:LinkButton> |
<asp:LinkButton id="lbtnExcelAllRecords" runat="server">Spreadsheet of all records</asp:LinkButton></p>
<qn:VelrizaGrid id="VelrizaGrid1" runat="server" CellPadding="3" BorderWidth="1">
<HeaderStyle Font-Bold="True" BackColor="#DDDDEE" />
<PagerStyle Mode="NumericPages" />
</qn:VelrizaGrid>
<p><a href="_default.aspx">All demos</a></p>
</form>
</body>
</html>
