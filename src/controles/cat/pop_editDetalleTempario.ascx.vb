Imports System.Globalization
Imports System.Web.UI.HtmlControls
Imports capadatos.samm_datos
Imports samm_logica

Namespace Global.samm_controles
    'Contenido del popup del detalle del tempario. Parámetro:
    '  "ct|id1,id2,..."             edita cantidades, orden y sistema de esos detalles
    '  "ct|id|editar|esSoporte|id_padre"  agrega bajo el detalle id un soporte (si es una actividad) o una actividad hija
    '  "ct|0|False|False|0"         agrega un detalle al primer nivel
    Public Class controles_cat_pop_editDetalleTempario
        Inherits UserControl

        Protected WithEvents lbl_detalle As Label
        Protected WithEvents grv_detalles As GridView
        Protected WithEvents tbl_agregar As HtmlTable
        Protected WithEvents tr_catalogo As HtmlTableRow
        Protected WithEvents tr_actividad As HtmlTableRow
        Protected WithEvents tr_cargo As HtmlTableRow
        Protected WithEvents tr_sistema As HtmlTableRow
        Protected WithEvents bus_catalogo As controles_busquedaAvanzada
        Protected WithEvents bus_actividad As controles_busquedaAvanzada
        Protected WithEvents bus_cargo As controles_busquedaAvanzada
        Protected WithEvents bus_sistema As controles_busquedaAvanzada
        Protected WithEvents lbl_cantidad As Label
        Protected WithEvents txt_cantidad As TextBox

        Public Property a_str_parametro() As String
            Get
                ' Kept in ViewState so f_str_guardar, on a later postback, sees the same mode and
                ' ids as s_enlazar.
                Return CStr(ViewState("a_str_parametro"))
            End Get
            Set(ByVal value As String)
                ViewState("a_str_parametro") = value
            End Set
        End Property

        Private ReadOnly Property web() As samm_web.FormularioASPX
            Get
                ' The hosting page must derive from samm_web.FormularioASPX, otherwise this cast
                ' throws.
                Return CType(Page, samm_web.FormularioASPX)
            End Get
        End Property

        Private Function f_arr_parametro() As String()
            ' A missing parameter splits into one empty part, and CInt on it makes
            ' f_int_idTempario fail.
            Return If(a_str_parametro, "").Split("|"c)
        End Function

        Private Function f_int_idTempario() As Integer
            Return CInt(f_arr_parametro()(0))
        End Function

        'Detalle bajo el que se agrega (0 = primer nivel); con un soporte seleccionado, su actividad
        Private Function f_int_idDetalle() As Integer
            Dim r_arr_parametro() As String = f_arr_parametro()
            ' '12|40|True|True|33' has five parts with part 3 True, so it gives 33;
            ' '12|40|True|False|0' gives 40; the two-part edit form gives 0.
            If r_arr_parametro.Length < 5 Then Return 0
            If CBool(r_arr_parametro(3)) Then Return CInt(r_arr_parametro(4))
            Return CInt(r_arr_parametro(1))
        End Function

        'Ids de los detalles a editar, validados como enteros
        Private Function f_str_idsEditar() As String
            Dim r_lst_ids As New List(Of String)
            For Each r_str_id As String In f_arr_parametro()(1).Split(","c)
                ' '12|3,4' gives '3,4'; a part such as '3a' throws FormatException before any SQL
                ' is built.
                r_lst_ids.Add(Integer.Parse(r_str_id, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture))
            Next
            Return String.Join(",", r_lst_ids)
        End Function

        'editar, nuevo, soporte (el detalle es una actividad) o actividad (actividad hija)
        Private Function f_str_modo() As String
            ' Exactly two parts means editing; three or four parts give an idDetalle of 0 and so
            ' the nuevo mode.
            If f_arr_parametro().Length = 2 Then Return "editar"
            Dim r_int_idDetalle As Integer = f_int_idDetalle()
            If r_int_idDetalle = 0 Then Return "nuevo"
            ' Finds the catalog type of the detail's item through cat_catalogo and
            ' cat_subtipoCatalogo; no row or a NULL falls through to actividad.
            Dim r_obj_tipo As Object = samm_base.f_obj_escalar("select s.id_tipoCatalogo from cat_detalleTempario d inner join cat_catalogo c on c.id = d.id_catalogo inner join cat_subtipoCatalogo s on s.id = c.id_subtipoCatalogo where d.id = @p0", r_int_idDetalle)
            If r_obj_tipo IsNot Nothing AndAlso Not IsDBNull(r_obj_tipo) AndAlso CInt(r_obj_tipo) = enu_tipoCatalogo.ACTIVIDAD Then Return "soporte"
            Return "actividad"
        End Function

        Public Sub s_enlazar()
            Dim r_str_modo As String = f_str_modo()
            ' Only the grid shows for editar and only the add table otherwise; within it, the
            ' catalog and system rows show for nuevo, the activity row for actividad and the cargo
            ' row for soporte.
            grv_detalles.Visible = (r_str_modo = "editar")
            tbl_agregar.Visible = (r_str_modo <> "editar")
            tr_catalogo.Visible = (r_str_modo = "nuevo")
            tr_sistema.Visible = (r_str_modo = "nuevo")
            tr_actividad.Visible = (r_str_modo = "actividad")
            tr_cargo.Visible = (r_str_modo = "soporte")
            lbl_cantidad.Text = If(r_str_modo = "soporte", "Duración", "Cantidad")
            txt_cantidad.Text = ""
            lbl_detalle.Text = ""
            Select Case r_str_modo
                Case "editar"
                    ' The tempario id and the parsed ids are integers joined into the filter; the
                    ' company list comes from the page for cat_catalogo.tempario.
                    grv_detalles.DataSource = cat_detalleTempario.f_dttcat_detalleTemparios("[id_catalogo.tempario] = " & f_int_idTempario() & " and id in (" & f_str_idsEditar() & ")", "id", "id, cat_catalogo_catalogo as item, cantidadEstandar, cantidadTropicalizada, orden, id_sistema", web.f_str_empresaActual("cat_catalogo.tempario"))
                    grv_detalles.DataBind()
                Case "nuevo"
                    bus_catalogo.s_enlazar()
                    bus_sistema.s_enlazar()
                Case Else
                    ' In soporte and actividad modes this loads the detail being added under, to
                    ' show its item name.
                    Dim r_obj_detalle As New cat_detalleTempario(f_int_idDetalle(), web.f_int_usuarioActual)
                    lbl_detalle.Text = CStr(samm_base.f_obj_escalar("select catalogo from cat_catalogo where id = @p0", r_obj_detalle.a_int_id_catalogo))
                    If r_str_modo = "soporte" Then
                        bus_cargo.s_enlazar()
                    Else
                        bus_actividad.s_enlazar()
                    End If
            End Select
        End Sub

        Protected Sub grv_detalles_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles grv_detalles.RowDataBound
            If e.Row.RowType = DataControlRowType.DataRow Then
                ' Each row has its own list, filled before the stored system is selected; a NULL
                ' id_sistema leaves the blank item.
                Dim r_bus_sistema As controles_busquedaAvanzada = CType(e.Row.FindControl("bus_sistemaFila"), controles_busquedaAvanzada)
                r_bus_sistema.s_enlazar()
                If Not IsDBNull(e.Row.DataItem("id_sistema")) Then
                    r_bus_sistema.ValorSeleccionado = CInt(e.Row.DataItem("id_sistema"))
                End If
            End If
        End Sub

        Private Shared Function f_bln_leerNumero(ByVal p_str_texto As String, ByRef p_dbl_valor As Double) As Boolean
            ' Blank text counts as 0 and as valid; parsing uses the current culture, so the
            ' decimal separator depends on it.
            If p_str_texto.Trim = "" Then
                p_dbl_valor = 0
                Return True
            End If
            Return Double.TryParse(p_str_texto, NumberStyles.Number, CultureInfo.CurrentCulture, p_dbl_valor)
        End Function

        '"" = guardado; si no, el texto del error
        Public Function f_str_guardar() As String
            Dim r_str_modo As String = f_str_modo()
            Dim r_dbl_cantidad As Double
            Dim r_dbl_tropicalizada As Double
            Dim r_dbl_orden As Double
            Dim r_str_error As String
            If r_str_modo = "editar" Then
                'Primero valida todas las filas; guarda solo si todas son válidas
                For Each r_bln_guardar As Boolean In {False, True}
                    For Each r_row As GridViewRow In grv_detalles.Rows
                        If Not f_bln_leerNumero(CType(r_row.FindControl("txt_cantidadEstandar"), TextBox).Text, r_dbl_cantidad) _
                            OrElse Not f_bln_leerNumero(CType(r_row.FindControl("txt_cantidadTropicalizada"), TextBox).Text, r_dbl_tropicalizada) _
                            OrElse Not f_bln_leerNumero(CType(r_row.FindControl("txt_orden"), TextBox).Text, r_dbl_orden) Then
                            Return "Número no válido: " & CType(r_row.FindControl("lbl_item"), Label).Text
                        End If
                        If Not r_bln_guardar Then Continue For
                        ' Loading the whole row first keeps the columns not edited here, because
                        ' f_strActualizar writes every field of f_arr_campos.
                        Dim r_obj_detalle As New cat_detalleTempario(CInt(grv_detalles.DataKeys(r_row.RowIndex)("id")), web.f_int_usuarioActual)
                        r_obj_detalle.a_dbl_cantidadEstandar = r_dbl_cantidad
                        r_obj_detalle.a_dbl_cantidadTropicalizada = r_dbl_tropicalizada
                        ' CInt rounds half to even, so 2.5 gives 2 and 3.5 gives 4.
                        r_obj_detalle.a_int_orden = CInt(r_dbl_orden)
                        ' Nothing from a blank selection becomes 0 when assigned to the Integer
                        ' field.
                        r_obj_detalle.a_int_id_Sistema = CType(r_row.FindControl("bus_sistemaFila"), controles_busquedaAvanzada).ValorSeleccionado
                        r_str_error = r_obj_detalle.f_strActualizar(Nothing)
                        If r_str_error <> "" Then Return r_str_error
                    Next
                Next
                Return ""
            End If

            ' Unlike the grid values, the single amount may not be blank.
            If txt_cantidad.Text.Trim = "" OrElse Not f_bln_leerNumero(txt_cantidad.Text, r_dbl_cantidad) Then
                Return lbl_cantidad.Text & ": valor requerido"
            End If
            Dim r_str_empresa As String = web.f_str_empresaActual("cat_catalogo.tempario")
            Select Case r_str_modo
                Case "soporte"
                    ' ValorSeleccionado is Nothing for the blank item, and the Object comparison
                    ' treats it as 0, so no selection is rejected here too.
                    If bus_cargo.ValorSeleccionado <= 0 Then Return "Seleccione el cargo"
                    Dim r_obj_soporte As New cat_soporteActividad(web.f_int_usuarioActual)
                    ' In soporte mode this is the activity detail that was chosen, so the support
                    ' row attaches to it.
                    r_obj_soporte.a_int_id_detalleTempario = f_int_idDetalle()
                    r_obj_soporte.a_int_id_cargo = bus_cargo.ValorSeleccionado
                    r_obj_soporte.a_dbl_duracion = r_dbl_cantidad
                    Return r_obj_soporte.f_strInsertar(web.f_str_licencia(True), r_str_empresa, Nothing)
                Case "actividad"
                    If bus_actividad.ValorSeleccionado <= 0 Then Return "Seleccione la actividad"
                    ' The child copies the tempario, system and checklist test from the parent
                    ' detail and points at it through id_detalleTempario_padre.
                    Dim r_obj_padre As New cat_detalleTempario(f_int_idDetalle(), web.f_int_usuarioActual)
                    Dim r_obj_detalle As New cat_detalleTempario(web.f_int_usuarioActual)
                    r_obj_detalle.a_int_id_catalogo_tempario = r_obj_padre.a_int_id_catalogo_tempario
                    r_obj_detalle.a_int_id_catalogo = bus_actividad.ValorSeleccionado
                    r_obj_detalle.a_int_id_Sistema = r_obj_padre.a_int_id_Sistema
                    r_obj_detalle.a_dbl_cantidadEstandar = r_dbl_cantidad
                    r_obj_detalle.a_dbl_cantidadTropicalizada = 0
                    r_obj_detalle.a_int_orden = 0
                    r_obj_detalle.a_int_id_detalleTempario_padre = r_obj_padre.a_int_id
                    r_obj_detalle.a_int_id_pruebaCheckList = r_obj_padre.a_int_id_pruebaCheckList
                    r_obj_detalle.a_str_detalleTempario = bus_actividad.TextoSeleccionado
                    Return r_obj_detalle.f_strInsertar(web.f_str_licencia(True), r_str_empresa, Nothing)
                Case Else
                    If bus_catalogo.ValorSeleccionado <= 0 Then Return "Seleccione el elemento del catálogo"
                    ' When this check returns True, the text under key elementoEnTempario in
                    ' res_etiquetas_cat is returned and nothing is inserted.
                    If Catalogo.f_bln_elementoEnCatalogo(CStr(bus_catalogo.ValorSeleccionado), bus_sistema.ValorSeleccionado, f_int_idTempario()) Then
                        Return web.f_str_textoDesdeArchivoRecurso("res_etiquetas_cat", "elementoEnTempario")
                    End If
                    Dim r_obj_detalle As New cat_detalleTempario(web.f_int_usuarioActual)
                    r_obj_detalle.a_int_id_catalogo_tempario = f_int_idTempario()
                    r_obj_detalle.a_int_id_catalogo = bus_catalogo.ValorSeleccionado
                    r_obj_detalle.a_int_id_Sistema = bus_sistema.ValorSeleccionado
                    r_obj_detalle.a_dbl_cantidadEstandar = r_dbl_cantidad
                    r_obj_detalle.a_dbl_cantidadTropicalizada = 0
                    r_obj_detalle.a_int_orden = 0
                    r_obj_detalle.a_int_id_detalleTempario_padre = 0
                    ' A new top-level detail takes the checklist test of the lowest-id active
                    ' detail of the tempario, or 0 when there is none.
                    Dim r_obj_prueba As Object = samm_base.f_obj_escalar("select id_pruebaCheckList from cat_detalleTempario where active = 1 and [id_catalogo.tempario] = @p0 order by id limit 1", f_int_idTempario())
                    r_obj_detalle.a_int_id_pruebaCheckList = If(r_obj_prueba Is Nothing OrElse IsDBNull(r_obj_prueba), 0, CInt(r_obj_prueba))
                    r_obj_detalle.a_str_detalleTempario = bus_catalogo.TextoSeleccionado
                    r_str_error = r_obj_detalle.f_strInsertar(web.f_str_licencia(True), r_str_empresa, Nothing)
                    ' Versions are added only after a successful insert and only on the
                    ' forms_cat_detalleTempario page, using the id that f_strInsertar stored in
                    ' a_int_id.
                    If r_str_error = "" AndAlso TypeOf Page Is samm_web.forms_cat_detalleTempario Then
                        CType(Page, samm_web.forms_cat_detalleTempario).s_agregarVersiones(r_obj_detalle.a_int_id)
                    End If
                    Return r_str_error
            End Select
        End Function
    End Class
End Namespace
