<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraneTec._default" %>
<html>
<head><title>DraneTec: QualeNex demos</title></head>
<body>
<form id="Form1" runat="server">
<h1>QualeNex demos</h1>
<ul>
<li><a href="18_HumanTestDemo.aspx">Human test</a></li>
<li><a href="49_GridSimpleDemo.aspx">Simple grid</a></li>
<li><a href="48_GridImagesDemo.aspx">Grid with images</a></li>
<li><a href="GridDemo2.aspx">Order search grid</a></li>
<li><a href="VelrizaImageDemo.aspx">Image</a></li>
<li><a href="VelrizaNoteDemo.aspx">Note</a></li>
<li><a href="VelrizaOnceDemo.aspx">Once validator</a></li>
<li><a href="VelrizaServerHealthDemo.aspx">Server health</a></li>
<li><a href="VelrizaSureLinkDemo.aspx">Sure link and sure button</a></li>
</ul>
</form>
</body>
</html>
