<%@ Control Language="vb" AutoEventWireup="false" Inherits="GenericPopup" %>
<asp:Panel ID="pnlPopup" runat="server" Visible="false" EnableViewState="false">
    <h3><asp:Label ID="lblTitle" runat="server" /></h3>
    <p><asp:Label ID="lblBody" runat="server" /></p>
    <asp:Button ID="btnPopup" runat="server" />
</asp:Panel>
