' Stands in for the larger program's sign-in: signs in the seg_usuario named by ?usuario=
' (the first active user when none is named) and fills the session the pages read.
Imports System.Configuration
Imports System.Data.Common
Imports System.Web

Public Class ModuloIngreso
    Implements IHttpModule

    Public Sub Init(app As HttpApplication) Implements IHttpModule.Init
        AddHandler app.PostAcquireRequestState, AddressOf s_ingresar
    End Sub

    Public Sub Dispose() Implements IHttpModule.Dispose
    End Sub

    Private Sub s_ingresar(sender As Object, e As EventArgs)
        Dim r_ctx = CType(sender, HttpApplication).Context
        If r_ctx.Session Is Nothing OrElse r_ctx.Session("id_usuario") IsNot Nothing Then Return
        Dim r_cs = ConfigurationManager.ConnectionStrings("samm")
        Dim r_fab = DbProviderFactories.GetFactory(r_cs.ProviderName)
        Using r_con = r_fab.CreateConnection()
            r_con.ConnectionString = r_cs.ConnectionString
            r_con.Open()
            Using r_cmd = r_con.CreateCommand()
                Dim r_str_usuario = r_ctx.Request.QueryString("usuario")
                r_cmd.CommandText = "select id, rol, id_empresa from seg_usuario where active = 1" &
                    If(String.IsNullOrEmpty(r_str_usuario), "", " and usuario = @usuario") & " order by id limit 1"
                Dim r_par = r_cmd.CreateParameter()
                r_par.ParameterName = "@usuario"
                r_par.Value = If(r_str_usuario, "")
                r_cmd.Parameters.Add(r_par)
                Using r_lec = r_cmd.ExecuteReader()
                    If Not r_lec.Read() Then Return
                    r_ctx.Session("id_usuario") = Convert.ToInt32(r_lec(0))
                    r_ctx.Session("rol") = Convert.ToString(r_lec(1))
                    r_ctx.Session("id_empresa") = Convert.ToInt32(r_lec(2))
                End Using
            End Using
        End Using
    End Sub
End Class
