Imports capadatos.samm_datos

Namespace Global.samm_logica
    'Reglas del catálogo sobre los detalles de un tempario
    Public Class Catalogo
        'Verdadero cuando alguno de los elementos ya es un detalle activo del tempario en ese sistema
        Public Shared Function f_bln_elementoEnCatalogo(ByVal p_str_idsCatalogo As String, ByVal p_int_idSistema As Integer, ByVal p_int_idTempario As Integer) As Boolean
            Dim r_lst_parametros As New List(Of Object) From {p_int_idTempario, p_int_idSistema}
            Dim r_lst_marcas As New List(Of String)
            For Each r_str_id As String In p_str_idsCatalogo.Split(","c)
                r_lst_marcas.Add("@p" & r_lst_parametros.Count)
                r_lst_parametros.Add(CInt(r_str_id))
            Next
            Return CInt(samm_base.f_obj_escalar("select count(*) from cat_detalleTempario where active = 1 and [id_catalogo.tempario] = @p0 and id_sistema = @p1 and id_catalogo in (" & String.Join(", ", r_lst_marcas) & ")", r_lst_parametros.ToArray)) > 0
        End Function

        'Cada actividad del tempario con soportes toma como cantidad tropicalizada la suma de sus duraciones
        Public Shared Function f_str_tropicalizarActividades(ByVal p_int_idTempario As Integer, ByVal p_str_empresa As String, ByVal p_int_usuario As Integer) As String
            Return samm_base.f_str_ejecutar("update cat_detalleTempario set cantidadTropicalizada = (select sum(s.duracion) from cat_soporteActividad s where s.active = 1 and s.id_detalleTempario = cat_detalleTempario.id), " &
                "fechaModificacion = @p1, id_usuarioModificacion = @p2 where active = 1 and [id_catalogo.tempario] = @p0 and (@p3 = '' or id_empresa = @p3) " &
                "and exists (select 1 from cat_soporteActividad s where s.active = 1 and s.id_detalleTempario = cat_detalleTempario.id) " &
                "and id_catalogo in (select c.id from cat_catalogo c inner join cat_subtipoCatalogo st on st.id = c.id_subtipoCatalogo where st.id_tipoCatalogo = @p4)",
                p_int_idTempario, samm_base.f_str_ahora(), p_int_usuario, p_str_empresa, CInt(enu_tipoCatalogo.ACTIVIDAD))
        End Function
    End Class
End Namespace
