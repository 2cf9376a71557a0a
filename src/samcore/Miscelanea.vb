Namespace Global.samcore
    Public Class Miscelanea
        ''' <summary>
        ''' Returns whatever Visual Basic IsNumeric decides, so its culture-dependent parsing
        ''' applies.
        ''' </summary>
        Public Shared Function f_bol_esnumero(ByVal p_str_texto As String) As Boolean
            Return IsNumeric(p_str_texto)
        End Function
    End Class
End Namespace
