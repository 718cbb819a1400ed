Public Class Sistema
    ''' <summary>
    ''' Carpeta del programa (donde están las librerías y los archivos de configuración),
    ''' con la barra final cuando conBarra es True.
    ''' </summary>
    Public Function AppPath(ByVal conBarra As Boolean) As String
        Dim asm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
        Dim direccion As String = IO.Path.GetDirectoryName(asm.Location)
        If conBarra Then direccion = direccion & "\"
        Return direccion
    End Function
End Class
