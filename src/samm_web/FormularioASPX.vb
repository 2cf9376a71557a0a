Imports System.IO
Imports samm_controles
Imports samm_logica
Imports capadatos.samm_datos

'Base de las páginas: datos de la sesión, recursos, preferencias y utilidades de presentación
Public Class FormularioASPX
    Inherits Page

    Public popup As controles_general_popup

    ''' <summary>
    ''' Returns the page itself.
    ''' </summary>
    Public ReadOnly Property web() As FormularioASPX
        Get
            Return Me
        End Get
    End Property

    Public Function f_str_empresaActual(Optional ByVal p_str_tabla As String = "") As String
        ' The table argument is ignored; the value comes from the session that sign-in filled.
        Return CStr(Session("id_empresa"))
    End Function

    Public Function f_int_usuarioActual() As Integer
        ' With no session value, CInt(Nothing) gives 0.
        Return CInt(Session("id_usuario"))
    End Function

    Public Function f_str_rolActual() As String
        Return CStr(Session("rol"))
    End Function

    ''' <summary>
    ''' The argument is ignored; the value is always the "licencia" appSettings entry.
    ''' </summary>
    Public Function f_str_licencia(ByVal p_bol_instalacion As Boolean) As String
        Return ConfigurationManager.AppSettings("licencia")
    End Function

    Public Function f_str_textoDesdeArchivoRecurso(ByVal p_str_archivo As String, ByVal p_str_clave As String) As String
        Return CStr(HttpContext.GetGlobalResourceObject(p_str_archivo, p_str_clave))
    End Function

    ''' <summary>
    ''' p_bol_plano is ignored. The control's full rendered markup is returned.
    ''' </summary>
    Public Function f_str_controlToHtmlPlano(ByVal p_ctr_control As Control, ByVal p_bol_plano As Boolean) As String
        Dim r_stw_texto As New StringWriter
        p_ctr_control.RenderControl(New HtmlTextWriter(r_stw_texto))
        Return r_stw_texto.ToString
    End Function

    Public Function f_str_sitioWeb() As String
        Return Request.Url.GetLeftPart(UriPartial.Authority) & Request.ApplicationPath.TrimEnd("/"c)
    End Function

    Public Function f_str_leerPreferencia(ByVal p_str_nombre As String) As String
        ' A missing cookie gives "", so callers can compare without null checks.
        If Request.Cookies(p_str_nombre) Is Nothing Then
            Return ""
        End If
        Return Request.Cookies(p_str_nombre).Value
    End Function

    Public Function f_bol_formularioHorizontal() As Boolean
        ' Only "0" selects horizontal; a missing cookie means vertical.
        Return f_str_leerPreferencia("samm_disposicionPantalla") = "0"
    End Function

    Public Function f_bln_empresaActualEsHoja() As Boolean
        ' A company is a leaf when no active company names it as parent.
        Return CInt(samm_base.f_obj_escalar("select count(*) from gen_empresa where active = 1 and id_empresaPadre = @p0", Session("id_empresa"))) = 0
    End Function

    'Columnas de la grilla: id primero y luego las columnas visibles de la vista de la tabla
    Public Function f_str_columnasGrilla(ByVal p_str_tabla As String, ByVal p_bol_1 As Boolean, ByVal p_bol_2 As Boolean, ByVal p_bol_3 As Boolean) As String
        Dim r_str_columnas As String = "id"
        ' "1 = 0" returns no rows, only the view's columns. A table "cat.catalogo" reads from
        ' "view_cat_catalogo".
        For Each r_col As DataColumn In samm_base.f_dtt_consultar("view_" & p_str_tabla.Replace(".", "_"), "1 = 0", "", "*", "").Columns
            ' The check looks for "id_" anywhere in the name, so "id_empresa" is skipped and so
            ' would "paid_total" be.
            If Not r_col.ColumnName.ToLower.Contains("id_") AndAlso Array.IndexOf({"id", "active", "uid", "licencia"}, r_col.ColumnName.ToLower) < 0 Then
                r_str_columnas &= ", " & r_col.ColumnName
            End If
        Next
        Return r_str_columnas
    End Function

    'Existencias por bodega del elemento del catálogo, "" cuando no tiene
    Public Function f_str_obtenerInventario(ByVal p_int_idCatalogo As Integer) As String
        Dim r_lst_existencias As New List(Of String)
        ' Rows are ordered by bodega id, with the bodega name looked up per row.
        For Each r_fila As DataRow In samm_base.f_dtt_consultar("bod_existencia", "id_catalogo = @p0", "id_bodega", "(select bodega from bod_bodega where bod_bodega.id = id_bodega) as bodega, cantidad", "", p_int_idCatalogo).Rows
            ' Gives entries such as "Bodega central: 2".
            r_lst_existencias.Add(r_fila("bodega") & ": " & r_fila("cantidad"))
        Next
        ' No stock rows give an empty list, hence "".
        Return String.Join(", ", r_lst_existencias)
    End Function

    Public Sub s_removerSeleccionGrilla(ByVal p_gri_grilla As controles_grilla)
        ' An index of -1 leaves no row selected.
        p_gri_grilla.a_int_indiceSeleccionado = -1
    End Sub
End Class
