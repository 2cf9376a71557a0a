<%@ Control Inherits="samm_controles.controles_barraHerramientas" %>
<span style="margin-left:12px"><asp:PlaceHolder ID="plh_barra" runat="server" /></span>
