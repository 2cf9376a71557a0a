Namespace Global.samm_controles
    'Panel de información: muestra el HTML que la página ya generó (el Literal lo conserva en ViewState)
    Public Class controles_general_informacion
        Inherits UserControl

        Protected WithEvents lit_informacion As Literal

        Public a_str_textoHtml As String
        Public a_bln_orientacionVertical As Boolean
        Public a_str_tabla As String
        Public a_int_id As Integer

        Public Sub s_eligeTabla()
            lit_informacion.Text = a_str_textoHtml
        End Sub
    End Class
End Namespace
