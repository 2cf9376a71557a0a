Namespace Global.samm_controles
    'Base de las listas de búsqueda: filas (id, a_str_campoTexto) de la tabla o vista a_str_tabla
    Public MustInherit Class controles_busquedaBase
        Inherits UserControl

        Public Event seleccionar As EventHandler

        ''' <summary>
        ''' These are plain properties, not ViewState, so they must be set in markup or on every
        ''' request before the list fills; both go straight into the SQL text.
        ''' </summary>
        Public Property a_str_tabla As String
        Public Property a_str_campoTexto As String

        Public Property a_str_filtroTemporal() As String
            Get
                ' Kept in ViewState across postbacks; Nothing means no filter.
                Return CStr(ViewState("a_str_filtroTemporal"))
            End Get
            Set(ByVal value As String)
                ViewState("a_str_filtroTemporal") = value
            End Set
        End Property

        Protected MustOverride ReadOnly Property a_lst_lista() As ListControl

        Public MustOverride Sub s_enlazar()

        'Filas de la lista según el filtro temporal, ordenadas por el texto
        Protected Function f_dtt_filas() As DataTable
            ' With tabla cat_sistema and campoTexto sistema this reads 'select id, sistema as
            ' texto from cat_sistema where active = 1 order by sistema'.
            Return capadatos.samm_datos.samm_base.f_dtt_consultar(a_str_tabla, If(a_str_filtroTemporal, ""), a_str_campoTexto, "id, " & a_str_campoTexto & " as texto", "")
        End Function

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            ' Fills only an empty list; the items persist across postbacks, so a new filter needs
            ' an explicit call to s_enlazar.
            If a_lst_lista.Items.Count = 0 Then s_enlazar()
        End Sub

        ''' <summary>
        ''' There is no Handles clause, so the list's SelectedIndexChanged must be wired in markup.
        ''' </summary>
        Protected Sub lista_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent seleccionar(Me, e)
        End Sub
    End Class

    'Lista desplegable de una fila
    Public Class controles_busquedaAvanzada
        Inherits controles_busquedaBase

        Protected WithEvents ddl_lista As DropDownList

        Protected Overrides ReadOnly Property a_lst_lista() As ListControl
            Get
                Return ddl_lista
            End Get
        End Property

        'Id elegido; Nothing cuando no hay ninguno
        Public Property ValorSeleccionado() As Object
            Get
                ' Index 0 is the blank item added by s_enlazar, so both it and no selection (-1)
                ' give Nothing.
                If ddl_lista.SelectedIndex <= 0 Then Return Nothing
                Return CInt(ddl_lista.SelectedValue)
            End Get
            Set(ByVal value As Object)
                ' An empty list is filled first, so a value set before OnLoad can still be found;
                ' a value not in the list leaves nothing selected.
                If ddl_lista.Items.Count = 0 Then s_enlazar()
                ddl_lista.ClearSelection()
                Dim r_itm As ListItem = ddl_lista.Items.FindByValue(Convert.ToString(value))
                If r_itm IsNot Nothing Then r_itm.Selected = True
            End Set
        End Property

        Public Property TextoSeleccionado() As String
            Get
                If ddl_lista.SelectedIndex > 0 Then Return ddl_lista.SelectedItem.Text
                Return ""
            End Get
            Set(ByVal value As String)
                ' Unlike the value setter, this does not fill an empty list.
                ddl_lista.ClearSelection()
                If value = "" Then Return
                Dim r_itm As ListItem = ddl_lista.Items.FindByText(value)
                If r_itm IsNot Nothing Then r_itm.Selected = True
            End Set
        End Property

        'Vuelve a llenar la lista conservando la selección si el valor sigue en ella
        Public Overrides Sub s_enlazar()
            ' The value is read before clearing so the same id is selected again if it is still
            ' returned.
            Dim r_str_valor As String = ddl_lista.SelectedValue
            ddl_lista.Items.Clear()
            ' The blank first item with value 0 is what ValorSeleccionado and TextoSeleccionado
            ' treat as no selection.
            ddl_lista.Items.Add(New ListItem("", "0"))
            For Each r_dtr As DataRow In f_dtt_filas().Rows
                ddl_lista.Items.Add(New ListItem(r_dtr("texto").ToString, r_dtr("id").ToString))
            Next
            Dim r_itm As ListItem = ddl_lista.Items.FindByValue(r_str_valor)
            If r_itm IsNot Nothing Then r_itm.Selected = True
        End Sub
    End Class
End Namespace
