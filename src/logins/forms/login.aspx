<%@ Page AutoEventWireup="false" Inherits="logins_forms_login" %>
<%@ Register TagPrefix="telerik" Namespace="Telerik.Web.UI" Assembly="Telerik.Web.UI" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
<telerik:RadCodeBlock ID="RadCodeBlock1" runat="server"><asp:Literal ID="litHead" runat="server" /></telerik:RadCodeBlock>
</head>
<body>
<form id="form1" runat="server">
<telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
<telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
<div class="dialog">
<img id="Logo" runat="server" src="/images/logos/logo.png" alt="" />
<h1><asp:Label ID="DialogTitleLabel" runat="server" /></h1>
<asp:TextBox ID="UserID" runat="server" />
<asp:TextBox ID="Password" runat="server" TextMode="Password" />
<asp:LinkButton ID="LogonButton" runat="server" Text="Sign In" />
<asp:Label ID="StatusLabel" runat="server" />
</div>
</form>
</body>
</html>
