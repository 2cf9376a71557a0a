<%@ Control Inherits="samm_controles.controles_cat_pop_editDetalleTempario" %>
<%@ Register Src="~/controles/busquedaAvanzada.ascx" TagName="busquedaAvanzada" TagPrefix="uc" %>
<asp:Label ID="lbl_detalle" runat="server" Font-Bold="true" />
<asp:GridView ID="grv_detalles" runat="server" AutoGenerateColumns="false" DataKeyNames="id">
    <Columns>
        <asp:TemplateField HeaderText="Elemento">
            <ItemTemplate><asp:Label ID="lbl_item" runat="server" Text='<%# Eval("item") %>' /></ItemTemplate>
        </asp:TemplateField>
        <asp:TemplateField HeaderText="Cantidad estándar">
            <ItemTemplate><asp:TextBox ID="txt_cantidadEstandar" runat="server" Width="70px" Text='<%# Eval("cantidadEstandar") %>' /></ItemTemplate>
        </asp:TemplateField>
        <asp:TemplateField HeaderText="Cantidad tropicalizada">
            <ItemTemplate><asp:TextBox ID="txt_cantidadTropicalizada" runat="server" Width="70px" Text='<%# Eval("cantidadTropicalizada") %>' /></ItemTemplate>
        </asp:TemplateField>
        <asp:TemplateField HeaderText="Orden">
            <ItemTemplate><asp:TextBox ID="txt_orden" runat="server" Width="40px" Text='<%# Eval("orden") %>' /></ItemTemplate>
        </asp:TemplateField>
        <asp:TemplateField HeaderText="Sistema">
            <ItemTemplate><uc:busquedaAvanzada ID="bus_sistemaFila" runat="server" a_str_tabla="cat_sistema" a_str_campoTexto="sistema" /></ItemTemplate>
        </asp:TemplateField>
    </Columns>
</asp:GridView>
<table id="tbl_agregar" runat="server">
    <tr id="tr_catalogo" runat="server">
        <td>Catálogo</td>
        <td><uc:busquedaAvanzada ID="bus_catalogo" runat="server" a_str_tabla="cat_catalogo" a_str_campoTexto="catalogo" /></td>
    </tr>
    <tr id="tr_actividad" runat="server">
        <td>Actividad</td>
        <td><uc:busquedaAvanzada ID="bus_actividad" runat="server" a_str_tabla="view_cat_catalogo_actividad" a_str_campoTexto="catalogo" /></td>
    </tr>
    <tr id="tr_cargo" runat="server">
        <td>Cargo</td>
        <td><uc:busquedaAvanzada ID="bus_cargo" runat="server" a_str_tabla="seg_cargo" a_str_campoTexto="cargo" /></td>
    </tr>
    <tr id="tr_sistema" runat="server">
        <td>Sistema</td>
        <td><uc:busquedaAvanzada ID="bus_sistema" runat="server" a_str_tabla="cat_sistema" a_str_campoTexto="sistema" /></td>
    </tr>
    <tr>
        <td><asp:Label ID="lbl_cantidad" runat="server" Text="Cantidad" /></td>
        <td><asp:TextBox ID="txt_cantidad" runat="server" Width="80px" /></td>
    </tr>
</table>
