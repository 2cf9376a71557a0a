Imports System.Data.Common
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace Global.capadatos.samm_datos
    'Base de la capa de datos: conexión "samm", constructor de consultas y escritura parametrizada con auditoría
    Public MustInherit Class samm_base
        ''' <summary>
        ''' Row id, which stays 0 until a load by id finds an active row or f_strInsertar reads the
        ''' id of the new row.
        ''' </summary>
        Public a_int_id As Integer
        ''' <summary>
        ''' Written to the active column as 1 or 0 by f_strInsertar and f_strActivar;
        ''' f_strActualizar does not touch it.
        ''' </summary>
        Public a_bol_active As Boolean = True
        ''' <summary>
        ''' User id written to id_usuarioModificacion by every write method of this class.
        ''' </summary>
        Protected m_int_usuario As Integer
        ''' <summary>
        ''' Table for insert, update and activation; the name goes straight into the SQL text, so
        ''' bracketed names such as [cat_catalogo.tempario] keep the dot inside one identifier.
        ''' </summary>
        Private m_str_tabla As String
        ''' <summary>
        ''' Optional second table whose row shares the parent's id; an empty string means there is
        ''' none.
        ''' </summary>
        Private m_str_tablaHija As String

        Protected Sub New(ByVal p_str_tabla As String, ByVal p_int_usuario As Integer, Optional ByVal p_int_id As Integer = 0, Optional ByVal p_str_vista As String = "", Optional ByVal p_str_tablaHija As String = "")
            m_str_tabla = p_str_tabla
            m_str_tablaHija = p_str_tablaHija
            m_int_usuario = p_int_usuario
            If p_int_id > 0 Then
                ' Loads through the view when one is given, otherwise through the table;
                ' f_dtt_consultar adds active = 1, so an inactive or missing id leaves a_int_id at
                ' 0 and the fields at their defaults.
                Dim r_dtt_fila As DataTable = f_dtt_consultar(If(p_str_vista = "", p_str_tabla, p_str_vista), "id = @p0", "", "*", "", p_int_id)
                If r_dtt_fila.Rows.Count > 0 Then
                    a_int_id = p_int_id
                    ' s_leer runs inside the base constructor, and VB runs derived field
                    ' initializers only after MyBase.New returns, so a derived field with an
                    ' initializer would overwrite what s_leer loaded.
                    s_leer(r_dtt_fila.Rows(0))
                End If
            End If
        End Sub

        'Pares columna, valor que se escriben al insertar y actualizar
        Protected Overridable Function f_arr_campos() As Object()
            ' Must hold an even count, alternating column name and value; an odd count makes
            ' f_strInsertar and f_strActualizar index past the end, and the empty default makes an
            ' insert write only the audit columns.
            Return {}
        End Function

        ''' <summary>
        ''' Override to copy the loaded row into the fields; the default ignores the row.
        ''' </summary>
        Protected Overridable Sub s_leer(ByVal p_dtr_fila As DataRow)
        End Sub

        Protected Shared Function f_obj_valor(ByVal p_dtr_fila As DataRow, ByVal p_str_columna As String) As Object
            ' DBNull becomes Nothing, so assigning the result to an Integer or Double field gives
            ' 0 and to a String field gives Nothing.
            Return If(IsDBNull(p_dtr_fila(p_str_columna)), Nothing, p_dtr_fila(p_str_columna))
        End Function

        Private Shared Function f_cnn_abrir() As DbConnection
            ' Each call opens a new connection from the samm entry, with the provider chosen by
            ' its ProviderName; the caller must dispose it.
            Dim r_cst As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("samm")
            Dim r_cnn As DbConnection = DbProviderFactories.GetFactory(r_cst.ProviderName).CreateConnection()
            r_cnn.ConnectionString = r_cst.ConnectionString
            r_cnn.Open()
            Return r_cnn
        End Function

        Private Shared Function f_cmd_crear(ByVal p_cnn As DbConnection, ByVal p_str_sql As String, ByVal p_arr_parametros() As Object) As DbCommand
            Dim r_cmd As DbCommand = p_cnn.CreateCommand()
            r_cmd.CommandText = p_str_sql
            For r_int_i As Integer = 0 To p_arr_parametros.Length - 1
                Dim r_par As DbParameter = r_cmd.CreateParameter()
                ' Parameters are named by position: the value at index 0 becomes @p0, index 1
                ' becomes @p1, so the SQL text must number its markers in the same order as the
                ' values.
                r_par.ParameterName = "@p" & r_int_i
                ' Nothing is sent as DBNull, which stores NULL.
                r_par.Value = If(p_arr_parametros(r_int_i), DBNull.Value)
                r_cmd.Parameters.Add(r_par)
            Next
            Return r_cmd
        End Function

        Public Shared Function f_str_ahora() As String
            ' Fixed invariant-culture text with milliseconds, so stored times sort correctly as
            ' text whatever the server culture.
            Return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        End Function

        'select <columnas|*> from <vista> where active = 1 [and (<filtro>)] [and id_empresa in (<empresa>)] [order by <orden>] [limit n]
        Public Shared Function f_dtt_consultar(ByVal p_str_vista As String, ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String, ByVal ParamArray p_arr_parametros() As Object) As DataTable
            Dim r_str_limite As String = ""
            Dim r_str_columnas As String = If(p_str_columnas, "").Trim
            ' A leading top n in the column list becomes a trailing limit clause: 'top 5 id,
            ' nombre' gives the columns 'id, nombre' and ' limit 5'. The pattern needs whitespace
            ' after the number, so columns must follow it.
            Dim r_mat_top As Match = Regex.Match(r_str_columnas, "^top\s+(\d+)\s+", RegexOptions.IgnoreCase)
            If r_mat_top.Success Then
                r_str_limite = " limit " & r_mat_top.Groups(1).Value
                r_str_columnas = r_str_columnas.Substring(r_mat_top.Length)
            End If
            ' Empty or null columns select *; every query filters on active = 1, so every view or
            ' table read here must have that column.
            Dim r_str_sql As String = "select " & If(r_str_columnas = "", "*", r_str_columnas) & " from " & p_str_vista & " where active = 1"
            ' The parentheses keep an or inside the filter from escaping the active = 1 condition.
            If p_str_filtro <> "" Then r_str_sql &= " and (" & p_str_filtro & ")"
            ' The company argument is taken as a ready-made list of ids for the in clause.
            If p_str_empresa <> "" Then r_str_sql &= " and id_empresa in (" & p_str_empresa & ")"
            If p_str_orden <> "" Then r_str_sql &= " order by " & p_str_orden
            ' The limit goes last, after any order by; markers in the filter take their values
            ' from p_arr_parametros in order.
            Using r_cnn As DbConnection = f_cnn_abrir(), r_cmd As DbCommand = f_cmd_crear(r_cnn, r_str_sql & r_str_limite, p_arr_parametros)
                ' The adapter comes from the same provider as the connection, and Fill runs the
                ' select on the already open connection.
                Dim r_dad As DbDataAdapter = DbProviderFactories.GetFactory(ConfigurationManager.ConnectionStrings("samm").ProviderName).CreateDataAdapter()
                Dim r_dtt As New DataTable
                r_dad.SelectCommand = r_cmd
                r_dad.Fill(r_dtt)
                Return r_dtt
            End Using
        End Function

        Public Shared Function f_obj_escalar(ByVal p_str_sql As String, ByVal ParamArray p_arr_parametros() As Object) As Object
            Using r_cnn As DbConnection = f_cnn_abrir(), r_cmd As DbCommand = f_cmd_crear(r_cnn, p_str_sql, p_arr_parametros)
                ' Returns the first column of the first row, or Nothing when there is no row;
                ' exceptions reach the caller, unlike with f_str_ejecutar.
                Return r_cmd.ExecuteScalar()
            End Using
        End Function

        Public Shared Function f_str_ejecutar(ByVal p_str_sql As String, ByVal ParamArray p_arr_parametros() As Object) As String
            Try
                Using r_cnn As DbConnection = f_cnn_abrir(), r_cmd As DbCommand = f_cmd_crear(r_cnn, p_str_sql, p_arr_parametros)
                    r_cmd.ExecuteNonQuery()
                End Using
                ' Returns an empty string on success and the exception message on failure; the
                ' affected row count is not checked, so an update that matches no row still
                ' returns an empty string.
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        Public Function f_strInsertar(ByVal p_str_licencia As String, ByVal p_str_empresa As String, Optional ByVal p_obj_transaccion As Object = Nothing) As String
            Dim r_lst_columnas As New List(Of String)
            Dim r_lst_valores As New List(Of Object)
            Dim r_arr_campos() As Object = f_arr_campos()
            ' The pairs are split into columns and values and the five audit columns are appended,
            ' so three pairs give eight columns with markers @p0 to @p7.
            For r_int_i As Integer = 0 To r_arr_campos.Length - 1 Step 2
                r_lst_columnas.Add(r_arr_campos(r_int_i))
                r_lst_valores.Add(r_arr_campos(r_int_i + 1))
            Next
            ' An empty company is stored as NULL, and active follows a_bol_active.
            Dim r_arr_auditoria() As Object = {If(a_bol_active, 1, 0), If(p_str_empresa = "", Nothing, p_str_empresa), p_str_licencia, f_str_ahora(), m_int_usuario}
            r_lst_columnas.AddRange({"active", "id_empresa", "licencia", "fechaModificacion", "id_usuarioModificacion"})
            r_lst_valores.AddRange(r_arr_auditoria)
            Try
                Using r_cnn As DbConnection = f_cnn_abrir()
                    ' Both commands use one connection because last_insert_rowid() reports the
                    ' rowid of the last insert made on that same connection.
                    f_cmd_crear(r_cnn, f_str_sqlInsertar(m_str_tabla, r_lst_columnas), r_lst_valores.ToArray).ExecuteNonQuery()
                    a_int_id = CInt(f_cmd_crear(r_cnn, "select last_insert_rowid()", {}).ExecuteScalar())
                    If m_str_tablaHija <> "" Then
                        ' The child row reuses the parent's id as @p0 and the same audit values as
                        ' @p1 to @p5, with no fields of its own; if it fails, the message is
                        ' returned while the parent row stays inserted and a_int_id keeps its id.
                        f_cmd_crear(r_cnn, f_str_sqlInsertar(m_str_tablaHija, New List(Of String) From {"id", "active", "id_empresa", "licencia", "fechaModificacion", "id_usuarioModificacion"}), New Object() {a_int_id}.Concat(r_arr_auditoria).ToArray).ExecuteNonQuery()
                    End If
                End Using
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        Private Shared Function f_str_sqlInsertar(ByVal p_str_tabla As String, ByVal p_lst_columnas As List(Of String)) As String
            ' One marker per column, numbered in the same order as the values list.
            Dim r_arr_marcas(p_lst_columnas.Count - 1) As String
            For r_int_i As Integer = 0 To p_lst_columnas.Count - 1
                r_arr_marcas(r_int_i) = "@p" & r_int_i
            Next
            ' With columns id_cargo and duracion this gives 'insert into t (id_cargo, duracion)
            ' values (@p0, @p1)'.
            Return "insert into " & p_str_tabla & " (" & String.Join(", ", p_lst_columnas) & ") values (" & String.Join(", ", r_arr_marcas) & ")"
        End Function

        Public Function f_strActualizar(Optional ByVal p_obj_transaccion As Object = Nothing) As String
            Dim r_arr_campos() As Object = f_arr_campos()
            Dim r_lst_valores As New List(Of Object)
            Dim r_str_sql As String = "update " & m_str_tabla & " set "
            For r_int_i As Integer = 0 To r_arr_campos.Length - 1 Step 2
                ' Markers are numbered from the current count of values, so two pairs give 'update
                ' t set a = @p0, b = @p1, ' before the audit part.
                r_str_sql &= r_arr_campos(r_int_i) & " = @p" & r_lst_valores.Count & ", "
                r_lst_valores.Add(r_arr_campos(r_int_i + 1))
            Next
            ' The last three markers follow the field values: with two pairs they are @p2, @p3 and
            ' 'where id = @p4'. The child table, active, company and licence are not updated here.
            r_str_sql &= "fechaModificacion = @p" & r_lst_valores.Count & ", id_usuarioModificacion = @p" & r_lst_valores.Count + 1 & " where id = @p" & r_lst_valores.Count + 2
            r_lst_valores.AddRange({f_str_ahora(), m_int_usuario, a_int_id})
            Return f_str_ejecutar(r_str_sql, r_lst_valores.ToArray)
        End Function

        Public Function f_strActivar(Optional ByVal p_obj_transaccion As Object = Nothing) As String
            Dim r_str_mensaje As String = ""
            ' The parent table is done first, then the child table when there is one; after the
            ' first error the rest is skipped and that message is returned.
            For Each r_str_tabla As String In {m_str_tabla, m_str_tablaHija}
                If r_str_tabla <> "" And r_str_mensaje = "" Then
                    r_str_mensaje = f_str_ejecutar("update " & r_str_tabla & " set active = @p0, fechaModificacion = @p1, id_usuarioModificacion = @p2 where id = @p3", If(a_bol_active, 1, 0), f_str_ahora(), m_int_usuario, a_int_id)
                End If
            Next
            Return r_str_mensaje
        End Function
    End Class
End Namespace
