<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraneTec.HumanTestDemo" %>
<%@ Register TagPrefix="qn" Namespace="QualeNex" Assembly="QualeNex" %>
<html>
<head><title>Human test</title></head>
<body>
<form id="Form1" runat="server">
<h1>Human test</h1>
<p><qn:VelrizaHumanTest id="VelrizaHumanTest1" runat="server" /></p>
<p>Type the text shown above: <asp:TextBox id="txtCode" runat="server" />
<asp:Button id="btnSubmit" runat="server" Text="Submit" /></p>
<p><asp:Label id="lblResult" runat="server" /></p>
<p><a href="_default.aspx">All demos</a></p>
</form>
</body>
</html>
