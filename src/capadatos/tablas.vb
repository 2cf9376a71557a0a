Namespace Global.capadatos.samm_datos
    'Una clase por tabla, con los miembros que llaman las páginas y los controles

    Public Class cat_catalogo_tempario
        Inherits samm_base
        ''' <summary>
        ''' Filled only by loading; this class does not override f_arr_campos, so an insert would
        ''' write only the audit columns.
        ''' </summary>
        Public a_str_catalogo_tempario As String
        Public a_str_catalogo_codigo As String
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            ' Loads through view_cat_catalogo_tempario; the brackets keep the dot as part of the
            ' table name.
            MyBase.New("[cat_catalogo.tempario]", p_int_usuario, p_int_id, "view_cat_catalogo_tempario")
        End Sub
        Protected Overrides Sub s_leer(ByVal p_dtr_fila As DataRow)
            ' The view's columns are catalogo_tempario and codigo, not the field names.
            a_str_catalogo_tempario = f_obj_valor(p_dtr_fila, "catalogo_tempario")
            a_str_catalogo_codigo = f_obj_valor(p_dtr_fila, "codigo")
        End Sub
    End Class

    Public Class cat_catalogo_equipo
        Inherits samm_base
        Public a_str_catalogo_equipo As String
        Public a_str_catalogo_codigo As String
        Public a_int_id_subtipoCatalogo As Integer
        Public a_int_id_familia As Integer
        Public a_str_uid As String
        ''' <summary>
        ''' Without an id nothing is loaded; an insert then writes cat_catalogo first and a row with
        ''' the same id in [cat_catalogo.equipo].
        ''' </summary>
        Public Sub New(ByVal p_int_usuario As Integer)
            MyBase.New("cat_catalogo", p_int_usuario, 0, "", "[cat_catalogo.equipo]")
        End Sub
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            ' Loads through view_cat_catalogo_equipo, whose child columns carry the prefix
            ' cat_catalogo_equipo_.
            MyBase.New("cat_catalogo", p_int_usuario, p_int_id, "view_cat_catalogo_equipo", "[cat_catalogo.equipo]")
        End Sub
        Protected Overrides Function f_arr_campos() As Object()
            ' a_str_catalogo_equipo goes to the catalogo column of cat_catalogo; a_str_uid is only
            ' read, never written.
            Return {"catalogo", a_str_catalogo_equipo, "codigo", a_str_catalogo_codigo, "id_subtipoCatalogo", a_int_id_subtipoCatalogo, "id_familia", a_int_id_familia}
        End Function
        Protected Overrides Sub s_leer(ByVal p_dtr_fila As DataRow)
            a_str_catalogo_equipo = f_obj_valor(p_dtr_fila, "catalogo_equipo")
            a_str_catalogo_codigo = f_obj_valor(p_dtr_fila, "codigo")
            ' A NULL in these prefixed columns becomes 0 in the Integer fields.
            a_int_id_subtipoCatalogo = f_obj_valor(p_dtr_fila, "cat_catalogo_equipo_id_subtipoCatalogo")
            a_int_id_familia = f_obj_valor(p_dtr_fila, "cat_catalogo_equipo_id_familia")
            a_str_uid = f_obj_valor(p_dtr_fila, "uid")
        End Sub
        Public Shared Function f_dttcat_catalogo_equipos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String, ByVal ParamArray p_arr_parametros() As Object) As DataTable
            ' The ParamArray array is passed on as is, so markers @p0, @p1 in the filter take
            ' these values in order.
            Return f_dtt_consultar("view_cat_catalogo_equipo", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa, p_arr_parametros)
        End Function
    End Class

    Public Class cat_detalleTempario
        Inherits samm_base
        Public a_int_id_catalogo_tempario As Integer
        Public a_int_id_catalogo As Integer
        Public a_int_id_Sistema As Integer
        Public a_dbl_cantidadEstandar As Double
        Public a_dbl_cantidadTropicalizada As Double
        Public a_int_orden As Integer
        Public a_int_id_detalleTempario_padre As Integer
        Public a_int_id_pruebaCheckList As Integer
        Public a_str_detalleTempario As String
        Public Sub New(ByVal p_int_usuario As Integer)
            MyBase.New("cat_detalleTempario", p_int_usuario)
        End Sub
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            MyBase.New("cat_detalleTempario", p_int_usuario, p_int_id)
        End Sub
        Protected Overrides Function f_arr_campos() As Object()
            ' The column name with a dot is bracketed because it goes into SQL text.
            Return {"[id_catalogo.tempario]", a_int_id_catalogo_tempario, "id_catalogo", a_int_id_catalogo, "id_sistema", a_int_id_Sistema, "cantidadEstandar", a_dbl_cantidadEstandar,
                    "cantidadTropicalizada", a_dbl_cantidadTropicalizada, "orden", a_int_orden, "id_detalleTempario_padre", a_int_id_detalleTempario_padre,
                    "id_pruebaCheckList", a_int_id_pruebaCheckList, "detalleTempario", a_str_detalleTempario}
        End Function
        Protected Overrides Sub s_leer(ByVal p_dtr_fila As DataRow)
            ' The DataTable keeps the column name without brackets, so it is read as
            ' id_catalogo.tempario.
            a_int_id_catalogo_tempario = f_obj_valor(p_dtr_fila, "id_catalogo.tempario")
            a_int_id_catalogo = f_obj_valor(p_dtr_fila, "id_catalogo")
            a_int_id_Sistema = f_obj_valor(p_dtr_fila, "id_sistema")
            a_dbl_cantidadEstandar = f_obj_valor(p_dtr_fila, "cantidadEstandar")
            a_dbl_cantidadTropicalizada = f_obj_valor(p_dtr_fila, "cantidadTropicalizada")
            a_int_orden = f_obj_valor(p_dtr_fila, "orden")
            ' A NULL parent, as on a top-level detail, becomes 0.
            a_int_id_detalleTempario_padre = f_obj_valor(p_dtr_fila, "id_detalleTempario_padre")
            a_int_id_pruebaCheckList = f_obj_valor(p_dtr_fila, "id_pruebaCheckList")
            a_str_detalleTempario = f_obj_valor(p_dtr_fila, "detalleTempario")
        End Sub
        Public Shared Function f_dttcat_detalleTemparios(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String) As DataTable
            ' This takes no parameter values, so the filter must hold literal values rather than
            ' markers.
            Return f_dtt_consultar("view_cat_detalletempario", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function
        'El procedimiento almacenado del resumen es una vista con el texto por tempario
        Public Shared Function f_str_ejecutarResumenDetalleTempario(ByVal p_int_idTempario As Integer, ByVal p_str_procedimiento As String, ByVal p_str_parametros As String, ByVal p_int_usuario As Integer) As String
            ' Reads the resumen column of the row whose id is the tempario id, from the object
            ' named by p_str_procedimiento and bracketed into the SQL; there is no active filter
            ' here.
            Return CStr(f_obj_escalar("select resumen from [" & p_str_procedimiento & "] where id = @p0", p_int_idTempario))
        End Function
        Public Shared Function f_str_asignarPruebaChecklist(ByVal p_int_idTempario As Integer, ByVal p_int_idPrueba As Integer, ByVal p_str_empresa As String, ByVal p_int_usuario As Integer) As String
            ' Sets the same checklist test on every active detail of the tempario in one update;
            ' values are positional, so the tempario id is @p0 even though it appears last in the
            ' text.
            Return f_str_ejecutar("update cat_detalleTempario set id_pruebaCheckList = @p1, fechaModificacion = @p2, id_usuarioModificacion = @p3 where active = 1 and [id_catalogo.tempario] = @p0", p_int_idTempario, p_int_idPrueba, f_str_ahora(), p_int_usuario)
        End Function
    End Class

    Public Class cat_soporteActividad
        Inherits samm_base
        Public a_int_id_detalleTempario As Integer
        Public a_int_id_cargo As Integer
        Public a_dbl_duracion As Double
        Public Sub New(ByVal p_int_usuario As Integer)
            MyBase.New("cat_soporteActividad", p_int_usuario)
        End Sub
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            MyBase.New("cat_soporteActividad", p_int_usuario, p_int_id)
        End Sub
        Protected Overrides Function f_arr_campos() As Object()
            ' Written on insert and update together with the audit columns; the detail, cargo and
            ' duration are the only fields.
            Return {"id_detalleTempario", a_int_id_detalleTempario, "id_cargo", a_int_id_cargo, "duracion", a_dbl_duracion}
        End Function
        Protected Overrides Sub s_leer(ByVal p_dtr_fila As DataRow)
            a_int_id_detalleTempario = f_obj_valor(p_dtr_fila, "id_detalleTempario")
            a_int_id_cargo = f_obj_valor(p_dtr_fila, "id_cargo")
            a_dbl_duracion = f_obj_valor(p_dtr_fila, "duracion")
        End Sub
        Public Shared Function f_dttcat_soporteActividades(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String) As DataTable
            Return f_dtt_consultar("view_cat_soporteActividad", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function
    End Class

    Public Class cat_versionEquipo_detalleTempario
        Inherits samm_base
        Public a_int_id_detalleTempario As Integer
        Public a_int_id_versionEquipo As Integer
        Public Sub New(ByVal p_int_usuario As Integer)
            ' Only an insert constructor, for rows that link a detail to an equipment version.
            MyBase.New("cat_versionEquipo_detalleTempario", p_int_usuario)
        End Sub
        Protected Overrides Function f_arr_campos() As Object()
            Return {"id_detalleTempario", a_int_id_detalleTempario, "id_versionEquipo", a_int_id_versionEquipo}
        End Function
    End Class

    Public Class doc_documento
        Inherits samm_base
        Public a_int_id_documento As Integer
        Public a_int_id_tipodocumento As Integer
        Public Sub New(ByVal p_int_id As Integer, ByVal p_bol_cargar As Boolean)
            ' User 0 is passed, so any write through this object records user 0; with p_bol_cargar
            ' False no query runs and a_int_id stays 0.
            MyBase.New("doc_documento", 0, If(p_bol_cargar, p_int_id, 0))
        End Sub
        Protected Overrides Sub s_leer(ByVal p_dtr_fila As DataRow)
            a_int_id_documento = f_obj_valor(p_dtr_fila, "id_documento")
            a_int_id_tipodocumento = f_obj_valor(p_dtr_fila, "id_tipodocumento")
        End Sub
    End Class

    Public Class cat_catalogo_equipo_catalogo_tempario
        Public Shared Function f_dttcat_catalogo_equipo_catalogo_temparios(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String) As DataTable
            ' These list classes do not inherit samm_base and call its shared query directly; each
            ' source still needs an active column because the query always adds active = 1.
            Return samm_base.f_dtt_consultar("[cat_catalogo.equipo_catalogo.tempario]", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function
    End Class

    Public Class cat_versionEquipo
        Public Shared Function f_dttcat_versionEquipos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String) As DataTable
            Return samm_base.f_dtt_consultar("cat_versionEquipo", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function
    End Class

    Public Class cat_sistema
        Public Shared Function f_dttcat_sistemas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String) As DataTable
            Return samm_base.f_dtt_consultar("cat_sistema", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function
    End Class

    Public Class cat_subtipoCatalogo
        Public Shared Function f_dttcat_subtipoCatalogos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String) As DataTable
            Return samm_base.f_dtt_consultar("cat_subtipoCatalogo", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function
    End Class

    Public Class gui_funcionalidad
        Public Shared Function f_dttgui_funcionalidades(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String) As DataTable
            Return samm_base.f_dtt_consultar("gui_funcionalidad", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function
        'Funcionalidades de los tipos dados que cuelgan de la funcionalidad tipo 3 (formulario) de la página, en su orden
        Public Shared Function f_dtt_hijasPagina(ByVal p_str_pagina As String, ByVal p_str_tipos As String, ByVal p_str_columnas As String) As DataTable
            ' p_str_tipos goes straight into the in list, as in '4, 5'; the page name is @p0 and
            ' is matched against nombreControl of the active type 3 rows, and the result is
            ' ordered by orden with no company filter.
            Return samm_base.f_dtt_consultar("gui_funcionalidad", "id_tipofuncionalidad in (" & p_str_tipos & ") and id_funcionalidad in (select id from gui_funcionalidad where active = 1 and id_tipofuncionalidad = 3 and nombreControl = @p0)", "orden", p_str_columnas, "", p_str_pagina)
        End Function
    End Class

    Public Class equ_equipo
        Public Shared Function f_dttequ_equipos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String) As DataTable
            Return samm_base.f_dtt_consultar("equ_equipo", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function
    End Class
End Namespace
