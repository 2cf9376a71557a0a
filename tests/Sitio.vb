Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports Xunit

<CollectionDefinition("sitio")>
Public Class ColeccionSitio
    Implements ICollectionFixture(Of Sitio)
End Class

''' <summary>Serves the site with serve.sh over a fresh samm.db on free loopback ports.</summary>
Public Class Sitio
    Implements IDisposable

    Public ReadOnly Property Url As String
    Private ReadOnly r_proceso As Process

    Public Sub New()
        Dim p_str_raiz = AppContext.BaseDirectory
        Do Until File.Exists(Path.Combine(p_str_raiz, "serve.sh"))
            p_str_raiz = Path.GetDirectoryName(p_str_raiz.TrimEnd("/"c))
        Loop
        For Each p_str_archivo In Directory.GetFiles(Path.Combine(p_str_raiz, "src", "App_Data"), "samm.db*")
            File.Delete(p_str_archivo)
        Next
        Dim p_int_puerto = f_int_puertoLibre()
        Url = $"http://127.0.0.1:{p_int_puerto}/"
        r_proceso = Process.Start(New ProcessStartInfo("setsid", $"bash serve.sh {p_int_puerto}") With {.WorkingDirectory = p_str_raiz})
        Try
            Using r_cli As New HttpClient() With {.Timeout = TimeSpan.FromSeconds(90)}
                Dim p_dat_limite = DateTime.Now.AddSeconds(60)
                Do
                    If r_proceso.HasExited Then Throw New Exception("serve.sh ended")
                    Try
                        r_cli.GetAsync(Url & "forms/cat/frm_cat_catalogo_equipo.aspx?usuario=admin").Result.Dispose()
                        Exit Do
                    Catch ex As Exception When DateTime.Now < p_dat_limite
                        Threading.Thread.Sleep(500)
                    End Try
                Loop
            End Using
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    ' A port free both for nginx and for the fastcgi server at port + 1000.
    Private Shared Function f_int_puertoLibre() As Integer
        Do
            Dim r_esc As New TcpListener(IPAddress.Loopback, 0)
            r_esc.Start()
            Dim p_int_puerto = CType(r_esc.LocalEndpoint, IPEndPoint).Port
            r_esc.Stop()
            If p_int_puerto + 1000 > 65535 Then Continue Do
            Try
                Dim r_otro As New TcpListener(IPAddress.Loopback, p_int_puerto + 1000)
                r_otro.Start()
                r_otro.Stop()
                Return p_int_puerto
            Catch ex As SocketException
            End Try
        Loop
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If r_proceso.HasExited Then Return
        Process.Start("kill", $"-TERM -- -{r_proceso.Id}").WaitForExit()
        r_proceso.WaitForExit(10000)
    End Sub
End Class
