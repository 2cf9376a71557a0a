Imports samm_logica
Imports System.Globalization
Imports System.Data
Imports samcore
Imports capadatos.samm_datos
Imports samm_controles
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.Security
Imports System.Web
Imports System.Web.SessionState

Partial Class forms_cat_detalleTempario
    Inherits FormularioASPX
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Holds the selected grid row as "id|False|esSoporte|id_padre". It is built in
    ''' grvLista_SelectedIndexChanging and kept in ViewState so it survives the postback between
    ''' selecting a row and clicking btnNuevo. s_editarDetalle appends it after the "ct" value to
    ''' form the popup parameter. Example: selecting detail 15 with no parent gives
    ''' "15|False|False|0".
    ''' </summary>
    Public Property t_str_sel_grilla() As String
        Get
            Return CStr(ViewState("t_str_sel_grilla"))
        End Get
        Set(ByVal value As String)
            ViewState("t_str_sel_grilla") = value
        End Set
    End Property
    ''' <summary>
    ''' Parses the "ct" query value as an invariant-culture integer and formats it back, so the id
    ''' put into the filter strings below is a plain number; " 42" becomes "42". A missing or
    ''' non-integer "ct" makes Integer.Parse throw here.
    ''' </summary>
    Private Function f_str_idTempario() As String
        Return Integer.Parse(Request.QueryString("ct"), NumberStyles.Integer, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' Document id kept in ViewState. When the key has never been set, CInt(Nothing) yields 0. It
    ''' is read by f_int_esAlquilerelDocumentoPadre and by the DOCUMENTO filter in
    ''' bus_tipoCatalogo_seleccionar.
    ''' </summary>
    Private Property a_int_idDocumento() As Integer
        Get
            Return CInt(ViewState("a_int_idDocumento"))
        End Get
        Set(ByVal value As Integer)
            ViewState("a_int_idDocumento") = value
        End Set
    End Property
#Region "Botones"
    ''' <summary>
    ''' The grid is saved first, so Catalogo.f_str_tropicalizarActividades runs after the typed
    ''' quantities are stored. The rebind comes after that call, so the grid shows stored values
    ''' instead of the posted text. Clearing bus_catalogo at the end leaves the add row empty for
    ''' the next item.
    ''' </summary>
    Protected Sub btiAceptar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btiAceptar.Click
        s_guardarGrilla()
        lblMensaje.Text = Catalogo.f_str_tropicalizarActividades(Request.QueryString("ct"), f_str_empresaActual("cat_detalleTempario"), f_int_usuarioActual)

        s_bindTodo()
        bus_catalogo.TextoSeleccionado = ""
        bus_catalogo.ValorSeleccionado = Nothing
    End Sub

    ''' <summary>
    ''' btnEliminar carries the client-side confirm set in s_inicializarControles. When confirmar
    ''' gives a false value, the click returns false and no postback reaches this handler.
    ''' </summary>
    Protected Sub btnEliminar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)

        s_elimitarItemscheckeados()

    End Sub

    ''' <summary>
    ''' Each data row's three numeric textboxes get the pulsaNumero keystroke filter, and rows
    ''' without a real id lose their checkbox.
    ''' </summary>
    Protected Sub grvLista_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grvLista.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then

            Dim chb_habilitar As CheckBox = CType(e.Row.FindControl("chb_habilitar"), CheckBox)
            ' Heading rows added by s_agregarSistemas and s_agregarTipos carry id 0, so their
            ' checkbox is hidden and they cannot be ticked for delete or multi-edit. Detail and
            ' support rows have real ids and keep it.
            If e.Row.DataItem("id") > 0 Then
            Else
                chb_habilitar.Visible = False
            End If
            ' The current culture's currency decimal separator is passed to pulsaNumero.
            ' s_guardarGrilla later converts the same text with the current culture, so both sides
            ' use one separator, e.g. "2,5" under a culture that writes a comma.
            Dim dec_separador_decimal As String = CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator
            Dim txtCantidad As TextBox = e.Row.FindControl("txtCantidad")
            ' Grid textboxes pass true as the third pulsaNumero argument, while the add-quantity
            ' box in s_inicializarControles passes false.
            txtCantidad.Attributes("onkeypress") = "javascript:return pulsaNumero(event,this.id,true,false,'" & dec_separador_decimal & "');"

            txtCantidad = e.Row.FindControl("txtCantidadFabricante")
            txtCantidad.Attributes("onkeypress") = "javascript:return pulsaNumero(event,this.id,true,false,'" & dec_separador_decimal & "');"

            txtCantidad = e.Row.FindControl("txtOrden")
            txtCantidad.Attributes("onkeypress") = "javascript:return pulsaNumero(event,this.id,true,false,'" & dec_separador_decimal & "');"
        End If
    End Sub
    ''' <summary>
    ''' Opens the edit popup for all ticked non-support rows at once.
    ''' </summary>
    Protected Sub btn_editar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        s_editarDetalleMultiple(True)
    End Sub
    ''' <summary>
    ''' Rebinds after the popup is accepted, so changes saved through it appear in the grid.
    ''' </summary>
    Protected Sub popup_aceptar(ByVal sender As Object, ByVal e As System.EventArgs) Handles popup1.aceptar
        s_bindTodo()
    End Sub
    ''' <summary>
    ''' Runs on every request, postbacks included, so permissions, tooltips, client scripts and
    ''' translated column headers are reapplied each time.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        s_inicializarControles()
    End Sub
#End Region
#Region "Eventos"
    ''' <summary>
    ''' The header and grid are bound only on the first request, and only when "ct" is numeric. On
    ''' postbacks nothing is rebound here, so every handler that changes data calls s_bindTodo
    ''' itself. popup is reassigned on every request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack And IsNumeric(Request.QueryString("ct")) Then
            s_cargarCabecera()
            s_bindTodo()

        End If
        popup = popup1
    End Sub
#End Region
    Protected Sub btnNuevo_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        s_editarDetalle(False)
    End Sub
    ''' <summary>
    ''' Builds t_str_sel_grilla from the row's DataKeys and sets button visibility. Edit is hidden
    ''' for support rows and for child rows with id_padre above 0. New shows only for non-support
    ''' rows with esActividad set, which s_agregarTipos sets for ACTIVIDAD and REPUESTO items. These
    ''' settings override the btn_editar.Visible = True applied earlier in the same request by
    ''' s_inicializarControles.
    ''' </summary>
    Protected Sub grvLista_SelectedIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSelectEventArgs) Handles grvLista.SelectedIndexChanging
        grvLista.SelectedIndex = e.NewSelectedIndex
        t_str_sel_grilla = grvLista.DataKeys(e.NewSelectedIndex).Values("id") & "|False|" & grvLista.DataKeys(e.NewSelectedIndex).Values("esSoporte") & "|" & grvLista.DataKeys(e.NewSelectedIndex).Values("id_padre")
        If CBool(grvLista.DataKeys(e.NewSelectedIndex).Values("esSoporte") Or (grvLista.DataKeys(e.NewSelectedIndex).Values("id_padre") > 0)) Then
            btn_editar.Visible = False
        Else
            btn_editar.Visible = True
        End If
        If Not grvLista.DataKeys(e.NewSelectedIndex).Values("esSoporte") Then
            btnNuevo.Visible = CBool(grvLista.DataKeys(e.NewSelectedIndex).Values("esActividad"))
        Else
            btnNuevo.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Converts the table from f_tbl_Informacion to plain HTML for inf_tempario and points it at
    ''' the tempario named by "ct". s_eligeTabla is called only after all those properties are set.
    ''' Only the first-load branch of Page_Load calls this.
    ''' </summary>
    Public Sub s_cargarCabecera()
        inf_tempario.a_str_textoHtml = f_str_controlToHtmlPlano(f_tbl_Informacion, False)
        inf_tempario.a_bln_orientacionVertical = False
        inf_tempario.a_str_tabla = "cat_catalogo.tempario"
        inf_tempario.a_int_id = Request.QueryString("ct")
        inf_tempario.s_eligeTabla()
    End Sub
    ''' <summary>
    ''' Builds a one-row, one-cell table for the tempario named by "ct". It holds a caption with a
    ''' link to cat_catalogo_tempario.aspx using the loaded record's id, then a caption with the
    ''' catalog code; each caption is followed by a line break.
    ''' </summary>
    Public Function f_tbl_Informacion() As Table
        Dim tbl_informaciontemp As New Table
        Dim obj_fila As New TableRow
        Dim obj_colTempario As New TableCell
        Dim obj_tempario As capadatos.samm_datos.cat_catalogo_tempario
        obj_tempario = New capadatos.samm_datos.cat_catalogo_tempario(Request.QueryString("ct"), f_int_usuarioActual)
        With obj_tempario
            obj_colTempario.Controls.Add(New LiteralControl("<br/>"))
            Dim lblvalor As New Label
            Dim hypBoton As New HyperLink
            Dim lblEtiqueta As New Label
            hypBoton.CssClass = "lbl_textoInformacion"
            lblEtiqueta.CssClass = "lbl_etiquetaInformacion"
            'Label con campo id_catalogo_tempario
            lblEtiqueta.Text = f_str_textoDesdeArchivoRecurso("res_metadata", "cat_catalogo_tempario_catalogo_tempario") & ": "
            'Hyper link de cat tempario
            hypBoton.Text = obj_tempario.a_str_catalogo_tempario
            hypBoton.NavigateUrl = f_str_sitioWeb() & "/forms/cat/cat_catalogo_tempario.aspx?id=" & obj_tempario.a_int_id
            obj_colTempario.Controls.Add(lblEtiqueta)
            obj_colTempario.Controls.Add(New LiteralControl("<br/>"))
            obj_colTempario.Controls.Add(hypBoton)
            obj_colTempario.Controls.Add(New LiteralControl("<br/>"))
            ' Fresh label instances are needed because the earlier ones are already in the cell.
            ' Setting their Text again would change the first caption instead of adding a second
            ' one.
            lblvalor = New Label
            lblEtiqueta = New Label
            lblvalor.CssClass = "lbl_textoInformacion"
            lblEtiqueta.CssClass = "lbl_etiquetaInformacion"
            'Label con campo cat_catalogo_tempario.codigo
            lblEtiqueta.Text = f_str_textoDesdeArchivoRecurso("res_metadata", "cat_catalogo_catalogo_codigo") & ": "
            lblvalor.Text = .a_str_catalogo_codigo
            obj_colTempario.Controls.Add(lblEtiqueta)
            obj_colTempario.Controls.Add(New LiteralControl("<br/>"))
            obj_colTempario.Controls.Add(lblvalor)
        End With
        'Aquí se agregan las columnas a su fila correspondiente y se cierra la fila
        obj_fila.Controls.Add(obj_colTempario)
        tbl_informaciontemp.Controls.Add(obj_fila)
        'Se retorna la tabla con la informacion del tempario
        Return tbl_informaciontemp
    End Function
    ''' <summary>
    ''' Each button's Enabled flag comes from the current role's permission under the
    ''' "cat_detalleTempario" key. btn_editar is made visible here, and
    ''' grvLista_SelectedIndexChanging, which runs later in the same postback, may hide it again.
    ''' </summary>
    Public Sub s_inicializarControles()
        'Activacion de botones basados en permisos para el Rol de usuario
        Dim obj_seg As New Seguridad
        obj_seg.s_setPermisos(f_str_rolActual)
        btn_editar.Enabled = obj_seg.f_bln_tienePermiso("cat_detalleTempario", "editar")
        btnNuevo.Enabled = obj_seg.f_bln_tienePermiso("cat_detalleTempario", "crear")
        imbCompartir.Enabled = obj_seg.f_bln_tienePermiso("cat_detalleTempario", "compartir")
        btnEliminar.Enabled = obj_seg.f_bln_tienePermiso("cat_detalleTempario", "eliminar")
        imbImprimir.Enabled = obj_seg.f_bln_tienePermiso("cat_detalleTempario", "imprimir")
        btn_editar.Visible = True
        ' The confirmation text from res_mensajes is embedded between single quotes in the client
        ' script.
        btnEliminar.OnClientClick = "if(!confirmar('" & f_str_textoDesdeArchivoRecurso("res_mensajes", "confirmarEliminacion") & "'))return false;"
        btnEliminar.ToolTip = f_str_textoDesdeArchivoRecurso("res_controles", "eliminar")
        btnNuevo.ToolTip = f_str_textoDesdeArchivoRecurso("res_controles", "agregar")
        btn_editar.ToolTip = f_str_textoDesdeArchivoRecurso("res_controles", "editar")
        imbCompartir.OnClientClick = "javascript: popup_ventanaNuevo('cat_detalleTempario','com');return false;"
        ' Print opens the cat_catalogo_tempario window with the raw "ct" value appended as "&id=".
        imbImprimir.OnClientClick = "javascript: popup_ventanaNuevo('cat_catalogo_tempario','imp',null,null,'&id=" & Request.QueryString("ct") & "');return false;"

        Dim dec_separador_decimal As String = CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator
        txtCantidad.Attributes("onKeyPress") = "javascript:return pulsaNumero(event,this.id,false,false,'" & dec_separador_decimal & "');"
        lbl_pruebaCheckList.Text = f_str_textoDesdeArchivoRecurso("res_metadata", "cat_pruebachecklist_pruebachecklist")
        ' In Visual Basic a missing "ct" compares equal to "", so without it btnAgregar is
        ' disabled and nothing below is queried. With "ct" present, the summary label and the
        ' checklist preselection are loaded and adding is enabled. A non-integer value fails
        ' inside f_str_idTempario.
        If Request.QueryString("ct") <> "" Then
            lbl_procedimientoAlmacenado.Text = cat_detalleTempario.f_str_ejecutarResumenDetalleTempario(f_str_idTempario(), "_ResumenDetalleTempario", "", f_int_usuarioActual)

            ' Only the first detail row's id_pruebaCheckList is used to preselect the picker.
            ' bus_pruebaCheckList_seleccionar sends a checklist per tempario, not per row. With no
            ' detail rows the picker is left unset.
            Dim dtt_temporaldetalle As DataTable = cat_detalleTempario.f_dttcat_detalleTemparios("[id_catalogo.tempario] = " & f_str_idTempario(), "", "top 1 id, id_pruebaCheckList", f_str_empresaActual)
            If dtt_temporaldetalle.Rows.Count > 0 Then
                bus_pruebaCheckList.ValorSeleccionado = dtt_temporaldetalle.Rows(0)("id_pruebaCheckList")
            End If
            btnAgregar.Enabled = True
        Else
            btnAgregar.Enabled = False
        End If
        ' Column headers written as "file,key" in the markup are replaced by that resource text.
        ' For example, "res_controles,editar" reads key editar from res_controles. Headers that
        ' are empty or have no comma stay as written.
        For Each col As DataControlField In grvLista.Columns
            If col.HeaderText <> "" Then
                If col.HeaderText.Contains(",") Then
                    col.HeaderText = f_str_textoDesdeArchivoRecurso(col.HeaderText.Split(",")(0), col.HeaderText.Split(",")(1))
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Deactivates the single selected row, as a support record or as a detail according to its
    ''' esSoporte key. An empty message counts as success, and only then is the grid rebound and the
    ''' selection cleared. Otherwise the row stays selected and the message is shown. With no
    ''' selection (index -1) nothing happens.
    ''' </summary>
    Public Sub s_eliminarItemSeleccionado()
        Dim int_indiceseleccionado As Integer = grvLista.SelectedIndex
        If int_indiceseleccionado > -1 Then
            If CBool(grvLista.DataKeys(int_indiceseleccionado).Values("esSoporte")) Then
                Dim obj_soporte As New cat_soporteActividad(grvLista.DataKeys(int_indiceseleccionado).Values("id"), f_int_usuarioActual)
                obj_soporte.a_bol_active = False
                lblMensaje.Text = obj_soporte.f_strActivar(Nothing)
            Else
                Dim obj_detaletempario As New cat_detalleTempario(grvLista.DataKeys(int_indiceseleccionado).Values("id"), f_int_usuarioActual)
                obj_detaletempario.a_bol_active = False
                lblMensaje.Text = obj_detaletempario.f_strActivar(Nothing)
            End If
            If lblMensaje.Text = "" Then
                s_bindTodo()
                grvLista.SelectedIndex = -1
            End If
        End If

    End Sub
    ''' <summary>
    ''' Deactivates every ticked row, as support records or details according to esSoporte. Messages
    ''' are appended, so an empty label at the end means every call returned an empty string. The
    ''' grid is rebound whether or not any call returned a message.
    ''' </summary>
    Public Sub s_elimitarItemscheckeados()
        Dim obj_row As GridViewRow
        Dim obj_chb As CheckBox
        Dim obj_dtk As DataKey
        Dim obj_det As cat_detalleTempario
        Dim obj_sop As cat_soporteActividad
        lblMensaje.Text = ""
        For Each obj_row In grvLista.Rows
            obj_chb = obj_row.FindControl("chb_habilitar")
            obj_dtk = grvLista.DataKeys(obj_row.RowIndex)
            If obj_chb.Checked AndAlso CBool(obj_dtk("esSoporte")) Then
                obj_sop = New cat_soporteActividad(obj_dtk("id"), f_int_usuarioActual)
                obj_sop.a_bol_active = False
                lblMensaje.Text &= obj_sop.f_strActivar(Nothing)
            ElseIf obj_chb.Checked Then
                obj_det = New cat_detalleTempario(obj_dtk("id"), f_int_usuarioActual)
                obj_det.a_bol_active = False
                lblMensaje.Text &= obj_det.f_strActivar(Nothing)
            End If
        Next
        s_bindTodo()
    End Sub
    ''' <summary>
    ''' DataKeyNames must list every key the handlers read back after a postback: id, esSoporte and
    ''' id_padre for selection and deletes, and esActividad for btnNuevo. The header checkbox gets
    ''' habilitarTodos with the grid's client id and row count. The guard skips this when there are
    ''' no rows, since the header row may not exist then.
    ''' </summary>
    Public Sub s_bindTodo()
        With grvLista
            .DataSource = f_dtt_vistaDetalle()
            .DataKeyNames = {"id", "esSoporte", "id_padre", "esActividad", "id_tipo", "id_catalogo"}
            .DataBind()
        End With
        If grvLista.Rows.Count > 0 Then
            DirectCast(grvLista.HeaderRow.FindControl("chb_habilitar"), CheckBox).Attributes("onclick") = "habilitarTodos(this,'" & grvLista.ClientID & "'," & grvLista.Rows.Count & ")"
        End If
    End Sub
    ''' <summary>
    ''' Builds the grid rows: the tempario's details from the database, heading rows per system and
    ''' per catalog type, and one row per activity support. It then fills sort keys and display
    ''' columns and returns a sorted view. The three s_agregar calls must run in this order. System
    ''' headings set id_tipoCatalogo to 0 so s_agregarTipos skips them, and s_agregarSoportes needs
    ''' the types that s_agregarTipos fills in.
    ''' </summary>
    Public Function f_dtt_vistaDetalle() As DataView
        ' ordentipo is the smallest orden among the tempario's active details whose catalog
        ' belongs to the same catalog type as this row. If that type's details have orden 5, 2 and
        ' 9, each of them gets 2. ordensis starts at 0, and id_tipo is the row's catalog type.
        Dim dtt_temporaldetalle As DataTable = cat_detalleTempario.f_dttcat_detalleTemparios("[id_catalogo.tempario]=" & f_str_idTempario(), "id_sistema", "id,id_detalletempario_padre as id_padre,cat_catalogo_catalogo as item,id_sistema,id_catalogo,cantidadTropicalizada,cantidadestandar,orden,cat_catalogo_id_subtipocatalogo,cat_catalogo_codigoinventario,(select min(det.orden) from cat_detalleTempario  det inner join cat_catalogo cat on cat.id=det.id_catalogo  and det.active =1 inner join cat_subtipocatalogo sub on sub .id=cat .id_subtipoCatalogo  where det.[id_catalogo.tempario]=view_cat_detalletempario.[id_catalogo.tempario]  and sub.id_tipocatalogo in (select id_tipocatalogo from cat_subtipocatalogo where active=1 and cat_subtipocatalogo.id=view_cat_detalletempario.cat_catalogo_id_subtipocatalogo) group by  sub.id_tipoCatalogo   ) as ordentipo,(select id_tipocatalogo from cat_subtipocatalogo where active=1 and id=view_cat_detalletempario.cat_catalogo_id_subtipocatalogo) as id_tipo,0 as ordensis, (select unidad from gen_unidad where id = cat_catalogo_id_unidad)as unidad", f_str_empresaActual("cat_catalogo.tempario"))
        ' These columns are DBNull on every loaded row, which is how s_agregarTipos tells database
        ' rows from the headings added before it.
        dtt_temporaldetalle.Columns.Add("esSoporte", GetType(Boolean))
        dtt_temporaldetalle.Columns.Add("esActividad", GetType(Boolean))
        dtt_temporaldetalle.Columns.Add("id_tipoCatalogo", GetType(Integer))
        dtt_temporaldetalle.Columns.Add("id_detalle", GetType(Integer))
        dtt_temporaldetalle.Columns.Add("url", GetType(String))
        dtt_temporaldetalle.Columns.Add("subtipo", GetType(String))
        dtt_temporaldetalle.Columns.Add("estandarCantidad", GetType(String))
        dtt_temporaldetalle.Columns.Add("tropicalizadaCantidad", GetType(String))
        s_agregarSistemas(dtt_temporaldetalle)
        s_agregarTipos(dtt_temporaldetalle)
        s_agregarSoportes(dtt_temporaldetalle)

        ' Type headings and support rows get no ordentipo from the query. When such a row has a
        ' type, it borrows the ordentipo of a row whose id_tipo matches, so it sorts with those
        ' details; a REPUESTO heading takes 2 from a REPUESTO detail with ordentipo 2. System
        ' headings already hold 0, which is numeric, so they are skipped.
        For Each obj_row As DataRow In dtt_temporaldetalle.Rows
            obj_row("ordensis") = 0
            If Not samcore.Miscelanea.f_bol_esnumero(obj_row("ordentipo").ToString) And obj_row("id_tipocatalogo") > 0 Then
                If dtt_temporaldetalle.Select("ordentipo>0 and id_tipo='" & obj_row("id_tipocatalogo") & "'").Length > 0 Then
                    obj_row("ordentipo") = (dtt_temporaldetalle.Select("ordentipo>0 and id_tipo='" & obj_row("id_tipocatalogo") & "'"))(0)("ordentipo")
                End If
            End If
        Next
        ' Quantities are copied into string columns formatted with the DECIMALES_MONEDA general
        ' parameter, leaving the numeric columns untouched. Rows without id_tipo get 0. url was
        ' added empty, so every row gets one here: DOCUMENTO items link to the nested tempario's
        ' page by id_catalogo, and all others get "".
        For Each obj_row As DataRow In dtt_temporaldetalle.Rows

            If Not IsDBNull(obj_row("cantidadestandar")) Then
                obj_row("estandarCantidad") = samm_logica.Aplicacion.f_str_parametroGeneralDecimal(samm_logica.enu_config.DECIMALES_MONEDA.ToString, "general", f_str_empresaActual, obj_row("cantidadestandar"))
            End If
            If Not IsDBNull(obj_row("cantidadTropicalizada")) Then
                obj_row("tropicalizadaCantidad") = samm_logica.Aplicacion.f_str_parametroGeneralDecimal(samm_logica.enu_config.DECIMALES_MONEDA.ToString, "general", f_str_empresaActual, obj_row("cantidadTropicalizada"))
            End If

            If IsDBNull(obj_row("id_tipo")) Then
                obj_row("id_tipo") = 0
            End If
            If IsDBNull(obj_row("url")) Then
                If obj_row("id_tipo") = samm_logica.enu_tipoCatalogo.DOCUMENTO Then
                    obj_row("url") = "./../../forms/cat/cat_catalogo_tempario.aspx?id=" & obj_row("id_catalogo")
                Else
                    obj_row("url") = ""
                End If
            End If
        Next
        ' If any catalog row has an orden of 0 or none, the grid sorts by system, type and orden
        ' alone. Only when all are ordered does the sort also use ordensis and ordentipo. For
        ' example, one item left at orden 0 switches the whole grid to the simpler sort. Headings
        ' have no id_catalogo, so they never trigger it.
        Dim str_ordenCampos As String = ""
        If dtt_temporaldetalle.Select("id_catalogo >0 and  (orden ='0' or orden is null ) ").Length > 0 Then
            str_ordenCampos = "id_sistema,id_tipocatalogo,orden asc,id_catalogo"
        Else
            str_ordenCampos = "ordensis asc,id_sistema asc ,ordentipo asc,id_tipocatalogo ,orden asc,id_catalogo"
        End If

        ' Rows with type 0, which include the system headings, take the lowest ordentipo of their
        ' system's typed rows as ordensis. That value is copied onto those typed rows, so a whole
        ' system block sorts by its earliest type. Example: system 3 with types at ordentipo 4 and
        ' 7 gives the heading and all its typed rows ordensis 4. With no typed rows, Compute
        ' yields DBNull.
        For Each obj_row As DataRow In dtt_temporaldetalle.Select("id_tipocatalogo=0 and id_sistema>=0")
            obj_row("ordensis") = dtt_temporaldetalle.Compute("MIN(ordentipo)", "id_tipocatalogo>0 and id_sistema='" & obj_row("id_sistema") & "'")
            For Each obj_row2 As DataRow In dtt_temporaldetalle.Select("id_tipocatalogo>0 and id_sistema='" & obj_row("id_sistema") & "'")
                obj_row2("ordensis") = obj_row("ordensis")
            Next
        Next

        ' Only current rows are included, sorted by the key chosen above.
        Dim obj_vista As New DataView(dtt_temporaldetalle, "", str_ordenCampos, DataViewRowState.CurrentRows)
        Return obj_vista
    End Function
    ''' <summary>
    ''' Inserts a heading row each time id_sistema changes from the previous row, iterating a copy
    ''' so rows can be added to p_dtt during the loop. Rows must arrive grouped by system for each
    ''' system to get a single heading. The name comes from cat_sistema, or from the noSistema text
    ''' when not exactly one system has that id.
    ''' </summary>
    Public Sub s_agregarSistemas(ByRef p_dtt As DataTable)
        Dim dtt_encabezado As DataTable = cat_sistema.f_dttcat_sistemas("", "", "id,sistema", f_str_empresaActual("cat_sistema"))
        Dim int_idsistema As Integer = -2
        Dim dtt_copia As DataTable = p_dtt.Copy
        Dim Obj_Row As DataRow
        For Each obj_row2 As DataRow In dtt_copia.Rows
            If obj_row2("id_sistema") <> int_idsistema Then
                Obj_Row = p_dtt.NewRow
                Obj_Row("id_sistema") = obj_row2("id_sistema")
                ' id 0 hides this row's checkbox in grvLista_RowDataBound. id_tipoCatalogo 0 keeps
                ' s_agregarTipos from treating it as a database row, and ordentipo 0 is numeric,
                ' so f_dtt_vistaDetalle does not overwrite it.
                Obj_Row("id") = 0
                Obj_Row("id_tipoCatalogo") = 0
                If dtt_encabezado.Select("id=" & obj_row2("id_sistema")).Length = 1 Then
                    Obj_Row("item") = dtt_encabezado.Select("id=" & obj_row2("id_sistema"))(0)("sistema")
                Else
                    Obj_Row("item") = f_str_textoDesdeArchivoRecurso("res_etiquetas_cat", "noSistema")
                End If
                Obj_Row("esSoporte") = False
                Obj_Row("esActividad") = False
                Obj_Row("ordentipo") = 0
                p_dtt.Rows.Add(Obj_Row)
                int_idsistema = obj_row2("id_sistema")
            End If

        Next
    End Sub
    ''' <summary>
    ''' Makes two passes over rows whose id_tipoCatalogo is still DBNull, which are the database
    ''' rows. The first pass edits p_dtt in place: it resolves the catalog type from the subtype,
    ''' sets flags and the subtype name, and indents the item. The second pass walks a copy taken
    ''' before the first and adds headings. Resulting indents: system headings 0 spaces, type
    ''' headings 3, details 6, child details and supports 9.
    ''' </summary>
    Public Sub s_agregarTipos(ByRef p_dtt As DataTable)
        Dim dtt_encabezado As DataTable = cat_subtipoCatalogo.f_dttcat_subtipoCatalogos("", "", "id,id_tipocatalogo,subtipocatalogo,0 as ordentipo", f_str_empresaActual("cat_tipocatalogo"))
        Dim obj_filaNueva As DataRow
        Dim dtt_copia As DataTable = p_dtt.Copy
        For Each obj_row As DataRow In p_dtt.Rows
            obj_row("esSoporte") = False
            obj_row("esActividad") = False
            If obj_row("id_tipoCatalogo").GetType Is GetType(DBNull) Then
                ' A subtype not found exactly once leaves the row with type 0, esActividad False
                ' and no subtype name.
                If dtt_encabezado.Select("id=" & obj_row("cat_catalogo_id_subtipocatalogo")).Length = 1 Then
                    obj_row("id_tipoCatalogo") = dtt_encabezado.Select("id=" & obj_row("cat_catalogo_id_subtipocatalogo"))(0)("id_tipocatalogo")
                    ' Taken together, esActividad is True for REPUESTO and ACTIVIDAD types and
                    ' False for the rest; grvLista_SelectedIndexChanging uses it to show btnNuevo.
                    If obj_row("id_tipoCatalogo") = samm_logica.enu_tipoCatalogo.REPUESTO Then
                        obj_row("esActividad") = (obj_row("id_tipoCatalogo") = samm_logica.enu_tipoCatalogo.REPUESTO)
                    Else
                        obj_row("esActividad") = (obj_row("id_tipoCatalogo") = samm_logica.enu_tipoCatalogo.ACTIVIDAD)
                    End If
                    obj_row("subtipo") = dtt_encabezado.Select("id=" & obj_row("cat_catalogo_id_subtipocatalogo"))(0)("subtipocatalogo")
                Else
                    obj_row("id_tipoCatalogo") = 0
                End If
                obj_row("id_detalle") = obj_row("id")
                obj_row("item") = samm_logica.Miscelanea.f_str_espacios(6) & obj_row("item")
                ' Child details get 3 more spaces and point id_detalle at their parent. They are
                ' typed ACTIVIDAD whatever their catalog's own type, which also makes
                ' s_agregarSoportes look up their supports.
                If obj_row("id_padre") > 0 Then
                    obj_row("item") = samm_logica.Miscelanea.f_str_espacios(3) & obj_row("item")
                    obj_row("id_detalle") = obj_row("id_padre")
                    obj_row("id_tipoCatalogo") = samm_logica.enu_tipoCatalogo.ACTIVIDAD
                End If
            End If

        Next
        ' The copy still has DBNull types for database rows, so the type is resolved again here.
        ' The id=0 test matches only headings, so one heading is added per system and type pair. A
        ' row whose type resolved to 0 matches its system heading and adds none, and child rows
        ' never add one.
        For Each obj_row As DataRow In dtt_copia.Rows
            If obj_row("id_tipoCatalogo").GetType Is GetType(DBNull) Then
                If dtt_encabezado.Select("id=" & obj_row("cat_catalogo_id_subtipocatalogo")).Length = 1 Then
                    obj_row("id_tipoCatalogo") = dtt_encabezado.Select("id=" & obj_row("cat_catalogo_id_subtipocatalogo"))(0)("id_tipocatalogo")
                Else
                    obj_row("id_tipoCatalogo") = 0
                End If
                If p_dtt.Select("id_sistema=" & obj_row("id_sistema") & " and id_tipocatalogo=" & obj_row("id_tipoCatalogo") & " and id=0").Length = 0 Then
                    If obj_row("id_padre") = 0 Then
                        obj_filaNueva = p_dtt.NewRow
                        obj_filaNueva("id") = 0
                        obj_filaNueva("esActividad") = False
                        obj_filaNueva("id_sistema") = obj_row("id_sistema")
                        obj_filaNueva("id_tipoCatalogo") = obj_row("id_tipoCatalogo")
                        ' The heading label is three spaces followed by the enum member name of
                        ' the type, such as REPUESTO.
                        obj_filaNueva("item") = samm_logica.Miscelanea.f_str_espacios(3) & CType(obj_row("id_tipoCatalogo"), samm_logica.enu_tipoCatalogo).ToString
                        obj_filaNueva("esSoporte") = False
                        p_dtt.Rows.Add(obj_filaNueva)
                        p_dtt.AcceptChanges()
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Loads every support record of this tempario's details in one query. Then, for each
    ''' ACTIVIDAD-typed row in a copy of p_dtt, it appends one row per support found for that row's
    ''' id. Each support row copies system, type, orden and id_catalogo from its detail so it sorts
    ''' beside it. It stores the support's own id with esSoporte True and puts the detail id in
    ''' id_padre, which hides btn_editar on selection. duracion goes into cantidadTropicalizada.
    ''' </summary>
    Public Sub s_agregarSoportes(ByRef p_dtt As DataTable)
        Dim dtt_encabezado As DataTable = cat_soporteActividad.f_dttcat_soporteActividades("id_detalletempario in (select id from cat_detalletempario where [id_catalogo.tempario]=" & f_str_idTempario() & ")", "", "", f_str_empresaActual("cat_soporteActividad"))
        Dim obj_filaNueva As DataRow
        Dim dtt_copia As DataTable = p_dtt.Copy
        For Each obj_row As DataRow In dtt_copia.Rows
            If obj_row("id_tipoCatalogo") = samm_logica.enu_tipoCatalogo.ACTIVIDAD Then
                Dim arr_soportes() As DataRow = dtt_encabezado.Select("id_detalleTempario=" & obj_row("id"))
                For Each obj_soporte As DataRow In arr_soportes
                    obj_filaNueva = p_dtt.NewRow
                    obj_filaNueva("esSoporte") = True
                    obj_filaNueva("esActividad") = False
                    obj_filaNueva("id_detalle") = obj_row("id")
                    obj_filaNueva("id") = obj_soporte("id")
                    obj_filaNueva("id_sistema") = obj_row("id_sistema")
                    obj_filaNueva("id_tipoCatalogo") = obj_row("id_tipoCatalogo")
                    obj_filaNueva("item") = samm_logica.Miscelanea.f_str_espacios(9) & obj_soporte("seg_cargo_cargo")
                    obj_filaNueva("cantidadTropicalizada") = obj_soporte("duracion")
                    obj_filaNueva("id_padre") = obj_soporte("id_detalletempario")
                    obj_filaNueva("orden") = obj_row("orden")
                    obj_filaNueva("id_catalogo") = obj_row("id_catalogo")
                    p_dtt.Rows.Add(obj_filaNueva)
                Next

            End If
        Next

    End Sub
    ''' <summary>
    ''' With a selected row, the popup gets "ct|" plus t_str_sel_grilla. Otherwise it gets five
    ''' fields: "ct", id 0, the editar flag, False and parent 0. Example: "ct" 7, no selection,
    ''' called from btnNuevo_Click gives "7|0|False|False|0". Booleans concatenate as "True" or
    ''' "False".
    ''' </summary>
    Public Sub s_editarDetalle(ByVal p_bol_editar As Boolean)
        With popup1
            .a_str_control = "cat/pop_editDetalleTempario.ascx"
            .a_str_titulo = Resources.res_controles.editar & " " & f_str_textoDesdeArchivoRecurso("res_metadata", "cat_detalletempario_detalletempario")
            If grvLista.SelectedIndex > -1 Then
                .a_str_parametro = Request.QueryString("ct") & "|" & t_str_sel_grilla
            Else
                .a_str_parametro = Request.QueryString("ct") & "|0|" & p_bol_editar & "|" & False & "|0"
            End If

            .a_bol_visible = True
        End With
    End Sub
    ''' <summary>
    ''' Collects the ids of ticked non-support rows into "ct|id,id", trimming the trailing comma.
    ''' This is a two-field parameter, unlike the five fields built by s_editarDetalle. Example:
    ''' "ct" 7 with rows 12 and 15 ticked gives "7|12,15". With nothing ticked the popup is not
    ''' opened.
    ''' </summary>
    Public Sub s_editarDetalleMultiple(ByVal p_bol_editar As Boolean)
        Dim obj_row As GridViewRow
        Dim obj_chb As CheckBox
        Dim obj_dtk As DataKey
        Dim str_cadenaSeleccionados As String = ""
        For Each obj_row In grvLista.Rows
            obj_chb = obj_row.FindControl("chb_habilitar")
            obj_dtk = grvLista.DataKeys(obj_row.RowIndex)
            If obj_chb.Checked AndAlso Not CBool(obj_dtk("esSoporte")) Then
                str_cadenaSeleccionados &= obj_dtk("id") & ","
            End If
        Next
        If str_cadenaSeleccionados.Length > 0 Then
            str_cadenaSeleccionados = Request.QueryString("ct") & "|" & str_cadenaSeleccionados.Substring(0, str_cadenaSeleccionados.Length - 1)

            With popup1
                .a_str_control = "cat/pop_editDetalleTempario.ascx"
                .a_str_titulo = Resources.res_controles.editar & " " & f_str_textoDesdeArchivoRecurso("res_metadata", "cat_detalletempario_detalletempario")
                .a_str_parametro = str_cadenaSeleccionados
                .a_bol_visible = True
            End With
        End If

    End Sub

    ''' <summary>
    ''' Writes the grid's textboxes back, skipping heading rows whose id is 0. A support row stores
    ''' txtCantidad as its duracion. A detail stores txtCantidadFabricante as the standard quantity,
    ''' txtCantidad as the adjusted quantity (or the standard one again when that box is hidden),
    ''' and txtOrden as orden. Blank detail boxes become 0. Other text is converted with the current
    ''' culture, so "2,5" is 2.5 where the comma is the decimal separator.
    ''' </summary>
    Public Sub s_guardarGrilla()
        Dim obj_det As cat_detalleTempario
        Dim obj_sop As cat_soporteActividad
        Dim obj_row As GridViewRow
        Dim obj_dtk As DataKey
        For Each obj_row In grvLista.Rows
            obj_dtk = grvLista.DataKeys(obj_row.RowIndex)
            If obj_dtk("esSoporte") AndAlso obj_dtk("id") > 0 Then
                obj_sop = New cat_soporteActividad(obj_dtk("id"), f_int_usuarioActual)
                With obj_sop
                    .a_dbl_duracion = CType(obj_row.FindControl("txtCantidad"), TextBox).Text
                    .f_strActualizar(Nothing)
                End With
            ElseIf obj_dtk("id") > 0 Then
                obj_det = New cat_detalleTempario(obj_dtk("id"), f_int_usuarioActual)
                With obj_det
                    .a_dbl_cantidadEstandar = IIf(CType(obj_row.FindControl("txtCantidadFabricante"), TextBox).Text = "", 0, CType(obj_row.FindControl("txtCantidadFabricante"), TextBox).Text)
                    If CType(obj_row.FindControl("txtCantidad"), TextBox).Visible Then
                        .a_dbl_cantidadTropicalizada = IIf(CType(obj_row.FindControl("txtCantidad"), TextBox).Text = "", 0, CType(obj_row.FindControl("txtCantidad"), TextBox).Text)
                    Else
                        .a_dbl_cantidadTropicalizada = .a_dbl_cantidadEstandar
                    End If
                    .a_int_orden = IIf(CType(obj_row.FindControl("txtOrden"), TextBox).Text = "", 0, CType(obj_row.FindControl("txtOrden"), TextBox).Text)
                    .f_strActualizar(Nothing)
                End With
            End If
        Next
    End Sub

    ''' <summary>
    ''' obj_valSel is late-bound, so any picker chosen in btnAgregar_Click can be passed. Its value
    ''' may hold several comma-separated ids, and each becomes its own detail with the same
    ''' quantity, checklist, system and text, adjusted quantity 0, orden 0 and no parent. lblMensaje
    ''' is overwritten on each pass, so it ends with the last insert's message.
    ''' </summary>
    Public Sub s_insertarDetalleTempario(ByVal obj_valSel As Object)
        Dim str_idCatalogo As String = obj_valSel.ValorSeleccionado.ToString
        Dim arr_catalogos As Array = str_idCatalogo.Split(",")
        For int_cont As Integer = 0 To arr_catalogos.Length - 1
            Dim obj_detalletempario As New cat_detalleTempario(f_int_usuarioActual)
            With obj_detalletempario
                .a_dbl_cantidadEstandar = txtCantidad.Text
                .a_dbl_cantidadTropicalizada = 0.0
                .a_int_id_catalogo_tempario = Request.QueryString("ct")
                ' IIf stores 0 when no checklist or system is chosen.
                .a_int_id_pruebaCheckList = IIf(bus_pruebaCheckList.ValorSeleccionado > 0, bus_pruebaCheckList.ValorSeleccionado, 0)

                .a_int_id_Sistema = IIf(bus_sistema.ValorSeleccionado > 0, bus_sistema.ValorSeleccionado, 0)
                .a_int_id_catalogo = arr_catalogos(int_cont)
                .a_str_detalleTempario = bus_catalogo.TextoSeleccionado
                .a_int_orden = 0
                .a_int_id_detalleTempario_padre = 0
                ' An empty message means the insert succeeded. The new id is then linked to
                ' equipment versions and the grid is rebound, once per inserted id.
                lblMensaje.Text = .f_strInsertar(f_str_licencia(True), f_str_empresaActual("cat_catalogo.tempario"), Nothing)
                If lblMensaje.Text = "" Then
                    Call s_agregarVersiones(.a_int_id)
                    s_bindTodo()
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Links a new detail to every version of every equipment catalog tied to this tempario.
    ''' Equipment ids are read first, then each one's versions, with one insert per version.
    ''' Example: two equipment items with 3 and 1 versions give 4 links. Messages returned by these
    ''' inserts are not shown.
    ''' </summary>
    Public Sub s_agregarVersiones(ByVal p_int_idDetalleTempario As Integer)
        Dim dtt_equipos As DataTable = cat_catalogo_equipo_catalogo_tempario.f_dttcat_catalogo_equipo_catalogo_temparios("[id_catalogo.tempario]=" & f_str_idTempario(), "", "[id_catalogo.equipo] as id", f_str_empresaActual("cat_catalogo.tempario"))
        For Each Row_equipo As DataRow In dtt_equipos.Rows
            Dim dtt_versionvehiculos As DataTable = cat_versionEquipo.f_dttcat_versionEquipos("[id_catalogo.equipo]=" & Row_equipo("id"), "", "id", f_str_empresaActual("cat_versionEquipo"))
            For Each Row_version As DataRow In dtt_versionvehiculos.Rows
                Dim Obj_versionEquipo As New cat_versionEquipo_detalleTempario(f_int_usuarioActual)
                Obj_versionEquipo.a_int_id_detalleTempario = p_int_idDetalleTempario
                Obj_versionEquipo.a_int_id_versionEquipo = Row_version("id")
                Obj_versionEquipo.f_strInsertar(f_str_licencia(True), f_str_empresaActual("cat_versionEquipo_detalleTempario"), Nothing)
            Next

        Next
    End Sub

    ''' <summary>
    ''' Picking a family clears bus_catalogo and rebuilds its filter. With a type also chosen, it
    ''' keeps items of that type's subtypes in that family, leaving out repuestos listed as active
    ''' with vigente 0. With only a family, it filters by id_familia; with no family, there is no
    ''' filter. The first part of bus_tipoCatalogo_seleccionar builds the same filter.
    ''' </summary>
    Protected Sub bus_familia_seleccionar(ByVal sender As Object, ByVal e As System.EventArgs) Handles bus_familia.seleccionar
        bus_catalogo.a_str_filtroTemporal = ""
        bus_catalogo.TextoSeleccionado = ""
        bus_catalogo.ValorSeleccionado = Nothing
        If bus_familia.ValorSeleccionado > 0 Then
            If bus_tipoCatalogo.ValorSeleccionado > 0 Then
                bus_catalogo.a_str_filtroTemporal = "id_subtipocatalogo in (select id from cat_subtipocatalogo where active = 1 and id_tipoCatalogo=" & bus_tipoCatalogo.ValorSeleccionado & ") and id not in (select id from [cat_catalogo.repuesto] where active=1 and vigente =0) and id_familia=" & bus_familia.ValorSeleccionado
            Else
                bus_catalogo.a_str_filtroTemporal = "id_familia=" & bus_familia.ValorSeleccionado
            End If
        Else
            bus_catalogo.a_str_filtroTemporal = ""
        End If
        bus_catalogo.s_enlazar()
    End Sub
    'Un documento  de alquiler se identifica por ser mantenimiento u operacional  y estar ligado a los eventos de 
    'salida o recibimiento de alquiler
    Private Function f_int_esAlquilerelDocumentoPadre() As Integer
        ' Loads the current document and the document it names as parent. The parent's id is
        ' returned only when that parent exists and is EQUIPO_ALQUILER, and the current document
        ' is MANTENIMIENTO or OPERACIONAL. Otherwise it returns 0, which the caller reads as no
        ' rental filter.
        Dim obj_doc As New doc_documento(a_int_idDocumento, True)
        Dim obj_docPadre As New doc_documento(obj_doc.a_int_id_documento, True)
        If obj_docPadre.a_int_id > 0 AndAlso obj_docPadre.a_int_id_tipodocumento _
            = samm_logica.enu_tipodocumento.EQUIPO_ALQUILER And (obj_doc.a_int_id_tipodocumento = samm_logica.enu_tipodocumento.MANTENIMIENTO _
            Or obj_doc.a_int_id_tipodocumento = samm_logica.enu_tipodocumento.OPERACIONAL) Then
            Return obj_docPadre.a_int_id
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Resets bus_catalogo and rebuilds the type and family filter as bus_familia_seleccionar does.
    ''' It then shows the single picker matching the chosen type, adjusts filters, and rebinds
    ''' bus_catalogo at the end. For ACTIVIDAD, OTRO, REPUESTO and any other type, bus_catalogo's
    ''' filter is replaced by the rental filter. EQUIPO and PRODUCTO keep the type filter and add
    ''' their own family clause.
    ''' </summary>
    Protected Sub bus_tipoCatalogo_seleccionar(ByVal sender As Object, ByVal e As System.EventArgs) Handles bus_tipoCatalogo.seleccionar

        bus_catalogo.a_str_filtroTemporal = ""
        bus_catalogo.TextoSeleccionado = ""
        bus_catalogo.ValorSeleccionado = Nothing
        If bus_tipoCatalogo.ValorSeleccionado > 0 Then
            If bus_familia.ValorSeleccionado > 0 Then
                bus_catalogo.a_str_filtroTemporal = "id_subtipocatalogo in (select id from cat_subtipocatalogo where active = 1 and id_tipoCatalogo=" & bus_tipoCatalogo.ValorSeleccionado & ") and id not in (select id from [cat_catalogo.repuesto] where active=1 and vigente =0) and id_familia=" & bus_familia.ValorSeleccionado
            Else
                bus_catalogo.a_str_filtroTemporal = "id_subtipocatalogo in (select id from cat_subtipocatalogo where active = 1 and id_tipoCatalogo=" & bus_tipoCatalogo.ValorSeleccionado & ") and id not in (select id from [cat_catalogo.repuesto] where active=1 and vigente =0)"
            End If
        Else
            bus_catalogo.a_str_filtroTemporal = ""
        End If
        'Valida si se es un documento de alquiler de equipos para buscar solo los equipos que
        'se han seleccionado en el detalle del documento
        Dim int_doc_id As Integer
        Dim str_filtroEquiposAlquilados As String = "" 'Filtro que se sebe cumplir para buscar equipos alquilados
        Dim str_filtroCatalogo As String = ""
        int_doc_id = f_int_esAlquilerelDocumentoPadre()

        Dim str_filtroActividad As String = ""
        ' The rental filter limits items to the catalog ids in the active rental detail lines of
        ' that parent document, and stays empty otherwise.
        If int_doc_id > 0 Then  'Si es un documento de alquiler lo filtra con su detalle
            str_filtroEquiposAlquilados = "id in (select id_catalogo from equ_detallealquiler where active=1 and id_catalogo>0 and [id_documento.alquiler]=" & int_doc_id & " )"
        End If
        ' A filter naming cat_catalogo_equipo_id_subtipoCatalogo is cleared before the per-type
        ' branches run.
        If bus_catalogo.a_str_filtroTemporal IsNot Nothing AndAlso bus_catalogo.a_str_filtroTemporal.Contains("cat_catalogo_equipo_id_subtipoCatalogo") Then
            bus_catalogo.a_str_filtroTemporal = ""
        End If
        Select Case CInt(bus_tipoCatalogo.ValorSeleccionado)
            ' In this branch the family clause goes to bus_catalogo_actividad's filter, and only
            ' when a rental filter was set.
            Case samm_logica.enu_tipoCatalogo.ACTIVIDAD
                bus_catalogo.Visible = False
                bus_catalogo_actividad.Visible = True
                bus_catalogo_equipo.Visible = False
                bus_catalogo_otro.Visible = False
                bus_catalogo_producto.Visible = False
                bus_catalogo_repuesto.Visible = False
                bus_tempario.Visible = False
                bus_familia.Visible = True
                lbl_familia.Visible = True
                bus_catalogo.a_str_filtroTemporal = str_filtroEquiposAlquilados
                If bus_catalogo.a_str_filtroTemporal = "" Then
                    bus_catalogo.a_str_filtroTemporal &= str_filtroCatalogo
                Else
                    If bus_familia.ValorSeleccionado > 0 Then
                        str_filtroActividad = "cat_catalogo_actividad_id_familia="
                        bus_catalogo_actividad.a_str_filtroTemporal &= str_filtroActividad & bus_familia.ValorSeleccionado
                    End If
                End If
            Case samm_logica.enu_tipoCatalogo.EQUIPO
                bus_catalogo.Visible = False
                bus_catalogo_actividad.Visible = False
                bus_catalogo_equipo.Visible = True
                bus_catalogo_otro.Visible = False
                bus_catalogo_producto.Visible = False
                bus_catalogo_repuesto.Visible = False
                bus_tempario.Visible = False
                bus_familia.Visible = True
                lbl_familia.Visible = True
                ' EQUIPO keeps the type filter built above, so with a family chosen the equipo
                ' family clause is appended after " and ".
                If bus_catalogo.a_str_filtroTemporal = "" Then
                    bus_catalogo.a_str_filtroTemporal &= str_filtroCatalogo
                Else
                    If bus_familia.ValorSeleccionado > 0 Then
                        str_filtroActividad = " and cat_catalogo_equipo_id_familia="
                        bus_catalogo.a_str_filtroTemporal &= str_filtroActividad & bus_familia.ValorSeleccionado
                    End If
                End If
            Case samm_logica.enu_tipoCatalogo.OTRO
                bus_catalogo.Visible = False
                bus_catalogo_actividad.Visible = False
                bus_catalogo_equipo.Visible = False
                bus_catalogo_otro.Visible = True
                bus_catalogo_producto.Visible = False
                bus_catalogo_repuesto.Visible = False
                bus_tempario.Visible = False
                bus_familia.Visible = True
                lbl_familia.Visible = True
                bus_catalogo.a_str_filtroTemporal = str_filtroEquiposAlquilados
                If bus_catalogo.a_str_filtroTemporal = "" Then
                    bus_catalogo.a_str_filtroTemporal &= str_filtroCatalogo
                Else
                    If bus_familia.ValorSeleccionado > 0 Then
                        str_filtroActividad = "cat_catalogo_otro_id_familia="
                        bus_catalogo.a_str_filtroTemporal &= str_filtroActividad & bus_familia.ValorSeleccionado
                    End If
                End If
            Case samm_logica.enu_tipoCatalogo.PRODUCTO
                bus_catalogo.Visible = False
                bus_catalogo_actividad.Visible = False
                bus_catalogo_equipo.Visible = False
                bus_catalogo_otro.Visible = False
                bus_catalogo_producto.Visible = True
                bus_catalogo_repuesto.Visible = False
                bus_tempario.Visible = False
                bus_familia.Visible = True
                lbl_familia.Visible = True
                If bus_catalogo.a_str_filtroTemporal = "" Then
                    bus_catalogo.a_str_filtroTemporal &= str_filtroCatalogo
                Else
                    If bus_familia.ValorSeleccionado > 0 Then
                        str_filtroActividad = " and cat_catalogo_producto_id_familia="
                        bus_catalogo.a_str_filtroTemporal &= str_filtroActividad & bus_familia.ValorSeleccionado
                    End If
                End If
            Case samm_logica.enu_tipoCatalogo.REPUESTO
                bus_catalogo.Visible = False
                bus_catalogo_actividad.Visible = False
                bus_catalogo_equipo.Visible = False
                bus_catalogo_otro.Visible = False
                bus_catalogo_producto.Visible = False
                bus_catalogo_repuesto.Visible = True
                bus_tempario.Visible = False
                bus_familia.Visible = True
                lbl_familia.Visible = True
                bus_catalogo.a_str_filtroTemporal = str_filtroEquiposAlquilados
                If bus_catalogo.a_str_filtroTemporal = "" Then
                    bus_catalogo.a_str_filtroTemporal &= str_filtroCatalogo
                Else
                    If bus_familia.ValorSeleccionado > 0 Then
                        str_filtroActividad = "cat_catalogo_repuesto_id_familia="
                        bus_catalogo.a_str_filtroTemporal &= str_filtroActividad & bus_familia.ValorSeleccionado
                    End If
                End If
            ' DOCUMENTO hides the family picker and shows bus_tempario, filtered to temparios not
            ' already attached to an active item of document a_int_idDocumento.
            Case samm_logica.enu_tipoCatalogo.DOCUMENTO
                bus_catalogo.Visible = False
                bus_catalogo_actividad.Visible = False
                bus_catalogo_equipo.Visible = False
                bus_catalogo_otro.Visible = False
                bus_catalogo_producto.Visible = False
                bus_catalogo_repuesto.Visible = False
                bus_tempario.Visible = True
                bus_familia.Visible = False
                lbl_familia.Visible = False
                bus_catalogo.s_enlazar()
                bus_tempario.a_str_filtroTemporal = "id not in (SELECT [id_catalogo.tempario] FROM [doc_documento_catalogo.tempario]  inner join [doc_itemDocumento] on [doc_itemDocumento].active=1 and [doc_documento_catalogo.tempario] .[id_itemDocumento]=[doc_itemDocumento].[id] where  [doc_documento_catalogo.tempario].active=1 and  [doc_documento_catalogo.tempario].[id_documento]=" & a_int_idDocumento & ")"
                bus_tempario.s_enlazar()

            ' Any other type, including no type, uses the general bus_catalogo picker. This branch
            ' leaves bus_tempario and lbl_familia as they were.
            Case Else
                bus_catalogo.a_str_filtroTemporal = str_filtroEquiposAlquilados
                If bus_catalogo.a_str_filtroTemporal = "" Then
                    bus_catalogo.a_str_filtroTemporal &= str_filtroCatalogo
                Else
                    If bus_familia.ValorSeleccionado > 0 Then
                        str_filtroActividad = "id_familia="
                        bus_catalogo.a_str_filtroTemporal &= str_filtroActividad & bus_familia.ValorSeleccionado
                    End If
                End If
                bus_catalogo.Visible = True
                bus_catalogo_actividad.Visible = False
                bus_catalogo_equipo.Visible = False
                bus_catalogo_otro.Visible = False
                bus_catalogo_producto.Visible = False
                bus_catalogo_repuesto.Visible = False
                bus_familia.Visible = True
        End Select
        ' bus_catalogo is rebound here in every branch, DOCUMENTO included, once its filter is
        ' final.
        bus_catalogo.s_enlazar()
    End Sub

    ''' <summary>
    ''' Shows or hides the add-item panel.
    ''' </summary>
    Protected Sub lnkTipoCatalogo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        tbl_agregarCatalogo.Visible = Not (tbl_agregarCatalogo.Visible)
    End Sub

    ''' <summary>
    ''' Chooses the picker that holds the selection, using the same type mapping that
    ''' bus_tipoCatalogo_seleccionar uses for visibility; type REPUESTO reads bus_catalogo_repuesto.
    ''' CStr turns an unset selection into "", and then nothing happens. Otherwise
    ''' Catalogo.f_bln_elementoEnCatalogo checks, with the system and "ct", whether the item is
    ''' already present. The item is inserted only if it is not; if it is, the elementoEnTempario
    ''' message is shown.
    ''' </summary>
    Protected Sub btnAgregar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Dim objSeleccionado As Object = bus_tipoCatalogo
        Select Case CInt(objSeleccionado.valorseleccionado)
            Case samm_logica.enu_tipoCatalogo.ACTIVIDAD
                objSeleccionado = bus_catalogo_actividad
            Case samm_logica.enu_tipoCatalogo.EQUIPO
                objSeleccionado = bus_catalogo_equipo
            Case samm_logica.enu_tipoCatalogo.OTRO
                objSeleccionado = bus_catalogo_otro
            Case samm_logica.enu_tipoCatalogo.PRODUCTO
                objSeleccionado = bus_catalogo_producto
            Case samm_logica.enu_tipoCatalogo.REPUESTO
                objSeleccionado = bus_catalogo_repuesto
            Case samm_logica.enu_tipoCatalogo.DOCUMENTO
                objSeleccionado = bus_tempario
            Case Else
                objSeleccionado = bus_catalogo
        End Select
        If CStr(objSeleccionado.ValorSeleccionado) <> "" Then 'Si se ha seleccionado un elemento del catalogo
            'Si el valor seleccionado no esta en el catalogo
            If Not Catalogo.f_bln_elementoEnCatalogo(objSeleccionado.ValorSeleccionado, bus_sistema.ValorSeleccionado, Request.QueryString("ct")) Then
                s_insertarDetalleTempario(objSeleccionado)
            Else
                lblMensaje.Text = f_str_textoDesdeArchivoRecurso("res_etiquetas_cat", "elementoEnTempario")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the chosen checklist for the tempario as soon as it is picked, without waiting for
    ''' btnAgregar. s_inicializarControles preselects this picker from the first detail row's
    ''' id_pruebaCheckList. Without "ct" nothing is saved.
    ''' </summary>
    Protected Sub bus_pruebaCheckList_seleccionar(ByVal sender As Object, ByVal e As System.EventArgs) Handles bus_pruebaCheckList.seleccionar
        If Request.QueryString("ct") <> "" Then
            cat_detalleTempario.f_str_asignarPruebaChecklist(Request.QueryString("ct"), bus_pruebaCheckList.ValorSeleccionado, f_str_empresaActual, f_int_usuarioActual)
        End If
    End Sub

End Class
