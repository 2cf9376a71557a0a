<%@ Control Inherits="samm_controles.controles_general_popup" %>
<asp:Panel ID="pnl_popup" runat="server" Visible="false" style="position:fixed;top:50%;left:50%;transform:translate(-50%,-50%);z-index:1000;background:#fff;border:2px solid #555;padding:10px;min-width:320px">
    <div style="font-weight:bold;margin-bottom:6px"><asp:Label ID="lbl_titulo" runat="server" /></div>
    <div><asp:Label ID="lbl_mensaje" runat="server" /></div>
    <asp:PlaceHolder ID="plh_contenido" runat="server" />
    <div style="margin-top:8px;text-align:right">
        <asp:Button ID="btn_aceptar" runat="server" Text="Aceptar" CausesValidation="false" OnClick="btn_aceptar_Click" />
        <asp:Button ID="btn_cancelar" runat="server" Text="Cancelar" CausesValidation="false" OnClick="btn_cancelar_Click" />
    </div>
</asp:Panel>
