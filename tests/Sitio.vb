Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports Xunit

''' <summary>
''' xUnit builds one Sitio for every test class marked Collection("sitio") and disposes it after
''' them all, so those classes share one server and one database and are not run in parallel with
''' each other.
''' </summary>
<CollectionDefinition("sitio")>
Public Class ColeccionSitio
    Implements ICollectionFixture(Of Sitio)
End Class

''' <summary>Serves the site with serve.sh over a fresh samm.db on free loopback ports.</summary>
Public Class Sitio
    Implements IDisposable

    Public ReadOnly Property Url As String
    Private ReadOnly m_proceso As Process

    Public Sub New()
        Dim r_str_raiz = AppContext.BaseDirectory
        ' Climbs from the test output folder one directory at a time until serve.sh is found; the
        ' loop has no other exit.
        Do Until File.Exists(Path.Combine(r_str_raiz, "serve.sh"))
            r_str_raiz = Path.GetDirectoryName(r_str_raiz.TrimEnd("/"c))
        Loop
        ' The pattern also matches companion files such as samm.db-wal, so the site starts over an
        ' empty database.
        For Each r_str_archivo In Directory.GetFiles(Path.Combine(r_str_raiz, "src", "App_Data"), "samm.db*")
            File.Delete(r_str_archivo)
        Next
        Dim r_int_puerto = f_int_puertoLibre()
        Url = $"http://127.0.0.1:{r_int_puerto}/"
        ' setsid puts serve.sh in its own process group, which Dispose signals as a whole.
        m_proceso = Process.Start(New ProcessStartInfo("setsid", $"bash serve.sh {r_int_puerto}") With {.WorkingDirectory = r_str_raiz})
        Try
            Using r_cli As New HttpClient() With {.Timeout = TimeSpan.FromSeconds(90)}
                ' Any HTTP response ends the wait, even an error status; only exceptions retry,
                ' and once the 60 seconds pass the filter lets the last one escape.
                Dim r_dat_limite = DateTime.Now.AddSeconds(60)
                Do
                    If m_proceso.HasExited Then Throw New Exception("serve.sh ended")
                    Try
                        r_cli.GetAsync(Url & "forms/cat/frm_cat_catalogo_equipo.aspx?usuario=admin").Result.Dispose()
                        Exit Do
                    Catch ex As Exception When DateTime.Now < r_dat_limite
                        Threading.Thread.Sleep(500)
                    End Try
                Loop
            End Using
        Catch
            ' Stops a half-started server before rethrowing, since xUnit never disposes a fixture
            ' whose constructor failed.
            Dispose()
            Throw
        End Try
    End Sub

    ' A port free both for nginx and for the fastcgi server at port + 1000.
    Private Shared Function f_int_puertoLibre() As Integer
        Do
            Dim r_esc As New TcpListener(IPAddress.Loopback, 0)
            r_esc.Start()
            ' Port 0 lets the system choose a free port; stopping releases it, so it could be
            ' taken again before serve.sh binds it.
            Dim r_int_puerto = CType(r_esc.LocalEndpoint, IPEndPoint).Port
            r_esc.Stop()
            ' port + 1000 must itself be a valid port.
            If r_int_puerto + 1000 > 65535 Then Continue Do
            Try
                Dim r_otro As New TcpListener(IPAddress.Loopback, r_int_puerto + 1000)
                r_otro.Start()
                r_otro.Stop()
                Return r_int_puerto
            Catch ex As SocketException
            End Try
        Loop
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_proceso.HasExited Then Return
        ' The negative id after "--" makes kill signal the whole process group, so children that
        ' serve.sh started also stop.
        Process.Start("kill", $"-TERM -- -{m_proceso.Id}").WaitForExit()
        m_proceso.WaitForExit(10000)
    End Sub
End Class
