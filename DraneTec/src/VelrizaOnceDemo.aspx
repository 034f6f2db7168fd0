<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraneTec.VelrizaOnceDemo" %>
<%@ Register TagPrefix="qn" Namespace="QualeNex" Assembly="QualeNex" %>
<html>
<head><title>Once validator</title></head>
<body>
<form id="Form1" runat="server">
<h1>Submit once</h1>
<p>Your name <asp:TextBox id="txtName" runat="server" />
<asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtName" ErrorMessage="Please type your name." /></p>
<p><qn:VelrizaOnceValidator id="VelrizaOnceValidator1" runat="server" ContinueUrl="_default.aspx" ContinueText="Back to all demos" /></p>
<p><asp:Button id="btnSubmit" runat="server" Text="Submit" /></p>
</form>
</body>
</html>
