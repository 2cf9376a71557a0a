Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Tempario page: one test a job, then rules. Tempario 1 is put back; on tempario 2 each test adds its own items.</summary>
<Collection("sitio")>
Public Class TemparioTests
    ''' <summary>
    ''' G and P prefix the page and popup control names, RE is the duplicate refusal, and CE, CT and
    ''' CO end the names of each grid row's standard, tropicalized and order boxes, in the order
    ''' f_lst_filas joins them.
    ''' </summary>
    Private Const G = "ctl00$cph_general$", P = "ctl00$cph_popup$popup1$", RE = "El elemento ya está en el tempario", CE = "txtCantidadFabricante", CT = "txtCantidad", CO = "txtOrden"
    Private ReadOnly m_sit As Sitio

    Public Sub New(p_sit As Sitio)
        m_sit = p_sit
    End Sub

    ''' <summary>
    ''' A new Navegador per call starts from a fresh GET, so no posted state carries over; u lets a
    ''' test act as another user, such as "consulta".
    ''' </summary>
    Private Function f_nav(ct As Integer, Optional u As String = "admin") As Navegador
        Dim n As New Navegador(m_sit.Url)
        n.Abrir($"forms/cat/cat_detalleTempario.aspx?ct={ct}&usuario={u}")
        Return n
    End Function

    ''' <summary>
    ''' Pairs arguments as key, value, key, value; an odd last argument is dropped by the integer
    ''' division, and a repeated key makes ToDictionary throw.
    ''' </summary>
    Private Function f_dic(ParamArray c() As String) As Dictionary(Of String, String)
        Return Enumerable.Range(0, c.Length \ 2).ToDictionary(Function(i) c(2 * i), Function(i) c(2 * i + 1))
    End Function

    ''' <summary>
    ''' Gives each grid row as (t, p): t is "dots+name|CE|CT|CO" and p is the "$"-ended name prefix
    ''' shared by that row's inputs, read from its txtOrden name.
    ''' </summary>
    Private Function f_lst_filas(h As String) As List(Of (t As String, p As String))
        Dim r As New List(Of (String, String))
        For Each f As Match In Regex.Matches(Regex.Match(h, "id=""ctl00_cph_general_grvLista"".*?</table>", RegexOptions.Singleline).Value, "<tr[^>]*>.*?</tr>", RegexOptions.Singleline)
            ' Rows with no input named ...txtOrden, such as the header row, fail m and are
            ' skipped.
            Dim m = Regex.Match(f.Value, "name=""([^""]*\$)" & CO & """"), x = Regex.Match(f.Value, "hyp_item_\d+""[^>]*>((?:&nbsp;)*)([^<]*)<")
            Dim v = Function(c As String) Regex.Match(Regex.Match(f.Value, "<input[^>]*\$" & c & """[^>]*>").Value, "value=""([^""]*)""").Groups(1).Value
            ' Every 18 characters of leading &nbsp; (three entities) become one dot, so depth 0 is
            ' a system, 1 a type, 2 an item and 3 a support; a missing value attribute reads as
            ' "".
            If m.Success Then r.Add((New String("."c, x.Groups(1).Length \ 18) & WebUtility.HtmlDecode(x.Groups(2).Value) & "|" & v(CE) & "|" & v(CT) & "|" & v(CO), m.Groups(1).Value))
        Next
        Return r
    End Function

    Private Function f_lst_t(n As Navegador) As List(Of String)
        Return f_lst_filas(n.Html).Select(Function(f) f.t).ToList()
    End Function

    ''' <summary>
    ''' Turns depths into paths: c keeps the latest name at each depth, so "..Filtro de aceite"
    ''' after "Motor" and ".REPUESTO" yields "Motor/REPUESTO/Filtro de aceite"; a row deeper than
    ''' three dots would overrun c.
    ''' </summary>
    Private Function f_lst_rutas(n As Navegador) As List(Of String)
        Dim r As New List(Of String), c(3) As String
        For Each f In f_lst_t(n)
            Dim t = f.Split("|"c)(0), k = t.Length - t.TrimStart("."c).Length
            c(k) = t.Substring(k)
            r.Add(String.Join("/", c.Take(k + 1)))
        Next
        Return r
    End Function

    Private Function f_str_pre(n As Navegador, t As String) As String
        ' Appending "|" makes the match cover the whole dotted name, not a prefix of a longer one;
        ' First throws when no row matches.
        Return f_lst_filas(n.Html).First(Function(f) f.t.StartsWith(t & "|")).p
    End Function

    Private Function f_str_agregar(n As Navegador, sis As String, cant As String, ParamArray ids() As String) As String
        ' The catalog selections go as one field with ids joined by line feeds; the returned label
        ' text is "" when the page shows no message.
        Dim r = f_dic(G & "bus_sistema$ddl_lista", sis, G & CT, cant, G & "bus_catalogo$lst_lista", String.Join(vbLf, ids))
        n.Enviar(r, G & "btnAgregar")
        Return Regex.Match(n.Html, "_lblMensaje""[^>]*>([^<]*)<").Groups(1).Value
    End Function

    Private Sub s_elegir(n As Navegador, l As String, v As String)
        ' Imitates an auto-postback: __EVENTTARGET names the control and the same field carries
        ' its new value (Nothing for a link).
        n.Enviar(f_dic("__EVENTTARGET", G & l, G & l, v))
    End Sub

    Private Sub s_eliminar(n As Navegador, ParamArray t() As String)
        ' Ticks chb_habilitar on every row whose text starts with one of the given dotted names,
        ' then presses delete.
        n.Enviar(f_lst_filas(n.Html).Where(Function(f) t.Any(Function(x) f.t.StartsWith(x & "|"))).ToDictionary(Function(f) f.p & "chb_habilitar", Function(f) "on"), G & "btnEliminar")
    End Sub

    Private Sub s_aceptar(n As Navegador, ParamArray c() As String)
        ' Takes triples of (row text, field suffix, value), e.g. "..Filtro de aceite", CO, "5"
        ' sets that row's order box; the same row and field twice would make ToDictionary throw.
        n.Enviar(Enumerable.Range(0, c.Length \ 3).ToDictionary(Function(i) f_str_pre(n, c(3 * i)) & c(3 * i + 1), Function(i) c(3 * i + 2)), G & "btiAceptar")
    End Sub

    Private Function f_str_lista(n As Navegador, l As String) As String
        ' Returns "" when the list is not rendered, which TipoYFamilia uses to check that the list
        ' went away.
        Return Regex.Match(n.Html, Regex.Escape(G & l) & "\$lst_lista"".*?</select>", RegexOptions.Singleline).Value
    End Function

    Private Function f_lst_inactivos(h As String) As List(Of String)
        ' Yields the last "$name" of each image button rendered disabled, in page order.
        Return Regex.Matches(h, "<input type=""image""[^>]*>").Where(Function(m) Regex.IsMatch(m.Value, "aspNetDisabled|disabled=")).Select(Function(m) Regex.Match(m.Value, "\$(\w+)""").Groups(1).Value).ToList()
    End Function

    Private Function f_str_sql(q As String) As String
        Dim i As New ProcessStartInfo("sqlite3") With {.RedirectStandardOutput = True}
        ' Reaches the database four folders above the test output; sqlite3 prints one row per line
        ' and joins columns with "|".
        i.ArgumentList.Add(Path.Combine(AppContext.BaseDirectory, "../../../../src/App_Data/samm.db"))
        i.ArgumentList.Add(q)
        Return Process.Start(i).StandardOutput.ReadToEnd().Trim()
    End Function

    <Fact>
    Public Sub Abrir()
        Dim n = f_nav(1)
        Assert.Matches(">Mantenimiento 5000 km</a>.*>TMP-001<", n.Html)
        ' Worked total: 2.00 + 2.50 + 1.00 + 4.00 + 1.50 + 2.00 over the six non-support items
        ' gives 13.00 tropicalized.
        Assert.Contains("Elementos: 6 - Horas estándar: 11.50 - Horas tropicalizadas: 13.00", n.Html)
        Assert.Equal({"Motor|||", ".ACTIVIDAD|||", "..Cambio de aceite|1.50|2.00|1", "...Mecánico||1.25|1", "...Electricista||0.75|1", "...Ajuste de motor|2.00|2.50|4",
            ".REPUESTO|||", "..Filtro de aceite|1.00|1.00|2", "..Aceite 15W40|4.00|4.00|3", "Frenos|||", ".ACTIVIDAD|||", "..Revisión de frenos|1.00|1.50|1", "...Mecánico||1.50|1",
            ".REPUESTO|||", "..Pastillas de freno|2.00|2.00|2"}, f_lst_t(n))
        Assert.Contains("<option selected=""selected"" value=""1"">Prueba de ruta", n.Html)
        Assert.Empty(f_lst_inactivos(n.Html))
    End Sub

    <Fact>
    Public Sub TipoYFamilia()
        Dim n = f_nav(2)
        s_elegir(n, "bus_familia$ddl_lista", "1")
        Dim c = f_str_lista(n, "bus_catalogo")
        Assert.Contains(">Cambio de aceite<", c)
        Assert.DoesNotContain(">Ajuste de motor<", c)
        s_elegir(n, "bus_tipoCatalogo$ddl_lista", "1")
        Assert.Equal("", f_str_lista(n, "bus_catalogo"))
        c = f_str_lista(n, "bus_catalogo_repuesto")
        Assert.Contains(">Filtro de aceite<", c)
        Assert.DoesNotContain(">Buj", c)
        Assert.DoesNotContain(">Cambio de aceite<", c)
        s_elegir(n, "bus_tipoCatalogo$ddl_lista", "6")
        Assert.Contains(">Kit de mantenimiento<", f_str_lista(n, "bus_catalogo_producto"))
    End Sub

    ' Also versions and audit in the database, the refusal, and the validator a browser gets for the quantity
    <Fact>
    Public Sub Agregar()
        Dim n = f_nav(1)
        Try
            ' An empty message means the add succeeded: id 12 lands with the 3 in the standard
            ' column and 0.00, 0 in the others.
            Assert.Equal("", f_str_agregar(n, "2", "3", "12", "13"))
            Assert.Contains("..Servicio de grúa|3.00|0.00|0", f_lst_t(n))
            Assert.Contains("Frenos/PRODUCTO/Kit de mantenimiento", f_lst_rutas(n))
            ' One row per added id: 3 version links each, user 1, and a modification date within
            ' the last day.
            Assert.Equal("12|3|1|1" & vbLf & "13|3|1|1", f_str_sql("select d.id_catalogo, count(*), d.id_usuarioModificacion, d.fechaModificacion > date('now', '-1 day') from cat_detalleTempario d join cat_versionEquipo_detalleTempario v on v.id_detalleTempario = d.id where d.active and d.[id_catalogo.tempario] = 1 and d.id_catalogo > 11 group by 1"))
            ' Re-adding id 12 with another quantity is refused, and the row stays single.
            Assert.Equal(RE, f_str_agregar(n, "2", "5", "12"))
            Assert.Single(f_lst_t(n), Function(f) f.StartsWith("..Servicio de grúa|"))
            ' A fresh GET returns the raw page, where the required validator on txtCantidad is
            ' wired into btnAgregar's client click.
            Dim h = n.Abrir(n.Url.ToString)
            Assert.Contains("RequiredFieldValidator2.controltovalidate = ""ctl00_cph_general_txtCantidad""", h)
            Assert.Matches("\$btnAgregar""[^>]*onclick=""[^""]*Page_ClientValidate", h)
            s_elegir(n, "bus_tipoCatalogo$ddl_lista", "4")
            Dim t = f_lst_t(n)
            ' Posting with no catalog item selected must leave tempario 1 exactly as it was.
            n.Enviar(f_dic(G & CT, "1"), G & "btnAgregar")
            Assert.Equal(t, f_lst_t(f_nav(1)))
        Finally
            ' Removes both added rows so tempario 1 is back to what Abrir expects.
            s_eliminar(f_nav(1), "..Servicio de grúa", "..Kit de mantenimiento")
        End Try
    End Sub

    <Fact>
    Public Sub Aceptar()
        Try
            Dim n = f_nav(1)
            ' Changes three fields on two rows in one accept.
            s_aceptar(n, "...Electricista", CT, "1.75", "..Filtro de aceite", CE, "3", "..Filtro de aceite", CO, "5")
            Dim t = f_lst_t(n)
            Assert.Contains("...Electricista||1.75|1", t)
            ' Cambio de aceite's tropicalized value is recomputed from its supports: Mecánico 1.25
            ' + Electricista 1.75 = 3.00.
            Assert.Contains("..Cambio de aceite|1.50|3.00|1", t)
            ' Order 5 moves Filtro de aceite after Aceite 15W40 (order 3).
            Assert.True(t.IndexOf("..Aceite 15W40|4.00|4.00|3") < t.IndexOf("..Filtro de aceite|3.00|1.00|5"))
        Finally
            ' Puts back the values Abrir expects: 0.75, 1 and 2.
            s_aceptar(f_nav(1), "...Electricista", CT, "0.75", "..Filtro de aceite", CE, "1", "..Filtro de aceite", CO, "2")
        End Try
    End Sub

    <Fact>
    Public Sub Eliminar()
        Dim n = f_nav(2)
        ' Adds ids 13 and 1 with system "0", then deletes only the first.
        f_str_agregar(n, "0", "1", "13", "1")
        s_eliminar(n, "..Kit de mantenimiento")
        Dim t = f_lst_t(f_nav(2))
        Assert.DoesNotContain(t, Function(f) f.StartsWith("..Kit de mantenimiento|"))
        Assert.Contains("..Mantenimiento 5000 km|1.00|0.00|0", t)
        f_str_agregar(n, "1", "1", "3")
        ' Selecting the activity, then btnNuevo, opens the support popup; accepting posts cargo 1
        ' with 0.5 hours beneath Cambio de aceite.
        n.Enviar(f_dic("__EVENTTARGET", f_str_pre(n, "..Cambio de aceite") & "lnk_seleccionar"))
        n.Enviar(Nothing, G & "btnNuevo")
        n.Enviar(f_dic(P & "ctl_contenido$bus_cargo$ddl_lista", "1", P & "ctl_contenido$txt_cantidad", "0.5"), P & "btn_aceptar")
        s_eliminar(n, "...Mecánico") ' a checked support is deleted as a support
        t = f_lst_t(f_nav(2))
        Assert.DoesNotContain(t, Function(f) f.StartsWith("...Mecánico|"))
        Assert.Contains(t, Function(f) f.StartsWith("..Cambio de aceite|"))
    End Sub

    <Fact>
    Public Sub EditarEnPopup()
        Dim n = f_nav(2)
        f_str_agregar(n, "1", "2", "12")
        ' Editing a ticked row opens one editor per row; q is that editor's name prefix, and
        ' choosing system 2 moves the row under Frenos/OTRO.
        n.Enviar(f_dic(f_str_pre(n, "..Servicio de grúa") & "chb_habilitar", "on"), G & "btn_editar")
        Dim q = Regex.Match(n.Html, "name=""([^""]*\$)txt_cantidadEstandar""").Groups(1).Value
        n.Enviar(f_dic(q & "txt_cantidadEstandar", "5", q & "txt_cantidadTropicalizada", "6", q & "txt_orden", "3", q & "bus_sistemaFila$ddl_lista", "2"), P & "btn_aceptar")
        Assert.Contains("..Servicio de grúa|5.00|6.00|3", f_lst_t(n))
        Assert.Contains("Frenos/OTRO/Servicio de grúa", f_lst_rutas(n))
        f_str_agregar(n, "1", "2", "10")
        n.Enviar(f_dic(f_str_pre(n, "..Servicio de grúa") & "chb_habilitar", "on", f_str_pre(n, "..Camioneta 4x4") & "chb_habilitar", "on"), G & "btn_editar")
        Dim r = Regex.Matches(n.Html, "name=""([^""]*\$)txt_cantidadEstandar""")
        ' With "abc" in the second editor the whole accept is refused, so the 7 for Servicio de
        ' grúa is not saved either.
        n.Enviar(f_dic(r(0).Groups(1).Value & "txt_cantidadEstandar", "7", r(1).Groups(1).Value & "txt_cantidadEstandar", "abc"), P & "btn_aceptar")
        Assert.Contains("mero no válido: Camioneta 4x4", n.Html)
        Assert.Contains("..Servicio de grúa|5.00|6.00|3", f_lst_t(f_nav(2)))
        n = f_nav(1) ' a checked support is no detail to edit
        n.Enviar(f_dic(f_str_pre(n, "...Mecánico") & "chb_habilitar", "on"), G & "btn_editar")
        Assert.DoesNotContain("txt_cantidadEstandar", n.Html)
    End Sub

    <Fact>
    Public Sub SoporteEnPopup()
        Dim n = f_nav(2)
        f_str_agregar(n, "2", "1", "4")
        n.Enviar(f_dic("__EVENTTARGET", f_str_pre(n, "..Revisión de frenos") & "lnk_seleccionar"))
        n.Enviar(Nothing, G & "btnNuevo")
        n.Enviar(f_dic(P & "ctl_contenido$bus_cargo$ddl_lista", "2", P & "ctl_contenido$txt_cantidad", "0.5"), P & "btn_aceptar")
        Dim t = f_lst_t(n)
        ' The new support appears as the row right after its activity, with 0.50 tropicalized and
        ' order 0.
        Assert.Equal("...Electricista||0.50|0", t(t.FindIndex(Function(f) f.StartsWith("..Revisión de frenos|")) + 1))
    End Sub

    <Fact>
    Public Sub Checklist()
        Dim n = f_nav(2)
        f_str_agregar(n, "0", "1", "2")
        s_elegir(n, "bus_pruebaCheckList$ddl_lista", "2")
        ' The checklist choice is kept per tempario: tempario 2 changes while tempario 1 keeps
        ' option 1.
        Assert.Contains("<option selected=""selected"" value=""2"">", f_nav(2).Html)
        Assert.Contains("<option selected=""selected"" value=""1"">Prueba de ruta", f_nav(1).Html)
    End Sub

    <Fact>
    Public Sub MostrarOcultarAgregar()
        Dim n = f_nav(2), a = "id=""ctl00_cph_general_tbl_agregarCatalogo"""
        Assert.Contains(a, n.Html)
        ' Each click of the link toggles the add panel.
        s_elegir(n, "lnkTipoCatalogo", Nothing)
        Assert.DoesNotContain(a, n.Html)
        s_elegir(n, "lnkTipoCatalogo", Nothing)
        Assert.Contains(a, n.Html)
    End Sub

    ' A duplicate counts only among active rows of the same system, and refuses the whole selection
    <Fact>
    Public Sub Regla_Duplicado()
        Dim n = f_nav(2)
        Assert.Equal("", f_str_agregar(n, "1", "1", "6"))
        ' After deletion the row is inactive, so re-adding id 6 to system 1 is accepted.
        s_eliminar(n, "..Filtro de aceite")
        Assert.Equal("", f_str_agregar(n, "1", "1", "6"))
        Assert.Equal("", f_str_agregar(n, "2", "1", "6"))
        ' Id 6 already sits in system 2, so the pair is refused and id 8 is not added either.
        Assert.Equal(RE, f_str_agregar(n, "2", "1", "8", "6"))
        Dim r = f_lst_rutas(n)
        Assert.Equal({"Frenos/REPUESTO/Filtro de aceite", "Motor/REPUESTO/Filtro de aceite"}, r.Where(Function(x) x.EndsWith("/Filtro de aceite")).Order())
        Assert.DoesNotContain("Frenos/REPUESTO/Aceite 15W40", r)
    End Sub

    ' Only activities with supports take the sum, over what was typed
    <Fact>
    Public Sub Regla_Tropicalizar()
        Try
            Dim n = f_nav(1)
            ' Revisión de frenos has a support, so the typed 9 is ignored and it keeps 1.50 from
            ' Mecánico.
            s_aceptar(n, "..Revisión de frenos", CT, "9", "...Ajuste de motor", CT, "3.25", "..Pastillas de freno", CT, "2.75")
            Dim t = f_lst_t(n)
            Assert.Contains("..Revisión de frenos|1.00|1.50|1", t)
            Assert.Contains("...Ajuste de motor|2.00|3.25|4", t)
            Assert.Contains("..Pastillas de freno|2.00|2.75|2", t)
            ' Worked total: 2.00 + 3.25 + 1.00 + 4.00 + 1.50 + 2.75 = 14.50.
            Assert.Contains("Horas tropicalizadas: 14.50", f_nav(1).Html)
        Finally
            ' Revisión de frenos needs no reset, since its typed value was never stored.
            s_aceptar(f_nav(1), "...Ajuste de motor", CT, "2.5", "..Pastillas de freno", CT, "2")
        End Try
    End Sub

    ' Rows added out of order still get one header per system and type
    <Fact>
    Public Sub Regla_Agrupacion()
        Dim n = f_nav(2)
        f_str_agregar(n, "2", "1", "3")
        f_str_agregar(n, "1", "1", "7")
        f_str_agregar(n, "0", "1", "8")
        Dim r = f_lst_rutas(n)
        Assert.Contains("Frenos/ACTIVIDAD/Cambio de aceite", r)
        Assert.Contains("Motor/REPUESTO/Pastillas de freno", r)
        Assert.Contains("Sin sistema/REPUESTO/Aceite 15W40", r)
        ' Paths with fewer than three slashes are system and type headers; Distinct keeps
        ' first-occurrence order, so equality means none repeats.
        Dim e = r.Where(Function(x) x.Count(Function(c) c = "/"c) < 3)
        Assert.Equal(e.Distinct(), e)
    End Sub

    ' Disabled buttons, also when posted anyway
    <Fact>
    Public Sub Regla_PermisosConsulta()
        ' Adds Ajuste de motor as admin so the read-only user has a row to try to delete.
        f_str_agregar(f_nav(2), "0", "1", "5")
        Dim n = f_nav(2, "consulta")
        ' A read-only user sees exactly these four buttons disabled, and a delete posted anyway
        ' still leaves the row.
        Assert.Equal({"btnNuevo", "btnEliminar", "btn_editar", "imbCompartir"}, f_lst_inactivos(n.Html))
        s_eliminar(n, "..Ajuste de motor")
        Assert.Contains("..Ajuste de motor|1.00|0.00|0", f_lst_t(f_nav(2)))
    End Sub

    ' Rounded to the parameter's 2 decimals, no thousands separator
    <Fact>
    Public Sub Regla_Decimales()
        Dim n = f_nav(2)
        ' 1234 shows with no thousands separator, and 2.3456 rounds to 2.35.
        f_str_agregar(n, "1", "1234", "9")
        s_aceptar(n, "..Bujía descontinuada", CT, "2.3456")
        Assert.Contains("..Bujía descontinuada|1234.00|2.35|0", f_lst_t(n))
    End Sub
End Class
