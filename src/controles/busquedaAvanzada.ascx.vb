Namespace Global.samm_controles
    'Lista desplegable de las filas (id, a_str_campoTexto) de la tabla o vista a_str_tabla
    Public Class controles_busquedaAvanzada
        Inherits UserControl

        Protected WithEvents ddl_lista As DropDownList

        Public Event seleccionar As EventHandler

        Public Property a_str_tabla As String
        Public Property a_str_campoTexto As String

        Public Property a_str_filtroTemporal() As String
            Get
                Return CStr(ViewState("a_str_filtroTemporal"))
            End Get
            Set(ByVal value As String)
                ViewState("a_str_filtroTemporal") = value
            End Set
        End Property

        Public Property ValorSeleccionado() As Integer
            Get
                If ddl_lista.SelectedValue = "" Then Return 0
                Return CInt(ddl_lista.SelectedValue)
            End Get
            Set(ByVal value As Integer)
                If ddl_lista.Items.Count = 0 Then s_enlazar()
                ddl_lista.ClearSelection()
                Dim r_itm As ListItem = ddl_lista.Items.FindByValue(value.ToString)
                If r_itm IsNot Nothing Then r_itm.Selected = True
            End Set
        End Property

        Public Property TextoSeleccionado() As String
            Get
                If ddl_lista.SelectedIndex > 0 Then Return ddl_lista.SelectedItem.Text
                Return ""
            End Get
            Set(ByVal value As String)
                ddl_lista.ClearSelection()
                If value = "" Then Return
                Dim r_itm As ListItem = ddl_lista.Items.FindByText(value)
                If r_itm IsNot Nothing Then r_itm.Selected = True
            End Set
        End Property

        'Vuelve a llenar la lista conservando la selección si el valor sigue en ella
        Public Sub s_enlazar()
            Dim r_str_valor As String = ddl_lista.SelectedValue
            Dim r_dtt As DataTable = capadatos.samm_datos.samm_base.f_dtt_consultar(a_str_tabla, If(a_str_filtroTemporal, ""), a_str_campoTexto, "id, " & a_str_campoTexto & " as texto", "")
            ddl_lista.Items.Clear()
            ddl_lista.Items.Add(New ListItem("", "0"))
            For Each r_dtr As DataRow In r_dtt.Rows
                ddl_lista.Items.Add(New ListItem(r_dtr("texto").ToString, r_dtr("id").ToString))
            Next
            Dim r_itm As ListItem = ddl_lista.Items.FindByValue(r_str_valor)
            If r_itm IsNot Nothing Then r_itm.Selected = True
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            If ddl_lista.Items.Count = 0 Then s_enlazar()
        End Sub

        Protected Sub ddl_lista_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent seleccionar(Me, e)
        End Sub
    End Class
End Namespace
