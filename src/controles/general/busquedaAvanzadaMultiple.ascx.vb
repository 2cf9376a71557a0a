Namespace Global.samm_controles
    'Lista de selección múltiple de las filas (id, a_str_campoTexto) de la tabla o vista a_str_tabla
    Public Class controles_general_busquedaAvanzadaMultiple
        Inherits controles_busquedaBase

        Protected WithEvents lst_lista As ListBox

        Protected Overrides ReadOnly Property a_lst_lista() As ListControl
            Get
                Return lst_lista
            End Get
        End Property

        'Ids seleccionados separados por "," ("" = ninguno)
        Public Property ValorSeleccionado() As String
            Get
                ' Values of the selected items in list order. For example, items with ids 3 and 8
                ' selected give "3,8".
                Return f_str_unir(False, ",")
            End Get
            Set(ByVal value As String)
                ' An empty list is filled first so the ids have items to match; otherwise a value
                ' set before binding would select nothing.
                If lst_lista.Items.Count = 0 Then s_enlazar()
                s_seleccionar(value)
            End Set
        End Property

        Public Property TextoSeleccionado() As String
            Get
                ' Same selection as the value, but with texts joined by ", ".
                Return f_str_unir(True, ", ")
            End Get
            Set(ByVal value As String)
                lst_lista.ClearSelection()
                If value = "" Then Return
                ' Splits on the same ", " separator the getter uses; texts not found in the list
                ' are ignored.
                For Each r_str_texto As String In value.Split(New String() {", "}, StringSplitOptions.None)
                    Dim r_itm As ListItem = lst_lista.Items.FindByText(r_str_texto)
                    If r_itm IsNot Nothing Then r_itm.Selected = True
                Next
            End Set
        End Property

        Private Sub s_seleccionar(ByVal p_str_ids As String)
            lst_lista.ClearSelection()
            If p_str_ids = "" Then Return
            ' Each id is trimmed, so "3, 8" selects the same items as "3,8"; ids not in the list
            ' are skipped.
            For Each r_str_id As String In p_str_ids.Split(","c)
                Dim r_itm As ListItem = lst_lista.Items.FindByValue(r_str_id.Trim)
                If r_itm IsNot Nothing Then r_itm.Selected = True
            Next
        End Sub

        Private Function f_str_unir(ByVal p_bln_texto As Boolean, ByVal p_str_separador As String) As String
            Dim r_lst As New List(Of String)
            For Each r_itm As ListItem In lst_lista.Items
                If r_itm.Selected Then r_lst.Add(If(p_bln_texto, r_itm.Text, r_itm.Value))
            Next
            Return String.Join(p_str_separador, r_lst)
        End Function

        'Vuelve a llenar la lista conservando los seleccionados que sigan en ella
        Public Overrides Sub s_enlazar()
            ' Read before clearing, because Items.Clear drops the selection.
            Dim r_str_valor As String = ValorSeleccionado
            lst_lista.Items.Clear()
            ' The rows from f_dtt_filas must have columns named texto and id.
            For Each r_dtr As DataRow In f_dtt_filas().Rows
                lst_lista.Items.Add(New ListItem(r_dtr("texto").ToString, r_dtr("id").ToString))
            Next
            s_seleccionar(r_str_valor)
        End Sub
    End Class
End Namespace
