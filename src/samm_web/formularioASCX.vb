''' <summary>
''' Gives record forms a shared base. Their state, selected id and uid are kept in ViewState, so
''' they survive postbacks. Setting the state calls the overridable s_estadoCambiado hook.
''' Subclasses supply their search filter and record binding through f_str_obtenerFiltro and
''' s_enlazar. s_actualizaGrilla raises ActualizaGrilla so the hosting page can refresh its grid.
''' </summary>
Public Enum enu_estadoFormulario
    lista
    nuevo
    editar
    duplicar
End Enum

'Base de los formularios de registro que cargan las páginas de grilla y formulario
Public Class formularioASCX
    Inherits UserControl

    Public Event ActualizaGrilla As EventHandler

    ''' <summary>
    ''' Public fields with no storage of their own; they keep only what the owner assigns during the
    ''' current request.
    ''' </summary>
    Public a_bln_puedeBuscar As Boolean
    Public a_bln_puedeCrear As Boolean
    Public a_bln_puedeEditar As Boolean

    Public Property a_enu_estadoFormulario() As enu_estadoFormulario
        Get
            ' Before any assignment the state reads as lista.
            Return CType(If(ViewState("a_enu_estadoFormulario"), enu_estadoFormulario.lista), enu_estadoFormulario)
        End Get
        Set(ByVal value As enu_estadoFormulario)
            ViewState("a_enu_estadoFormulario") = value
            ' The hook runs on every assignment, even when the value is unchanged.
            s_estadoCambiado()
        End Set
    End Property

    Public Property a_int_idRegistroSeleccionado() As Integer
        Get
            ' Unset reads as 0, because CInt(Nothing) is 0.
            Return CInt(ViewState("a_int_idRegistroSeleccionado"))
        End Get
        Set(ByVal value As Integer)
            ViewState("a_int_idRegistroSeleccionado") = value
        End Set
    End Property

    Public Property a_str_uid() As String
        Get
            Return CStr(ViewState("a_str_uid"))
        End Get
        Set(ByVal value As String)
            ViewState("a_str_uid") = value
        End Set
    End Property

    ''' <summary>
    ''' The base supplies no filter; subclasses add their conditions.
    ''' </summary>
    Public Overridable Function f_str_obtenerFiltro() As String
        Return ""
    End Function

    ''' <summary>
    ''' Empty here, so a form that does not override it binds nothing.
    ''' </summary>
    Public Overridable Sub s_enlazar(ByVal p_int_id As Integer)
    End Sub

    Protected Overridable Sub s_estadoCambiado()
    End Sub

    ''' <summary>
    ''' Handlers run synchronously before this method returns.
    ''' </summary>
    Protected Sub s_actualizaGrilla(ByVal e As EventArgs)
        RaiseEvent ActualizaGrilla(Me, e)
    End Sub
End Class
