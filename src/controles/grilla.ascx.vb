Namespace Global.samm_controles
    'Grilla de resultados: pagina y ordena la DataTable recibida (guardada en Session) y avisa la fila elegida
    Public Class controles_grilla
        Inherits UserControl

        Protected WithEvents grv_grilla As GridView
        Protected WithEvents lbl_cantidad As Label

        Public Event Ordenar As EventHandler
        Public Event Paginar As EventHandler
        Public Event seleccionar As EventHandler

        Public Property a_str_filtro() As String
            Get
                Return CStr(ViewState("a_str_filtro"))
            End Get
            Set(ByVal value As String)
                ViewState("a_str_filtro") = value
            End Set
        End Property

        ''' <summary>
        ''' Id of the last row picked, taken from its data key; 0 until a row is selected.
        ''' </summary>
        Public Property a_int_valorSeleccionado() As Integer
            Get
                Return CInt(If(ViewState("a_int_valorSeleccionado"), 0))
            End Get
            Set(ByVal value As Integer)
                ViewState("a_int_valorSeleccionado") = value
            End Set
        End Property

        Public Property a_int_indiceSeleccionado() As Integer
            Get
                Return grv_grilla.SelectedIndex
            End Get
            Set(ByVal value As Integer)
                grv_grilla.SelectedIndex = value
            End Set
        End Property

        'Orden actual de la vista: "[columna] ASC|DESC"
        Private Property a_str_orden() As String
            Get
                Return If(CStr(ViewState("a_str_orden")), "")
            End Get
            Set(ByVal value As String)
                ViewState("a_str_orden") = value
            End Set
        End Property

        ''' <summary>
        ''' UniqueID makes the key distinct per grid instance, so two grids on one page keep
        ''' separate tables in the same user session.
        ''' </summary>
        Private ReadOnly Property f_str_claveSesion() As String
            Get
                Return "grilla_" & UniqueID
            End Get
        End Property

        ''' <summary>
        ''' Stores the table and rebinds. When p_bln_mantenerPagina is false, the grid returns to
        ''' the first page; when true, it keeps the current page.
        ''' </summary>
        Public Sub s_enlazar(ByVal p_dtt As DataTable, ByVal p_bln_mantenerPagina As Boolean)
            Session(f_str_claveSesion) = p_dtt
            If Not p_bln_mantenerPagina Then grv_grilla.PageIndex = 0
            s_reenlazar()
        End Sub

        Private Sub s_reenlazar()
            ' Nothing when the session entry is missing, and the grid then binds with no rows.
            Dim r_dtt As DataTable = TryCast(Session(f_str_claveSesion), DataTable)
            If r_dtt Is Nothing Then
                grv_grilla.DataSource = Nothing
            Else
                Dim r_dvw As New DataView(r_dtt)
                ' The column name is cut from between the brackets: for "[codigo] DESC",
                ' LastIndexOf gives 7 and Substring(1, 6) gives "codigo". The order applies only
                ' if the current table still has that column.
                If a_str_orden <> "" AndAlso r_dtt.Columns.Contains(a_str_orden.Substring(1, a_str_orden.LastIndexOf("]"c) - 1)) Then r_dvw.Sort = a_str_orden
                grv_grilla.DataSource = r_dvw
            End If
            ' Binding the view applies its sort before the GridView splits it into pages.
            grv_grilla.DataBind()
        End Sub

        Public Sub s_establecerCantidadTotalRegistros(ByVal p_int_cantidad As Integer)
            lbl_cantidad.Text = "Registros: " & p_int_cantidad
        End Sub

        'Cuántas filas pide la página para la grilla
        Public Function s_obtenerNumeroRegistros() As Integer
            ' A fixed page size request of 100 rows.
            Return 100
        End Function

        Protected Sub grv_grilla_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs)
            Dim r_str_columna As String = "[" & e.SortExpression & "]"
            ' Clicking the same column toggles the order. No order or a different column gives
            ' ASC, "[codigo] ASC" becomes "[codigo] DESC", and DESC goes back to ASC.
            a_str_orden = r_str_columna & If(a_str_orden = r_str_columna & " ASC", " DESC", " ASC")
            Session("columna_Ordenar") = e.SortExpression
            ' Back to the first page because row positions change under the new order.
            grv_grilla.PageIndex = 0
            s_reenlazar()
            RaiseEvent Ordenar(Me, EventArgs.Empty)
        End Sub

        Protected Sub grv_grilla_PageIndexChanging(ByVal sender As Object, ByVal e As GridViewPageEventArgs)
            ' The new page is drawn from the session table without asking the page for data again,
            ' then listeners are told.
            grv_grilla.PageIndex = e.NewPageIndex
            s_reenlazar()
            RaiseEvent Paginar(Me, EventArgs.Empty)
        End Sub

        Protected Sub grv_grilla_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Requires data keys on the GridView; the first key of the clicked row is converted to
            ' Integer, so it must be numeric.
            a_int_valorSeleccionado = CInt(grv_grilla.SelectedDataKey.Value)
            RaiseEvent seleccionar(Me, New CommandEventArgs("seleccion", a_int_valorSeleccionado))
        End Sub
    End Class
End Namespace
