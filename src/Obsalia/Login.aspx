<%@ Page Language="vb" AutoEventWireup="false" Inherits="Login" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<%@ Register Src="~/Controls/GenericPopup.ascx" TagName="GenericPopup" TagPrefix="uc" %>
<!DOCTYPE html>
<html>
<head runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="Panel1" runat="server" DefaultButton="btnLogin">
  <asp:Image ID="Image1" runat="server" ImageUrl="~/Images/blank.gif" />
  <asp:Image ID="Image2" runat="server" ImageUrl="~/Images/blank.gif" />
  <asp:TextBox ID="txtEmail" runat="server" />
  <ajaxToolkit:TextBoxWatermarkExtender ID="TextBoxWatermarkExtender1" runat="server" TargetControlID="txtEmail" WatermarkText="Email address" />
  <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" />
  <ajaxToolkit:TextBoxWatermarkExtender ID="TextBoxWatermarkExtender2" runat="server" TargetControlID="txtPassword" WatermarkText="Password" />
  <asp:Button ID="btnLogin" runat="server" Text="Log in" />
  <asp:LinkButton ID="lbtnForgotPassword" runat="server" OnClick="lbtnForgotPassword_Click">Forgot your password?</asp:LinkButton>
  <asp:Label ID="lblLoginError" runat="server" />
  <asp:Button ID="btnGo" runat="server" Text="Go" />
</asp:Panel>
<uc:GenericPopup ID="msgBox" runat="server" />
</form>
</body>
</html>
