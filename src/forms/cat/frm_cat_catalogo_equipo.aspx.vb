Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Resources
Imports System.Reflection
Imports samm_controles
Imports System.Web.UI.HtmlControls
Imports samm_logica
Imports samm_controles.controles_barraHerramientas
Imports controles.botonImagen
Imports capadatos.samm_datos

Partial Class frm_cat_catalogo_equipo
    Inherits FormularioASPX

#Region "Declaraciones"
    ''' <summary>
    ''' Main grid. Its Ordenar and Paginar events both call s_estadoInicial, so sorting or paging
    ''' always drops the current selection, because row positions change.
    ''' </summary>
    Protected WithEvents griPrincipal As Global.samm_controles.controles_grilla
    Protected WithEvents Tabs As Global.samm_controles.controles_generales_tabs
    Protected WithEvents imbNuevo As Global.controles.BotonImagen
    Protected WithEvents imbDuplicar As Global.controles.BotonImagen
    Protected WithEvents imbBuscar As Global.controles.BotonImagen
    Protected WithEvents imbEliminar As Global.controles.BotonImagen
    Protected WithEvents imbImprimir As Global.controles.BotonImagen
    Protected WithEvents imbColumnas As Global.controles.BotonImagen
    Protected WithEvents imbCompartir As Global.controles.BotonImagen
    Protected WithEvents imbExportar As Global.controles.BotonImagen
    Protected WithEvents imbGirar As Global.controles.BotonImagen
    Protected WithEvents imbAyuda As Global.controles.BotonImagen
    Protected WithEvents barraHerramientas As Global.samm_controles.controles_barraHerramientas
    Protected WithEvents popupInterno As Global.samm_controles.controles_general_popup
    Protected WithEvents lbl_tituloPagina As Global.System.Web.UI.WebControls.Label
    Protected WithEvents InformacionMovil As Global.samm_controles.controles_general_informacionMovil
    Protected WithEvents infPrincipal As Global.samm_controles.controles_general_informacion

    ''' <summary>
    ''' Built in s_crearViews with one View per child functionality row. It stays Nothing when no
    ''' parent functionality row matches m_str_tabla. s_inicializarControles adds it to the master's
    ''' cph_general placeholder on every request.
    ''' </summary>
    Private m_mvw As Web.UI.WebControls.MultiView
    ''' <summary>
    ''' The loaded control whose nombreControl equals m_str_tabla. Its ActualizaGrilla event feeds
    ''' s_enlazarGrilla, and the page pushes permissions, state and the selected id into it.
    ''' </summary>
    Private m_obj_formulario As formularioASCX
    ''' <summary>
    ''' The page's file name without ".aspx". For example,
    ''' "/app/forms/cat/frm_cat_catalogo_equipo.aspx" becomes "frm_cat_catalogo_equipo". It is the
    ''' key for the functionality lookup, the form control file, permission checks, popups and the
    ''' print, share and export URLs.
    ''' </summary>
    Private m_str_tabla As String
    ''' <summary>
    ''' Set on every request by s_inicializarBotones from the "eliminar" permission.
    ''' s_seleccionarItemGrilla combines it with the default-record check when it enables the delete
    ''' button.
    ''' </summary>
    Dim m_bln_puedeEliminar As Boolean

    ' propiedades

    Public Property a_int_idRegistroSeleccionado() As Integer
        Get
            ' Kept in ViewState so the selection survives postbacks. Before the first assignment
            ' the entry is Nothing, which converts to 0, meaning no record is selected.
            Return ViewState("a_int_idRegistroSeleccionado")
        End Get
        Set(ByVal value As Integer)
            ViewState("a_int_idRegistroSeleccionado") = value
        End Set
    End Property

#End Region

#Region "Page events"

    ''' <summary>
    ''' m_str_tabla must be set before s_inicializarControles, because s_crearViews uses it to find
    ''' the functionality rows and the form control. Views are rebuilt here on every request so the
    ''' dynamic controls exist before ViewState and postback events are processed.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        If Me.IsPostBack = False Then
            ' Scripts are registered only on the first load. The application version is appended
            ' as a query string so browsers fetch the files again after a version change.
            ScriptManager.RegisterClientScriptInclude(Page, GetType(Page), "catalogoEquipo", "../../js/catalogo/catalogoEquipo.js?" & samm_logica.Aplicacion.f_str_version())
            ScriptManager.RegisterClientScriptInclude(Page, GetType(Page), "local", "../../js/Bodega/Localizacion.js?" & samm_logica.Aplicacion.f_str_version())
        End If
        ' Takes the last path segment and keeps the text before ".aspx". The same expression
        ' appears inline in s_inicializarBotones.
        m_str_tabla = Split(Request.Path.Split("/")(Request.Path.Split("/").Length - 1), ".aspx")(0)
        Me.s_inicializarControles()
        ' Points the base class popup at this page's popup, which is the one s_accionBarra
        ' configures.
        Me.popup = Me.popupInterno
    End Sub

    ''' <summary>
    ''' Buttons are initialised on every request because they depend on the current role. The same
    ''' call also sets the form's create, edit and search permissions.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        s_inicializarBotones()
        If Me.IsPostBack = False Then
            ' Runs before the first binding because it writes the grid filter from the query
            ' string. s_enlazarGrilla then reads that filter through its e = Nothing branch.
            Me.s_parametrosURL()
            Me.s_enlazarGrilla(sender, Nothing)
            ' o obtein parametro de la url de la grilla al cargar
            If Me.Request.QueryString("id") <> "" Then
                ' Selects the requested id after binding. This runs even when s_enlazarGrilla
                ' already auto-selected a single resulting row.
                Me.s_seleccionarItemGrilla(Me, New System.Web.UI.WebControls.CommandEventArgs("", Me.Request.QueryString("id")))
            End If
        End If
    End Sub

    Protected Sub barraHerramientas_AccionBarra(ByVal sender As Object, ByVal e As System.EventArgs) Handles barraHerramientas.AccionBarra
        ' The command argument is expected in "x|name" form, because s_accionBarra uses the part
        ' after the first "|".
        Me.s_accionBarra(CType(e, System.Web.UI.WebControls.CommandEventArgs).CommandArgument)
    End Sub
    Protected Sub imbBuscar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imbBuscar.Click
        ' a. valida si la busqueda debe ejecutarse o debe abrirse el formulario de datos
        If m_obj_formulario.a_enu_estadoFormulario = enu_estadoFormulario.lista Then
            ' In list state, the filter typed into the form becomes an ActualizaGrilla command, so
            ' s_enlazarGrilla uses it as the grid filter.
            Me.s_enlazarGrilla(sender, New System.Web.UI.WebControls.CommandEventArgs("ActualizaGrilla", m_obj_formulario.f_str_obtenerFiltro()))
            m_obj_formulario.Focus()
        Else
            ' limpia el area de detalles
            m_obj_formulario.a_enu_estadoFormulario = enu_estadoFormulario.lista
            ' Outside list state, the first click only returns the form to list state and clears
            ' the summary, without searching.
            a_int_idRegistroSeleccionado = 0
            Me.s_llenarInformacion()
        End If
        ' si la busqueda selecciono su unico registro, lo deja seleccionado
        If a_int_idRegistroSeleccionado = 0 Then Me.s_estadoInicial()
    End Sub
    ''' <summary>
    ''' s_estadoInicial runs first. On a first load it forces list state, so nuevo must be set
    ''' afterwards. This matters when s_parametrosURL calls this handler for "nuevo=1".
    ''' </summary>
    Protected Sub imbNuevo_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imbNuevo.Click
        Me.s_estadoInicial()
        m_obj_formulario.Focus()
        m_obj_formulario.a_enu_estadoFormulario = enu_estadoFormulario.nuevo
        Me.s_llenarInformacion()
    End Sub
    ''' <summary>
    ''' Opens a confirmation popup instead of deleting. The parameter is
    ''' "eliminar|message|table|id", for example "eliminar|...|frm_cat_catalogo_equipo|7".
    ''' popup_aceptar acts only when the confirmation comes back with argument "eliminar".
    ''' </summary>
    Protected Sub imbEliminar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imbEliminar.Click
        popupInterno.a_str_titulo = resources.res_controles.eliminar
        popupInterno.a_str_control = ""
        popupInterno.a_bol_mostrarSAMM = True
        popupInterno.a_str_parametro = "eliminar|" & resources.res_mensajes.confirmarEliminacion & "|" & m_str_tabla & "|" & a_int_idRegistroSeleccionado
        popupInterno.a_bol_visible = True
        ' The popup is shown during a partial postback, so the master's upp_barra update panel has
        ' to be refreshed explicitly.
        CType(Page.Master.FindControl("upp_barra"), UpdatePanel).Update()
    End Sub
    ''' <summary>
    ''' Toggles the layout. When the form is currently horizontal it stores "1", which Page_PreInit
    ''' maps to the vertical master; otherwise it stores "0". The cookie lasts 100 years, and the
    ''' redirect is needed because the master page can only change in PreInit of a new request.
    ''' </summary>
    Protected Sub imbGirar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imbGirar.Click
        Dim cookie As HttpCookie
        If web.f_bol_formularioHorizontal() Then
            cookie = New HttpCookie("samm_disposicionPantalla", "1")
        Else
            cookie = New HttpCookie("samm_disposicionPantalla", "0")
        End If
        cookie.Expires = DateTime.Now.AddYears(100)
        Response.Cookies.Add(cookie)
        Response.Redirect(Request.RawUrl)
    End Sub
    ''' <summary>
    ''' The master page can only be set at this stage. An empty preference, or any value except "1"
    ''' or "0", falls to the vertical master only when empty; any non-empty value other than "1"
    ''' gives horizontal.
    ''' </summary>
    Protected Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
        If web.f_str_leerPreferencia("samm_disposicionPantalla") <> "" Then
            If web.f_str_leerPreferencia("samm_disposicionPantalla") = "1" Then
                Me.MasterPageFile = "~/master/master/mas_grillaFormularioVertical.master"
            Else
                Me.MasterPageFile = "~/master/master/mas_grillaFormularioHorizontal.master"
            End If
        Else
            Me.MasterPageFile = "~/master/master/mas_grillaFormularioVertical.master"
        End If
    End Sub
#End Region

#Region "Custom events"
    ''' <summary>
    ''' Adapter that lets event wiring pass a CommandEventArgs whose argument is the control name to
    ''' show.
    ''' </summary>
    Protected Sub s_mostrarTab(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.s_mostrarTab(CType(e, System.Web.UI.WebControls.CommandEventArgs).CommandArgument)
    End Sub

    ''' <summary>
    ''' Selects a record. The CommandArgument is converted implicitly to Integer, then the toolbar,
    ''' the current tab, the summary, the tab links, the delete button and the print script are all
    ''' refreshed for that id.
    ''' </summary>
    Protected Sub s_seleccionarItemGrilla(ByVal sender As Object, ByVal e As System.EventArgs)
        ' luego selecciona la opcion
        a_int_idRegistroSeleccionado = CType(e, System.Web.UI.WebControls.CommandEventArgs).CommandArgument

        ' Builds the toolbar link list: entries are separated by "|" and each is
        ' "name,querystring". For id 7 it starts
        ' "verEquipos,ce=7|serializar,bod=7|archivos,t=arc&tab=frm_cat_catalogo_equipo&id=7|...".
        Me.barraHerramientas.a_str_parametrosLink = "verEquipos,ce=" & a_int_idRegistroSeleccionado & "|" & "serializar,bod=" & a_int_idRegistroSeleccionado & "|" & "archivos,t=arc&tab=" & Me.m_str_tabla & "&id=" & a_int_idRegistroSeleccionado & "|" & "precios,t=pre&tab=" & m_str_tabla & "&id=" & a_int_idRegistroSeleccionado & "|" & "comodin,id=" & a_int_idRegistroSeleccionado & "|"
        Me.barraHerramientas.a_bln_inhabilitarTodos = False
        Me.barraHerramientas.s_enlazar(True)

        ' luego muestra la forma
        Me.s_mostrarTab(Right(m_mvw.Views(m_mvw.ActiveViewIndex).ID, m_mvw.Views(m_mvw.ActiveViewIndex).ID.Length - 4))
        Me.s_llenarInformacion()
        m_obj_formulario.Focus()
        Tabs.s_habilitarLinks(a_int_idRegistroSeleccionado)
        ' Delete needs the permission and also requires that the form's uid is not a default
        ' record. A Nothing uid is passed as "".
        If m_bln_puedeEliminar Then
            imbEliminar.Enabled = Not Aplicacion.f_bln_registroPorDefecto(IIf(m_obj_formulario.a_str_uid Is Nothing, "", m_obj_formulario.a_str_uid))
        Else
            imbEliminar.Enabled = False
        End If
        ' Replaces the generic print script from s_inicializarBotones with one that carries the
        ' selected id.
        imbImprimir.OnClientClick = "javascript: popup_ventanaNuevo('" & m_str_tabla & "','imp',null,null,'&id=" & a_int_idRegistroSeleccionado & "');return false;"
    End Sub

    Public Sub s_ordernarGrilla(ByVal sender As Object, ByVal e As System.EventArgs) Handles griPrincipal.Ordenar
        s_estadoInicial()
    End Sub
    Public Sub s_paginarGrilla(ByVal sender As Object, ByVal e As System.EventArgs) Handles griPrincipal.Paginar
        s_estadoInicial()
    End Sub
#End Region

#Region "Custom methods"
    ''' <summary>
    ''' Permissions are checked against the page name derived from the request path, using the
    ''' security settings of the current role. Each button's Enabled value is recomputed on every
    ''' request.
    ''' </summary>
    Public Sub s_inicializarBotones()
        Dim seg As New Seguridad()
        seg.s_setPermisos(web.f_str_rolActual())

        '18.06.2013 Deshabilitados todos los botones para que los que apliquen se habiliten por la seguridad
        m_bln_puedeEliminar = seg.f_bln_tienePermiso(Split(Request.Path.Split("/")(Request.Path.Split("/").Length - 1), ".aspx")(0), "eliminar")
        imbImprimir.Enabled = seg.f_bln_tienePermiso(Split(Request.Path.Split("/")(Request.Path.Split("/").Length - 1), ".aspx")(0), "imprimir")
        imbExportar.Enabled = seg.f_bln_tienePermiso(Split(Request.Path.Split("/")(Request.Path.Split("/").Length - 1), ".aspx")(0), "exportar")
        imbDuplicar.ToolTip = web.f_str_textoDesdeArchivoRecurso("res_controles", "duplicar")
        imbBuscar.Enabled = seg.f_bln_tienePermiso(Split(Request.Path.Split("/")(Request.Path.Split("/").Length - 1), ".aspx")(0), "buscar")
        ' The form receives the search permission so it can apply the same rule inside itself.
        m_obj_formulario.a_bln_puedeBuscar = imbBuscar.Enabled
        ' Set only on the first load, so that on postbacks the id-specific script set by
        ' s_seleccionarItemGrilla is not replaced here.
        If Not IsPostBack Then
            imbImprimir.OnClientClick = "javascript: popup_ventanaNuevo('" & m_str_tabla & "','imp');return false;"
        End If

        ' In a leaf company, create, share and duplicate follow permissions. Otherwise,
        ' multi-company tables block new and duplicate, and share is left unchanged in that
        ' branch.
        If web.f_bln_empresaActualEsHoja() Then
            imbNuevo.Enabled = seg.f_bln_tienePermiso(Split(Request.Path.Split("/")(Request.Path.Split("/").Length - 1), ".aspx")(0), "crear")
            imbCompartir.Enabled = seg.f_bln_tienePermiso(Split(Request.Path.Split("/")(Request.Path.Split("/").Length - 1), ".aspx")(0), "compartir")
            imbDuplicar.Enabled = seg.f_bln_tienePermiso(Split(Request.Path.Split("/")(Request.Path.Split("/").Length - 1), ".aspx")(0), "duplicar")
        Else
            If Aplicacion.f_bol_tablaMultiempresa("cat_catalogo.equipo") Then
                imbNuevo.Enabled = False
                imbDuplicar.Enabled = False
            Else
                imbNuevo.Enabled = seg.f_bln_tienePermiso(Split(Request.Path.Split("/")(Request.Path.Split("/").Length - 1), ".aspx")(0), "crear")
                imbCompartir.Enabled = seg.f_bln_tienePermiso(Split(Request.Path.Split("/")(Request.Path.Split("/").Length - 1), ".aspx")(0), "compartir")
                imbDuplicar.Enabled = seg.f_bln_tienePermiso(Split(Request.Path.Split("/")(Request.Path.Split("/").Length - 1), ".aspx")(0), "duplicar")
            End If
        End If
        ' Set after both branches so the form sees the final create permission.
        m_obj_formulario.a_bln_puedeCrear = imbNuevo.Enabled
        imbCompartir.OnClientClick = "javascript: popup_ventanaNuevo('" & m_str_tabla & "','com');return false;"
        m_obj_formulario.a_bln_puedeEditar = seg.f_bln_tienePermiso(Split(Request.Path.Split("/")(Request.Path.Split("/").Length - 1), ".aspx")(0), "editar")

        ' The icon shows the layout the button would switch to, matching the cookie value written
        ' in imbGirar_Click.
        If web.f_bol_formularioHorizontal() Then
            imbGirar.ImageUrl = "~/images/botones/girarV.gif"
        Else
            imbGirar.ImageUrl = "~/images/botones/girarH.gif"
        End If
        ' The help page receives the page file name with any query part removed.
        imbAyuda.OnClientClick = "window.open('" & web.f_str_sitioWeb & "/ayuda/indice/ayuda.aspx?frm=" & Request.Path.Split("/")(Request.Path.Split("/").Length - 1).Split("?")(0) & " ','_blank','');return false;"

        imbColumnas.OnClientClick = "javascript: popup_ventanaNuevo('" & m_str_tabla & "','col');return false;"
    End Sub

    ''' <summary>
    ''' Order matters. Views and m_obj_formulario must exist before the MultiView is placed and
    ''' before s_estadoInicial, which uses the form and s_mostrarTab. The initial reset happens only
    ''' on the first load; later selection state comes from ViewState.
    ''' </summary>
    Public Sub s_inicializarControles()
        Me.s_crearViews()
        Me.s_llenarInformacion()
        Master.FindControl("form1").FindControl("cph_general").Controls.Add(m_mvw)
        Tabs.s_enlazar()
        barraHerramientas.s_enlazar(False)
        If Not Me.IsPostBack Then
            s_estadoInicial()
        End If
    End Sub

    ''' <summary>
    ''' Both summary controls receive their content as plain HTML rendered from a Table. When no
    ''' record is selected, the mobile control gets empty text but the same table and id.
    ''' </summary>
    Public Sub s_llenarInformacion()
        infPrincipal.a_str_textoHtml = web.f_str_controlToHtmlPlano(Me.f_tbl_Informacion(), False)
        infPrincipal.a_str_tabla = Me.m_str_tabla
        infPrincipal.a_int_id = Me.a_int_idRegistroSeleccionado
        infPrincipal.s_eligeTabla()

        If Me.a_int_idRegistroSeleccionado > 0 Then
            InformacionMovil.a_str_textoHtml = web.f_str_controlToHtmlPlano(Me.f_tbl_InformacionMovil, False)
            InformacionMovil.a_str_tabla = Me.m_str_tabla
            InformacionMovil.a_int_id = Me.a_int_idRegistroSeleccionado
            InformacionMovil.s_eligeTabla()
        Else
            InformacionMovil.a_str_textoHtml = ""
            InformacionMovil.a_str_tabla = Me.m_str_tabla
            InformacionMovil.a_int_id = Me.a_int_idRegistroSeleccionado
            InformacionMovil.s_eligeTabla()
        End If
    End Sub

    ''' <summary>
    ''' Builds the compact summary. Name and code share the first row. In vertical layout,
    ''' s_infoTEquiposMovil adds the equipment count to that row, then switches the ByRef row and
    ''' cell to a new row holding the version count. The inventory cell is then added to whichever
    ''' row is current, and only that row is finally added here, because the first one was already
    ''' added inside the helper.
    ''' </summary>
    Public Function f_tbl_InformacionMovil() As Table
        Dim r_tbl_informacion As New Table
        Dim r_tro_linea As New TableRow
        Dim r_tdd_columna As New TableCell
        Dim r_lbl_texto As Label
        Dim r_lbl_etiqueta As Label

        Dim r_obj_catalogo_equipo As New cat_catalogo_equipo(Me.a_int_idRegistroSeleccionado, web.f_int_usuarioActual())
        With r_obj_catalogo_equipo
            r_lbl_texto = New Label
            r_lbl_etiqueta = New Label
            r_lbl_texto.CssClass = "lbl_textoInformacion"
            r_lbl_etiqueta.CssClass = "lbl_etiquetaInformacion"
            r_lbl_etiqueta.Text = Resources.res_metadata.cat_catalogo_equipo_catalogo_equipo & ": "
            r_lbl_texto.Text = .a_str_catalogo_equipo
            r_tdd_columna.Controls.Add(r_lbl_etiqueta)
            r_tdd_columna.Controls.Add(New LiteralControl("<br/>"))
            r_tdd_columna.Controls.Add(r_lbl_texto)
            r_tro_linea.Controls.Add(r_tdd_columna)

            r_tdd_columna = New TableCell
            r_lbl_texto = New Label
            r_lbl_etiqueta = New Label
            r_lbl_texto.CssClass = "lbl_textoInformacion"
            r_lbl_etiqueta.CssClass = "lbl_etiquetaInformacion"
            r_lbl_etiqueta.Text = Resources.res_metadata.cat_catalogo_catalogo_codigo & ": "
            r_lbl_texto.Text = .a_str_catalogo_codigo
            r_tdd_columna.Controls.Add(r_lbl_etiqueta)
            r_tdd_columna.Controls.Add(New LiteralControl("<br/>"))
            r_tdd_columna.Controls.Add(r_lbl_texto)
            r_tro_linea.Controls.Add(r_tdd_columna)

            r_tdd_columna = New TableCell
            ' Only the vertical layout shows the counts in the compact summary. The horizontal
            ' layout omits them here.
            If Not web.f_bol_formularioHorizontal() Then
                s_infoTEquiposMovil(r_tbl_informacion, r_tro_linea, r_tdd_columna, r_obj_catalogo_equipo)
                r_tro_linea.Controls.Add(r_tdd_columna)
            End If


            ' Inventory appears only for a selected record with non-empty inventory text.
            ' Otherwise its cell is never added to the row.
            If Me.a_int_idRegistroSeleccionado > 0 Then
                r_tdd_columna = New TableCell
                r_tdd_columna.Controls.Add(New LiteralControl("<br/>"))
                r_lbl_texto = New Label
                r_lbl_texto.Text = f_str_obtenerInventario(Me.a_int_idRegistroSeleccionado)
                If r_lbl_texto.Text <> String.Empty Then
                    r_lbl_etiqueta = New Label
                    r_lbl_texto.CssClass = "lbl_textoInformacion"
                    r_lbl_etiqueta.CssClass = "lbl_etiquetaInformacion"
                    r_lbl_etiqueta.Text = web.f_str_textoDesdeArchivoRecurso("res_etiquetas_cat", "infoInventario") & ": "
                    r_tdd_columna.Controls.Add(r_lbl_etiqueta)
                    r_tdd_columna.Controls.Add(New LiteralControl("<br/>"))
                    r_tdd_columna.Controls.Add(r_lbl_texto)
                    r_tro_linea.Controls.Add(r_tdd_columna)
                End If
            End If

        End With

        r_tbl_informacion.Controls.Add(r_tro_linea)

        Return r_tbl_informacion
    End Function

    ''' <summary>
    ''' Parameters are ByRef because the method replaces tr and td with a new row and cell. The
    ''' caller keeps appending to the second row.
    ''' </summary>
    Public Sub s_infoTEquiposMovil(ByRef table As Table, ByRef tr As TableRow, ByRef td As TableCell, ByVal t_obj As cat_catalogo_equipo)

        Dim r_dtt_conjuntos As DataTable

        Dim r_lbl_texto As New Label
        Dim r_lbl_etiqueta As New Label
        r_lbl_texto.CssClass = "lbl_textoInformacion"
        r_lbl_etiqueta.CssClass = "lbl_etiquetaInformacion"
        r_lbl_etiqueta.Text = Resources.res_metadata.equ_equipo_equipo & "s: "
        ' The integer count is converted implicitly to the label text.
        r_lbl_texto.Text = f_int_numeroEquipos(t_obj.a_int_id)
        td.Controls.Add(r_lbl_etiqueta)
        td.Controls.Add(New LiteralControl("<br/>"))
        td.Controls.Add(r_lbl_texto)

        tr.Controls.Add(td)
        ' Closes the first row here. The caller adds the second row to the table later.
        table.Controls.Add(tr)

        tr = New TableRow
        td = New TableCell

        r_lbl_texto = New Label
        r_lbl_etiqueta = New Label
        r_lbl_texto.CssClass = "lbl_textoInformacion"
        r_lbl_etiqueta.CssClass = "lbl_etiquetaInformacion"
        r_lbl_etiqueta.Text = web.f_str_textoDesdeArchivoRecurso("res_etiquetas_cat", "numeroVersiones") & ": "
        ' Counts versions by fetching the matching ids and taking the row count. It filters by the
        ' page's selected id, which is the id t_obj was built with.
        r_dtt_conjuntos = capadatos.samm_datos.cat_versionEquipo.f_dttcat_versionEquipos("[id_catalogo.equipo]=" & a_int_idRegistroSeleccionado, "", "id", "")
        r_lbl_texto.Text = r_dtt_conjuntos.Rows.Count
        td.Controls.Add(r_lbl_etiqueta)
        td.Controls.Add(New LiteralControl("<br/>"))
        td.Controls.Add(r_lbl_texto)
        tr.Controls.Add(td)

    End Sub

    ''' <summary>
    ''' Builds the full summary. Name, code and, when present, inventory go into one cell. The
    ''' counts join that cell in vertical layout, or go into a second cell of the same row in
    ''' horizontal layout.
    ''' </summary>
    Public Function f_tbl_Informacion() As Table
        Dim r_tbl_informacion As New Table
        Dim r_tro_linea As New TableRow
        Dim r_tdd_columna As New TableCell
        Dim r_lbl_texto As Label
        Dim r_lbl_etiqueta As Label

        Dim r_obj_catalogo_equipo As New cat_catalogo_equipo(Me.a_int_idRegistroSeleccionado, web.f_int_usuarioActual)
        With r_obj_catalogo_equipo
            r_tdd_columna.Controls.Add(New LiteralControl("<br/>"))

            r_lbl_texto = New Label
            r_lbl_etiqueta = New Label
            r_lbl_texto.CssClass = "lbl_textoInformacion"
            r_lbl_etiqueta.CssClass = "lbl_etiquetaInformacion"
            r_lbl_etiqueta.Text = Resources.res_metadata.cat_catalogo_equipo_catalogo_equipo & ": "
            r_lbl_texto.Text = .a_str_catalogo_equipo
            r_tdd_columna.Controls.Add(r_lbl_etiqueta)
            r_tdd_columna.Controls.Add(New LiteralControl("<br/>"))
            r_tdd_columna.Controls.Add(r_lbl_texto)

            r_tdd_columna.Controls.Add(New LiteralControl("<br/>"))
            r_lbl_texto = New Label
            r_lbl_etiqueta = New Label
            r_lbl_texto.CssClass = "lbl_textoInformacion"
            r_lbl_etiqueta.CssClass = "lbl_etiquetaInformacion"
            r_lbl_etiqueta.Text = Resources.res_metadata.cat_catalogo_catalogo_codigo & ": "
            r_lbl_texto.Text = .a_str_catalogo_codigo
            r_tdd_columna.Controls.Add(r_lbl_etiqueta)
            r_tdd_columna.Controls.Add(New LiteralControl("<br/>"))
            r_tdd_columna.Controls.Add(r_lbl_texto)


            If Not web.f_bol_formularioHorizontal() Then
                s_infoTEquipos(r_tdd_columna, r_obj_catalogo_equipo)


            End If


            If Me.a_int_idRegistroSeleccionado > 0 Then
                r_tdd_columna.Controls.Add(New LiteralControl("<br/>"))
                r_lbl_texto = New Label
                r_lbl_texto.Text = f_str_obtenerInventario(Me.a_int_idRegistroSeleccionado)
                ' An empty inventory text adds only the leading line break, with no label.
                If r_lbl_texto.Text <> String.Empty Then
                    r_lbl_etiqueta = New Label
                    r_lbl_texto.CssClass = "lbl_textoInformacion"
                    r_lbl_etiqueta.CssClass = "lbl_etiquetaInformacion"
                    r_lbl_etiqueta.Text = web.f_str_textoDesdeArchivoRecurso("res_etiquetas_cat", "infoInventario") & ": "
                    r_tdd_columna.Controls.Add(r_lbl_etiqueta)
                    r_tdd_columna.Controls.Add(New LiteralControl("<br/>"))
                    r_tdd_columna.Controls.Add(r_lbl_texto)

                End If
            End If

        End With

        r_tro_linea.Controls.Add(r_tdd_columna)

        ' In horizontal layout the counts get their own cell beside the main one, instead of being
        ' stacked below it.
        If web.f_bol_formularioHorizontal Then
            r_tdd_columna = New TableCell
            s_infoTEquipos(r_tdd_columna, r_obj_catalogo_equipo)
            r_tro_linea.Controls.Add(r_tdd_columna)
        End If
        r_tbl_informacion.Controls.Add(r_tro_linea)

        Return r_tbl_informacion
    End Function

    ''' <summary>
    ''' Appends the equipment and version counts to the given cell. Unlike the mobile variant, it
    ''' never replaces the cell or starts a row.
    ''' </summary>
    Public Sub s_infoTEquipos(ByRef td As TableCell, ByVal t_obj As cat_catalogo_equipo)

        td.Controls.Add(New LiteralControl("<br/>"))
        Dim r_dtt_conjuntos As DataTable

        Dim r_lbl_texto As New Label
        Dim r_lbl_etiqueta As New Label
        r_lbl_texto.CssClass = "lbl_textoInformacion"
        r_lbl_etiqueta.CssClass = "lbl_etiquetaInformacion"
        r_lbl_etiqueta.Text = Resources.res_metadata.equ_equipo_equipo & "s: "
        r_lbl_texto.Text = f_int_numeroEquipos(t_obj.a_int_id)
        td.Controls.Add(r_lbl_etiqueta)
        td.Controls.Add(New LiteralControl("<br/>"))
        td.Controls.Add(r_lbl_texto)

        td.Controls.Add(New LiteralControl("<br/>"))
        r_lbl_texto = New Label
        r_lbl_etiqueta = New Label
        r_lbl_texto.CssClass = "lbl_textoInformacion"
        r_lbl_etiqueta.CssClass = "lbl_etiquetaInformacion"
        r_lbl_etiqueta.Text = web.f_str_textoDesdeArchivoRecurso("res_etiquetas_cat", "numeroVersiones") & ": "
        r_dtt_conjuntos = capadatos.samm_datos.cat_versionEquipo.f_dttcat_versionEquipos("[id_catalogo.equipo]=" & a_int_idRegistroSeleccionado, "", "id", "")
        r_lbl_texto.Text = r_dtt_conjuntos.Rows.Count
        td.Controls.Add(r_lbl_etiqueta)
        td.Controls.Add(New LiteralControl("<br/>"))
        td.Controls.Add(r_lbl_texto)

    End Sub

    ''' <summary>
    ''' Activates view "svw_"+name, finds the control whose ID is that name (set in s_crearViews),
    ''' and calls its s_enlazar with the selected id by reflection, so any control type exposing
    ''' that method can be a tab.
    ''' </summary>
    Protected Sub s_mostrarTab(ByVal p_str_nombreControl As String)
        Dim r_met_metodo As MethodInfo
        Dim r_obj_control As Object

        m_mvw.SetActiveView(m_mvw.FindControl("svw_" & p_str_nombreControl))

        r_obj_control = m_mvw.Controls(m_mvw.ActiveViewIndex).FindControl(p_str_nombreControl)
        r_met_metodo = r_obj_control.GetType.GetMethod("s_enlazar")

        Try
            r_met_metodo.Invoke(r_obj_control, New Object() {Me.a_int_idRegistroSeleccionado})
        Catch ex As Exception
            ' Reflection wraps errors thrown by s_enlazar, so the inner exception's message and
            ' the exception itself are rethrown.
            Throw New Exception("Error no controlado: " & ex.InnerException.Message, ex.InnerException)
        End Try

    End Sub
    ''' <summary>
    ''' Builds the tabs. It finds the type-3 functionality whose nombreControl is this page, then
    ''' its type-1 children sorted by "orden". For each child it creates a View holding a framed
    ''' table with the loaded control and a footer row.
    ''' </summary>
    Sub s_crearViews()

        Dim r_dtt_funcionalidadPadre As DataTable
        Dim r_dtt_funcionalidadHijos As DataTable
        Dim r_int_idFuncionalidadPadre As Integer
        Dim r_ctr_form As Control
        Dim r_str_nombreControl As String
        Dim r_viw_vista As View
        Dim r_tbl_tabla As Table
        Dim r_tdd_columna As TableCell
        Dim r_tro_linea As TableRow
        Dim r_int_contadorViews As Integer

        ' obtiene la funcionalidad
        r_dtt_funcionalidadPadre = gui_funcionalidad.f_dttgui_funcionalidades("id_tipofuncionalidad=" & 3 & " and nombreControl='" & m_str_tabla.Replace("'", "''") & "'", "", "", "")

        ' itera sobre las secciones
        r_int_contadorViews = 0
        If r_dtt_funcionalidadPadre.Rows.Count > 0 Then
            ' obtiene las funcionlidades hijas
            r_int_idFuncionalidadPadre = r_dtt_funcionalidadPadre.Rows(0)("id")
            ' Children are sorted by orden, so view index 0 is the lowest orden.
            r_dtt_funcionalidadHijos = gui_funcionalidad.f_dttgui_funcionalidades("id_tipofuncionalidad=" & 1 & " and id_funcionalidad=" & r_int_idFuncionalidadPadre, "orden", "", "")

            ' crea las views
            m_mvw = New MultiView
            For Each r_dtr_fila As DataRow In r_dtt_funcionalidadHijos.Rows
                r_viw_vista = New View
                r_viw_vista.ID = "svw_" & r_dtr_fila("nombreControl")
                ' crea la tabla
                r_tbl_tabla = New Table
                r_tbl_tabla.CellPadding = 0
                r_tbl_tabla.CellSpacing = 0
                r_tbl_tabla.Width = New Unit(100, UnitType.Percentage)

                ' contenido de la pagina
                r_tro_linea = New TableRow
                r_tdd_columna = New TableCell
                r_tdd_columna.ColumnSpan = 3
                r_tdd_columna.CssClass = "tbl_marcoFormulario"
                ' The child named like the page is the data form, which is loaded from formsV or
                ' formsH. Every other child is a catalogue control from controles/cat.
                If r_dtr_fila("nombreControl") <> m_str_tabla Then
                    r_str_nombreControl = r_dtr_fila("nombreControl")
                    r_ctr_form = LoadControl("../../controles/cat/" & r_str_nombreControl & ".ascx")
                Else
                    r_str_nombreControl = m_str_tabla
                    ' Uses the same preference rule as Page_PreInit: "1" or empty gives the
                    ' vertical folder, and any other value gives the horizontal folder, so the
                    ' form matches the master.
                    If web.f_str_leerPreferencia("samm_disposicionPantalla") <> "" Then
                        If web.f_str_leerPreferencia("samm_disposicionPantalla") = "1" Then
                            r_ctr_form = LoadControl("../../controles/formsV/" & r_str_nombreControl & ".ascx")
                        Else
                            r_ctr_form = LoadControl("../../controles/formsH/" & r_str_nombreControl & ".ascx")
                        End If
                    Else
                        r_ctr_form = LoadControl("../../controles/formsV/" & r_str_nombreControl & ".ascx")
                    End If

                    ' Assigning the loaded control here converts it implicitly to formularioASCX.
                    m_obj_formulario = r_ctr_form
                    ' Wired on every request because the control is recreated each time. Without
                    ' it, saves in the form would not refresh the grid.
                    AddHandler m_obj_formulario.ActualizaGrilla, AddressOf s_enlazarGrilla
                End If

                ' The control ID equals its nombreControl, which is how s_mostrarTab finds it
                ' inside the view.
                r_ctr_form.ID = r_str_nombreControl
                r_tdd_columna.Controls.Add(r_ctr_form)
                r_tro_linea.Controls.Add(r_tdd_columna)
                r_tbl_tabla.Controls.Add(r_tro_linea)

                ' crea el pie de pagina
                r_tro_linea = New TableRow
                r_tdd_columna = New TableCell
                Dim r_img_imagen = New Image
                r_img_imagen.ImageUrl = "../../images/interfaz/pieFormIzq.png"
                r_tdd_columna.Controls.Add(r_img_imagen)
                r_tdd_columna.HorizontalAlign = HorizontalAlign.Left
                r_tdd_columna.Width = New Unit(8, UnitType.Pixel)
                r_tro_linea.Controls.Add(r_tdd_columna)

                r_tdd_columna = New TableCell
                r_tdd_columna.CssClass = "td_pieFormulario"
                r_tro_linea.Controls.Add(r_tdd_columna)

                r_tdd_columna = New TableCell
                r_img_imagen = New Image
                r_img_imagen.ImageUrl = "../../images/interfaz/pieFormDer.png"
                r_tdd_columna.Controls.Add(r_img_imagen)
                r_tdd_columna.HorizontalAlign = HorizontalAlign.Right
                r_tdd_columna.Width = New Unit(8, UnitType.Pixel)
                r_tro_linea.Controls.Add(r_tdd_columna)
                r_tbl_tabla.Controls.Add(r_tro_linea)

                ' enlace la views con la tabla
                r_viw_vista.Controls.Add(r_tbl_tabla)
                m_mvw.Views.Add(r_viw_vista)
                r_int_contadorViews += 1
            Next

            ' elige el por defecto, el que tenga la prioridad del menor
            m_mvw.ActiveViewIndex = 0
            m_mvw.ID = "mvw_secciones"

        End If

    End Sub
    ''' <summary>
    ''' Chooses the filter. An ActualizaGrilla command supplies a new filter. A guardarregistro
    ''' command keeps the grid filter and reselects the saved record. Nothing, or non-command args,
    ''' keep the grid filter. A command with any other name leaves the filter empty. It then counts,
    ''' binds and either auto-selects a single row or refreshes the summary.
    ''' </summary>
    Sub s_enlazarGrilla(ByVal sender As Object, ByVal e As EventArgs)
        Dim r_str_filtro As String = ""
        Dim r_dtt_catalogos As DataTable
        Dim r_lst_valoresQry As New List(Of Object)

        If Not e Is Nothing AndAlso TypeOf e Is System.Web.UI.WebControls.CommandEventArgs Then
            If CType(e, System.Web.UI.WebControls.CommandEventArgs).CommandName.ToLower = "actualizagrilla" Then
                r_str_filtro = CType(e, System.Web.UI.WebControls.CommandEventArgs).CommandArgument
            ElseIf CType(e, System.Web.UI.WebControls.CommandEventArgs).CommandName.ToLower = "guardarregistro" Then
                ' si no hay ordenamiento o es por el default entonces seleeciona el primer elemento de la grilla despues de la operacion

                r_str_filtro = griPrincipal.a_str_filtro
                ' With the default sort (fechaModificacion, or no sort column), the saved record
                ' is expected at the top, so row 0 is marked selected.
                If Session("columna_Ordenar") = "fechaModificacion" Or Session("columna_Ordenar") = Nothing Then
                    griPrincipal.a_int_indiceSeleccionado = 0
                End If

                griPrincipal.a_int_valorSeleccionado = m_obj_formulario.a_int_idRegistroSeleccionado
                Me.s_seleccionarItemGrilla(Me, New System.Web.UI.WebControls.CommandEventArgs("", m_obj_formulario.a_int_idRegistroSeleccionado))

            End If
        Else
            r_str_filtro = griPrincipal.a_str_filtro
        End If

        ' A Nothing filter from the grid or a command becomes "" so the string operations below
        ' work.
        If r_str_filtro Is Nothing Then
            r_str_filtro = ""
        End If

        ' Quote sequences are replaced by fixed tokens so the filter fits in a JavaScript string
        ' and URL. Order matters: "'%" and "%'" go before single "'". For example, "nombre like
        ' '%ab%'" becomes "nombre like alt_491abalt_492".
        imbExportar.OnClientClick = "javascript: window.open('../../forms/general/exportarDatos.aspx?tbl=" & m_str_tabla & "&f=" & r_str_filtro.Replace("'%", "alt_491").Replace("%'", "alt_492").Replace("'", "alt_39") & "','_blank');return false;"

        ' actualiza el scriput del boton imprimir para obtener el filtro actual
        CType(Page.Master.FindControl("upp_botones"), UpdatePanel).Update()

        ' Rebuilds the values for the @p placeholders that s_parametrosURL put into the grid
        ' filter. Both calls number from @p0 because each starts with an empty list.
        f_str_filtroQry(r_lst_valoresQry)
        ' The count query returns one row with column cuenta, which sets the pager's total.
        r_dtt_catalogos = cat_catalogo_equipo.f_dttcat_catalogo_equipos(r_str_filtro, "1", "count(*) as cuenta", web.f_str_empresaActual("cat_catalogo.equipo"), r_lst_valoresQry.ToArray)
        griPrincipal.s_establecerCantidadTotalRegistros(r_dtt_catalogos.Rows(0)("cuenta"))

        ' Data query: newest modifications first. Its column list is the top clause for the filter
        ' and page size followed by the grid columns. A company restriction applies only when the
        ' table is multi-company.
        r_dtt_catalogos = cat_catalogo_equipo.f_dttcat_catalogo_equipos(r_str_filtro, " fechaModificacion DESC " _
                                                                                     , samm_logica.Aplicacion.f_str_topBusquedas(r_str_filtro, griPrincipal.s_obtenerNumeroRegistros) & web.f_str_columnasGrilla("cat_catalogo.equipo", False, True, False) _
                                                                                     , IIf(Aplicacion.f_bol_tablaMultiempresa("cat_catalogo.equipo"), web.f_str_empresaActual(), ""), r_lst_valoresQry.ToArray)
        griPrincipal.a_str_filtro = r_str_filtro
        griPrincipal.s_enlazar(r_dtt_catalogos, False)

        ' si sale un solo registro, automaticamente presiona la primera fila consiguiendo 2 efectos: selecciona el renglon de la grilla y muestra los datos en el formulario
        If r_dtt_catalogos.Rows.Count = 1 And Not m_obj_formulario.a_enu_estadoFormulario = enu_estadoFormulario.nuevo Then
            griPrincipal.a_int_indiceSeleccionado = 0
            Me.s_seleccionarItemGrilla(griPrincipal, New System.Web.UI.WebControls.CommandEventArgs("seleccion", r_dtt_catalogos.Rows(0)("id")))
        Else
            s_llenarInformacion()
        End If
    End Sub

    ''' <summary>
    ''' Clears the selection everywhere: page, grid value and index (-1 means no row), and form.
    ''' List state is forced only on the first load, so callers such as imbNuevo_Click and
    ''' imbDuplicar_Click set their state on postbacks too. It then rebinds the form tab with id 0
    ''' and disables tabs, delete and toolbar.
    ''' </summary>
    Public Sub s_estadoInicial()
        ' limpia lso identificaores
        a_int_idRegistroSeleccionado = 0
        griPrincipal.a_int_valorSeleccionado = 0
        griPrincipal.a_int_indiceSeleccionado = -1
        m_obj_formulario.a_int_idRegistroSeleccionado = 0
        If Not Me.IsPostBack Then
            m_obj_formulario.a_enu_estadoFormulario = enu_estadoFormulario.lista
        End If

        ' elimina los controles creados previamente en el tab, si los hay
        Me.s_mostrarTab(m_str_tabla)
        Tabs.s_inhabilitarLinks()

        Me.imbEliminar.Enabled = False

        Me.barraHerramientas.a_bln_inhabilitarTodos = True
        Me.barraHerramientas.s_enlazar(False)
        Me.s_removerSeleccionGrilla(Me.griPrincipal)
    End Sub
    ''' <summary>
    ''' Opens a toolbar popup. The module prefix is the first 3 characters of the parent folder
    ''' segment; for example, ".../forms/cat/page.aspx" gives "cat". The resource set
    ''' "Resources.res_etiquetas_cat" supplies the title under the command's second part, and the
    ''' control is "cat/&lt;name&gt;.ascx". The popup is shown only when a record is selected.
    ''' </summary>
    Private Sub s_accionBarra(ByVal p_str_comando As String)
        Dim r_obj_resources As ResourceManager
        Dim r_str_nombreTabla As String

        r_str_nombreTabla = Request.Url.Segments(Request.Url.Segments.Length - 2).Substring(0, 3)
        r_obj_resources = New ResourceManager("Resources.res_etiquetas_" & r_str_nombreTabla, System.Reflection.Assembly.Load("App_GlobalResources"))

        popup.a_str_titulo = r_obj_resources.GetString(p_str_comando.Split("|")(1))
        popup.a_str_control = r_str_nombreTabla & "/" & p_str_comando.Split("|")(1) & ".ascx"
        If Me.a_int_idRegistroSeleccionado > 0 Then
            popup.a_str_parametro = Me.a_int_idRegistroSeleccionado
            popup.a_bol_visible = True
        End If
    End Sub

    ''' <summary>
    ''' Handles the delete confirmation. The record is not removed: it is deactivated by setting
    ''' active to False and calling f_strActivar. Any returned message is raised as an exception
    ''' before the grid is touched. On success the grid is rebound with its own filter and the page
    ''' is reset.
    ''' </summary>
    Protected Sub popup_aceptar(ByVal sender As Object, ByVal e As EventArgs) Handles popupInterno.aceptar
        Dim r_cat_catalogo As cat_catalogo_equipo
        Dim r_str_mensajeError As String = ""
        ' se valida que sea la operacion de eliminar y se haya aceptado
        If Not e Is Nothing Then
            If CType(e, System.Web.UI.WebControls.CommandEventArgs).CommandName = "aceptarConfirmar" AndAlso CType(e, System.Web.UI.WebControls.CommandEventArgs).CommandArgument = "eliminar" Then
                r_cat_catalogo = New cat_catalogo_equipo(web.f_int_usuarioActual())
                r_cat_catalogo.a_int_id = Me.a_int_idRegistroSeleccionado
                r_cat_catalogo.a_bol_active = False
                r_str_mensajeError = r_cat_catalogo.f_strActivar(Nothing)
                ' agrega th si es que actualizar fallo (al actualizar que es lo que se hace al eliminar lógicamente)
                If r_str_mensajeError <> "" Then
                    Throw New Exception(r_str_mensajeError)
                End If
                m_obj_formulario.a_enu_estadoFormulario = enu_estadoFormulario.lista
                s_enlazarGrilla(Nothing, Nothing)
                s_estadoInicial()
            End If
        End If
    End Sub
    Private Sub s_parametrosURL()
        ' vuelve a cargar los datos de la grilla al eliminar, si hay leguna parametro, no es postback y existe un valor para elimina
        ' id: comando a ejecutar
        ' tabla: tabla del comando
        ' elimina: id del registor a eliminar
        If Me.Request.QueryString("nuevo") = "1" Then
            imbNuevo_Click(Nothing, Nothing)
        End If

        If Me.Request.QueryString("id") <> "" Then
            a_int_idRegistroSeleccionado = Me.Request.QueryString("id")
            griPrincipal.a_int_valorSeleccionado = Me.Request.QueryString("id")
            griPrincipal.a_str_filtro = "id=" & Me.Request.QueryString("id")
            griPrincipal.a_int_indiceSeleccionado = 0
            Me.s_mostrarTab(m_str_tabla)
        End If

        If Me.Request.QueryString("t") <> "" Then
            griPrincipal.a_str_filtro = "[cat_catalogo_equipo_id_subtipoCatalogo]=" & CInt(Request.QueryString("t"))
        End If

        ' Only the condition text is needed here. The values are rebuilt with the same numbering
        ' in s_enlazarGrilla.
        Dim r_str_filtroQry As String = f_str_filtroQry(New List(Of Object))
        If r_str_filtroQry <> "" Then
            If griPrincipal.a_str_filtro <> "" Then
                griPrincipal.a_str_filtro &= " and "
            End If
            griPrincipal.a_str_filtro &= r_str_filtroQry
        End If
    End Sub

    ' qry: condiciones "columna operador valor" unidas con and; la columna es solo un nombre y cada valor va como parametro @p0, @p1...
    Private Function f_str_filtroQry(ByVal p_lst_valores As List(Of Object)) As String
        ' The pattern must match the whole qry, otherwise there are no captures and "" is
        ' returned. Two-character operators come first so "<=" is not read as "<". For example,
        ' "nombre like 'a''b' and [x.y]>=3" gives "nombre like @p0 and [x.y] >= @p1" and adds the
        ' values "a'b" and 3.0.
        Dim r_lst_condiciones As New List(Of String)
        ' Appending "" turns a missing qry into an empty string, which the pattern rejects.
        Dim r_mat As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(Me.Request.QueryString("qry") & "", "^\s*(?:(\[[\w.]+\]|[A-Za-z_]\w*)\s*(<>|<=|>=|=|<|>|like)\s*('(?:[^']|'')*'|-?\d+(?:\.\d+)?)\s*(?:\band\b\s*|$))+$", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        For r_int_i As Integer = 0 To r_mat.Groups(1).Captures.Count - 1
            Dim r_str_valor As String = r_mat.Groups(3).Captures(r_int_i).Value
            ' Numbering starts at the list's current count, so values already in the list keep
            ' their placeholders.
            r_lst_condiciones.Add(r_mat.Groups(1).Captures(r_int_i).Value & " " & r_mat.Groups(2).Captures(r_int_i).Value & " @p" & p_lst_valores.Count)
            ' Quoted values lose their outer quotes and have doubled quotes undone. Numbers are
            ' parsed as Double with the invariant culture, so "." is always the decimal separator.
            p_lst_valores.Add(If(r_str_valor.StartsWith("'"), r_str_valor.Substring(1, r_str_valor.Length - 2).Replace("''", "'"), CObj(Double.Parse(r_str_valor, Globalization.CultureInfo.InvariantCulture))))
        Next
        Return String.Join(" and ", r_lst_condiciones)
    End Function

    ''' <summary>
    ''' Counts the equipment of this catalogue entry in the current company. It returns 0 for a
    ''' non-positive id, for no result row, or for a DBNull count.
    ''' </summary>
    Private Function f_int_numeroEquipos(ByVal p_int_id As Integer) As Integer

        Dim r_dtt_equipos As DataTable

        If p_int_id > 0 Then
            r_dtt_equipos = capadatos.samm_datos.equ_equipo.f_dttequ_equipos("[id_catalogo.equipo]=" & p_int_id, "1", "count(id) as cantidad", web.f_str_empresaActual("equ_equipo"))

            If r_dtt_equipos.Rows.Count > 0 AndAlso r_dtt_equipos.Rows(0)("cantidad").GetType.ToString <> "System.DBNull" Then
                Return r_dtt_equipos.Rows(0)("cantidad")
            Else
                Return 0
            End If
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' The duplicar state is set before s_estadoInicial. On postbacks that method leaves the form
    ''' state alone, so the duplicate mode survives the reset of the selection.
    ''' </summary>
    Protected Sub imbDuplicar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imbDuplicar.Click
        m_obj_formulario.a_enu_estadoFormulario = enu_estadoFormulario.duplicar
        Me.s_estadoInicial()
        m_obj_formulario.Focus()
        Me.s_llenarInformacion()
    End Sub
#End Region
End Class
