Imports capadatos.samm_datos

Namespace Global.samm_controles

    ' formulario del catalogo de equipos: los layouts formsV y formsH comparten esta clase
    Public Class controles_formsV_frm_cat_catalogo_equipo
        Inherits Global.samm_web.formularioASCX

#Region "Declaraciones"
        Protected WithEvents txtCatalogo As TextBox
        Protected WithEvents rfvCatalogo As RequiredFieldValidator
        Protected WithEvents txtCodigo As TextBox
        Protected WithEvents bus_subtipo As Global.samm_controles.controles_busquedaAvanzada
        Protected WithEvents bus_familia As Global.samm_controles.controles_busquedaAvanzada
        Protected WithEvents btnGuardar As Button
        Protected WithEvents lblMensaje As Label

        ' valores de busqueda de esta peticion, para devolverlos al formulario si la busqueda selecciona un registro
        Private m_arr_busqueda() As Object
        ' mientras la pagina actualiza la grilla despues de guardar
        Private m_bln_guardando As Boolean
#End Region

#Region "Page events"
        ''' <summary>
        ''' Runs after every event of the request, so the button's visibility reflects the final
        ''' state left by btnGuardar_Click or s_enlazar; in lista or any state not listed, the
        ''' button stays hidden.
        ''' </summary>
        Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
            Select Case a_enu_estadoFormulario
                Case Global.samm_web.enu_estadoFormulario.nuevo, Global.samm_web.enu_estadoFormulario.duplicar
                    btnGuardar.Visible = a_bln_puedeCrear
                Case Global.samm_web.enu_estadoFormulario.editar
                    btnGuardar.Visible = a_bln_puedeEditar
                Case Else
                    btnGuardar.Visible = False
            End Select
        End Sub
#End Region

#Region "Custom events"
        ''' <summary>
        ''' Saves the form. Nuevo and duplicar insert a new record, editar updates the selected one,
        ''' and any other state does nothing. A non-empty string from the data layer is shown in
        ''' lblMensaje, and the form state is left unchanged.
        ''' </summary>
        Protected Sub btnGuardar_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim r_obj_catalogo As cat_catalogo_equipo
            Dim r_str_error As String
            Dim r_frm_pagina As Global.samm_web.FormularioASPX = CType(Page, Global.samm_web.FormularioASPX)

            ' Repeats the required-field check on the server with the validator's own message, so
            ' a blank or whitespace-only name never reaches the data layer.
            If txtCatalogo.Text.Trim() = "" Then
                lblMensaje.Text = rfvCatalogo.ErrorMessage
                Return
            End If

            Select Case a_enu_estadoFormulario
                Case Global.samm_web.enu_estadoFormulario.nuevo, Global.samm_web.enu_estadoFormulario.duplicar
                    ' Permission is checked again here, independently of the button visibility set
                    ' in Page_PreRender.
                    If Not a_bln_puedeCrear Then Return
                    ' Duplicar builds a new object too, so it inserts a separate record and does
                    ' not overwrite the one it was copied from.
                    r_obj_catalogo = New cat_catalogo_equipo(r_frm_pagina.f_int_usuarioActual())
                    s_asignarCampos(r_obj_catalogo)
                    r_str_error = r_obj_catalogo.f_strInsertar(r_frm_pagina.f_str_licencia(True), r_frm_pagina.f_str_empresaActual(), Nothing)
                Case Global.samm_web.enu_estadoFormulario.editar
                    ' An id of zero or less means no record is selected, so there is nothing to
                    ' update.
                    If Not a_bln_puedeEditar OrElse a_int_idRegistroSeleccionado <= 0 Then Return
                    ' Built from the selected id so that f_strActualizar targets that record;
                    ' s_asignarCampos then overwrites its four editable fields.
                    r_obj_catalogo = New cat_catalogo_equipo(a_int_idRegistroSeleccionado, r_frm_pagina.f_int_usuarioActual())
                    s_asignarCampos(r_obj_catalogo)
                    r_str_error = r_obj_catalogo.f_strActualizar(Nothing)
                Case Else
                    Return
            End Select

            ' An empty string means success; anything else is an error message.
            If r_str_error <> "" Then
                lblMensaje.Text = r_str_error
                Return
            End If

            ' Taking the id from the saved object lets the grid refresh select a record just
            ' inserted.
            a_int_idRegistroSeleccionado = r_obj_catalogo.a_int_id
            ' la pagina selecciona el registro guardado; en estado nuevo no elige la unica fila de un filtro anterior
            m_bln_guardando = True
            a_enu_estadoFormulario = Global.samm_web.enu_estadoFormulario.nuevo
            s_actualizaGrilla(New CommandEventArgs("guardarRegistro", ""))
            m_bln_guardando = False
            ' Set only after the refresh, so the form ends up editing the record just saved,
            ' whatever state changes the refresh attempted.
            a_enu_estadoFormulario = Global.samm_web.enu_estadoFormulario.editar
        End Sub
#End Region

#Region "Custom methods"
        ''' <summary>
        ''' Builds a condition string from the search fields, and only in lista state; every other
        ''' state gets "". Example: name O'Ring and family 7 give catalogo_equipo like '%O''Ring%'
        ''' and cat_catalogo_equipo_id_familia=7.
        ''' </summary>
        Public Overrides Function f_str_obtenerFiltro() As String
            Dim r_lst_filtro As New List(Of String)

            If a_enu_estadoFormulario <> Global.samm_web.enu_estadoFormulario.lista Then Return ""
            ' The raw values are kept before trimming so s_enlazar can restore them if the form
            ' falls back to lista later in this same request; the field is not persisted between
            ' requests.
            m_arr_busqueda = New Object() {txtCatalogo.Text, txtCodigo.Text, bus_subtipo.ValorSeleccionado, bus_familia.ValorSeleccionado}
            If txtCatalogo.Text.Trim() <> "" Then
                ' Single quotes are doubled so the typed text stays inside the SQL string literal.
                r_lst_filtro.Add("catalogo_equipo like '%" & txtCatalogo.Text.Trim().Replace("'", "''") & "%'")
            End If
            If txtCodigo.Text.Trim() <> "" Then
                r_lst_filtro.Add("codigo like '%" & txtCodigo.Text.Trim().Replace("'", "''") & "%'")
            End If
            ' A value of zero or less means nothing is chosen, so no condition is added.
            If bus_subtipo.ValorSeleccionado > 0 Then
                r_lst_filtro.Add("cat_catalogo_equipo_id_subtipoCatalogo=" & bus_subtipo.ValorSeleccionado)
            End If
            If bus_familia.ValorSeleccionado > 0 Then
                r_lst_filtro.Add("cat_catalogo_equipo_id_familia=" & bus_familia.ValorSeleccionado)
            End If
            ' With no conditions this returns "", meaning no filter.
            Return String.Join(" and ", r_lst_filtro.ToArray())
        End Function

        ''' <summary>
        ''' A positive id loads that record into the fields and selects it. Zero or less only acts
        ''' in editar, where the form returns to lista with the last search values.
        ''' </summary>
        Public Overrides Sub s_enlazar(ByVal p_int_id As Integer)
            Dim r_obj_catalogo As cat_catalogo_equipo

            If p_int_id > 0 Then
                r_obj_catalogo = New cat_catalogo_equipo(p_int_id, CType(Page, Global.samm_web.FormularioASPX).f_int_usuarioActual())
                txtCatalogo.Text = r_obj_catalogo.a_str_catalogo_equipo
                txtCodigo.Text = r_obj_catalogo.a_str_catalogo_codigo
                bus_subtipo.ValorSeleccionado = r_obj_catalogo.a_int_id_subtipoCatalogo
                bus_familia.ValorSeleccionado = r_obj_catalogo.a_int_id_familia
                a_str_uid = r_obj_catalogo.a_str_uid
                a_int_idRegistroSeleccionado = p_int_id
                ' During a save the state stays as btnGuardar_Click sets it, so the refresh cannot
                ' switch it here.
                If Not m_bln_guardando Then a_enu_estadoFormulario = Global.samm_web.enu_estadoFormulario.editar
            ElseIf a_enu_estadoFormulario = Global.samm_web.enu_estadoFormulario.editar Then
                ' sin registro seleccionado (ordenar, paginar, buscar) el formulario vuelve a la lista
                a_enu_estadoFormulario = Global.samm_web.enu_estadoFormulario.lista
                ' Null when f_str_obtenerFiltro has not run in this request; the fields then keep
                ' whatever they already hold.
                If m_arr_busqueda IsNot Nothing Then
                    txtCatalogo.Text = m_arr_busqueda(0)
                    txtCodigo.Text = m_arr_busqueda(1)
                    bus_subtipo.ValorSeleccionado = m_arr_busqueda(2)
                    bus_familia.ValorSeleccionado = m_arr_busqueda(3)
                End If
            End If
        End Sub

        Protected Overrides Sub s_estadoCambiado()
            ' la pagina pasa el formulario a nuevo o a lista: campos vacios
            If m_bln_guardando Then Return
            If a_enu_estadoFormulario = Global.samm_web.enu_estadoFormulario.nuevo OrElse a_enu_estadoFormulario = Global.samm_web.enu_estadoFormulario.lista Then
                s_limpiar()
            End If
        End Sub

        Public Overrides Sub Focus()
            txtCatalogo.Focus()
        End Sub

        ''' <summary>
        ''' Text fields are trimmed; lookup values are copied as they are, with 0 meaning no
        ''' selection.
        ''' </summary>
        Private Sub s_asignarCampos(ByVal p_obj_catalogo As cat_catalogo_equipo)
            p_obj_catalogo.a_str_catalogo_equipo = txtCatalogo.Text.Trim()
            p_obj_catalogo.a_str_catalogo_codigo = txtCodigo.Text.Trim()
            p_obj_catalogo.a_int_id_subtipoCatalogo = bus_subtipo.ValorSeleccionado
            p_obj_catalogo.a_int_id_familia = bus_familia.ValorSeleccionado
        End Sub

        Private Sub s_limpiar()
            txtCatalogo.Text = ""
            txtCodigo.Text = ""
            bus_subtipo.ValorSeleccionado = 0
            bus_familia.ValorSeleccionado = 0
            ' Cleared too, so a new record does not carry the uid of the record shown before.
            a_str_uid = ""
        End Sub
#End Region

    End Class

End Namespace
