<%@ Control Inherits="samm_controles.controles_general_busquedaAvanzadaMultiple" %>
<asp:ListBox ID="lst_lista" runat="server" SelectionMode="Multiple" Rows="8" OnSelectedIndexChanged="lst_lista_SelectedIndexChanged" />
