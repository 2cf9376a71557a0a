<%@ Page Inherits="samm_web.forms_cat_detalleTempario" MasterPageFile="~/master/master/mas_grillaFormularioVertical.master" %>
<%@ Register Namespace="controles" Assembly="samm_web" TagPrefix="cc" %>
<%@ Register Src="~/controles/busquedaAvanzada.ascx" TagName="busquedaAvanzada" TagPrefix="uc" %>
<%@ Register Src="~/controles/general/busquedaAvanzadaMultiple.ascx" TagName="busquedaAvanzadaMultiple" TagPrefix="uc" %>
<%@ Register Src="~/controles/general/informacion.ascx" TagName="informacion" TagPrefix="uc" %>
<%@ Register Src="~/controles/general/popup.ascx" TagName="popup" TagPrefix="uc" %>

<asp:Content ID="cnt_informacion" ContentPlaceHolderID="cph_informacion" runat="server">
    <uc:informacion ID="inf_tempario" runat="server" />
</asp:Content>

<asp:Content ID="cnt_general" ContentPlaceHolderID="cph_general" runat="server">
    <style>.grv_detalle input[data-id="0"]{display:none}</style>
    <h3><asp:Label ID="lbTitulo" runat="server" Text="Detalle del tempario" /></h3>
    <asp:Label ID="lbl_procedimientoAlmacenado" runat="server" />

    <p><asp:LinkButton ID="lnkTipoCatalogo" runat="server" Text="Agregar elementos del catálogo" CausesValidation="false" OnClick="lnkTipoCatalogo_Click" /></p>

    <table id="tbl_agregarCatalogo" runat="server">
        <tr>
            <td><asp:Label ID="Label3" runat="server" Text="Tipo" /></td>
            <td><uc:busquedaAvanzada ID="bus_tipoCatalogo" runat="server" a_str_tabla="cat_tipoCatalogo" a_str_campoTexto="tipoCatalogo" /></td>
        </tr>
        <tr>
            <td><asp:Label ID="lbl_familia" runat="server" Text="Familia" /></td>
            <td><uc:busquedaAvanzada ID="bus_familia" runat="server" a_str_tabla="cat_familia" a_str_campoTexto="familia" /></td>
        </tr>
        <tr>
            <td><asp:Label ID="Label4" runat="server" Text="Catálogo" /></td>
            <td>
                <uc:busquedaAvanzadaMultiple ID="bus_catalogo" runat="server" a_str_tabla="cat_catalogo" a_str_campoTexto="catalogo" />
                <uc:busquedaAvanzadaMultiple ID="bus_catalogo_actividad" runat="server" a_str_tabla="view_cat_catalogo_actividad" a_str_campoTexto="catalogo" Visible="false" />
                <uc:busquedaAvanzadaMultiple ID="bus_catalogo_equipo" runat="server" a_str_tabla="view_cat_catalogo_equipo" a_str_campoTexto="catalogo_equipo" Visible="false" />
                <uc:busquedaAvanzadaMultiple ID="bus_catalogo_otro" runat="server" a_str_tabla="view_cat_catalogo_otro" a_str_campoTexto="catalogo" Visible="false" />
                <uc:busquedaAvanzadaMultiple ID="bus_catalogo_producto" runat="server" a_str_tabla="view_cat_catalogo_producto" a_str_campoTexto="catalogo" Visible="false" />
                <uc:busquedaAvanzadaMultiple ID="bus_catalogo_repuesto" runat="server" a_str_tabla="view_cat_catalogo_repuesto" a_str_campoTexto="catalogo" Visible="false" />
                <uc:busquedaAvanzada ID="bus_tempario" runat="server" a_str_tabla="view_cat_catalogo_tempario" a_str_campoTexto="catalogo_tempario" Visible="false" />
            </td>
        </tr>
        <tr>
            <td><asp:Label ID="Label5" runat="server" Text="Sistema" /></td>
            <td><uc:busquedaAvanzada ID="bus_sistema" runat="server" a_str_tabla="cat_sistema" a_str_campoTexto="sistema" /></td>
        </tr>
        <tr>
            <td><asp:Label ID="Label6" runat="server" Text="Cantidad" /></td>
            <td>
                <asp:TextBox ID="txtCantidad" runat="server" Width="80px" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="txtCantidad" ErrorMessage="*" ToolTip="Cantidad requerida" Display="Dynamic" ForeColor="Red" />
                <cc:BotonImagen ID="btnAgregar" runat="server" ImageUrl="~/images/botones/agregar.gif" AlternateText="Agregar" ToolTip="Agregar" OnClientClick="if (typeof(Page_ClientValidate) == 'function' && !Page_ClientValidate('')) { Page_BlockSubmit = false; validation_result = true; return false; }" OnClick="btnAgregar_Click" />
            </td>
        </tr>
    </table>

    <p>
        <cc:BotonImagen ID="btnNuevo" runat="server" ImageUrl="~/images/botones/nuevo.gif" AlternateText="Nuevo" CausesValidation="false" OnClick="btnNuevo_Click" />
        <cc:BotonImagen ID="btnEliminar" runat="server" ImageUrl="~/images/botones/eliminar.gif" AlternateText="Eliminar" CausesValidation="false" OnClick="btnEliminar_Click" />
        <cc:BotonImagen ID="btn_editar" runat="server" ImageUrl="~/images/botones/editar.gif" AlternateText="Editar" CausesValidation="false" OnClick="btn_editar_Click" />
        <cc:BotonImagen ID="imbCompartir" runat="server" ImageUrl="~/images/botones/compartir.gif" AlternateText="Compartir" ToolTip="Compartir" CausesValidation="false" />
        <cc:BotonImagen ID="imbImprimir" runat="server" ImageUrl="~/images/botones/imprimir.gif" AlternateText="Imprimir" ToolTip="Imprimir" CausesValidation="false" />
    </p>
    <asp:Label ID="lblMensaje" runat="server" ForeColor="Red" />
    <p>
        <asp:Label ID="lbl_pruebaCheckList" runat="server" />
        <uc:busquedaAvanzada ID="bus_pruebaCheckList" runat="server" a_str_tabla="cat_pruebachecklist" a_str_campoTexto="pruebachecklist" />
    </p>

    <asp:GridView ID="grvLista" runat="server" CssClass="grv_detalle" AutoGenerateColumns="false" GridLines="Horizontal" SelectedRowStyle-BackColor="#FFFFCC">
        <Columns>
            <asp:TemplateField>
                <HeaderTemplate><asp:CheckBox ID="chb_habilitar" runat="server" /></HeaderTemplate>
                <ItemTemplate><asp:CheckBox ID="chb_habilitar" runat="server" /></ItemTemplate>
            </asp:TemplateField>
            <asp:TemplateField HeaderText="res_metadata,cat_catalogo_catalogo">
                <ItemTemplate><asp:HyperLink ID="hyp_item" runat="server" NavigateUrl='<%# Eval("url") %>' Text='<%# Eval("item") %>' /></ItemTemplate>
            </asp:TemplateField>
            <asp:TemplateField HeaderText="res_metadata,cat_subtipocatalogo_subtipocatalogo">
                <ItemTemplate><asp:Label ID="lbl_subtipo" runat="server" Text='<%# Eval("subtipo") %>' /></ItemTemplate>
            </asp:TemplateField>
            <asp:TemplateField HeaderText="res_metadata,gen_unidad_unidad">
                <ItemTemplate><asp:Label ID="lbl_unidad" runat="server" Text='<%# Eval("unidad") %>' /></ItemTemplate>
            </asp:TemplateField>
            <asp:TemplateField HeaderText="res_metadata,cat_catalogo_codigoinventario">
                <ItemTemplate><asp:Label ID="lbl_codigoInventario" runat="server" Text='<%# Eval("cat_catalogo_codigoinventario") %>' /></ItemTemplate>
            </asp:TemplateField>
            <asp:TemplateField HeaderText="res_metadata,cat_detalletempario_cantidadestandar">
                <ItemTemplate><asp:TextBox ID="txtCantidadFabricante" runat="server" data-id='<%# Eval("id") %>' Width="70px" Text='<%# Eval("estandarCantidad") %>' /></ItemTemplate>
            </asp:TemplateField>
            <asp:TemplateField HeaderText="res_metadata,cat_detalletempario_cantidadtropicalizada">
                <ItemTemplate><asp:TextBox ID="txtCantidad" runat="server" data-id='<%# Eval("id") %>' Width="70px" Text='<%# Eval("tropicalizadaCantidad") %>' /></ItemTemplate>
            </asp:TemplateField>
            <asp:TemplateField HeaderText="res_metadata,cat_detalletempario_orden">
                <ItemTemplate><asp:TextBox ID="txtOrden" runat="server" data-id='<%# Eval("id") %>' Width="40px" Text='<%# Eval("orden") %>' /></ItemTemplate>
            </asp:TemplateField>
            <asp:TemplateField>
                <ItemTemplate><asp:LinkButton ID="lnk_seleccionar" runat="server" CommandName="Select" CausesValidation="false" Text="Seleccionar" Visible='<%# Eval("esActividad") %>' /></ItemTemplate>
            </asp:TemplateField>
        </Columns>
    </asp:GridView>

    <p>
        <cc:BotonImagen ID="btiAceptar" runat="server" ImageUrl="~/images/botones/aceptar.gif" AlternateText="Aceptar" ToolTip="Aceptar" CausesValidation="false" />
    </p>
</asp:Content>

<asp:Content ID="cnt_popup" ContentPlaceHolderID="cph_popup" runat="server">
    <uc:popup ID="popup1" runat="server" />
</asp:Content>
