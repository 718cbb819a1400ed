Option Explicit On 

Imports System.Reflection
Imports System.Threading
Imports System.Xml
Imports System.IO


''' <summary>
''' Updates an installed program from a network folder and then relaunches it. On load it reads the
''' program name and network folder from RedConfig.xml beside this assembly. A worker thread then
''' copies "&lt;name&gt;.rar" into this assembly's folder, extracts it with the UnRar tool found
''' there, and exits the application. Closing the form, which that exit also triggers, starts
''' "&lt;name&gt;.exe". Fields carry paths from leerUbicaciones to the worker, so it must run before
''' the thread starts.
''' </summary>
Public Class ActualizaRed
    Dim DatosSeguridad
    Dim direccionRED As String = ""
    Dim NombreSistema As String = ""
    Dim direccionSistema As String = ""
    Dim unRar As String = ""
    Dim direccionREDCopia As String = ""
    Dim archivoDescarga As String = ""
    Dim direccionDescarga As String = ""
    Dim direccionControl As String = ""
    Dim nombreArchivo As String = ""
    Dim dirOrigen As String = ""
    Dim dirDestino As String = ""
    Dim DestinoUnrar As String = ""

    Dim mThreadFic As Thread 'Declaracion de Hilo

    Private Sub ActualizaRed_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

      
        Try

            ' Only a bare file name is given, so it resolves against the current working
            ' directory, e.g. IDSistema "Ventas" runs "Ventas.exe".
            Dim sistema As String = NombreSistema + ".exe"
            Dim miProceso As New Process()
            miProceso.EnableRaisingEvents = False
            miProceso.StartInfo.FileName = sistema
            miProceso.Start()
            ' Close frees this Process object's handle; the started program keeps running.
            miProceso.Close()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    
    End Sub


    Private Sub ActualizaRed_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Call Limpiar()
        leerUbicaciones()
        Me.SetTopLevel(True)

        mThreadFic = New Thread(AddressOf RecorrerSistemas) 'Creacion de hilo para que se corra en forma independiente
        mThreadFic.Start()

    End Sub

    Private Sub Limpiar()
        ' Lets the worker touch controls directly, though it still routes its updates through
        ' Invoke.
        CheckForIllegalCrossThreadCalls = False
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub leerUbicaciones()
        Dim myAssembly As [Assembly] = [Assembly].GetExecutingAssembly()
        Dim strPathAndName As String = myAssembly.Location
        Dim strPath As String = strPathAndName
        strPath = System.IO.Path.GetDirectoryName(strPathAndName)
        direccionSistema = strPath
        ' The config must sit next to the assembly; if it is missing, Load throws inside the Load
        ' event, outside any Try.
        Dim InfoArchivo As New FileInfo(strPath + "\RedConfig.xml")
        Dim xmlDoc As New XmlDocument()
        xmlDoc.XmlResolver = Nothing
        'carga lo sdatos del archivo al documento
        xmlDoc.Load(InfoArchivo.FullName)
        'carga la coleccion de xmlNode del archivo
        Dim xmlNod As XmlNode
        ' Only "add" children of configuration/Usuario count; a repeated key overwrites the
        ' earlier value, and a missing key leaves the field empty.
        For Each xmlNod In xmlDoc("configuration")("Usuario")
            If xmlNod.Name = "add" Then
                If xmlNod.Attributes.GetNamedItem("key").Value = "IDSistema" Then NombreSistema = xmlNod.Attributes.GetNamedItem("value").Value
                If xmlNod.Attributes.GetNamedItem("key").Value = "direccionRED" Then direccionRED = xmlNod.Attributes.GetNamedItem("value").Value
            End If
        Next
    End Sub

    Private Sub RecorrerSistemas()

        Procesar(direccionSistema)

        ' Runs on the UI thread once Procesar returns, whether or not the update succeeded.
        Me.Invoke(New MethodInvoker(AddressOf Application.Exit))

    End Sub

    Private Sub Procesar(ByVal Ubicacion As String)

        nombreArchivo = NombreSistema + ".rar"
        direccionSistema = Ubicacion

        Try

            Try

                direccionREDCopia = direccionRED + nombreArchivo
                direccionDescarga = direccionSistema + "\" + nombreArchivo

                Try
                    FileCopy(direccionREDCopia, direccionDescarga)
                    Me.Invoke(New MethodInvoker(AddressOf MostrarDescarga))
                    System.Threading.Thread.Sleep(5000)              'Retarda acción 5 seg
                    ' Extracts without stored paths (-ep), overwriting (-o+), into the assembly
                    ' folder, skipping .jpg files; quotes keep paths with spaces intact.
                    unRar = """" + direccionSistema + "\UnRar"" e -ep -o+ """ + direccionDescarga + """ """ + direccionSistema + """  -x*.jpg"
                    ' True makes Shell wait until UnRar exits.
                    Shell(unRar, AppWinStyle.Hide, True)
                    System.Threading.Thread.Sleep(2000)
                Catch ex As Exception
                    MsgBox(ex.Message(), MsgBoxStyle.Exclamation, "Update Error")
                    ' Leaving here still runs the outer Finally.
                    Exit Sub
                End Try

            Catch ex As Exception
                MsgBox(ex.Message(), MsgBoxStyle.Exclamation, "Update Error")
            End Try

        Finally
            ' Runs on every path, re-enabling the form and resetting the cursor.
            Me.Invoke(New MethodInvoker(AddressOf RestaurarFormulario))
        End Try

    End Sub

    Private Sub MostrarDescarga()
        Label1.Text = "Descargando Actualización..."
    End Sub

    Private Sub RestaurarFormulario()
        Me.Enabled = True
        Me.Cursor = Cursors.Default
    End Sub

   

End Class
