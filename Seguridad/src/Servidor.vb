' Edits the connection settings (client, server, database, user, password) held in a Coneccion
' object and writes them out as an encrypted, archived file, with an upload of that archive over
' FTP. On load the five text boxes are filled from Coneccion. The save button checks the
' user/password pair, decrypts the settings file beside the assembly into a plain text file, and
' has Coneccion write the edited values there. It then re-encrypts that file, packs it with an
' external archiver and deletes the intermediate files, leaving only the archive for the upload
' button to send. The two gradient colours are read at construction and saved when changed.
Imports System.IO
Imports Funcion
Imports ClassLibrary1

Public Class Servidor
    Private keyAscii As Integer
    Dim tema As String
    Dim colorFondo As String
    Dim c As Control
    ''' <summary>
    ''' Holds the values shown in the five boxes; Leer copies from it and Button1_Click copies back
    ''' into it before saving.
    ''' </summary>
    Dim Coneccion As New Coneccion.Coneccion
    Dim eliminar As New Coneccion.Coneccion
    Dim Direccion As String
    Dim Color1, Color2 As String
    Dim QueArchivo As Integer = 1
    Dim sentSistema As Funcion.Sistema = New Funcion.Sistema()
    Dim encryp As ClassLibrary1.ClassEncryp = New ClassEncryp()
    ' Clave secreta para encriptar/desencriptar
    Const sSecretKey As String = "Password"
    ''' <summary>
    ''' Only an initial value; Button1_Click overwrites it with the folder of the running assembly
    ''' before decrypting.
    ''' </summary>
    Dim ruta As String = sentSistema.AppPath(False)

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()
        ' Runs after InitializeComponent because the caption and the two colour controls must
        ' already exist to be passed to LeerConfiguracionVentana.
        Dim sFBorrar As String = Text
        Call LeerConfiguracionVentana(sFBorrar, TopLeftColor.Color, BottomRightColor.Color)

        'Limpiando los controles
        LimpiarControles()
        TextoControles()

    End Sub

#Region " Eventos "
    Protected Overrides Sub OnPaintBackground(ByVal e As _
            System.Windows.Forms.PaintEventArgs)

        Dim gradiente As System.Drawing.Brush = Nothing
        Try
            ' An empty Catch means a failure to build the brush, such as a zero-height client
            ' area, skips the gradient fill instead of raising an error during painting.
            gradiente = New System.Drawing.Drawing2D.LinearGradientBrush _
                (ClientRectangle, TopLeftColor.Color, _
                BottomRightColor.Color, _
                System.Drawing.Drawing2D.LinearGradientMode.Vertical)
            e.Graphics.FillRectangle(gradiente, ClientRectangle)
        Catch
        Finally
            ' Disposed in Finally so the GDI brush is released even if FillRectangle throws.
            If Not gradiente Is Nothing Then gradiente.Dispose()
        End Try

    End Sub

    Private Sub ColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged

        ' Repaints immediately so the new gradient shows; the settings are saved only when both
        ' colour controls have the text "c", otherwise the change is visual only.
        Me.Refresh()
        If TopLeftColor.Text.Equals("c") And BottomRightColor.Text.Equals("c") Then
            Call GuardarConfiguracionVentana(Me.Text, TopLeftColor.Color, BottomRightColor.Color)
        End If

    End Sub

#End Region


#Region "Metodos de los Botones"
    Private Sub ABM_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Without this refresh, resizing would leave parts of the old gradient, because the brush
        ' is sized to ClientRectangle at paint time.
        Me.Refresh()
    End Sub
    Private Sub MadreABM_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Leer()
    End Sub
    Private Sub _KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Salir()
        End If
    End Sub
    Private Sub Salir()
        ' Escape and Button2 both close the form with DialogResult.No, so a caller shown with
        ' ShowDialog can tell cancel apart from other outcomes.
        Me.DialogResult = DialogResult.No
        Me.Close()
    End Sub
    Private Sub LimpiarControles()
        Dim control As Control
        control = Me
        LimpiarControlesContenedor(control)
    End Sub
    Private Sub TextoControles()
        Dim control As Control
        control = Me
        TextoControlesContenedor(control, "Black")
        ' Applied after TextoControlesContenedor so these specific captions are not replaced by
        ' the generic pass over all controls.
        Label3.Text = "Cliente"
        Label4.Text = "Servidor"
        Label5.Text = "Base"
        Label6.Text = "Usuario"
        Label7.Text = sSecretKey
        GroupBox1.Text = "Opciones"
        ToolTip1.SetToolTip(Me.Button1, "Guardar registro")
        ToolTip1.SetToolTip(Me.Button2, "Cancelar la operación actual")
    End Sub
#End Region

    Private Sub Leer()
        ' Called from the Load event, so the boxes reflect Coneccion as it is when the form first
        ' appears.
        FlatTextBox2.Text = Coneccion.Cliente
        FlatTextBox3.Text = Coneccion.Servidor
        FlatTextBox4.Text = Coneccion.BaseDatos
        FlatTextBox5.Text = Coneccion.Usuario
        FlatTextBox6.Text = Coneccion.Contraseña
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim carpeta As String
        ' User and password must be both empty or both filled. A blank user with a password, or a
        ' user with a blank password, stops the save and focuses the missing box.
        If FlatTextBox5.Text = "" Then
            If FlatTextBox6.Text <> "" Then
                MsgBox("Ingrese Usuario!", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, "Sistema")
                FlatTextBox5.Focus()
                Exit Sub
            End If
        Else
            If FlatTextBox6.Text = "" Then
                MsgBox("Ingrese Password!", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, "Sistema")
                FlatTextBox6.Focus()
                Exit Sub
            End If
        End If

        Dim Archivo As String = System.Reflection.Assembly.GetExecutingAssembly().Location
        ruta = Path.GetDirectoryName(Archivo)
        Dim Archivo2 As String = System.Reflection.Assembly.GetExecutingAssembly().Location
        Dim path2 As String = Path.GetDirectoryName(Archivo2)
        Direccion = path2
        ' The button stays disabled only while the file is decrypted; Finally re-enables it even
        ' if decryption throws, and that exception then ends the handler before any settings are
        ' written.
        Button1.Enabled = False
        Try
            encryp.DecryptFile(ruta + "\Total.xml", "D:\UltimoTotal\Total.Txt", sSecretKey)
        Finally
            Button1.Enabled = True
        End Try
        carpeta = "D:\UltimoTotal\Total.Txt"
        Coneccion.Cliente = FlatTextBox2.Text
        Coneccion.Servidor = FlatTextBox3.Text
        Coneccion.BaseDatos = FlatTextBox4.Text
        Coneccion.Usuario = FlatTextBox5.Text
        Coneccion.Contraseña = FlatTextBox6.Text
        ' Coneccion writes the edited values into the decrypted text file before it is encrypted
        ' again into Total.xml.
        Call Coneccion.guardarDatosConeccion(carpeta)
        encryp.EncryptFile("D:\UltimoTotal\Total.Txt", "D:\UltimoTotal\Total.xml", sSecretKey)
        ' The plain text copy is removed once its encrypted form exists, so only the encrypted
        ' file reaches the archiver.
        File.Delete("D:\UltimoTotal\Total.Txt")
        ' The archiver adds Total.xml to Total.rar, working in the output folder so the relative
        ' name resolves. WaitForExit keeps Total.xml from being deleted before the archiver has
        ' read it.
        Dim psi As New ProcessStartInfo("winrar.exe", "a -r D:\UltimoTotal\Total.rar Total.xml ")
        psi.WorkingDirectory = "D:\UltimoTotal"
        Process.Start(psi).WaitForExit()
        File.Delete("D:\UltimoTotal\Total.xml")
        MsgBox("Se procedio a la modificacion del Total", MsgBoxStyle.OkOnly)


    End Sub

    ''' <summary>
    ''' Up and Down move through the boxes in a loop (2, 3, 4, 5, 6 and back to 2). Enter moves
    ''' forward, and from the last box goes to Button1 instead of wrapping. e.Handled stops the key
    ''' from reaching the text box.
    ''' </summary>
    Private Sub FlatTextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FlatTextBox2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                e.Handled = True
                FlatTextBox6.Focus()
            Case Keys.Down
                e.Handled = True
                FlatTextBox3.Focus()
            Case Keys.Enter
                e.Handled = True
                FlatTextBox3.Focus()
        End Select
    End Sub

    Private Sub FlatTextBox3_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FlatTextBox3.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                e.Handled = True
                FlatTextBox2.Focus()
            Case Keys.Down
                e.Handled = True
                FlatTextBox4.Focus()
            Case Keys.Enter
                e.Handled = True
                FlatTextBox4.Focus()
        End Select
    End Sub

    Private Sub FlatTextBox4_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FlatTextBox4.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                e.Handled = True
                FlatTextBox3.Focus()
            Case Keys.Down
                e.Handled = True
                FlatTextBox5.Focus()
            Case Keys.Enter
                e.Handled = True
                FlatTextBox5.Focus()
        End Select
    End Sub

    Private Sub FlatTextBox5_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FlatTextBox5.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                e.Handled = True
                FlatTextBox4.Focus()
            Case Keys.Down
                e.Handled = True
                FlatTextBox6.Focus()
            Case Keys.Enter
                e.Handled = True
                FlatTextBox6.Focus()
        End Select


    End Sub

    Private Sub FlatTextBox6_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FlatTextBox6.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                e.Handled = True
                FlatTextBox5.Focus()
            Case Keys.Down
                e.Handled = True
                FlatTextBox2.Focus()
            Case Keys.Enter
                e.Handled = True
                Button1.Focus()
        End Select
    End Sub


    Private Sub _KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FlatTextBox2.KeyPress, FlatTextBox3.KeyPress, FlatTextBox4.KeyPress, FlatTextBox5.KeyPress, FlatTextBox6.KeyPress
        ' Any typed character found in noPermitida is marked handled, so it never reaches the box;
        ' all five boxes share this filter.
        keyAscii = Asc(e.KeyChar())
        If InStr(noPermitida, Chr(keyAscii)) > 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Salir()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim MyUri As String
        MyUri = "ftp://ftp.example/archivos_cliente/CARPETA"

        ' Uploads the Total.rar produced by Button1_Click; Subir_Archivo shows its own message for
        ' upload errors.
        Dim pathname As String = "D:\UltimoTotal\Total.rar"

        Dim path3 As String
        path3 = "D:\UltimoTotal\Total.rar"

        Dim archivo As String = "Total.rar"
        Try
            Subir_Archivo(pathname, "ftp://ftp.example/archivos_cliente/CARPETA/" & archivo, "usuario_ftp", "<FTP_PASSWORD>")
            Me.Refresh()

        Catch ex As Exception

            MsgBox("No se encuentra el archivo Total.rar")
        End Try
    End Sub


    ''' <summary>
    ''' My.Computer.Network.UploadFile takes the local file first and the remote address second, so
    ''' Url carries the local path and Path_Archivo the remote URL. True shows the progress dialog,
    ''' 2500 is the timeout in milliseconds, and UICancelOption.DoNothing means a user cancel raises
    ''' no exception.
    ''' </summary>
    Private Sub Subir_Archivo(ByVal Url As String, ByVal Path_Archivo As String, ByVal usuario As String, ByVal password As String)
        Try

            My.Computer.Network.UploadFile(Url, Path_Archivo, _
                                           usuario, _
                                           password, _
                                           True, 2500, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
            Mensaje("Archivo enviado con éxito")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error de conexión", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Returns an empty string on success and the exception message on failure, so callers test for
    ''' String.Empty rather than catching errors.
    ''' </summary>
    Public Function subirFichero(ByVal fichero As String, ByVal destino As String, ByVal dir As String) As String
        Dim origen As String = destino
        Dim usuario As String = "usuario_ftp"
        Dim password As String = "<FTP_PASSWORD>"
        Dim archivo As New IO.FileInfo(fichero)

        Dim req As Net.WebRequest = Net.WebRequest.Create(New Uri(destino))
        req.Method = Net.WebRequestMethods.Ftp.UploadFile
        req.Credentials = New Net.NetworkCredential(usuario, password)
        ' ContentLength is set from the file size so the FTP request knows how many bytes to
        ' expect.
        req.ContentLength = archivo.Length

        ' The array bound of 2048 gives 2049 elements, but each read asks for at most 2048 bytes.
        Dim b(2048) As Byte
        Dim l As Integer

        Dim stream As IO.FileStream = archivo.OpenRead
        Dim stream_datos As IO.Stream = Nothing
        Try
            'Informamos que se va a proceder a enviar el archivo
            stream_datos = req.GetRequestStream()

            ' Copies in chunks until Read returns 0. A 5000-byte file is read as 2048, 2048 and
            ' 904 bytes, then 0 ends the loop.
            l = stream.Read(b, 0, 2048)
            'Realizamos un bucle que vaya pasando los datos al servido FTP
            While l <> 0
                stream_datos.Write(b, 0, l)
                l = stream.Read(b, 0, 2048)
            End While

            stream_datos.Close()
            stream.Close()
            ' Reading and closing the response completes the FTP transfer; errors from the server
            ' show up here and are returned as the message.
            req.GetResponse().Close()

            Return String.Empty
        Catch ex As Exception

            Return ex.Message

        Finally
            If Not stream_datos Is Nothing Then stream_datos.Close()
            stream.Close()
        End Try

    End Function


    Private Sub FlatTextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlatTextBox2.TextChanged

    End Sub

    Private Sub FlatTextBox2_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlatTextBox2.Validated
        ' An empty Cliente shows a message and puts focus back on the box; the other four
        ' Validated handlers apply the same rule to their fields.
        If FlatTextBox2.Text.Length = 0 Then
            Mensaje("Cliente no puede quedar en blanco....")
            FlatTextBox2.Focus()
        End If
    End Sub

    Private Sub FlatTextBox3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlatTextBox3.TextChanged

    End Sub

    Private Sub FlatTextBox3_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlatTextBox3.Validated
        If FlatTextBox3.Text.Length = 0 Then
            Mensaje("Servidor no puede quedar en blanco....")
            FlatTextBox3.Focus()
        End If
    End Sub

    Private Sub FlatTextBox4_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlatTextBox4.TextChanged

    End Sub

    Private Sub FlatTextBox4_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlatTextBox4.Validated
        If FlatTextBox4.Text.Length = 0 Then
            Mensaje("La Base de Datos no puede quedar en blanco....")
            FlatTextBox4.Focus()
        End If
    End Sub

    Private Sub FlatTextBox5_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlatTextBox5.TextChanged

    End Sub

    Private Sub FlatTextBox5_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlatTextBox5.Validated
        If FlatTextBox5.Text.Length = 0 Then
            Mensaje("Usuario no puede quedar en blanco....")
            FlatTextBox5.Focus()
        End If
    End Sub

    Private Sub FlatTextBox6_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlatTextBox6.TextChanged

    End Sub

    Private Sub FlatTextBox6_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlatTextBox6.Validated
        If FlatTextBox6.Text.Length = 0 Then
            Mensaje("Contraseña no puede quedar en blanco....")
            FlatTextBox6.Focus()
        End If
    End Sub

End Class
