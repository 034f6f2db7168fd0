<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraneTec.VelrizaNoteDemo" %>
<%@ Register TagPrefix="qn" Namespace="QualeNex" Assembly="QualeNex" %>
<html>
<head><title>Note</title></head>
<body>
<form id="Form1" runat="server">
<h1>Notes on this page</h1>
<p><qn:VelrizaNote id="VelrizaNote1" runat="server" Text="Open my notes" PageTitle="My notes" PageHeader="Notes on this page" TextBoxRows="5" TextBoxColumns="25" /></p>
<p><a href="_default.aspx">All demos</a></p>
</form>
</body>
</html>
