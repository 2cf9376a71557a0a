Imports capadatos.samm_datos

Namespace Global.samm_logica
    'Permisos del rol del usuario sobre cada formulario (seg_permiso)
    Public Class Seguridad
        ''' <summary>
        ''' Stays Nothing until s_setPermisos runs, so calling f_bln_tienePermiso first fails on
        ''' Nothing.Rows.
        ''' </summary>
        Private m_dtt_permisos As DataTable

        Public Sub s_setPermisos(ByVal p_str_rol As String)
            m_dtt_permisos = samm_base.f_dtt_consultar("seg_permiso", "rol = @p0", "", "formulario, accion", "", p_str_rol)
        End Sub

        Public Function f_bln_tienePermiso(ByVal p_str_formulario As String, ByVal p_str_accion As String) As Boolean
            For Each r_fila As DataRow In m_dtt_permisos.Rows
                ' Grants only when one row matches both the form and the action, ignoring case.
                ' The rows are scanned one by one.
                If String.Equals(r_fila("formulario"), p_str_formulario, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(r_fila("accion"), p_str_accion, StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            Next
            Return False
        End Function
    End Class
End Namespace
