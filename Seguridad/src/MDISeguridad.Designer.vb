Partial Class MDISeguridad
    Inherits System.Windows.Forms.Form

    Friend WithEvents VsNetMenuProvider1 As vbWindowsUI.VSNetMenuProvider
    Friend WithEvents MenuConfiguracion As System.Windows.Forms.MenuItem
    Friend WithEvents MenuMadre As System.Windows.Forms.MenuItem
    Friend WithEvents MenuUsuarios As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuEmp As System.Windows.Forms.MenuItem
    Friend WithEvents MenuEmpresa As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuSalir As System.Windows.Forms.MenuItem
    Friend WithEvents MenuArchivos As System.Windows.Forms.MenuItem
    Friend WithEvents MenuProcesos As System.Windows.Forms.MenuItem
    Friend WithEvents MenuInformes As System.Windows.Forms.MenuItem
    Friend WithEvents MenuVentana As System.Windows.Forms.MenuItem
    Friend WithEvents MenuCerrar As System.Windows.Forms.MenuItem
    Friend WithEvents MenuOrganizar As System.Windows.Forms.MenuItem
    Friend WithEvents MenuCascada As System.Windows.Forms.MenuItem
    Friend WithEvents MenuMosaico As System.Windows.Forms.MenuItem
    Friend WithEvents MenuHorizontal As System.Windows.Forms.MenuItem
    Friend WithEvents MenuVertical As System.Windows.Forms.MenuItem
    Friend WithEvents MenuAyuda As System.Windows.Forms.MenuItem
    Friend WithEvents MenuAcercaDe As System.Windows.Forms.MenuItem
    Friend WithEvents MenuContenido As System.Windows.Forms.MenuItem
    Friend WithEvents MenuPrincipalSueldos As System.Windows.Forms.MainMenu
    Friend WithEvents MenuSueldos As System.Windows.Forms.MenuItem
    Friend WithEvents WinPopup1 As WinPopup.WinPopup
    Friend WithEvents MenuItem29 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem39 As System.Windows.Forms.MenuItem
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents MenuItem22 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem15 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem16 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem17 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem18 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem19 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem20 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem21 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem23 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem24 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem25 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem27 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem13 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem14 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem26 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem28 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem30 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem31 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem32 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem33 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem34 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem35 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem36 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem38 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem40 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem41 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem37 As System.Windows.Forms.MenuItem

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MDISeguridad))
        Me.VsNetMenuProvider1 = New vbWindowsUI.VSNetMenuProvider(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.MenuSueldos = New System.Windows.Forms.MenuItem
        Me.MenuItem39 = New System.Windows.Forms.MenuItem
        Me.MenuConfiguracion = New System.Windows.Forms.MenuItem
        Me.MenuItem13 = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem14 = New System.Windows.Forms.MenuItem
        Me.MenuMadre = New System.Windows.Forms.MenuItem
        Me.MenuItem12 = New System.Windows.Forms.MenuItem
        Me.MenuItem26 = New System.Windows.Forms.MenuItem
        Me.MenuItem28 = New System.Windows.Forms.MenuItem
        Me.MenuItem33 = New System.Windows.Forms.MenuItem
        Me.MenuItem32 = New System.Windows.Forms.MenuItem
        Me.MenuItem35 = New System.Windows.Forms.MenuItem
        Me.MenuItem30 = New System.Windows.Forms.MenuItem
        Me.MenuItem34 = New System.Windows.Forms.MenuItem
        Me.MenuItem31 = New System.Windows.Forms.MenuItem
        Me.MenuItem36 = New System.Windows.Forms.MenuItem
        Me.MenuItem37 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuEmpresa = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuSalir = New System.Windows.Forms.MenuItem
        Me.MenuUsuarios = New System.Windows.Forms.MenuItem
        Me.MenuEmp = New System.Windows.Forms.MenuItem
        Me.MenuArchivos = New System.Windows.Forms.MenuItem
        Me.MenuItem22 = New System.Windows.Forms.MenuItem
        Me.MenuItem41 = New System.Windows.Forms.MenuItem
        Me.MenuItem11 = New System.Windows.Forms.MenuItem
        Me.MenuItem21 = New System.Windows.Forms.MenuItem
        Me.MenuItem24 = New System.Windows.Forms.MenuItem
        Me.MenuItem25 = New System.Windows.Forms.MenuItem
        Me.MenuItem40 = New System.Windows.Forms.MenuItem
        Me.MenuProcesos = New System.Windows.Forms.MenuItem
        Me.MenuItem23 = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem27 = New System.Windows.Forms.MenuItem
        Me.MenuItem38 = New System.Windows.Forms.MenuItem
        Me.MenuInformes = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem29 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem15 = New System.Windows.Forms.MenuItem
        Me.MenuItem17 = New System.Windows.Forms.MenuItem
        Me.MenuItem16 = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuItem18 = New System.Windows.Forms.MenuItem
        Me.MenuItem19 = New System.Windows.Forms.MenuItem
        Me.MenuItem20 = New System.Windows.Forms.MenuItem
        Me.MenuItem10 = New System.Windows.Forms.MenuItem
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.MenuVentana = New System.Windows.Forms.MenuItem
        Me.MenuCerrar = New System.Windows.Forms.MenuItem
        Me.MenuOrganizar = New System.Windows.Forms.MenuItem
        Me.MenuCascada = New System.Windows.Forms.MenuItem
        Me.MenuMosaico = New System.Windows.Forms.MenuItem
        Me.MenuHorizontal = New System.Windows.Forms.MenuItem
        Me.MenuVertical = New System.Windows.Forms.MenuItem
        Me.MenuAyuda = New System.Windows.Forms.MenuItem
        Me.MenuAcercaDe = New System.Windows.Forms.MenuItem
        Me.MenuContenido = New System.Windows.Forms.MenuItem
        Me.MenuPrincipalSueldos = New System.Windows.Forms.MainMenu(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.WinPopup1 = New WinPopup.WinPopup
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'VsNetMenuProvider1
        '
        Me.VsNetMenuProvider1.ImageList = Me.ImageList1
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "")
        Me.ImageList1.Images.SetKeyName(1, "")
        Me.ImageList1.Images.SetKeyName(2, "")
        Me.ImageList1.Images.SetKeyName(3, "")
        Me.ImageList1.Images.SetKeyName(4, "")
        Me.ImageList1.Images.SetKeyName(5, "")
        Me.ImageList1.Images.SetKeyName(6, "")
        Me.ImageList1.Images.SetKeyName(7, "")
        Me.ImageList1.Images.SetKeyName(8, "")
        Me.ImageList1.Images.SetKeyName(9, "")
        Me.ImageList1.Images.SetKeyName(10, "")
        Me.ImageList1.Images.SetKeyName(11, "")
        Me.ImageList1.Images.SetKeyName(12, "")
        Me.ImageList1.Images.SetKeyName(13, "")
        Me.ImageList1.Images.SetKeyName(14, "")
        Me.ImageList1.Images.SetKeyName(15, "")
        '
        'MenuSueldos
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuSueldos, -1)
        Me.MenuSueldos.Index = 0
        Me.MenuSueldos.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem39, Me.MenuMadre, Me.MenuItem12, Me.MenuItem26, Me.MenuItem2, Me.MenuEmpresa, Me.MenuItem3, Me.MenuSalir})
        Me.MenuSueldos.OwnerDraw = True
        Me.MenuSueldos.Text = "&Seguridad"
        '
        'MenuItem39
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem39, 1)
        Me.MenuItem39.Index = 0
        Me.MenuItem39.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuConfiguracion, Me.MenuItem13, Me.MenuItem7, Me.MenuItem14})
        Me.MenuItem39.OwnerDraw = True
        Me.MenuItem39.Text = "Configuración"
        '
        'MenuConfiguracion
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuConfiguracion, -1)
        Me.MenuConfiguracion.Index = 0
        Me.MenuConfiguracion.OwnerDraw = True
        Me.MenuConfiguracion.Text = "Sistema"
        '
        'MenuItem13
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem13, -1)
        Me.MenuItem13.Index = 1
        Me.MenuItem13.OwnerDraw = True
        Me.MenuItem13.Text = "-"
        '
        'MenuItem7
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem7, -1)
        Me.MenuItem7.Index = 2
        Me.MenuItem7.OwnerDraw = True
        Me.MenuItem7.Text = "Backup"
        '
        'MenuItem14
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem14, -1)
        Me.MenuItem14.Index = 3
        Me.MenuItem14.OwnerDraw = True
        Me.MenuItem14.Text = "Restaurar Backup"
        '
        'MenuMadre
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuMadre, 14)
        Me.MenuMadre.Index = 1
        Me.MenuMadre.OwnerDraw = True
        Me.MenuMadre.Text = "Madre"
        '
        'MenuItem12
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem12, -1)
        Me.MenuItem12.Index = 2
        Me.MenuItem12.OwnerDraw = True
        Me.MenuItem12.Text = "Sistemas"
        '
        'MenuItem26
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem26, -1)
        Me.MenuItem26.Index = 3
        Me.MenuItem26.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem28, Me.MenuItem33, Me.MenuItem32, Me.MenuItem35, Me.MenuItem30, Me.MenuItem34, Me.MenuItem31, Me.MenuItem36, Me.MenuItem37})
        Me.MenuItem26.OwnerDraw = True
        Me.MenuItem26.Text = "Migración"
        '
        'MenuItem28
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem28, -1)
        Me.MenuItem28.Index = 0
        Me.MenuItem28.OwnerDraw = True
        Me.MenuItem28.Text = "Tablas"
        '
        'MenuItem33
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem33, -1)
        Me.MenuItem33.Index = 1
        Me.MenuItem33.OwnerDraw = True
        Me.MenuItem33.Text = "-"
        '
        'MenuItem32
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem32, -1)
        Me.MenuItem32.Index = 2
        Me.MenuItem32.OwnerDraw = True
        Me.MenuItem32.Text = "Proveedores"
        '
        'MenuItem35
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem35, -1)
        Me.MenuItem35.Index = 3
        Me.MenuItem35.OwnerDraw = True
        Me.MenuItem35.Text = "-"
        '
        'MenuItem30
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem30, -1)
        Me.MenuItem30.Index = 4
        Me.MenuItem30.OwnerDraw = True
        Me.MenuItem30.Text = "Productos"
        '
        'MenuItem34
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem34, -1)
        Me.MenuItem34.Index = 5
        Me.MenuItem34.OwnerDraw = True
        Me.MenuItem34.Text = "-"
        '
        'MenuItem31
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem31, -1)
        Me.MenuItem31.Index = 6
        Me.MenuItem31.OwnerDraw = True
        Me.MenuItem31.Text = "Clientes"
        '
        'MenuItem36
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem36, -1)
        Me.MenuItem36.Index = 7
        Me.MenuItem36.OwnerDraw = True
        Me.MenuItem36.Text = "Cta. Cte. Clientes"
        '
        'MenuItem37
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem37, -1)
        Me.MenuItem37.Index = 8
        Me.MenuItem37.OwnerDraw = True
        Me.MenuItem37.Text = "-"
        '
        'MenuItem2
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem2, -1)
        Me.MenuItem2.Index = 4
        Me.MenuItem2.OwnerDraw = True
        Me.MenuItem2.Text = "-"
        '
        'MenuEmpresa
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuEmpresa, -1)
        Me.MenuEmpresa.Index = 5
        Me.MenuEmpresa.OwnerDraw = True
        Me.MenuEmpresa.Text = "Cambiar de Empresa"
        '
        'MenuItem3
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem3, -1)
        Me.MenuItem3.Index = 6
        Me.MenuItem3.OwnerDraw = True
        Me.MenuItem3.Text = "-"
        '
        'MenuSalir
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuSalir, 13)
        Me.MenuSalir.Index = 7
        Me.MenuSalir.OwnerDraw = True
        Me.MenuSalir.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.MenuSalir.Text = "Salir"
        '
        'MenuUsuarios
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuUsuarios, 9)
        Me.MenuUsuarios.Index = 2
        Me.MenuUsuarios.OwnerDraw = True
        Me.MenuUsuarios.Text = "Usuarios"
        '
        'MenuEmp
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuEmp, -1)
        Me.MenuEmp.Index = 0
        Me.MenuEmp.OwnerDraw = True
        Me.MenuEmp.Text = "Empresa"
        '
        'MenuArchivos
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuArchivos, -1)
        Me.MenuArchivos.Index = 1
        Me.MenuArchivos.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuEmp, Me.MenuItem22, Me.MenuUsuarios, Me.MenuItem41, Me.MenuItem11, Me.MenuItem21, Me.MenuItem40})
        Me.MenuArchivos.OwnerDraw = True
        Me.MenuArchivos.Text = "&Archivos"
        '
        'MenuItem22
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem22, -1)
        Me.MenuItem22.Index = 1
        Me.MenuItem22.OwnerDraw = True
        Me.MenuItem22.Text = "Sucursal"
        '
        'MenuItem41
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem41, -1)
        Me.MenuItem41.Index = 3
        Me.MenuItem41.OwnerDraw = True
        Me.MenuItem41.Text = "Sistemas"
        '
        'MenuItem11
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem11, -1)
        Me.MenuItem11.Index = 4
        Me.MenuItem11.OwnerDraw = True
        Me.MenuItem11.Text = "-"
        '
        'MenuItem21
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem21, -1)
        Me.MenuItem21.Index = 5
        Me.MenuItem21.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem24, Me.MenuItem25})
        Me.MenuItem21.OwnerDraw = True
        Me.MenuItem21.Text = "Historial de Sucesos"
        '
        'MenuItem24
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem24, -1)
        Me.MenuItem24.Index = 0
        Me.MenuItem24.OwnerDraw = True
        Me.MenuItem24.Text = "Tablas"
        '
        'MenuItem25
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem25, -1)
        Me.MenuItem25.Index = 1
        Me.MenuItem25.OwnerDraw = True
        Me.MenuItem25.Text = "Movimientos"
        '
        'MenuItem40
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem40, -1)
        Me.MenuItem40.Index = 6
        Me.MenuItem40.OwnerDraw = True
        Me.MenuItem40.Text = "Cambio de Contraseña"
        '
        'MenuProcesos
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuProcesos, -1)
        Me.MenuProcesos.Index = 2
        Me.MenuProcesos.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem23, Me.MenuItem1, Me.MenuItem27, Me.MenuItem38})
        Me.MenuProcesos.OwnerDraw = True
        Me.MenuProcesos.Text = "&Procesos"
        '
        'MenuItem23
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem23, -1)
        Me.MenuItem23.Index = 0
        Me.MenuItem23.OwnerDraw = True
        Me.MenuItem23.Text = "Asignar Permisos"
        '
        'MenuItem1
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem1, -1)
        Me.MenuItem1.Index = 1
        Me.MenuItem1.OwnerDraw = True
        Me.MenuItem1.Text = "Monitoreo de Sucesos"
        '
        'MenuItem27
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem27, -1)
        Me.MenuItem27.Index = 2
        Me.MenuItem27.OwnerDraw = True
        Me.MenuItem27.Text = "Eliminar Historial"
        '
        'MenuItem38
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem38, -1)
        Me.MenuItem38.Index = 3
        Me.MenuItem38.OwnerDraw = True
        Me.MenuItem38.Text = "Terminar Transacciones"
        '
        'MenuInformes
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuInformes, -1)
        Me.MenuInformes.Index = 3
        Me.MenuInformes.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem6, Me.MenuItem29})
        Me.MenuInformes.OwnerDraw = True
        Me.MenuInformes.Text = "&Informes"
        '
        'MenuItem6
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem6, -1)
        Me.MenuItem6.Index = 0
        Me.MenuItem6.OwnerDraw = True
        Me.MenuItem6.Text = "Permisos"
        '
        'MenuItem29
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem29, 3)
        Me.MenuItem29.Index = 1
        Me.MenuItem29.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem4, Me.MenuItem5, Me.MenuItem10, Me.MenuItem9, Me.MenuItem8})
        Me.MenuItem29.OwnerDraw = True
        Me.MenuItem29.Text = "Rangos"
        '
        'MenuItem4
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem4, -1)
        Me.MenuItem4.Index = 0
        Me.MenuItem4.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem15, Me.MenuItem17, Me.MenuItem16})
        Me.MenuItem4.OwnerDraw = True
        Me.MenuItem4.Text = "Tablas actualizadas"
        '
        'MenuItem15
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem15, -1)
        Me.MenuItem15.Index = 0
        Me.MenuItem15.OwnerDraw = True
        Me.MenuItem15.Text = "Por Fecha"
        '
        'MenuItem17
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem17, -1)
        Me.MenuItem17.Index = 1
        Me.MenuItem17.OwnerDraw = True
        Me.MenuItem17.Text = "Por Tabla"
        '
        'MenuItem16
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem16, -1)
        Me.MenuItem16.Index = 2
        Me.MenuItem16.OwnerDraw = True
        Me.MenuItem16.Text = "Por Usuario"
        '
        'MenuItem5
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem5, -1)
        Me.MenuItem5.Index = 1
        Me.MenuItem5.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem18, Me.MenuItem19, Me.MenuItem20})
        Me.MenuItem5.OwnerDraw = True
        Me.MenuItem5.Text = "Movimientos actualizados"
        '
        'MenuItem18
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem18, -1)
        Me.MenuItem18.Index = 0
        Me.MenuItem18.OwnerDraw = True
        Me.MenuItem18.Text = "Por Fecha"
        '
        'MenuItem19
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem19, -1)
        Me.MenuItem19.Index = 1
        Me.MenuItem19.OwnerDraw = True
        Me.MenuItem19.Text = "Por Movimiento"
        '
        'MenuItem20
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem20, -1)
        Me.MenuItem20.Index = 2
        Me.MenuItem20.OwnerDraw = True
        Me.MenuItem20.Text = "Por Usuario"
        '
        'MenuItem10
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem10, -1)
        Me.MenuItem10.Index = 2
        Me.MenuItem10.OwnerDraw = True
        Me.MenuItem10.Text = "-"
        '
        'MenuItem9
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem9, -1)
        Me.MenuItem9.Index = 3
        Me.MenuItem9.OwnerDraw = True
        Me.MenuItem9.Text = "Listado de Módulos"
        '
        'MenuItem8
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuItem8, -1)
        Me.MenuItem8.Index = 4
        Me.MenuItem8.OwnerDraw = True
        Me.MenuItem8.Text = "Listado de Sistemas"
        '
        'MenuVentana
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuVentana, -1)
        Me.MenuVentana.Index = 4
        Me.MenuVentana.MdiList = True
        Me.MenuVentana.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuCerrar, Me.MenuOrganizar})
        Me.MenuVentana.OwnerDraw = True
        Me.MenuVentana.Text = "&Ventana"
        '
        'MenuCerrar
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuCerrar, -1)
        Me.MenuCerrar.Index = 0
        Me.MenuCerrar.OwnerDraw = True
        Me.MenuCerrar.Text = "Cerrar Todas"
        '
        'MenuOrganizar
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuOrganizar, -1)
        Me.MenuOrganizar.Index = 1
        Me.MenuOrganizar.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuCascada, Me.MenuMosaico})
        Me.MenuOrganizar.OwnerDraw = True
        Me.MenuOrganizar.Text = "Organizar"
        '
        'MenuCascada
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuCascada, -1)
        Me.MenuCascada.Index = 0
        Me.MenuCascada.OwnerDraw = True
        Me.MenuCascada.Text = "Cascada"
        '
        'MenuMosaico
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuMosaico, -1)
        Me.MenuMosaico.Index = 1
        Me.MenuMosaico.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuHorizontal, Me.MenuVertical})
        Me.MenuMosaico.OwnerDraw = True
        Me.MenuMosaico.Text = "Mosaico"
        '
        'MenuHorizontal
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuHorizontal, -1)
        Me.MenuHorizontal.Index = 0
        Me.MenuHorizontal.OwnerDraw = True
        Me.MenuHorizontal.Text = "Horizontal"
        '
        'MenuVertical
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuVertical, -1)
        Me.MenuVertical.Index = 1
        Me.MenuVertical.OwnerDraw = True
        Me.MenuVertical.Text = "Vertical"
        '
        'MenuAyuda
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuAyuda, -1)
        Me.MenuAyuda.Index = 5
        Me.MenuAyuda.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuAcercaDe, Me.MenuContenido})
        Me.MenuAyuda.OwnerDraw = True
        Me.MenuAyuda.Text = "A&yuda"
        '
        'MenuAcercaDe
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuAcercaDe, -1)
        Me.MenuAcercaDe.Index = 0
        Me.MenuAcercaDe.OwnerDraw = True
        Me.MenuAcercaDe.Text = "Acerca de..."
        '
        'MenuContenido
        '
        Me.VsNetMenuProvider1.SetImageIndex(Me.MenuContenido, -1)
        Me.MenuContenido.Index = 1
        Me.MenuContenido.OwnerDraw = True
        Me.MenuContenido.Shortcut = System.Windows.Forms.Shortcut.F1
        Me.MenuContenido.Text = "Contenido"
        '
        'MenuPrincipalSueldos
        '
        Me.MenuPrincipalSueldos.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuSueldos, Me.MenuArchivos, Me.MenuProcesos, Me.MenuInformes, Me.MenuVentana, Me.MenuAyuda})
        '
        'WinPopup1
        '
        Me.WinPopup1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinPopup1.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.WinPopup1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.WinPopup1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.WinPopup1.Location = New System.Drawing.Point(552, 445)
        Me.WinPopup1.Name = "WinPopup1"
        Me.WinPopup1.Size = New System.Drawing.Size(230, 100)
        Me.WinPopup1.TabIndex = 293
        Me.WinPopup1.Visible = False
        Me.WinPopup1.WinPopupAutoHide = False
        Me.WinPopup1.WinPopupAutoShow = False
        Me.WinPopup1.WinPopupGosth = False
        Me.WinPopup1.WinPopupGosthSpeed = 25
        Me.WinPopup1.WinPopupMensaje = "Fuck You - Deja de Truchar"
        Me.WinPopup1.WinPopupTitulo = "by soporte@correo.example"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.Controls.Add(Me.ProgressBar1)
        Me.Panel1.Location = New System.Drawing.Point(201, 537)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(392, 8)
        Me.Panel1.TabIndex = 295
        Me.Panel1.Visible = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ProgressBar1.Location = New System.Drawing.Point(0, 0)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(392, 8)
        Me.ProgressBar1.TabIndex = 297
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BackColor = System.Drawing.SystemColors.Control
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Location = New System.Drawing.Point(472, 497)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(320, 48)
        Me.Panel2.TabIndex = 297
        Me.Panel2.Visible = False
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(7, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(313, 16)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Label2"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(7, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(313, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Label1"
        '
        'MDISeguridad
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(794, 557)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.WinPopup1)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Menu = Me.MenuPrincipalSueldos
        Me.Name = "MDISeguridad"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
