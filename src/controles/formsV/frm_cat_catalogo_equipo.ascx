<%@ Control Inherits="samm_controles.controles_formsV_frm_cat_catalogo_equipo" %>
<%@ Register Src="~/controles/busquedaAvanzada.ascx" TagName="busquedaAvanzada" TagPrefix="uc" %>
<table class="tbl_formulario" cellpadding="2" cellspacing="0" width="100%">
    <tr>
        <td class="td_etiqueta">Nombre</td>
    </tr>
    <tr>
        <td>
            <asp:TextBox ID="txtCatalogo" runat="server" MaxLength="200" Width="95%" />
            <asp:RequiredFieldValidator ID="rfvCatalogo" runat="server" ControlToValidate="txtCatalogo"
                ValidationGroup="vg_catalogoEquipo" Display="Dynamic" ErrorMessage="Ingrese el nombre del equipo" Text="*" />
        </td>
    </tr>
    <tr>
        <td class="td_etiqueta">Código</td>
    </tr>
    <tr>
        <td><asp:TextBox ID="txtCodigo" runat="server" MaxLength="50" Width="95%" /></td>
    </tr>
    <tr>
        <td class="td_etiqueta">Subtipo</td>
    </tr>
    <tr>
        <td><uc:busquedaAvanzada ID="bus_subtipo" runat="server" a_str_tabla="cat_subtipoCatalogo" a_str_campoTexto="subtipoCatalogo" a_str_filtroTemporal="id_tipoCatalogo = 3" /></td>
    </tr>
    <tr>
        <td class="td_etiqueta">Familia</td>
    </tr>
    <tr>
        <td><uc:busquedaAvanzada ID="bus_familia" runat="server" a_str_tabla="cat_familia" a_str_campoTexto="familia" /></td>
    </tr>
    <tr>
        <td>
            <asp:Button ID="btnGuardar" runat="server" Text="Guardar" ValidationGroup="vg_catalogoEquipo" OnClick="btnGuardar_Click" />
            <asp:Label ID="lblMensaje" runat="server" CssClass="lbl_mensaje" EnableViewState="false" />
        </td>
    </tr>
</table>
