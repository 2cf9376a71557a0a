Namespace Global.samm_controles
    ''' <summary>
    ''' Adds no members, so it behaves exactly like the inherited information panel.
    ''' </summary>
    Public Class controles_general_informacionMovil
        Inherits controles_general_informacion
    End Class
End Namespace
