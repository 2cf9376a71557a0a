Namespace Global.samm_controles
    'Enlaces (gui_funcionalidad tipo 4) y acciones (tipo 5) configurados para la página
    Public Class controles_barraHerramientas
        Inherits UserControl

        ''' <summary>
        ''' Holds the links and actions, with a ' | ' literal only between consecutive items.
        ''' </summary>
        Protected WithEvents plh_barra As PlaceHolder

        ''' <summary>
        ''' Raised from s_lnk_Click with a CommandEventArgs named accion whose argument is the row's
        ''' comando; handlers must cast e to read it.
        ''' </summary>
        Public Event AccionBarra As EventHandler

        'url y nombreControl de cada enlace creado en esta petición
        Private m_dic_enlaces As New Dictionary(Of HyperLink, String())

        '"nombre,query|nombre,query|": la query se agrega al enlace cuyo nombreControl es nombre
        Public Property a_str_parametrosLink() As String
            Get
                ' With 'nuevo,id=5|', a link whose nombreControl is nuevo and whose url is
                ' edit.aspx gets edit.aspx?id=5.
                Return If(CStr(ViewState("a_str_parametrosLink")), "")
            End Get
            Set(ByVal value As String)
                ViewState("a_str_parametrosLink") = value
            End Set
        End Property

        Public Property a_bln_inhabilitarTodos() As Boolean
            Get
                ' Kept in ViewState, so disabling on one request lasts across postbacks until it
                ' is set back.
                Return CBool(If(ViewState("a_bln_inhabilitarTodos"), False))
            End Get
            Set(ByVal value As Boolean)
                ViewState("a_bln_inhabilitarTodos") = value
            End Set
        End Property

        'Crea los enlaces y acciones con ID fijos; su estado y sus url se aplican al mostrarse (OnPreRender)
        Public Sub s_enlazar(ByVal p_bln_registroSeleccionado As Boolean)
            ' The page key is Request.Path without folder or extension, so /forms/cat_x.aspx gives
            ' cat_x. The controls are dynamic, so this must run on every request, postbacks
            ' included, early enough for LinkButton clicks to reach their handler; IDs built from
            ' the row id keep the control tree the same.
            Dim r_dtt As DataTable = capadatos.samm_datos.gui_funcionalidad.f_dtt_hijasPagina(System.IO.Path.GetFileNameWithoutExtension(Request.Path), "4, 5", "id, funcionalidad, nombreControl, id_tipofuncionalidad, url, comando")
            plh_barra.Controls.Clear()
            ' Clearing first lets a repeated call rebuild the bar without duplicates.
            m_dic_enlaces.Clear()
            For Each r_dtr As DataRow In r_dtt.Rows
                Dim r_ctl As WebControl
                If CInt(r_dtr("id_tipofuncionalidad")) = 4 Then
                    Dim r_hyp As New HyperLink
                    r_hyp.Text = r_dtr("funcionalidad").ToString
                    m_dic_enlaces(r_hyp) = {r_dtr("url").ToString, r_dtr("nombreControl").ToString}
                    r_ctl = r_hyp
                Else
                    Dim r_lnk As New LinkButton
                    r_lnk.Text = r_dtr("funcionalidad").ToString
                    r_lnk.CommandArgument = r_dtr("comando").ToString
                    r_lnk.CausesValidation = False
                    AddHandler r_lnk.Click, AddressOf s_lnk_Click
                    r_ctl = r_lnk
                End If
                r_ctl.ID = "ctl_barra" & r_dtr("id").ToString
                If plh_barra.Controls.Count > 0 Then plh_barra.Controls.Add(New LiteralControl(" | "))
                plh_barra.Controls.Add(r_ctl)
            Next
        End Sub

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            For Each r_ctl As Control In plh_barra.Controls
                If TypeOf r_ctl Is WebControl Then CType(r_ctl, WebControl).Enabled = Not a_bln_inhabilitarTodos
            Next
            For Each r_par As KeyValuePair(Of HyperLink, String()) In m_dic_enlaces
                'href tal cual: las url de gui_funcionalidad son relativas a la página, no a este control
                If a_bln_inhabilitarTodos Then
                    ' href is set through Attributes rather than NavigateUrl, so Enabled = False
                    ' alone would not drop it; it is removed here.
                    r_par.Key.Attributes.Remove("href")
                Else
                    r_par.Key.Attributes("href") = f_str_url(r_par.Value(0), r_par.Value(1))
                End If
            Next
        End Sub

        Private Function f_str_url(ByVal p_str_url As String, ByVal p_str_nombre As String) As String
            ' The first pair whose name before the comma equals the link's nombreControl wins; an
            ' entry with no comma or a comma at index 0, such as the empty one after a trailing |,
            ' is skipped.
            For Each r_str_par As String In a_str_parametrosLink.Split("|"c)
                Dim r_int_coma As Integer = r_str_par.IndexOf(","c)
                If r_int_coma > 0 AndAlso r_str_par.Substring(0, r_int_coma) = p_str_nombre Then
                    ' The query joins with & when the url already has a ?, so x.aspx?a=1 with id=5
                    ' gives x.aspx?a=1&id=5.
                    Return p_str_url & If(p_str_url.Contains("?"), "&", "?") & r_str_par.Substring(r_int_coma + 1)
                End If
            Next
            Return p_str_url
        End Function

        Private Sub s_lnk_Click(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent AccionBarra(Me, New CommandEventArgs("accion", CType(sender, LinkButton).CommandArgument))
        End Sub
    End Class
End Namespace
