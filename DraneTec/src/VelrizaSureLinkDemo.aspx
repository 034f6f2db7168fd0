<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraneTec.VelrizaSureLinkDemo" %>
<%@ Register TagPrefix="qn" Namespace="QualeNex" Assembly="QualeNex" %>
<html>
<head><title>Sure link and sure button</title></head>
<body>
<form id="Form1" runat="server">
<h1>Sure link and sure button</h1>
<p>The link's first address is missing, so its backup is followed:
<qn:VelrizaSureLink id="VelrizaSureLink1" runat="server" Text="Go to the demos" TimeoutSeconds="5">
<NavigateUrls>
<qn:BackupLink NavigateUrl="http://localhost/Missing.aspx" />
<qn:BackupLink NavigateUrl="http://localhost/_default.aspx" />
</NavigateUrls>
</qn:VelrizaSureLink></p>
<p>Every address of the button is missing:
<qn:VelrizaSureButton id="VelrizaSureButton1" runat="server" AlternateText="Go" TimeoutSeconds="5">
<NavigateUrls>
<qn:BackupLink NavigateUrl="http://localhost/Missing1.aspx" />
<qn:BackupLink NavigateUrl="http://localhost/Missing2.aspx" />
</NavigateUrls>
</qn:VelrizaSureButton></p>
<p><asp:Label id="lblSorry" runat="server" Visible="False">Sorry, none of the addresses answers.</asp:Label></p>
<p><a href="_default.aspx">All demos</a></p>
</form>
</body>
</html>
