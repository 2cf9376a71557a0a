<%@ Control Inherits="samm_controles.controles_general_informacionMovil" %>
<asp:Literal ID="lit_informacion" runat="server" />
