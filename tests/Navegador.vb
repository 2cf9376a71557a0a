Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>One person's browser: its own cookies (one session); posts the last page's form back.</summary>
Public Class Navegador
    ''' <summary>
    ''' One client with its own CookieContainer, so the ASP.NET session cookie is sent back on every
    ''' call.
    ''' </summary>
    Private ReadOnly m_cli As HttpClient
    Private ReadOnly m_base As Uri
    ''' <summary>
    ''' The address of the last response after redirects; form actions resolve against it.
    ''' </summary>
    Public Property Url As Uri
    Public Property Html As String = ""
    Public Property Estado As HttpStatusCode

    Public Sub New(p_str_base As String)
        ' .Result blocks each call, waiting up to 120 seconds.
        m_cli = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {.Timeout = TimeSpan.FromSeconds(120)}
        m_cli.DefaultRequestHeaders.Add("User-Agent", "Mozilla/5.0")
        m_base = New Uri(p_str_base)
        Url = m_base
    End Sub

    ''' <summary>GET of a URL relative to the site's root (or absolute).</summary>
    Public Function Abrir(p_str_url As String) As String
        Return f_str_leer(m_cli.GetAsync(New Uri(m_base, p_str_url)).Result)
    End Function

    ''' <summary>Posts the form like a browser; a field given Nothing is left out (an unchecked box); values joined by vbLf go under one name.</summary>
    Public Function Enviar(Optional campos As IDictionary(Of String, String) = Nothing, Optional boton As String = Nothing) As String
        Dim r_lst As New List(Of KeyValuePair(Of String, String))
        Dim s_agregar = Sub(n As String, v As String) r_lst.Add(New KeyValuePair(Of String, String)(n, v))
        ' Scans fields in page order. select and textarea are matched with their content, input on
        ' its own.
        For Each m As Match In Regex.Matches(Html, "<(?<t>select|textarea)\b(?<a>[^>]*)>(?<c>.*?)</\k<t>>|<(?<t>input)\b(?<a>[^>]*)>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Dim r_atr = f_dic_atributos(m.Groups("a").Value)
            Dim r_str_nombre = r_atr.GetValueOrDefault("name")
            ' Fields with no name, or marked disabled, are not sent, as in a browser.
            If r_str_nombre Is Nothing OrElse r_atr.ContainsKey("disabled") Then Continue For
            Dim r_str_tipo = r_atr.GetValueOrDefault("type", "text").ToLower()
            Select Case m.Groups("t").Value.ToLower()
                Case "select"
                    Dim r_ops = Regex.Matches(m.Groups("c").Value, "<option\b([^>]*)>([^<]*)", RegexOptions.IgnoreCase).Select(Function(o) (f_dic_atributos(o.Groups(1).Value), o.Groups(2).Value)).ToList()
                    Dim r_sel = r_ops.Where(Function(o) o.Item1.ContainsKey("selected")).ToList()
                    ' A single select with no selected option sends its first option; a multiple
                    ' select sends none.
                    If r_sel.Count = 0 AndAlso r_ops.Count > 0 AndAlso Not r_atr.ContainsKey("multiple") Then r_sel.Add(r_ops(0))
                    For Each o In r_sel
                        ' An option without a value attribute sends its decoded, trimmed text.
                        s_agregar(r_str_nombre, o.Item1.GetValueOrDefault("value", WebUtility.HtmlDecode(o.Item2).Trim()))
                    Next
                Case "textarea"
                    ' Leading CR and LF characters are stripped, matching the newline browsers
                    ' drop after the textarea tag.
                    s_agregar(r_str_nombre, WebUtility.HtmlDecode(m.Groups("c").Value).TrimStart(ChrW(13)).TrimStart(ChrW(10)))
                Case Else
                    If r_str_tipo = "checkbox" OrElse r_str_tipo = "radio" Then
                        ' Only checked boxes are sent, with "on" when no value is given.
                        If r_atr.ContainsKey("checked") Then s_agregar(r_str_nombre, r_atr.GetValueOrDefault("value", "on"))
                    ElseIf r_str_tipo = "submit" OrElse r_str_tipo = "image" Then
                        ' Only the clicked submit button is sent; image inputs never are at this
                        ' point.
                        If r_str_nombre = boton AndAlso r_str_tipo = "submit" Then s_agregar(r_str_nombre, r_atr.GetValueOrDefault("value", ""))
                    ElseIf r_str_tipo <> "button" AndAlso r_str_tipo <> "reset" AndAlso r_str_tipo <> "file" Then
                        s_agregar(r_str_nombre, r_atr.GetValueOrDefault("value", ""))
                    End If
            End Select
        Next
        If boton IsNot Nothing AndAlso Not r_lst.Any(Function(c) c.Key = boton) Then
            ' When the clicked name was not posted, as with an image button, .x and .y coordinates
            ' are sent, which ASP.NET reads as an image button click.
            s_agregar(boton & ".x", "1")
            s_agregar(boton & ".y", "1")
        End If
        If campos IsNot Nothing Then
            ' Given names replace the page's values rather than adding to them. A Nothing value
            ' thus removes the field.
            r_lst.RemoveAll(Function(c) campos.ContainsKey(c.Key))
            For Each c In campos.Where(Function(x) x.Value IsNot Nothing)
                ' A value "a" + vbLf + "b" is posted as two entries under the same name.
                For Each v In c.Value.Split(ChrW(10))
                    s_agregar(c.Key, v)
                Next
            Next
        End If
        ' An empty or missing action posts back to the current Url.
        Dim r_str_accion = f_dic_atributos(Regex.Match(Html, "<form\b([^>]*)>", RegexOptions.IgnoreCase).Groups(1).Value).GetValueOrDefault("action", "")
        Return f_str_leer(m_cli.PostAsync(New Uri(Url, r_str_accion), New FormUrlEncodedContent(r_lst)).Result)
    End Function

    Private Function f_str_leer(p_res As HttpResponseMessage) As String
        Using p_res
            ' The request URI after redirects, which later relative posts build on.
            Url = p_res.RequestMessage.RequestUri
            Estado = p_res.StatusCode
            Html = p_res.Content.ReadAsStringAsync().Result
        End Using
        Return Html
    End Function

    Private Shared Function f_dic_atributos(p_str_tag As String) As Dictionary(Of String, String)
        Dim r_dic As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        ' An attribute without a value, such as disabled or selected, is stored as "" so
        ' ContainsKey still finds it. Single, double and unquoted values are all accepted.
        For Each m As Match In Regex.Matches(p_str_tag, "([\w:.-]+)(?:\s*=\s*(?:""([^""]*)""|'([^']*)'|([^\s>]+)))?")
            r_dic(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value)
        Next
        Return r_dic
    End Function
End Class
