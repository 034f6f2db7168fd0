<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraneTec.GridDemo2" %>
<%@ Register TagPrefix="qn" Namespace="QualeNex" Assembly="QualeNex" %>
<html>
<head><title>Order search</title></head>
<body>
<form id="Form1" runat="server">
<h1>Customer orders</h1>
<p>Country starts with <asp:TextBox id="txtCountry" runat="server" MaxLength="15" />
Company starts with <asp:TextBox id="txtName" runat="server" MaxLength="40" />
<asp:Button id="btnSearch" runat="server" Text="Search" /></p>
<p>Found <asp:Label id="lblFound" runat="server" />, displayed <asp:Label id="lblDisplayed" runat="server" />,
from <asp:Label id="lblFrom" runat="server" /> to <asp:Label id="lblTo" runat="server" /></p>
<p><asp:LinkButton id="lbtnExcelPage" runat="server">Spreadsheet of this page</asp:LinkButton> |
<asp:LinkButton id="lbtnExcelAll" runat="server">Spreadsheet of all records</asp:LinkButton></p>
<qn:VelrizaGrid id="VelrizaGrid1" runat="server" AutoGenerateColumns="False" CellPadding="3" BorderWidth="1">
<HeaderStyle Font-Bold="True" BackColor="#DDDDEE" />
<PagerStyle Mode="NumericPages" />
<Columns>
<asp:BoundColumn DataField="OrderID" HeaderText="Order" SortExpression="o.OrderID" />
<asp:BoundColumn DataField="OrderDate" HeaderText="Date" SortExpression="o.OrderDate" DataFormatString="{0:yyyy-MM-dd}" />
<asp:BoundColumn DataField="OrderAmount" HeaderText="Amount" SortExpression="OrderAmount" DataFormatString="{0:0.00}" />
<asp:BoundColumn DataField="CompanyName" HeaderText="Company" SortExpression="c.CompanyName" />
<asp:BoundColumn DataField="Country" HeaderText="Country" SortExpression="c.Country" />
<asp:BoundColumn DataField="FirstName" HeaderText="First Name" SortExpression="e.FirstName" />
<asp:BoundColumn DataField="LastName" HeaderText="Last Name" SortExpression="e.LastName" />
<asp:TemplateColumn HeaderText="Employee">
<ItemTemplate><qn:VelrizaImage id="dImgPhoto" runat="server" MimeType="image/bmp" Parameter0='<%# DataBinder.Eval(Container.DataItem, "EmployeeID") %>' /></ItemTemplate>
</asp:TemplateColumn>
</Columns>
</qn:VelrizaGrid>
<p><a href="_default.aspx">All demos</a></p>
</form>
</body>
</html>
