Imports System.Net
Imports System.IO
Imports System.Xml

''' <summary>
''' Form that, on load, reads the system name from RedConfig.xml beside the executable. On a worker
''' thread it downloads that name plus ".rar" from the update site into the same folder, extracts it
''' with UnRar and exits the application. Closing the form then starts the system's executable.
''' </summary>
Public Class ActualizaInternet
    Dim HttpWReq As HttpWebRequest
    Dim web As WebClient
    ''' <summary>
    ''' Filled by leerUbicaciones and used for both the archive name and the executable started on
    ''' close. It stays empty if no matching entry is found.
    ''' </summary>
    Dim NombreSistema As String = ""
    Dim direccionPagina As String = "http://descargas.example/sistema/"
    Dim mThreadFic As System.Threading.Thread
    Dim direccionSistema As String = ""
    Dim nombreArchivo As String = ""
    Dim archivoDescarga As String = ""
    Dim direccionDescarga As String = ""
    Dim unRar As String = ""

    ''' <summary>
    ''' Starts NombreSistema plus ".exe" by bare file name, with no folder prefix. For example,
    ''' "Ventas" starts "Ventas.exe". Close only releases the Process object; the started program
    ''' keeps running.
    ''' </summary>
    Private Sub ActualizaInternet_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            Dim mUnNombreProceso As String
            Dim mUnProceso As Process
            Dim PathDelejecutable As String

            mUnNombreProceso = NombreSistema & ".exe"
            PathDelejecutable = mUnNombreProceso
            mUnProceso = New Process
            mUnProceso.EnableRaisingEvents = False
            mUnProceso.StartInfo.FileName = PathDelejecutable

            mUnProceso.Start()
            mUnProceso.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ActualizaInternet_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Limpiar()
        ' This must run before the thread starts, because Procesar reads NombreSistema and
        ' direccionSistema.
        leerUbicaciones()

        ' necesario para el multihilo
        ' e Invokerequired
        Me.SetTopLevel(True)
        mThreadFic = New System.Threading.Thread(AddressOf RecorrerSistemas)
        mThreadFic.Start()
    End Sub

    Private Sub Limpiar()

        ' Solucionar el problema "Operación de referencia cruzada a través de subprocesos válida"
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
        Me.Cursor = Windows.Forms.Cursors.Default
    End Sub


    Private Sub RecorrerSistemas()

        Procesar(direccionSistema)

        ' This runs whatever Procesar's outcome is. Exit closes the form, so FormClosed relaunches
        ' the system after every update attempt.
        Application.Exit()

    End Sub
    Private Sub leerUbicaciones()

        Dim assemblyLocation As String = Reflection.Assembly.GetExecutingAssembly().Location
        Dim assemblyDirectory As String = ""
        assemblyDirectory = System.IO.Path.GetDirectoryName(assemblyLocation)
        Me.direccionSistema = assemblyDirectory
        Dim archivoConfiguracion = New FileInfo(assemblyDirectory & "\RedConfig.xml")

        'Declaramos otros objetos:
        Dim myDOMDoc As XmlDocument
        Dim myXMLNode As XmlNode

        myDOMDoc = New XmlDocument()
        myDOMDoc.Load(archivoConfiguracion.FullName)

        ' Only children of configuration/Usuario are scanned, and the first "add" whose key is
        ' IDSistema wins. A missing file or element makes Load or this loop throw inside the Load
        ' handler.
        For Each myXMLNode In myDOMDoc("configuration")("Usuario")

            If myXMLNode.Name = "add" Then
                If myXMLNode.Attributes.GetNamedItem("key").Value = "IDSistema" Then
                    Me.NombreSistema = myXMLNode.Attributes.GetNamedItem("value").Value
                    Exit For
                End If

            End If
        Next
    End Sub
    Private Sub Procesar(ByVal Ubicacion As String)
        Dim HttpWReq As HttpWebRequest = Nothing
        Dim web As WebClient

        nombreArchivo = Me.NombreSistema & ".rar"
        direccionSistema = Ubicacion

        Try

            ' This probes the base address first. GetResponse throws WebException on a connection
            ' failure or an error status, so the catch below handles those cases and returns
            ' before any download.
            Try 'Verifica Conectividad con Servidor de Internet


                'verificar si existe actualizacion
                HttpWReq = HttpWebRequest.Create(direccionPagina)
                HttpWReq.KeepAlive = False
                HttpWReq.GetResponse()
                If HttpWReq.HaveResponse = False Then
                    MsgBox("No se pudo realizar la conexión con el Servidor de Internet." & vbCrLf & "Favor verifique su conexion a Internet.", MsgBoxStyle.Information, "Update")
                    Exit Sub
                End If
            Catch ex As WebException
                MsgBox("No se pudo realizar la conexión con el Servidor de actualizaciones." & vbCrLf & "Verfique si está conectado a Internet o tiene acceso al Servidor de Actualizaciones local.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Update Error")
                Exit Sub
            Finally

                HttpWReq.Abort()

            End Try


            ' With "Ventas", the URL is the base address plus "Ventas.rar", saved as "Ventas.rar"
            ' in the executable's folder.
            archivoDescarga = direccionPagina + nombreArchivo

            direccionDescarga = direccionSistema & "\" & nombreArchivo
            HttpWReq = HttpWebRequest.Create(archivoDescarga)
            HttpWReq.KeepAlive = True
            ' If the archive is absent, the server's error status makes GetResponse throw. The
            ' outer catch then shows the exception text, not the no-updates message.
            HttpWReq.GetResponse()

            If HttpWReq.HaveResponse() = True Then

                Me.Label1.Text = "Este proceso puede tardar varios minutos..."

                web = New WebClient

                web.DownloadFile(archivoDescarga, direccionDescarga)

                Try
                    Me.Label1.Text = "Aguarde un momento por favor..actualizando sistema..."
                    ' The command runs UnRar from the executable's folder with "e" and -ep to drop
                    ' stored paths and -o+ to overwrite existing files. -x*.jpg skips JPEG
                    ' entries, and the output goes into the executable's folder.
                    unRar = """" & direccionSistema & "\UnRar"" e -ep -o+ """ & direccionDescarga & """ """ & direccionSistema & """  -x*.jpg"
                    ' Shell returns without waiting for UnRar to finish, so the message and the
                    ' following Application.Exit can come before extraction completes.
                    Shell(unRar, vbHide) 'Hide
                    MsgBox("Descarga completada...", MsgBoxStyle.Information, "Update web")


                Catch ex As Exception
                    MsgBox("No se pudo descomprimir el archivo", MsgBoxStyle.Information, "Sistema")
                End Try

            Else

                MsgBox("No existen actualizaciones disponibles en el Servidor de Internet", MsgBoxStyle.Information, "Update")
            End If

        Catch ex As Exception

            MsgBox(ex.ToString)
        Finally
            ' This also runs after the early Exit Sub paths, restoring the form and cursor.
            Me.Enabled = True
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try

    End Sub


End Class
