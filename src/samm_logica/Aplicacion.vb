Imports capadatos.samm_datos

Namespace Global.samm_logica
    Public Enum enu_config
        DECIMALES_MONEDA
    End Enum

    ''' <summary>
    ''' These numbers are compared with id_tipoCatalogo in the database; Catalogo passes
    ''' CInt(ACTIVIDAD), which is 2.
    ''' </summary>
    Public Enum enu_tipoCatalogo
        REPUESTO = 1
        ACTIVIDAD = 2
        EQUIPO = 3
        DOCUMENTO = 4
        OTRO = 5
        PRODUCTO = 6
    End Enum

    Public Enum enu_tipodocumento
        MANTENIMIENTO = 1
        OPERACIONAL = 2
        EQUIPO_ALQUILER = 3
    End Enum

    'Parámetros y reglas generales de la aplicación
    Public Class Aplicacion
        'Da formato al valor con los decimales que gen_parametroGeneral guarda para el parámetro
        Public Shared Function f_str_parametroGeneralDecimal(ByVal p_str_nombre As String, ByVal p_str_modulo As String, ByVal p_str_empresa As String, ByVal p_dbl_valor As Double) As String
            ' An empty company in @p2 makes the condition true for every company. "limit 1" keeps
            ' only one row when several match.
            Dim r_obj_decimales As Object = samm_base.f_obj_escalar("select valor from gen_parametroGeneral where active = 1 and nombre = @p0 and modulo = @p1 and (@p2 = '' or id_empresa = @p2) limit 1", p_str_nombre, p_str_modulo, p_str_empresa)
            ' When the stored value is not numeric, two decimals are used. For example, a stored
            ' "3" formats 12.5 as "12.500", and with no usable value it gives "12.50".
            Return p_dbl_valor.ToString("F" & If(IsNumeric(r_obj_decimales), CInt(r_obj_decimales), 2))
        End Function

        Public Shared Function f_str_version() As String
            Return GetType(Aplicacion).Assembly.GetName().Version.ToString()
        End Function

        'Un registro que viene con el sistema tiene uid
        Public Shared Function f_bln_registroPorDefecto(ByVal p_str_uid As String) As Boolean
            ' VB string comparison treats Nothing as "", so a null uid counts as not a default
            ' record.
            Return p_str_uid <> ""
        End Function

        'Tablas compartidas por todas las empresas (appSettings "tablasMultiempresa")
        Public Shared Function f_bol_tablaMultiempresa(ByVal p_str_tabla As String) As Boolean
            ' Matching ignores case but does not trim. With the setting "a, b", "b" does not match
            ' because the entry is " b". A missing setting gives the list {""}.
            Return Array.IndexOf(If(ConfigurationManager.AppSettings("tablasMultiempresa"), "").ToLower.Split(","c), p_str_tabla.ToLower) >= 0
        End Function

        Public Shared Function f_str_topBusquedas(ByVal p_str_filtro As String, ByVal p_int_numero As Integer) As String
            ' The filter argument is ignored. For example, a count of 10 gives "top 10 ".
            Return "top " & p_int_numero & " "
        End Function
    End Class

    Public Class Miscelanea
        Public Shared Function f_str_espacios(ByVal p_int_numero As Integer) As String
            ' For example, 3 gives "&nbsp;&nbsp;&nbsp;".
            Return Replace(Space(p_int_numero), " ", "&nbsp;")
        End Function
    End Class
End Namespace
