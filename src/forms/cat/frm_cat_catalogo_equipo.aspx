<%@ Page Inherits="samm_web.frm_cat_catalogo_equipo" MasterPageFile="~/master/master/mas_grillaFormularioVertical.master" %>
<%@ Register Namespace="controles" Assembly="samm_web" TagPrefix="cc" %>
<%@ Register Src="~/controles/barraHerramientas.ascx" TagName="barraHerramientas" TagPrefix="uc" %>
<%@ Register Src="~/controles/grilla.ascx" TagName="grilla" TagPrefix="uc" %>
<%@ Register Src="~/controles/generales/tabs.ascx" TagName="tabs" TagPrefix="uc" %>
<%@ Register Src="~/controles/general/informacion.ascx" TagName="informacion" TagPrefix="uc" %>
<%@ Register Src="~/controles/general/informacionMovil.ascx" TagName="informacionMovil" TagPrefix="uc" %>
<%@ Register Src="~/controles/general/popup.ascx" TagName="popup" TagPrefix="uc" %>

<asp:Content ID="cnt_barra" ContentPlaceHolderID="cph_barra" runat="server">
    <asp:Label ID="lbl_tituloPagina" runat="server" CssClass="lbl_tituloPagina" Text="Catálogo de equipos" />
    <uc:barraHerramientas ID="barraHerramientas" runat="server" />
</asp:Content>

<asp:Content ID="cnt_botones" ContentPlaceHolderID="cph_botones" runat="server">
    <cc:BotonImagen ID="imbNuevo" runat="server" ImageUrl="~/images/botones/nuevo.gif" ToolTip="Nuevo" />
    <cc:BotonImagen ID="imbDuplicar" runat="server" ImageUrl="~/images/botones/duplicar.gif" ToolTip="Duplicar" />
    <cc:BotonImagen ID="imbBuscar" runat="server" ImageUrl="~/images/botones/buscar.gif" ToolTip="Buscar" />
    <cc:BotonImagen ID="imbEliminar" runat="server" ImageUrl="~/images/botones/eliminar.gif" ToolTip="Eliminar" />
    <cc:BotonImagen ID="imbImprimir" runat="server" ImageUrl="~/images/botones/imprimir.gif" ToolTip="Imprimir" />
    <cc:BotonImagen ID="imbColumnas" runat="server" ImageUrl="~/images/botones/columnas.gif" ToolTip="Columnas" />
    <cc:BotonImagen ID="imbCompartir" runat="server" ImageUrl="~/images/botones/compartir.gif" ToolTip="Compartir" />
    <cc:BotonImagen ID="imbExportar" runat="server" ImageUrl="~/images/botones/exportar.gif" ToolTip="Exportar" />
    <cc:BotonImagen ID="imbGirar" runat="server" ImageUrl="~/images/botones/girarH.gif" ToolTip="Girar" />
    <cc:BotonImagen ID="imbAyuda" runat="server" ImageUrl="~/images/botones/ayuda.gif" ToolTip="Ayuda" />
</asp:Content>

<asp:Content ID="cnt_grilla" ContentPlaceHolderID="cph_grilla" runat="server">
    <uc:tabs ID="Tabs" runat="server" OnmostrarTab="s_mostrarTab" />
    <uc:grilla ID="griPrincipal" runat="server" OnSeleccionar="s_seleccionarItemGrilla" />
</asp:Content>

<asp:Content ID="cnt_informacion" ContentPlaceHolderID="cph_informacion" runat="server">
    <uc:informacion ID="infPrincipal" runat="server" />
    <div class="movil"><uc:informacionMovil ID="InformacionMovil" runat="server" /></div>
</asp:Content>

<asp:Content ID="cnt_general" ContentPlaceHolderID="cph_general" runat="server">
</asp:Content>

<asp:Content ID="cnt_popup" ContentPlaceHolderID="cph_popup" runat="server">
    <uc:popup ID="popupInterno" runat="server" />
</asp:Content>
