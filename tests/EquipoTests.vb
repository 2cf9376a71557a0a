Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' Tests in the "sitio" collection share the Sitio fixture, and xUnit does not run them in parallel
''' with each other.
''' </summary>
<Collection("sitio")>
Public Class EquipoTests
    ''' <summary>
    ''' The path ends in "usuario=" so a user name can be appended. That query parameter picks the
    ''' signed-in user.
    ''' </summary>
    Private Const P = "forms/cat/frm_cat_catalogo_equipo.aspx?usuario="
    ''' <summary>
    ''' The ASP.NET naming prefix of the form's fields; helpers prepend it to short names such as
    ''' "txtCatalogo".
    ''' </summary>
    Private Const F = "ctl00$cph_general$frm_cat_catalogo_equipo$"
    Private Const G = "ctl00$cph_grilla$griPrincipal$grv_grilla"
    ''' <summary>
    ''' The prefix of the toolbar image buttons.
    ''' </summary>
    Private Const B = "ctl00$cph_botones$"
    Private Const ACEPTAR = "ctl00$cph_popup$popupInterno$btn_aceptar"
    Private ReadOnly m_sitio As Sitio

    Public Sub New(p_sitio As Sitio)
        m_sitio = p_sitio
    End Sub

    <Fact> ' newest first, total count; URL parameters t, qry, id, nuevo
    Public Sub Abrir_grillaYParametrosUrl()
        Dim n = f_nav("admin")
        ' Element 2 of a row is its second plain-text cell, because element 0 is the row index.
        Dim r_fechas = f_lst_filas(n.Html).Select(Function(c) c(2)).ToList()
        ' The grid shows pages of 10, so a page holds the total or 10, whichever is smaller.
        Assert.Equal(Math.Min(f_int_registros(n.Html), 10), r_fechas.Count)
        ' Checks descending ordinal text order of that column.
        Assert.Equal(r_fechas.OrderDescending(StringComparer.Ordinal), r_fechas)
        n.Abrir(P & "admin&t=3&qry=" & Uri.EscapeDataString("codigo like 'EQU%'"))
        Assert.Equal({"Camioneta 4x4"}, f_arr_nombres(n.Html))
        Assert.Equal(1, f_int_registros(n.Html))
        n.Abrir(P & "admin&qry=" & Uri.EscapeDataString("codigo='EQU-002'"))
        Assert.Equal({"Retroexcavadora"}, f_arr_nombres(n.Html))
        Dim r_int_registros = f_int_registros(n.Abrir(P & "admin&qry=Retroexcavadora")) ' no condition: the text is no filter and reaches no SQL
        Assert.Equal(f_int_registros(n.Abrir(P & "admin")), r_int_registros)
        ' id=10 opens that record straight into the form.
        n.Abrir(P & "admin&id=10")
        Assert.Equal("Camioneta 4x4", f_str_valor(n.Html, "txtCatalogo"))
        n.Abrir(P & "admin&nuevo=1")
        Assert.Equal("", f_str_valor(n.Html, "txtCatalogo"))
        Assert.Contains(F & "btnGuardar", n.Html)
    End Sub

    <Fact> ' Buscar filters by name, code, subtype and family
    Public Sub Buscar_porCamposDelFormulario()
        Dim n = f_nav("admin")
        Dim r_dic = f_dic(F & "txtCatalogo", "excava", F & "txtCodigo", "EQU-00", F & "bus_subtipo$ddl_lista", "4", F & "bus_familia$ddl_lista", "3")
        n.Enviar(r_dic, B & "imbBuscar")
        Assert.Equal({"Retroexcavadora"}, f_arr_nombres(n.Html))
        n.Enviar(Nothing, B & "imbBuscar") ' the one record found is shown: Buscar clears the form first
        r_dic(F & "bus_familia$ddl_lista") = "1"
        n.Enviar(r_dic, B & "imbBuscar")
        ' Changing only the family makes the earlier match fail, which gives zero records.
        Assert.Equal(0, f_int_registros(n.Html))
    End Sub

    <Fact> ' a selected row fills form and info panel; Eliminar on for a plain record
    Public Sub Seleccionar_formularioEInformacion()
        Dim n = f_nav("admin")
        s_seleccionar(n, "Camioneta 4x4")
        Assert.Equal("EQU-001", f_str_valor(n.Html, "txtCodigo"))
        Assert.Equal("3", f_str_valor(n.Html, "bus_subtipo$ddl_lista"))
        Assert.Equal("Camioneta 4x4", f_str_info(n.Html, "Equipo"))
        Assert.Equal("2", f_str_info(n.Html, "Equipos"))
        Assert.Equal("2", f_str_info(n.Html, "Versiones"))
        Assert.Equal("Bodega central: 2, Bodega taller: 1", f_str_info(n.Html, "Inventario"))
        s_seleccionar(n, "Retroexcavadora")
        Assert.Equal("1", f_str_info(n.Html, "Equipos"))
        ' Nothing here means the Inventario label was not rendered at all.
        Assert.Null(f_str_info(n.Html, "Inventario"))
        Assert.Equal({True}, f_arr_habilitados(n.Html, "imbEliminar"))
    End Sub

    <Fact> ' Nuevo + Guardar inserts (audit in both tables); empty name refused
    Public Sub Nuevo_guardaRegistro()
        Dim n = f_nav("admin")
        Dim r_int_antes = f_int_registros(n.Html)
        n.Enviar(Nothing, B & "imbNuevo")
        n.Enviar(Nothing, F & "btnGuardar")
        ' The post carries no name, so the save is refused and the count is unchanged.
        Assert.Contains("lbl_mensaje"">Ingrese el nombre del equipo", n.Html)
        Assert.Equal(r_int_antes, f_int_registros(n.Html))
        n.Enviar(f_dic(F & "txtCatalogo", "H7 Nuevo", F & "txtCodigo", "H7-N", F & "bus_subtipo$ddl_lista", "4", F & "bus_familia$ddl_lista", "1"), F & "btnGuardar")
        Assert.Equal(r_int_antes + 1, f_int_registros(n.Html))
        Dim r_fil = f_lst_filas(n.Html)(0)
        ' Indexes 3, 4, 6 and 7 are the name, code, subtype and family cells.
        Assert.Equal({"H7 Nuevo", "H7-N", "Maquinaria pesada", "Preventivo"}, {r_fil(3), r_fil(4), r_fil(6), r_fil(7)})
        Assert.Equal("H7 Nuevo", f_str_info(n.Html, "Equipo"))
        ' sqlite3 joins columns with "|". The expected value means company 2 and user 1 in both
        ' tables, then 1 for equal dates, then 1 for a date within two days.
        Assert.Equal("2|1|2|1|1", f_str_sql("select c.id_empresa, c.id_usuarioModificacion, e.id_empresa, e.id_usuarioModificacion, e.fechaModificacion = c.fechaModificacion " &
            "and c.fechaModificacion > date('now', '-2 day') from cat_catalogo c join [cat_catalogo.equipo] e on e.id = c.id where c.catalogo = 'H7 Nuevo'"))
    End Sub

    <Fact> ' Duplicar keeps the fields and saves a new record
    Public Sub Duplicar_creaCopia()
        Dim n = f_nav("admin")
        s_seleccionar(n, "Retroexcavadora")
        n.Enviar(Nothing, B & "imbDuplicar")
        Assert.Equal("Retroexcavadora", f_str_valor(n.Html, "txtCatalogo"))
        ' A duplicate is still unsaved, so Eliminar is off.
        Assert.Equal({False}, f_arr_habilitados(n.Html, "imbEliminar"))
        ' Subtype and family are not sent, so the values copied from Retroexcavadora ("Maquinaria
        ' pesada", "Flota") are saved.
        n.Enviar(f_dic(F & "txtCatalogo", "H7 Duplicado", F & "txtCodigo", "H7-D"), F & "btnGuardar")
        Dim r_fil = f_lst_filas(n.Html)(0)
        Assert.Equal({"H7 Duplicado", "Maquinaria pesada", "Flota"}, {r_fil(3), r_fil(6), r_fil(7)})
        ' The original record must still exist after the copy.
        n.Abrir(P & "admin&qry=" & Uri.EscapeDataString("codigo='EQU-002'"))
        Assert.Equal({"Retroexcavadora"}, f_arr_nombres(n.Html))
    End Sub

    <Fact> ' edit a selected record and save it in place
    Public Sub Editar_actualizaRegistro()
        Dim n = f_nav("admin")
        s_crear(n, "H7 Editar")
        ' Reopens the page so the count is read from a fresh grid, not the post-save page.
        n.Abrir(P & "admin")
        Dim r_int_antes = f_int_registros(n.Html)
        s_seleccionar(n, "H7 Editar")
        n.Enviar(f_dic(F & "txtCatalogo", "H7 Editado", F & "bus_familia$ddl_lista", "2"), F & "btnGuardar")
        Assert.Equal(r_int_antes, f_int_registros(n.Html))
        Assert.Contains("H7 Editado", f_arr_nombres(n.Html))
        Assert.DoesNotContain("H7 Editar", f_arr_nombres(n.Html))
        ' Family 2 is shown as "Correctivo"; the edited record is in the first row.
        Assert.Equal("Correctivo", f_lst_filas(n.Html)(0)(7))
    End Sub

    <Fact> ' Eliminar asks; Aceptar removes the record
    Public Sub Eliminar_conConfirmacion()
        Dim n = f_nav("admin")
        s_crear(n, "H7 Borrar")
        n.Abrir(P & "admin")
        Dim r_int_antes = f_int_registros(n.Html)
        s_seleccionar(n, "H7 Borrar")
        n.Enviar(Nothing, B & "imbEliminar")
        Assert.Contains("Desea eliminar el registro", n.Html)
        Assert.Equal(r_int_antes, f_int_registros(n.Html))
        n.Enviar(Nothing, ACEPTAR)
        ' Only Aceptar in the popup actually deletes.
        Assert.Equal(r_int_antes - 1, f_int_registros(n.Html))
        Assert.DoesNotContain("H7 Borrar", f_arr_nombres(n.Abrir(P & "admin")))
    End Sub

    <Fact> ' Girar swaps vertical and horizontal layouts
    Public Sub Girar_cambiaDisposicion()
        Dim n = f_nav("admin")
        Assert.Contains("girarH.gif", n.Html)
        n.Enviar(Nothing, B & "imbGirar")
        Assert.Contains("girarV.gif", n.Html)
        Assert.Contains("vertical-align:top;width:50%", n.Html)
        ' Horizontal layout gives the name box a fixed 180px; the vertical layout uses 95%.
        Assert.Matches("name=""" & Regex.Escape(F) & "txtCatalogo""[^>]*width:180px", n.Html)
        n.Enviar(Nothing, B & "imbGirar")
        Assert.Contains("girarH.gif", n.Html)
        Assert.Matches("name=""" & Regex.Escape(F) & "txtCatalogo""[^>]*width:95%", n.Html)
    End Sub

    <Fact> ' pages of 10 and column sort, clearing the selection
    Public Sub OrdenarYPaginar()
        Dim n = f_nav("admin")
        ' Creates records until at least 11 exist, so a second page appears. From 3 records it
        ' creates i = 3..10, which is 8 more, giving 11. At 11 or more the loop does not run.
        For i = f_int_registros(n.Html) To 10
            s_crear(n, "H7 Pagina " & i)
        Next
        n.Abrir(P & "admin")
        Dim r_pag1 = f_arr_nombres(n.Html)
        Assert.Equal(10, r_pag1.Length)
        ' The highest page number among the pager's Page$n links.
        Dim r_int_ultima = Regex.Matches(n.Html, "Page\$(\d+)").Max(Function(m) CInt(m.Groups(1).Value))
        f_str_postback(n, "Page$" & r_int_ultima)
        Assert.Empty(f_arr_nombres(n.Html).Intersect(r_pag1))
        ' Camioneta 4x4 is the oldest record, so it is last on the last page.
        Assert.Equal("Camioneta 4x4", f_arr_nombres(n.Html).Last())
        s_seleccionar(n, "Camioneta 4x4")
        ' The first sort is ascending by name; the empty field shows sorting dropped the
        ' selection.
        f_str_postback(n, "Sort$catalogo")
        Assert.Equal("Camioneta 4x4", f_arr_nombres(n.Html)(0))
        Assert.Equal("", f_str_valor(n.Html, "txtCatalogo"))
        ' Sorting the same column again reverses the order.
        f_str_postback(n, "Sort$catalogo")
        Assert.Equal("Retroexcavadora", f_arr_nombres(n.Html)(0))
    End Sub

    <Fact> ' a leaf company's administrator gets every button of the role
    Public Sub Permisos_administradorEmpresaHoja()
        Dim n = f_nav("admin")
        ' No False means every listed button is enabled.
        Assert.DoesNotContain(False, f_arr_habilitados(n.Html, "imbNuevo", "imbDuplicar", "imbBuscar", "imbImprimir", "imbCompartir", "imbExportar"))
        s_seleccionar(n, f_arr_nombres(n.Html)(0))
        Assert.Contains(F & "btnGuardar", n.Html)
    End Sub

    <Fact> ' tab and toolbar links of gui_funcionalidad follow the selected record
    Public Sub TabsYBarra_segunFuncionalidad()
        Dim n = f_nav("admin")
        ' With nothing selected, the tab and the toolbar links are rendered disabled.
        Assert.Matches("<a id=""[^""]*lnk_tab2"" class=""aspNetDisabled"">General</a>", n.Html)
        For Each r_str_enlace In {"Ver equipos", "Serializar", "Archivos", "Precios"}
            Assert.Matches("<a id=""[^""]*ctl_barra\d"" class=""aspNetDisabled"">" & r_str_enlace & "</a>", n.Html)
        Next
        s_seleccionar(n, "Retroexcavadora")
        ' Links carry the selected record's id, 11.
        Assert.Contains("href=""../../forms/equ/frm_equ_equipo.aspx?ce=11"">Ver equipos", n.Html)
        Assert.Contains("href=""../../forms/general/precios.aspx?t=pre&amp;tab=frm_cat_catalogo_equipo&amp;id=11"">Precios", n.Html)
        ' Simulates clicking the tab while the name box holds "x"; the assert shows the tab
        ' reloads the stored record.
        n.Enviar(f_dic("__EVENTTARGET", "ctl00$cph_grilla$Tabs$lnk_tab2", "__EVENTARGUMENT", "", F & "txtCatalogo", "x"))
        Assert.Equal("Retroexcavadora", f_str_valor(n.Html, "txtCatalogo"))
    End Sub

    <Fact> ' rule: a default record (uid) cannot be deleted, even forcing the button
    Public Sub Regla_registroPorDefectoNoSeElimina()
        Dim n = f_nav("admin")
        s_seleccionar(n, "Camioneta 4x4")
        Assert.Equal({False}, f_arr_habilitados(n.Html, "imbEliminar"))
        n.Enviar(Nothing, B & "imbEliminar")
        Assert.DoesNotContain(ACEPTAR, n.Html)
        ' t=3 still lists the record, so it was not deleted.
        Assert.Equal({"Camioneta 4x4"}, f_arr_nombres(n.Abrir(P & "admin&t=3")))
    End Sub

    <Fact> ' rule: a parent company cannot create in a multi-company table
    Public Sub Regla_empresaPadreNoCreaEnTablaMultiempresa()
        Dim n = f_nav("gerente")
        ' Every record fits on the one page shown.
        Assert.Equal(f_arr_nombres(n.Html).Length, f_int_registros(n.Html))
        Assert.Equal({False, False, True}, f_arr_habilitados(n.Html, "imbNuevo", "imbDuplicar", "imbExportar"))
        n.Enviar(Nothing, B & "imbNuevo")
        ' Forcing Nuevo still shows no Guardar button.
        Assert.DoesNotContain(F & "btnGuardar", n.Html)
    End Sub

    <Fact> ' rule: a quote in a searched value stays text
    Public Sub Regla_filtroConComilla()
        Dim n = f_nav("admin")
        s_crear(n, "H7 D'Angelo")
        n.Abrir(P & "admin")
        ' Finding exactly the created row shows the quote was matched as text.
        n.Enviar(f_dic(F & "txtCatalogo", "D'Ang"), B & "imbBuscar")
        Assert.Equal({"H7 D'Angelo"}, f_arr_nombres(n.Html))
    End Sub

    <Fact> ' rule: consulta only searches and prints
    Public Sub Regla_consultaSoloBuscaEImprime()
        Dim n = f_nav("consulta")
        Assert.Equal({True, True, False, False, False, False}, f_arr_habilitados(n.Html, "imbBuscar", "imbImprimir", "imbNuevo", "imbDuplicar", "imbCompartir", "imbExportar"))
        s_seleccionar(n, f_arr_nombres(n.Html)(0))
        Assert.DoesNotContain(F & "btnGuardar", n.Html)
        Assert.Equal({False}, f_arr_habilitados(n.Html, "imbEliminar"))
        ' Forcing Eliminar still raises no confirmation popup.
        n.Enviar(Nothing, B & "imbEliminar")
        Assert.DoesNotContain(ACEPTAR, n.Html)
    End Sub

    Private Function f_nav(p_str_usuario As String) As Navegador
        ' A new Navegador has its own cookies, so each test gets its own session and sign-in.
        Dim n As New Navegador(m_sitio.Url)
        n.Abrir(P & p_str_usuario)
        Return n
    End Function

    ''' <summary>
    ''' Sends only a name and subtype 4, then requires the name on the page returned after saving.
    ''' </summary>
    Private Shared Sub s_crear(n As Navegador, p_str_nombre As String)
        n.Enviar(Nothing, B & "imbNuevo")
        n.Enviar(f_dic(F & "txtCatalogo", p_str_nombre, F & "bus_subtipo$ddl_lista", "4"), F & "btnGuardar")
        Assert.Contains(p_str_nombre, f_arr_nombres(n.Html))
    End Sub

    Private Shared Sub s_seleccionar(n As Navegador, p_str_nombre As String)
        ' Remembers page numbers already visited so paging stops instead of cycling.
        Dim r_vistas As New HashSet(Of String)
        Do
            Dim r_fil = f_lst_filas(n.Html).FirstOrDefault(Function(c) c(3) = p_str_nombre)
            If r_fil IsNot Nothing Then
                ' Select$ takes the row index taken from that row's link.
                f_str_postback(n, "Select$" & r_fil(0))
                Assert.Equal(p_str_nombre, f_str_valor(n.Html, "txtCatalogo"))
                Return
            End If
            ' HashSet.Add returns False for a page already seen, so this gives the first unvisited
            ' page link. The &#39; is the HTML-encoded quote after the argument.
            Dim r_str_pag = Regex.Matches(n.Html, "Page\$(\d+)&#39;").Select(Function(m) m.Groups(1).Value).FirstOrDefault(Function(v) r_vistas.Add(v))
            ' Fails once every page has been visited without finding the name.
            Assert.True(r_str_pag IsNot Nothing, "no row " & p_str_nombre)
            f_str_postback(n, "Page$" & r_str_pag)
        Loop
    End Sub

    Private Shared Function f_str_postback(n As Navegador, p_str_arg As String, Optional p_str_obj As String = G) As String
        ' Imitates __doPostBack by posting the event target and argument. The target defaults to
        ' the main grid.
        Return n.Enviar(f_dic("__EVENTTARGET", p_str_obj, "__EVENTARGUMENT", p_str_arg))
    End Function

    ''' <summary>
    ''' Arguments alternate name and value, so f_dic("a", "1", "b", "2") maps a to 1 and b to 2. A
    ''' repeated name keeps the last value, and an odd count fails at p_arr(i + 1).
    ''' </summary>
    Private Shared Function f_dic(ParamArray p_arr() As String) As Dictionary(Of String, String)
        Dim r_dic As New Dictionary(Of String, String)
        For i = 0 To p_arr.Length - 1 Step 2
            r_dic(p_arr(i)) = p_arr(i + 1)
        Next
        Return r_dic
    End Function

    Private Shared Function f_lst_filas(p_str_html As String) As List(Of String())
        ' One array per row with a Select link. Element 0 is the row index, and the rest are the
        ' decoded texts of cells that contain no tags. A cell holding markup is skipped, so it
        ' shifts the later indexes.
        Return Regex.Matches(p_str_html, "Select\$(\d+)&#39;\)"">[^<]*</a></td>(.*?)</tr>", RegexOptions.Singleline).Select(
            Function(m) {m.Groups(1).Value}.Concat(Regex.Matches(m.Groups(2).Value, "<td>([^<]*)</td>").Select(Function(c) WebUtility.HtmlDecode(c.Groups(1).Value))).ToArray()).ToList()
    End Function

    Private Shared Function f_arr_nombres(p_str_html As String) As String()
        ' Index 3 is the name cell.
        Return f_lst_filas(p_str_html).Select(Function(c) c(3)).ToArray()
    End Function

    Private Shared Function f_int_registros(p_str_html As String) As Integer
        ' Reads the "Registros: N" total; if it is missing, CInt("") throws.
        Return CInt(Regex.Match(p_str_html, "Registros: (\d+)").Groups(1).Value)
    End Function

    Private Shared Function f_str_valor(p_str_html As String, p_str_campo As String) As String
        ' Finds the input or select by its full name, up to its end tag.
        Dim m = Regex.Match(p_str_html, "<(input|select)\b[^>]*name=""" & Regex.Escape(F & p_str_campo) & """.*?(?:/>|</select>)", RegexOptions.Singleline)
        ' A select yields its selected option's value; this expects the selected attribute to come
        ' before value. A missing field gives "".
        Dim v = Regex.Match(m.Value, If(m.Groups(1).Value = "input", "value=""([^""]*)""", "selected=""selected"" value=""([^""]*)"""))
        Return WebUtility.HtmlDecode(v.Groups(1).Value)
    End Function

    Private Shared Function f_str_info(p_str_html As String, p_str_etiqueta As String) As String
        ' Matches the info panel's exact label markup and returns Nothing when the label is
        ' absent.
        Dim m = Regex.Match(p_str_html, ">" & p_str_etiqueta & ": </span><br/><span class=""lbl_textoInformacion"">([^<]*)<")
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function

    Private Shared Function f_arr_habilitados(p_str_html As String, ParamArray p_arr_botones() As String) As Boolean()
        Dim r_arr = p_arr_botones.Select(Function(x) Regex.Match(p_str_html, "<input[^>]*name=""" & Regex.Escape(B & x) & """[^>]*>").Value).ToArray()
        ' A button missing from the page fails the test instead of counting as disabled.
        Assert.DoesNotContain("", r_arr)
        ' Enabled means the tag lacks the aspNetDisabled class.
        Return r_arr.Select(Function(t) Not t.Contains("aspNetDisabled")).ToArray()
    End Function

    Private Shared Function f_str_sql(p_str_consulta As String) As String
        ' Goes four levels up from the test output folder to the site's SQLite file. Needs the
        ' sqlite3 program on PATH.
        Dim r_str_bd = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../src/App_Data/samm.db"))
        Using r_pro = Process.Start(New ProcessStartInfo("sqlite3", {r_str_bd, p_str_consulta}) With {.RedirectStandardOutput = True})
            Return r_pro.StandardOutput.ReadToEnd().Trim()
        End Using
    End Function
End Class
