Imports System.Net
Imports System.Xml
Imports System.IO
Imports System.Diagnostics

Partial Public Class ActualizarSistemas
    ''' <summary>
    ''' Base URL that Procesar first probes and then appends the archive name to, so it must end
    ''' with "/"; leerUbicaciones replaces it with the configured value.
    ''' </summary>
    Private direccionPagina As String = "http://archivos.example/ACTUALIZACIONES/"
    Private direccionRED As String
    Private NombreSistema As String = "Stock"
    Private aux As Integer
    Dim unRar As String
    Private HttpWReq As System.Net.HttpWebRequest
    Private web As System.Net.WebClient
    ''' <summary>
    ''' Result of the most recent extract or copy attempt; because every system overwrites it, after
    ''' RecorrerSistemas finishes it reflects only the last system that set it.
    ''' </summary>
    Public controlUp As Boolean = True
    Dim mThreadFic As Threading.Thread

    ''' <summary>
    ''' Once the updater closes, starts "Stock.exe" by relative name, so it resolves against the
    ''' process working directory; any launch failure is only shown in a message box.
    ''' </summary>
    Private Sub ActualizarSistemas_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            Dim NuevoProceso As Diagnostics.Process
            Dim unRar As String
            unRar = NombreSistema & ".exe"
            NuevoProceso = New Diagnostics.Process
            NuevoProceso.EnableRaisingEvents = False
            NuevoProceso.StartInfo.FileName = unRar
            NuevoProceso.Start()
            NuevoProceso.Close()


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The update runs on a separate thread so the form keeps painting; that thread reads the check
    ''' boxes directly, which works because Limpiar turns off the cross-thread check first.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Limpiar()
        Me.SetTopLevel(True)
        'llamara a la funcion con thread
        mThreadFic = New System.Threading.Thread(AddressOf RecorrerSistemas)
        mThreadFic.Start()
    End Sub

    Private Sub Limpiar()
        ' Turns off the check that would otherwise throw when RecorrerSistemas and Procesar touch
        ' controls from the worker thread.
        CheckForIllegalCrossThreadCalls = False
        Cursor = Cursors.Default
    End Sub


    ''' <summary>
    ''' Counts every top-level CheckBox into the field aux and returns True when at least one is
    ''' checked; with 3 boxes and 1 checked, aux becomes 3 and the result is True. Boxes inside
    ''' nested containers are not seen.
    ''' </summary>
    Private Function Verificar() As Boolean
        Dim v As System.Windows.Forms.Control
        Dim aux2 As Integer = 0
        aux = 0
        For Each v In Me.Controls
            If v.GetType.Equals(GetType(System.Windows.Forms.CheckBox)) Then
                aux = aux + 1
                Try
                    Dim cb As System.Windows.Forms.CheckBox = v
                    If cb.Checked Then
                        aux2 = aux2 + 1
                    End If
                Catch ex As Exception

                End Try
            End If
        Next
        ' No checked box, including a form with no check boxes at all, gives False.
        If aux2 = 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Walks the form's direct child check boxes in collection order and processes each checked
    ''' one, one system at a time.
    ''' </summary>
    Private Sub RecorrerSistemas()
        Dim v As System.Windows.Forms.Control
        For Each v In Me.Controls
            If v.GetType.Equals(GetType(System.Windows.Forms.CheckBox)) Then
                Try
                    Dim cb As System.Windows.Forms.CheckBox = v
                    If cb.Checked Then
                        ' The box's Tag must hold a DetalleSistema; any other value makes the cast
                        ' throw, which the Catch reports for that box before the loop moves on to
                        ' the next one.
                        Dim miSistema As DetalleSistema = cb.Tag
                        Dim codigo As String = miSistema.CodigoSistema & miSistema.NombreSistema & miSistema.Ubicacion
                        Procesar(miSistema)
                    End If
                Catch ex As Exception
                    MsgBox("Proceso no finalizado", MsgBoxStyle.Critical, "Update")
                End Try
            End If
        Next
        If Not controlUp Then
            MsgBox("La descarga no pudo ser completada...", MsgBoxStyle.Exclamation, "Update Error")
        End If
    End Sub

    ''' <summary>
    ''' Tries the internet server first and falls back to a file copy from the network share when a
    ''' WebException occurs. Example: NombreSistema "Stock" and Ubicacion "C:\App" give the target
    ''' "C:\App\Stock.rar".
    ''' </summary>
    Private Sub Procesar(ByVal d As DetalleSistema)
        Dim HttpWReq As Net.HttpWebRequest
        'la opcion intertet es para tener el link completo
        'con red es para tener solo el nombre y poder 
        'apuntar al servidor de la red
        Dim internet As String = ""
        Dim red As String = ""
        Dim raiz As String = ""
        Dim nomSistema As String = d.NombreSistema + ".rar"
        Dim ubicacion As String = d.Ubicacion


        Try
            'verifica si existe conexion a internet
            Try  'intertet
                ' Probes only the base URL, so an unreachable server is detected before the
                ' archive itself is requested.
                HttpWReq = CType(System.Net.HttpWebRequest.Create(direccionPagina), System.Net.HttpWebRequest)
                HttpWReq.KeepAlive = False
                HttpWReq.GetResponse()
                If Not HttpWReq.HaveResponse Then
                    MsgBox("No se pudo realizar la conexión con el Servidor de Internet." + vbCrLf + "Se intentará a travez del servidor de actualizaciones local...Aguarde un momento." _
                       , MsgBoxStyle.Information, "Update")
                    red = ubicacion & "\" & nomSistema
                    ' When the probe returns but HaveResponse is False, the method returns here
                    ' without downloading or copying anything.
                    Exit Sub
                End If

            Catch ex As Net.WebException
                MsgBox("No se pudo realizar la conexión con el Servidor de Internet." + vbCrLf + "Se intentará a travez del servidor de actualizaciones local...Aguarde un momento." _
                     , MsgBoxStyle.Information, "Update")
                red = ubicacion & "\" & nomSistema
                ActualizarDesdeRed(direccionRED & nomSistema, red, ubicacion)
                Exit Sub
            Finally
                ' Finally also runs after the Exit Sub statements above, so the request is aborted
                ' on every path.
                HttpWReq.Abort()
            End Try

            Try
                internet = direccionPagina & nomSistema
                red = ubicacion & "\" & nomSistema
                HttpWReq = CType(System.Net.HttpWebRequest.Create(internet), System.Net.HttpWebRequest)
                HttpWReq.KeepAlive = True
                ' GetResponse throws a WebException for error statuses such as a missing archive,
                ' so that case also ends in the network fallback below.
                HttpWReq.GetResponse()
                'aqui verifica la existencia del archivo
                If HttpWReq.HaveResponse Then
                    Dim webClient As New System.Net.WebClient
                    ' Writes the archive into the system's folder, overwriting any earlier copy.
                    webClient.DownloadFile(internet, red)
                    Try
                        ' Builds an UnRar command run from the system folder, e.g. "C:\App\UnRar"
                        ' e -ep -o+ "C:\App\Stock.rar" "C:\App" -x*.jpg: it extracts without
                        ' stored paths, overwrites existing files and skips .jpg entries.
                        unRar = """" & ubicacion & "\UnRar"" e -ep -o+ """ & red & """ """ & ubicacion & """  -x*.jpg"
                        ' Shell does not wait by default, so the completion message can appear
                        ' before extraction has finished; controlUp only records that the process
                        ' started.
                        Shell(unRar, AppWinStyle.Hide)
                        MsgBox("Descarga completada...", MsgBoxStyle.Information, "Update web")
                        controlUp = True
                    Catch ex As Exception
                        controlUp = False
                        MsgBox("No se pudo descomprimir el archivo", MsgBoxStyle.Information, "Sistema")
                    End Try
                Else
                    MsgBox("No existen actualizaciones disponibles en el Servidor de Internet", MsgBoxStyle.Information, "Update")
                End If

            Catch ex As Net.WebException
                MsgBox("No se pudo realizar la conexión con el Servidor de Internet." + vbCrLf + "Se intentará a travez del servidor de actualizaciones local...Aguarde un momento." _
                     , MsgBoxStyle.Information, "Update")

                'apuntara al servidor de la raiz ya que no tiene internet
                raiz = direccionRED & nomSistema
                red = ubicacion & "\" & nomSistema
                ActualizarDesdeRed(raiz, red, ubicacion)
                Exit Sub
            Finally
                HttpWReq.Abort()
            End Try
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            'reactivamos los controles
            Me.Enabled = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' raiz is the full source path on the share, red the local target and ubicacion the extraction
    ''' folder; the copy overwrites the local archive and is then extracted the same way as a
    ''' download.
    ''' </summary>
    Private Sub ActualizarDesdeRed(ByVal raiz As String, ByVal red As String, ByVal ubicacion As String)
        Try
            System.IO.File.Copy(raiz, red, True)
            unRar = """" & ubicacion & "\UnRar"" e -ep -o+ """ & red & """ """ & ubicacion & """  -x*.jpg"
            Shell(unRar, AppWinStyle.Hide)
            MsgBox("Descarga completada...", MsgBoxStyle.Information, "Update red")
            controlUp = True
        Catch exRed As Exception
            ' Failures here show no message of their own; RecorrerSistemas reports them once after
            ' the loop, based on controlUp.
            controlUp = False
        End Try
    End Sub

#Region "Menu Contextual"
    Private Sub ContextMenu_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContextMenu1.Popup
        Dim c As ContextMenu = CType(sender, ContextMenu)
        Dim cb As CheckBox = CType(c.SourceControl, CheckBox)
        Dim miSistema As DetalleSistema = cb.Tag()
    End Sub

    ''' <summary>
    ''' SourceControl is the check box that was right-clicked, so the folder choice applies to that
    ''' box's system.
    ''' </summary>
    Private Sub MenuItem2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        Dim item As MenuItem = CType(sender, MenuItem)
        Dim ct As ContextMenu = item.GetContextMenu()
        Dim cb As CheckBox = CType(ct.SourceControl, CheckBox)
        Dim miSistema As DetalleSistema = cb.Tag()
        actualizarUbicacion(miSistema)
    End Sub

    ''' <summary>
    ''' On OK, updates the in-memory object at once and persists the folder to the XML file under
    ''' its CodigoSistema; Cancel leaves both unchanged.
    ''' </summary>
    Private Sub actualizarUbicacion(ByVal d As DetalleSistema)
        'vamos a crear el cuadro de dialogo para elegir la ubicacion del archivo en el disco
        'y llamaremos a la funcion que grabara la ubicacion 
        FolderBrowser.Description = ""
        FolderBrowser.RootFolder = System.Environment.SpecialFolder.Desktop

        FolderBrowser.ShowNewFolderButton = True
        If FolderBrowser.ShowDialog() = DialogResult.OK Then
            d.Ubicacion = FolderBrowser.SelectedPath
            grabarUbicacion(d.Ubicacion, d.CodigoSistema)

        End If

    End Sub


    ''' <summary>
    ''' Reads Ondanet2.xml from the folder of the executing assembly; in each section every "add"
    ''' node overwrites the previous value, so the last one wins. A missing section makes the
    ''' indexer return Nothing and the For Each throw.
    ''' </summary>
    Private Sub leerUbicaciones()
        Dim ensemblado As System.Reflection.Assembly
        Dim archivoConf As System.IO.FileInfo
        Dim nodo As XmlNode
        Dim direccion As String
        Dim aux As String
        ensemblado = System.Reflection.Assembly.GetExecutingAssembly
        aux = ensemblado.Location
        direccion = aux
        direccion = System.IO.Path.GetDirectoryName(aux)

        archivoConf = New System.IO.FileInfo(direccion & "\Ondanet2.xml")

        Dim documento As New System.Xml.XmlDocument
        documento.Load(archivoConf.FullName)

        Dim direcc As String
        For Each nodo In documento("configuration")("Sistemas")
            If nodo.Name = "add" Then
                direcc = nodo.Attributes.GetNamedItem("codigo").Value
            End If
        Next
        For Each nodo In documento("configuration")("Direccion")
            If nodo.Name = "add" Then
                direccionPagina = nodo.Attributes.GetNamedItem("direccion").Value

            End If
        Next
        For Each nodo In documento("configuration")("DireccionRED")
            If nodo.Name = "add" Then
                direccionRED = nodo.Attributes.GetNamedItem("direccionRED").Value

            End If
        Next
    End Sub

    ''' <summary>
    ''' Changes the ubicacion attribute of the first "add" node whose codigo matches exactly
    ''' (case-sensitive) and then saves the whole file; when nothing matches, the file is rewritten
    ''' unchanged.
    ''' </summary>
    Private Sub grabarUbicacion(ByVal ubicacion As String, ByVal codigoSistema As String)
        Dim ensemblado As System.Reflection.Assembly
        Dim archivoConf As System.IO.FileInfo
        Dim nodo As XmlNode
        Dim direccion As String
        Dim aux As String
        ensemblado = System.Reflection.Assembly.GetExecutingAssembly
        aux = ensemblado.Location
        direccion = aux
        direccion = System.IO.Path.GetDirectoryName(aux)

        archivoConf = New System.IO.FileInfo(direccion & "\Ondanet2.xml")

        Dim documento As New System.Xml.XmlDocument
        documento.Load(archivoConf.FullName)

        For Each nodo In documento("configuration")("Sistemas")
            If nodo.Name = "add" Then
                ' A matching node without a ubicacion attribute makes GetNamedItem return Nothing,
                ' and setting its Value then throws.
                If nodo.Attributes.GetNamedItem("codigo").Value.Equals(codigoSistema) Then
                    nodo.Attributes.GetNamedItem("ubicacion").Value = ubicacion
                    Exit For
                End If
            End If
        Next
        documento.Save(archivoConf.FullName)
    End Sub
#End Region
End Class
''' <summary>
''' Holds one system's code, display name and install folder; the check boxes carry instances in
''' their Tag, and Procesar and grabarUbicacion read them from there.
''' </summary>
Public Class DetalleSistema

    Dim vCodigo As String
    Dim vNombre As String
    Dim vUbicacion As String
    ''' <summary>
    ''' Shared across all instances; the constructor adds every new object to it, and no code here
    ''' ever removes one, so it keeps every instance alive for the life of the process.
    ''' </summary>
    Private Shared dm As ArrayList
    Public Sub New()
        'el array estatico
        If dm Is Nothing Then
            dm = New ArrayList
        End If
        dm.Add(Me)
    End Sub

    Public Property CodigoSistema() As String
        Get
            Return vCodigo
        End Get
        Set(ByVal Value As String)
            vCodigo = Value
        End Set
    End Property

    Public Property NombreSistema() As String
        Get
            Return vNombre
        End Get
        Set(ByVal Value As String)
            vNombre = Value
        End Set
    End Property

    Public Property Ubicacion() As String
        Get
            Return vUbicacion
        End Get
        Set(ByVal Value As String)
            vUbicacion = Value
        End Set
    End Property
End Class
