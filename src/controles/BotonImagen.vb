Namespace Global.controles
    ''' <summary>
    ''' Adds no members, so it behaves exactly as ImageButton.
    ''' </summary>
    Public Class BotonImagen
        Inherits ImageButton
    End Class
End Namespace
