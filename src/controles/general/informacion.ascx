<%@ Control Inherits="samm_controles.controles_general_informacion" %>
<asp:Literal ID="lit_informacion" runat="server" />
