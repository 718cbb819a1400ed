Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' Cifra y descifra un archivo entero (Total.xml) con AES: la clave es el SHA-256 de
''' claveSecreta y el vector de inicio, distinto cada vez, va en los primeros 16 bytes del archivo.
''' </summary>
Public Class ClassEncryp

    ''' <summary>
    ''' SHA-256 yields 32 bytes, so the key is always AES-256. A Nothing secret is hashed as the
    ''' empty string. The IV is left as Aes.Create generated it, so each encryption gets a new one.
    ''' </summary>
    Private Shared Function Crear(ByVal claveSecreta As String) As Aes
        Dim aes As Aes = Aes.Create()
        Using sha As SHA256 = SHA256.Create()
            aes.Key = sha.ComputeHash(Text.Encoding.UTF8.GetBytes(If(claveSecreta, "")))
        End Using
        Return aes
    End Function

    Public Sub EncryptFile(ByVal archivoEntrada As String, ByVal archivoSalida As String, ByVal claveSecreta As String)
        Dim datos() As Byte = File.ReadAllBytes(archivoEntrada)
        Using aes As Aes = Crear(claveSecreta), salida As FileStream = File.Create(archivoSalida)
            ' The IV is written unencrypted before the ciphertext. The file layout is 16 IV bytes
            ' followed by the ciphertext, which is what DecryptFile reads back.
            salida.Write(aes.IV, 0, aes.IV.Length)
            ' Disposing the CryptoStream writes the final padded block. Without that step the
            ' output would be truncated and decryption would fail.
            Using cifrado As New CryptoStream(salida, aes.CreateEncryptor(), CryptoStreamMode.Write)
                cifrado.Write(datos, 0, datos.Length)
            End Using
        End Using
    End Sub

    Public Sub DecryptFile(ByVal archivoEntrada As String, ByVal archivoSalida As String, ByVal claveSecreta As String)
        ' The plaintext is buffered in memory and written only after the input is closed. A wrong
        ' key therefore throws before archivoSalida is touched, and the output path may be the
        ' input file itself.
        Dim claro As New MemoryStream
        Using aes As Aes = Crear(claveSecreta), entrada As FileStream = File.OpenRead(archivoEntrada)
            Dim iv(15) As Byte
            If entrada.Read(iv, 0, 16) <> 16 Then Throw New CryptographicException("Archivo cifrado incompleto: " & archivoEntrada)
            aes.IV = iv
            Using descifrado As New CryptoStream(entrada, aes.CreateDecryptor(), CryptoStreamMode.Read)
                descifrado.CopyTo(claro)
            End Using
        End Using
        File.WriteAllBytes(archivoSalida, claro.ToArray())
    End Sub
End Class
