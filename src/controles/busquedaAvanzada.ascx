<%@ Control Inherits="samm_controles.controles_busquedaAvanzada" %>
<asp:DropDownList ID="ddl_lista" runat="server" AutoPostBack="true" OnSelectedIndexChanged="lista_SelectedIndexChanged" />
