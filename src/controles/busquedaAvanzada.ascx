<%@ Control Inherits="samm_controles.controles_busquedaAvanzada" %>
<asp:DropDownList ID="ddl_lista" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddl_lista_SelectedIndexChanged" />
