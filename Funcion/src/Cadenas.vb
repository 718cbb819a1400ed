Public Class Cadenas
    ''' <summary>
    ''' El texto sin blancos a los lados, cortado a largo caracteres.
    ''' </summary>
    Public Shared Function Truncar(ByVal texto As String, ByVal largo As Integer) As String
        texto = Trim(texto)
        If texto.Length > largo Then texto = texto.Substring(0, largo)
        Return texto
    End Function
End Class
