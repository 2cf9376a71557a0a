Namespace Global.samm_controles
    'Un enlace por cada vista (gui_funcionalidad tipo 1) del formulario de la página
    Public Class controles_generales_tabs
        Inherits UserControl

        Protected WithEvents plh_tabs As PlaceHolder

        Public Event mostrarTab As EventHandler

        Private Property a_bln_habilitados() As Boolean
            Get
                Return CBool(If(ViewState("a_bln_habilitados"), False))
            End Get
            Set(ByVal value As Boolean)
                ViewState("a_bln_habilitados") = value
            End Set
        End Property

        'Crea los enlaces (la página lo llama en su Init en cada petición; los ID son fijos)
        Public Sub s_enlazar()
            ' Reads type "1" rows for this page, named by its file name without extension (for
            ' example, /x/equipos.aspx gives "equipos").
            Dim r_dtt As DataTable = capadatos.samm_datos.gui_funcionalidad.f_dtt_hijasPagina(System.IO.Path.GetFileNameWithoutExtension(Request.Path), "1", "id, funcionalidad, nombreControl")
            plh_tabs.Controls.Clear()
            For Each r_dtr As DataRow In r_dtt.Rows
                Dim r_lnk As New LinkButton
                ' The ID comes from the row id, so each link gets the same ID on every request and
                ' its Click postback reaches it.
                r_lnk.ID = "lnk_tab" & r_dtr("id").ToString
                r_lnk.Text = r_dtr("funcionalidad").ToString
                ' The control name travels in CommandArgument and is handed to mostrarTab
                ' listeners as both command name and argument.
                r_lnk.CommandArgument = r_dtr("nombreControl").ToString
                r_lnk.CausesValidation = False
                AddHandler r_lnk.Click, AddressOf s_lnk_Click
                ' The separator goes only between links, never before the first one.
                If plh_tabs.Controls.Count > 0 Then plh_tabs.Controls.Add(New LiteralControl(" | "))
                plh_tabs.Controls.Add(r_lnk)
            Next
        End Sub

        Public Sub s_habilitarLinks(ByVal p_int_id As Integer)
            ' Stored in ViewState, so the links stay enabled across postbacks until
            ' s_inhabilitarLinks is called.
            a_bln_habilitados = True
        End Sub

        Public Sub s_inhabilitarLinks()
            a_bln_habilitados = False
        End Sub

        ''' <summary>
        ''' Applied at PreRender so the links recreated in Init get the latest flag; literal
        ''' separators are skipped.
        ''' </summary>
        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            For Each r_ctl As Control In plh_tabs.Controls
                If TypeOf r_ctl Is LinkButton Then CType(r_ctl, LinkButton).Enabled = a_bln_habilitados
            Next
        End Sub

        Private Sub s_lnk_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim r_str_control As String = CType(sender, LinkButton).CommandArgument
            ' Listeners get the control name as both command name and argument.
            RaiseEvent mostrarTab(Me, New CommandEventArgs(r_str_control, r_str_control))
        End Sub
    End Class
End Namespace
