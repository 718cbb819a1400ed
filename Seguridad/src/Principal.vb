Imports System.IO
Imports System.Xml

''' <summary>
''' Start of the security console and the values every form shares: the logged user, company and
''' branch, the report objects and the helpers the forms call.
''' </summary>
Public Module Principal

#Region "Declaraciones"
    Public UsuNivel As Integer
    Public UsuCodigo As Long
    Public UsuDescripcion As String
    Public UsuPassword As String
    Public EmpDescripcion As String
    Public SucCodigo As Long
    Public SucDescripcion As String
    Public IpMaquina As String
    ''' <summary>Acceso sets it to 1 after a good login.</summary>
    Public Entrar As Integer

    Public funcion As New Funcion.Funcion
    Public informe As New TalnoTec.Informes
    Public Ver As VerInformes
    Public reporte As CrystalDecisions.CrystalReports.Engine.ReportClass
    Public MDI As Form

    ''' <summary>Characters the text boxes accept; every other key is swallowed.</summary>
    Public StringCadena As String
    ''' <summary>Characters the text boxes of Servidor refuse.</summary>
    Public noPermitida As String

    Public TAMANO1, TAMANO2, TAMANO3, TAMANO4, TAMANO5, TAMANO6 As String
    Public CONCOLOR1, CONCOLOR2, CONCOLOR3, CONCOLOR4 As String

    'Buscador
    Public CodigoBus As String
    Public NumCodigoBus As String
    Public DescripcionBus As String
    Public NombretablaBus As String

    ''' <summary>This system and its modules as Seguridad > Sistemas registers them.</summary>
    Public Const NumeroSistema As String = "10"
    Public Const DescripcionSistema As String = "SEGURIDAD"
    Public ReadOnly Modulos() As String = {"CONFIGURACION", "BACKUP", "RESTAURAR BACKUP", "EMPRESA", "SUCURSAL", "USUARIOS",
        "SISTEMAS", "HISTORIAL DE SUCESOS TABLAS", "HISTORIAL DE SUCESOS MOVIMIENTOS", "CAMBIO DE CONTRASEÑA",
        "ASIGNAR PERMISOS", "MONITOREO DE SUCESOS", "ELIMINAR HISTORIAL", "TERMINAR TRANSACCIONES", "INFORME DE PERMISOS",
        "TABLAS ACTUALIZADAS", "MOVIMIENTOS ACTUALIZADOS", "LISTADO DE MODULOS", "LISTADO DE SISTEMAS"}

    Private mEmpCodigo As Long
    ''' <summary>
    ''' Set by MDISeguridad's "Cambiar de Empresa" when it calls Main while its window still runs:
    ''' the login shows again once that window's loop has ended.
    ''' </summary>
    Private CambiarEmpresa As Boolean
#End Region

    Public Property EmpCodigo() As Long
        Get
            Return mEmpCodigo
        End Get
        Set(ByVal value As Long)
            mEmpCodigo = value
        End Set
    End Property

    ''' <summary>
    ''' Shows Acceso; after a good login opens MDISeguridad for the chosen company and branch.
    ''' </summary>
    <STAThread()>
    Public Sub Main()
        If Application.MessageLoop Then
            CambiarEmpresa = True
            Exit Sub
        End If
        Application.EnableVisualStyles()
        Call Inicializar()
        Do
            CambiarEmpresa = False
            Entrar = 0
            Dim frmAcceso As New Acceso
            frmAcceso.ShowDialog()
            frmAcceso.Dispose()
            If Entrar <> 1 Then Exit Do
            informe.empCodigo = EmpCodigo
            informe.empDescripcion = EmpDescripcion
            MDI = New MDISeguridad
            Application.Run(MDI)
        Loop While CambiarEmpresa
    End Sub

    Public Sub Inicializar()
        StringCadena = "ABCDEFGHIJKLMNÑOPQRSTUVWXYZabcdefghijklmnñopqrstuvwxyzÁÉÍÓÚáéíóúÜü0123456789 .,;:-_/\()[]*#@&+=?¿!¡$%<>" &
            Chr(8) & Chr(13) & Chr(3) & Chr(22) & Chr(24) & Chr(26)
        noPermitida = "'" & Chr(34)
        TAMANO1 = CStr(8.25)
        TAMANO2 = CStr(8.25)
        TAMANO3 = CStr(8.25)
        TAMANO4 = CStr(8.25)
        TAMANO5 = CStr(8.25)
        TAMANO6 = CStr(8.25)
        CONCOLOR1 = "Black"
        CONCOLOR2 = "Black"
        CONCOLOR3 = "SteelBlue"
        CONCOLOR4 = "Black"
        Try
            IpMaquina = System.Net.Dns.GetHostName
            For Each ip As System.Net.IPAddress In System.Net.Dns.GetHostAddresses(IpMaquina)
                If ip.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                    IpMaquina = ip.ToString
                    Exit For
                End If
            Next
        Catch ex As Exception
            IpMaquina = ""
        End Try
    End Sub

    ''' <summary>
    ''' Shows a message in the pop-up of the MDI window, or in the one given. An empty text or "0"
    ''' (what the validation helpers return when all is well) shows nothing.
    ''' </summary>
    Public Sub Mensaje(ByVal mensaje_desplegar As String, Optional ByVal popup As WinPopup.WinPopup = Nothing)
        If mensaje_desplegar Is Nothing OrElse mensaje_desplegar.Trim = "" OrElse mensaje_desplegar.Trim = "0" Then Exit Sub
        If popup Is Nothing AndAlso TypeOf MDI Is MDISeguridad AndAlso Not MDI.IsDisposed Then
            popup = CType(MDI, MDISeguridad).WinPopup1
        End If
        If popup Is Nothing Then
            MsgBox(mensaje_desplegar, MsgBoxStyle.Information, "Seguridad")
        Else
            popup.WinPopupTitulo = "Seguridad"
            popup.WinPopupMensaje = mensaje_desplegar
            popup.WinPopupAutoHide = True
            popup.WinPopupGosthSpeed = 25
            popup.WinPopupAutoShow = True
            popup.WinPopupGosth = True
        End If
    End Sub

    ''' <summary>
    ''' Gives the direct children of the form the shared fonts and colours.
    ''' </summary>
    Public Sub AsignarEventos(ByVal formulario As Form)
        Dim Fuente1 As Single = CSng(TAMANO1) + 0.25
        Dim Fuente2 As Single = CSng(TAMANO2) + 0.25
        Dim Fuente3 As Single = CSng(TAMANO3) + 0.25
        For Each Cajas As Control In formulario.Controls
            Select Case Cajas.GetType.Name
                Case "TextBox", "RadioButton", "TxtConta", "ComboBox"
                    Cajas.Font = New Font("Microsoft Sans Serif", Fuente1, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                    Cajas.ForeColor = Color.FromArgb(funcion.ColorRed(CONCOLOR1), funcion.ColorGreen(CONCOLOR1), funcion.ColorBlue(CONCOLOR1))
                Case "Label", "GroupBox"
                    Cajas.Font = New Font("Microsoft Sans Serif", Fuente2, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                    Cajas.ForeColor = Color.FromArgb(funcion.ColorRed(CONCOLOR2), funcion.ColorGreen(CONCOLOR2), funcion.ColorBlue(CONCOLOR2))
                Case "CheckBox"
                    Cajas.Font = New Font("Microsoft Sans Serif", Fuente1, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                    Cajas.ForeColor = Color.FromArgb(funcion.ColorRed(CONCOLOR4), funcion.ColorGreen(CONCOLOR4), funcion.ColorBlue(CONCOLOR4))
                Case "Button"
                    Cajas.Font = New Font("Microsoft Sans Serif", Fuente3, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                    Cajas.ForeColor = Color.FromArgb(funcion.ColorRed(CONCOLOR3), funcion.ColorGreen(CONCOLOR3), funcion.ColorBlue(CONCOLOR3))
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Seguridad > Sistemas: registers this system and its modules in SISTEMAS and MODULOS, so
    ''' that Asignar Permisos can grant them. What is already registered is kept.
    ''' </summary>
    Public Sub VerificarSistemas()
        Dim objUsuarios As New sentUsuarios.sentUsuarios
        Dim objAuditoria As New VelneLin.Auditoria
        Dim codSistema As Long = 0

        If Not objUsuarios.InsertarSistemas(EmpCodigo, UsuCodigo, NumeroSistema, DescripcionSistema) Then
            Mensaje("No se pudo registrar el sistema")
            Exit Sub
        End If
        For Each fila As DataRow In objAuditoria.DsSistemas(EmpCodigo).Rows
            If fila("NUMSISTEMA") = NumeroSistema Then codSistema = fila("CODIGO")
        Next
        For Each modulo As String In Modulos
            If Not objUsuarios.InsertarModulos(EmpCodigo, UsuCodigo, codSistema, modulo) Then
                Mensaje("No se pudo registrar el módulo " & modulo)
                Exit Sub
            End If
        Next
        Mensaje("Sistema " & DescripcionSistema & " y sus módulos registrados")
    End Sub

#Region "Configuración de ventanas"
    Private Function ArchivoConfiguracion() As FileInfo
        Dim asm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
        Return New FileInfo(Path.GetDirectoryName(asm.Location) & "\ElriVo.xml")
    End Function

    ''' <summary>Reads the colours saved under the window's title & "Color1" / "Color2".</summary>
    Public Sub LeerConfiguracionVentana(ByVal titulo As String, ByRef colorArriba As Color, ByRef colorAbajo As Color)
        Dim doc As New XmlDocument
        doc.Load(ArchivoConfiguracion.FullName)
        For Each nodo As XmlNode In doc("configuration")("Usuario")
            If nodo.Name = "add" Then
                If nodo.Attributes.GetNamedItem("key").Value = titulo & "Color1" Then
                    colorArriba = Color.FromName(nodo.Attributes.GetNamedItem("value").Value)
                End If
                If nodo.Attributes.GetNamedItem("key").Value = titulo & "Color2" Then
                    colorAbajo = Color.FromName(nodo.Attributes.GetNamedItem("value").Value)
                End If
            End If
        Next
    End Sub

    Public Sub GuardarConfiguracionVentana(ByVal titulo As String, ByVal colorArriba As Color, ByVal colorAbajo As Color)
        Dim fi As FileInfo = ArchivoConfiguracion()
        Dim doc As New XmlDocument
        doc.Load(fi.FullName)
        For Each nodo As XmlNode In doc("configuration")("Usuario")
            If nodo.Name = "add" Then
                If nodo.Attributes.GetNamedItem("key").Value = titulo & "Color1" Then
                    nodo.Attributes.GetNamedItem("value").Value = colorArriba.Name
                End If
                If nodo.Attributes.GetNamedItem("key").Value = titulo & "Color2" Then
                    nodo.Attributes.GetNamedItem("value").Value = colorAbajo.Name
                End If
            End If
        Next
        doc.Save(fi.FullName)
    End Sub
#End Region

#Region "Controles"
    ''' <summary>Empties the text boxes and combos inside the container, at any depth.</summary>
    Public Sub LimpiarControlesContenedor(ByVal contenedor As Control)
        For Each control As Control In contenedor.Controls
            If TypeOf control Is TextBox Then
                control.Text = ""
            ElseIf TypeOf control Is ComboBox Then
                CType(control, ComboBox).SelectedIndex = -1
            End If
            LimpiarControlesContenedor(control)
        Next
    End Sub

    ''' <summary>Gives the labels, check boxes and group boxes inside the container the named colour.</summary>
    Public Sub TextoControlesContenedor(ByVal contenedor As Control, ByVal color As String)
        For Each control As Control In contenedor.Controls
            If TypeOf control Is Label OrElse TypeOf control Is CheckBox OrElse TypeOf control Is GroupBox Then
                control.ForeColor = System.Drawing.Color.FromName(color)
            End If
            TextoControlesContenedor(control, color)
        Next
    End Sub
#End Region

End Module
