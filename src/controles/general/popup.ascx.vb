Namespace Global.samm_controles
    'Ventana emergente: confirmación (a_str_control = "", a_str_parametro "accion|mensaje|tabla|id")
    'o contenedor de un control de ~/controles/ que expone a_str_parametro, s_enlazar() y f_str_guardar()
    Public Class controles_general_popup
        Inherits UserControl

        Protected WithEvents pnl_popup As Panel
        Protected WithEvents lbl_titulo As Label
        Protected WithEvents lbl_mensaje As Label
        Protected WithEvents plh_contenido As PlaceHolder
        Protected WithEvents btn_aceptar As Button
        Protected WithEvents btn_cancelar As Button

        ''' <summary>
        ''' Raised only when a confirmation is accepted, or when the content control saves without
        ''' error. CommandName "aceptarConfirmar" carries the action, and "aceptar" carries the
        ''' control path.
        ''' </summary>
        Public Event aceptar As EventHandler

        Public Property a_str_titulo() As String
            Get
                Return CStr(ViewState("a_str_titulo"))
            End Get
            Set(ByVal value As String)
                ViewState("a_str_titulo") = value
            End Set
        End Property

        Public Property a_str_control() As String
            Get
                ' A missing value reads as "", which puts the popup in confirmation mode.
                Return If(CStr(ViewState("a_str_control")), "")
            End Get
            Set(ByVal value As String)
                ViewState("a_str_control") = value
            End Set
        End Property

        Public Property a_str_parametro() As String
            Get
                Return If(CStr(ViewState("a_str_parametro")), "")
            End Get
            Set(ByVal value As String)
                ViewState("a_str_parametro") = value
            End Set
        End Property

        Public Property a_bol_mostrarSAMM() As Boolean
            Get
                Return CBool(If(ViewState("a_bol_mostrarSAMM"), False))
            End Get
            Set(ByVal value As Boolean)
                ViewState("a_bol_mostrarSAMM") = value
            End Set
        End Property

        'Al mostrarse carga el control indicado (o el mensaje de confirmación)
        Public Property a_bol_visible() As Boolean
            Get
                Return CBool(If(ViewState("a_bol_visible"), False))
            End Get
            Set(ByVal value As Boolean)
                ' Each assignment empties the placeholder and the message; content is built again
                ' only when showing.
                ViewState("a_bol_visible") = value
                pnl_popup.Visible = value
                plh_contenido.Controls.Clear()
                lbl_mensaje.Text = ""
                If Not value Then Return
                lbl_titulo.Text = a_str_titulo
                If a_str_control = "" Then
                    ' Only the second field is shown, and with no "|" there is no message. For
                    ' example, "borrar|Eliminar?|equipo|5" shows Eliminar?.
                    Dim r_arr As String() = a_str_parametro.Split("|"c)
                    If r_arr.Length > 1 Then lbl_mensaje.Text = r_arr(1)
                Else
                    Dim r_ctl As Control = f_ctl_cargarContenido()
                    ' The loaded control must have a public a_str_parametro property, or this line
                    ' throws. It is set before s_enlazar so binding can use it; s_enlazar itself
                    ' is optional.
                    r_ctl.GetType.GetProperty("a_str_parametro").SetValue(r_ctl, a_str_parametro, Nothing)
                    Dim r_met As Reflection.MethodInfo = r_ctl.GetType.GetMethod("s_enlazar", Type.EmptyTypes)
                    If r_met IsNot Nothing Then r_met.Invoke(r_ctl, Nothing)
                End If
            End Set
        End Property

        Private Function f_ctl_cargarContenido() As Control
            Dim r_ctl As Control = LoadControl("~/controles/" & a_str_control)
            ' A fixed ID lets btn_aceptar_Click find the control and lets the recreated control
            ' match its posted values and ViewState.
            r_ctl.ID = "ctl_contenido"
            plh_contenido.Controls.Add(r_ctl)
            Return r_ctl
        End Function

        'Vuelve a crear el control de contenido para que recupere su ViewState y sus campos enviados
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            pnl_popup.Visible = a_bol_visible
            ' Dynamic controls are not recreated automatically on postback; the count check avoids
            ' adding a second copy.
            If a_bol_visible AndAlso a_str_control <> "" AndAlso plh_contenido.Controls.Count = 0 Then
                f_ctl_cargarContenido()
            End If
        End Sub

        Protected Sub btn_aceptar_Click(ByVal sender As Object, ByVal e As EventArgs)
            If a_str_control = "" Then
                a_bol_visible = False
                ' The first parameter field, the action, becomes the CommandArgument.
                RaiseEvent aceptar(Me, New CommandEventArgs("aceptarConfirmar", a_str_parametro.Split("|"c)(0)))
                Return
            End If
            Dim r_ctl As Control = plh_contenido.FindControl("ctl_contenido")
            ' The content control must expose a parameterless f_str_guardar. An empty result means
            ' saved; otherwise the popup stays open showing the error.
            Dim r_str_error As String = CStr(r_ctl.GetType.GetMethod("f_str_guardar", Type.EmptyTypes).Invoke(r_ctl, Nothing))
            If r_str_error = "" Then
                a_bol_visible = False
                RaiseEvent aceptar(Me, New CommandEventArgs("aceptar", a_str_control))
            Else
                lbl_mensaje.Text = r_str_error
            End If
        End Sub

        Protected Sub btn_cancelar_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' Hiding also empties the placeholder, so the content control is discarded.
            a_bol_visible = False
        End Sub
    End Class
End Namespace
