<%@ Control Inherits="samm_controles.controles_general_busquedaAvanzadaMultiple" %>
<asp:ListBox ID="lst_lista" runat="server" SelectionMode="Multiple" Rows="8" OnSelectedIndexChanged="lista_SelectedIndexChanged" />
