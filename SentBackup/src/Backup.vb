Imports System.Data.SqlClient
Imports System.IO
Imports System.IO.Compression

''' <summary>
''' Copia de seguridad de la base de datos de la conexión configurada (Total.xml), hecha por el
''' servidor en un archivo .ONDABCK, y su restauración. El servidor escribe y lee esos archivos,
''' así que la carpeta tiene que estar a su alcance. Los errores salen como excepciones.
''' </summary>
Public Class Backup
    Dim ser As New BD.ABD

    Private Shared Sub Ejecutar(ByVal cnn As SqlConnection, ByVal sql As String, ByVal archivo As String)
        Dim cmd As New SqlCommand(sql, cnn)
        cmd.CommandTimeout = 0
        cmd.Parameters.AddWithValue("@ARCHIVO", archivo)
        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Escribe &lt;base&gt;_&lt;aaaaMMdd_HHmmss&gt;.ONDABCK en la carpeta direccion. Con comprimir, el
    ''' servidor escribe primero la copia .bak y el .ONDABCK es un ZIP que la contiene; con
    ''' eliminarTemporales ese .bak se borra después.
    ''' </summary>
    Public Function Backup(ByVal direccion As String, ByVal comprimir As Boolean, ByVal eliminarTemporales As Boolean) As Boolean
        Dim cnn As SqlConnection = ser.Abrir()
        Try
            Dim nombre As String = Path.Combine(Path.GetFullPath(direccion), cnn.Database & "_" & Now.ToString("yyyyMMdd_HHmmss"))
            Dim copia As String = nombre & If(comprimir, ".bak", ".ONDABCK")
            Ejecutar(cnn, "BACKUP DATABASE [" & cnn.Database & "] TO DISK = @ARCHIVO WITH INIT", copia)
            If comprimir Then
                Using zip As ZipArchive = ZipFile.Open(nombre & ".ONDABCK", ZipArchiveMode.Create)
                    zip.CreateEntryFromFile(copia, Path.GetFileName(copia), CompressionLevel.Optimal)
                End Using
                If eliminarTemporales Then File.Delete(copia)
            End If
            Return True
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Restaura la base de datos de la conexión desde direccion, un .ONDABCK hecho por Backup
    ''' (comprimido o no), reemplazándola. Se conecta a master y cierra las demás sesiones de la base.
    ''' </summary>
    Public Function Restaurar(ByVal direccion As String) As Boolean
        Dim copia As String = Path.GetFullPath(direccion), temporal As String = Nothing
        Dim firma(3) As Byte
        Using f As FileStream = File.OpenRead(copia)
            f.Read(firma, 0, 4)
        End Using
        If firma(0) = &H50 AndAlso firma(1) = &H4B AndAlso firma(2) = 3 AndAlso firma(3) = 4 Then ' "PK": ZIP
            temporal = copia & ".bak"
            Using zip As ZipArchive = ZipFile.OpenRead(copia)
                zip.Entries(0).ExtractToFile(temporal, True)
            End Using
            copia = temporal
        End If
        SqlConnection.ClearAllPools()
        Dim cnn As SqlConnection = ser.Abrir()
        Try
            Dim base As String = cnn.Database
            cnn.ChangeDatabase("master")
            Ejecutar(cnn, "ALTER DATABASE [" & base & "] SET SINGLE_USER WITH ROLLBACK IMMEDIATE " &
                     "RESTORE DATABASE [" & base & "] FROM DISK = @ARCHIVO WITH REPLACE " &
                     "ALTER DATABASE [" & base & "] SET MULTI_USER", copia)
            Return True
        Finally
            ser.Cerrar(cnn)
            SqlConnection.ClearAllPools()
            If temporal IsNot Nothing Then File.Delete(temporal)
        End Try
    End Function
End Class
