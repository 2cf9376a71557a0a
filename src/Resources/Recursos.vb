'Acceso tipado a los recursos globales (App_GlobalResources) que leen las páginas
Namespace Resources
    ''' <summary>
    ''' Each shared property reads one key from the global resource file whose class key is passed
    ''' as the first argument, so the class names used here must match the resource file names.
    ''' </summary>
    Public Class res_controles
        Public Shared ReadOnly Property editar() As String
            Get
                ' The lookup goes through the current UI culture of the request, so the same key
                ' can give different text per culture.
                Return CStr(HttpContext.GetGlobalResourceObject("res_controles", "editar"))
            End Get
        End Property
        Public Shared ReadOnly Property eliminar() As String
            Get
                Return CStr(HttpContext.GetGlobalResourceObject("res_controles", "eliminar"))
            End Get
        End Property
    End Class

    Public Class res_mensajes
        Public Shared ReadOnly Property confirmarEliminacion() As String
            Get
                Return CStr(HttpContext.GetGlobalResourceObject("res_mensajes", "confirmarEliminacion"))
            End Get
        End Property
    End Class

    Public Class res_metadata
        ''' <summary>
        ''' Keys are plain strings, so a misspelled key or class key only shows up at run time,
        ''' never when compiling.
        ''' </summary>
        Public Shared ReadOnly Property cat_catalogo_catalogo_codigo() As String
            Get
                Return CStr(HttpContext.GetGlobalResourceObject("res_metadata", "cat_catalogo_catalogo_codigo"))
            End Get
        End Property
        Public Shared ReadOnly Property cat_catalogo_equipo_catalogo_equipo() As String
            Get
                Return CStr(HttpContext.GetGlobalResourceObject("res_metadata", "cat_catalogo_equipo_catalogo_equipo"))
            End Get
        End Property
        Public Shared ReadOnly Property equ_equipo_equipo() As String
            Get
                Return CStr(HttpContext.GetGlobalResourceObject("res_metadata", "equ_equipo_equipo"))
            End Get
        End Property
    End Class
End Namespace
