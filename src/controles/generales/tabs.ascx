<%@ Control Inherits="samm_controles.controles_generales_tabs" %>
<div style="margin:4px 0"><asp:PlaceHolder ID="plh_tabs" runat="server" /></div>
