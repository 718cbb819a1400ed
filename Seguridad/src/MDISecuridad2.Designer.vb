<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MDISecuridad2
    Inherits MetroFramework.Forms.MetroForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MDISecuridad2))
        Me.MenuLateral = New System.Windows.Forms.MenuStrip()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ArchivosMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AsignarPermisosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MonitoreoDeSucesosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EliminarHistorialToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TerminarTransaccionesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InformesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PermisosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RangosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TablasActualizadasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PorFechaToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PorTablaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PorUsuarioToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MovimientosActualizadosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PorFechaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PorMovimientoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PorUsuarioToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ListadoDeMódulosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ListadoDeSistemasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem12 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem13 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem14 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem15 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem16 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MovimientosMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AcercaDeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContenidoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConfiguracionMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConfiguraciónToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SistemaToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BackupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RestaurarBackupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MadreToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SistemasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MigraciónToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TablasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProveedoresToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProductosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClientesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CtaCteClientesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CambiarDeEmpresaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SalirToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Logo = New System.Windows.Forms.ToolStripMenuItem()
        Me.MetroLabel1 = New MetroFramework.Controls.MetroLabel()
        Me.MetroLink1 = New MetroFramework.Controls.MetroLink()
        Me.MetroLink2 = New MetroFramework.Controls.MetroLink()
        Me.MetroLink4 = New MetroFramework.Controls.MetroLink()
        Me.Elrivo = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.MenuLateral.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuLateral
        '
        Me.MenuLateral.BackColor = System.Drawing.Color.Transparent
        Me.MenuLateral.BackgroundImage = CType(resources.GetObject("MenuLateral.BackgroundImage"), System.Drawing.Image)
        Me.MenuLateral.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.MenuLateral.Dock = System.Windows.Forms.DockStyle.Left
        Me.MenuLateral.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.MenuLateral.GripStyle = System.Windows.Forms.ToolStripGripStyle.Visible
        Me.MenuLateral.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ArchivosMenuItem, Me.InformesMenuItem, Me.ToolStripMenuItem2, Me.MovimientosMenuItem, Me.ConfiguracionMenuItem, Me.Logo})
        Me.MenuLateral.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.MenuLateral.Location = New System.Drawing.Point(0, 61)
        Me.MenuLateral.Name = "MenuLateral"
        Me.MenuLateral.Padding = New System.Windows.Forms.Padding(3, 2, 0, 0)
        Me.MenuLateral.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.MenuLateral.Size = New System.Drawing.Size(214, 574)
        Me.MenuLateral.TabIndex = 300
        Me.MenuLateral.Text = "MenuStrip1"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem3, Me.ToolStripMenuItem4, Me.ToolStripMenuItem5, Me.ToolStripMenuItem6, Me.ToolStripMenuItem7, Me.ToolStripMenuItem10})
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Padding = New System.Windows.Forms.Padding(0, 15, 0, 15)
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(207, 51)
        Me.ToolStripMenuItem1.Text = "Archivos"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(202, 22)
        Me.ToolStripMenuItem3.Text = "Empresa"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(202, 22)
        Me.ToolStripMenuItem4.Text = "Sucursal"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(202, 22)
        Me.ToolStripMenuItem5.Text = "Usuarios"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem6.Size = New System.Drawing.Size(202, 22)
        Me.ToolStripMenuItem6.Text = "Sistemas"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem8, Me.ToolStripMenuItem9})
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(202, 22)
        Me.ToolStripMenuItem7.Text = "Historial de Sucesos"
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        Me.ToolStripMenuItem8.Size = New System.Drawing.Size(149, 22)
        Me.ToolStripMenuItem8.Text = "Tablas"
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        Me.ToolStripMenuItem9.Size = New System.Drawing.Size(149, 22)
        Me.ToolStripMenuItem9.Text = "Movimientos"
        '
        'ToolStripMenuItem10
        '
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        Me.ToolStripMenuItem10.Size = New System.Drawing.Size(202, 22)
        Me.ToolStripMenuItem10.Text = "Cambio de Contraseña"
        '
        'ArchivosMenuItem
        '
        Me.ArchivosMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AsignarPermisosToolStripMenuItem, Me.MonitoreoDeSucesosToolStripMenuItem, Me.EliminarHistorialToolStripMenuItem, Me.TerminarTransaccionesToolStripMenuItem})
        Me.ArchivosMenuItem.Name = "ArchivosMenuItem"
        Me.ArchivosMenuItem.Padding = New System.Windows.Forms.Padding(0, 15, 0, 15)
        Me.ArchivosMenuItem.Size = New System.Drawing.Size(207, 51)
        Me.ArchivosMenuItem.Text = "Procesos"
        '
        'AsignarPermisosToolStripMenuItem
        '
        Me.AsignarPermisosToolStripMenuItem.Name = "AsignarPermisosToolStripMenuItem"
        Me.AsignarPermisosToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.AsignarPermisosToolStripMenuItem.Text = "Asignar Permisos"
        '
        'MonitoreoDeSucesosToolStripMenuItem
        '
        Me.MonitoreoDeSucesosToolStripMenuItem.Name = "MonitoreoDeSucesosToolStripMenuItem"
        Me.MonitoreoDeSucesosToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.MonitoreoDeSucesosToolStripMenuItem.Text = "Monitoreo de Sucesos"
        '
        'EliminarHistorialToolStripMenuItem
        '
        Me.EliminarHistorialToolStripMenuItem.Name = "EliminarHistorialToolStripMenuItem"
        Me.EliminarHistorialToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.EliminarHistorialToolStripMenuItem.Text = "Eliminar Historial"
        Me.EliminarHistorialToolStripMenuItem.Visible = False
        '
        'TerminarTransaccionesToolStripMenuItem
        '
        Me.TerminarTransaccionesToolStripMenuItem.Name = "TerminarTransaccionesToolStripMenuItem"
        Me.TerminarTransaccionesToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.TerminarTransaccionesToolStripMenuItem.Text = "Terminar Transacciones"
        '
        'InformesMenuItem
        '
        Me.InformesMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PermisosToolStripMenuItem, Me.RangosToolStripMenuItem})
        Me.InformesMenuItem.Name = "InformesMenuItem"
        Me.InformesMenuItem.Padding = New System.Windows.Forms.Padding(0, 15, 0, 15)
        Me.InformesMenuItem.Size = New System.Drawing.Size(207, 51)
        Me.InformesMenuItem.Text = "Informes"
        '
        'PermisosToolStripMenuItem
        '
        Me.PermisosToolStripMenuItem.Name = "PermisosToolStripMenuItem"
        Me.PermisosToolStripMenuItem.Size = New System.Drawing.Size(126, 22)
        Me.PermisosToolStripMenuItem.Text = "Permisos"
        '
        'RangosToolStripMenuItem
        '
        Me.RangosToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TablasActualizadasToolStripMenuItem, Me.MovimientosActualizadosToolStripMenuItem, Me.ListadoDeMódulosToolStripMenuItem, Me.ListadoDeSistemasToolStripMenuItem})
        Me.RangosToolStripMenuItem.Name = "RangosToolStripMenuItem"
        Me.RangosToolStripMenuItem.Size = New System.Drawing.Size(126, 22)
        Me.RangosToolStripMenuItem.Text = "Rangos"
        '
        'TablasActualizadasToolStripMenuItem
        '
        Me.TablasActualizadasToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PorFechaToolStripMenuItem1, Me.PorTablaToolStripMenuItem, Me.PorUsuarioToolStripMenuItem1})
        Me.TablasActualizadasToolStripMenuItem.Name = "TablasActualizadasToolStripMenuItem"
        Me.TablasActualizadasToolStripMenuItem.Size = New System.Drawing.Size(222, 22)
        Me.TablasActualizadasToolStripMenuItem.Text = "Tablas actualizadas"
        '
        'PorFechaToolStripMenuItem1
        '
        Me.PorFechaToolStripMenuItem1.Name = "PorFechaToolStripMenuItem1"
        Me.PorFechaToolStripMenuItem1.Size = New System.Drawing.Size(141, 22)
        Me.PorFechaToolStripMenuItem1.Text = "Por Fecha "
        '
        'PorTablaToolStripMenuItem
        '
        Me.PorTablaToolStripMenuItem.Name = "PorTablaToolStripMenuItem"
        Me.PorTablaToolStripMenuItem.Size = New System.Drawing.Size(141, 22)
        Me.PorTablaToolStripMenuItem.Text = "Por Tabla"
        '
        'PorUsuarioToolStripMenuItem1
        '
        Me.PorUsuarioToolStripMenuItem1.Name = "PorUsuarioToolStripMenuItem1"
        Me.PorUsuarioToolStripMenuItem1.Size = New System.Drawing.Size(141, 22)
        Me.PorUsuarioToolStripMenuItem1.Text = "Por Usuario"
        '
        'MovimientosActualizadosToolStripMenuItem
        '
        Me.MovimientosActualizadosToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PorFechaToolStripMenuItem, Me.PorMovimientoToolStripMenuItem, Me.PorUsuarioToolStripMenuItem})
        Me.MovimientosActualizadosToolStripMenuItem.Name = "MovimientosActualizadosToolStripMenuItem"
        Me.MovimientosActualizadosToolStripMenuItem.Size = New System.Drawing.Size(222, 22)
        Me.MovimientosActualizadosToolStripMenuItem.Text = "Movimientos actualizados"
        '
        'PorFechaToolStripMenuItem
        '
        Me.PorFechaToolStripMenuItem.Name = "PorFechaToolStripMenuItem"
        Me.PorFechaToolStripMenuItem.Size = New System.Drawing.Size(166, 22)
        Me.PorFechaToolStripMenuItem.Text = "Por Fecha"
        '
        'PorMovimientoToolStripMenuItem
        '
        Me.PorMovimientoToolStripMenuItem.Name = "PorMovimientoToolStripMenuItem"
        Me.PorMovimientoToolStripMenuItem.Size = New System.Drawing.Size(166, 22)
        Me.PorMovimientoToolStripMenuItem.Text = "Por Movimiento"
        '
        'PorUsuarioToolStripMenuItem
        '
        Me.PorUsuarioToolStripMenuItem.Name = "PorUsuarioToolStripMenuItem"
        Me.PorUsuarioToolStripMenuItem.Size = New System.Drawing.Size(166, 22)
        Me.PorUsuarioToolStripMenuItem.Text = "Por Usuario"
        '
        'ListadoDeMódulosToolStripMenuItem
        '
        Me.ListadoDeMódulosToolStripMenuItem.Name = "ListadoDeMódulosToolStripMenuItem"
        Me.ListadoDeMódulosToolStripMenuItem.Size = New System.Drawing.Size(222, 22)
        Me.ListadoDeMódulosToolStripMenuItem.Text = "Listado de Módulos"
        '
        'ListadoDeSistemasToolStripMenuItem
        '
        Me.ListadoDeSistemasToolStripMenuItem.Name = "ListadoDeSistemasToolStripMenuItem"
        Me.ListadoDeSistemasToolStripMenuItem.Size = New System.Drawing.Size(222, 22)
        Me.ListadoDeSistemasToolStripMenuItem.Text = "Listado de Sistemas"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem11, Me.ToolStripMenuItem12})
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Padding = New System.Windows.Forms.Padding(0, 15, 0, 15)
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(207, 51)
        Me.ToolStripMenuItem2.Text = "Ventana"
        Me.ToolStripMenuItem2.Visible = False
        '
        'ToolStripMenuItem11
        '
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        Me.ToolStripMenuItem11.Size = New System.Drawing.Size(147, 22)
        Me.ToolStripMenuItem11.Text = "Cerrar Todas"
        '
        'ToolStripMenuItem12
        '
        Me.ToolStripMenuItem12.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem13, Me.ToolStripMenuItem14})
        Me.ToolStripMenuItem12.Name = "ToolStripMenuItem12"
        Me.ToolStripMenuItem12.Size = New System.Drawing.Size(147, 22)
        Me.ToolStripMenuItem12.Text = "Organizar"
        '
        'ToolStripMenuItem13
        '
        Me.ToolStripMenuItem13.Name = "ToolStripMenuItem13"
        Me.ToolStripMenuItem13.Size = New System.Drawing.Size(123, 22)
        Me.ToolStripMenuItem13.Text = "Cascada"
        '
        'ToolStripMenuItem14
        '
        Me.ToolStripMenuItem14.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem15, Me.ToolStripMenuItem16})
        Me.ToolStripMenuItem14.Name = "ToolStripMenuItem14"
        Me.ToolStripMenuItem14.Size = New System.Drawing.Size(123, 22)
        Me.ToolStripMenuItem14.Text = "Mosaico"
        '
        'ToolStripMenuItem15
        '
        Me.ToolStripMenuItem15.Name = "ToolStripMenuItem15"
        Me.ToolStripMenuItem15.Size = New System.Drawing.Size(135, 22)
        Me.ToolStripMenuItem15.Text = "Horizontal"
        '
        'ToolStripMenuItem16
        '
        Me.ToolStripMenuItem16.Name = "ToolStripMenuItem16"
        Me.ToolStripMenuItem16.Size = New System.Drawing.Size(135, 22)
        Me.ToolStripMenuItem16.Text = "Vertical"
        '
        'MovimientosMenuItem
        '
        Me.MovimientosMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AcercaDeToolStripMenuItem, Me.ContenidoToolStripMenuItem})
        Me.MovimientosMenuItem.Name = "MovimientosMenuItem"
        Me.MovimientosMenuItem.Padding = New System.Windows.Forms.Padding(0, 15, 0, 15)
        Me.MovimientosMenuItem.Size = New System.Drawing.Size(207, 51)
        Me.MovimientosMenuItem.Text = "Ayuda"
        Me.MovimientosMenuItem.Visible = False
        '
        'AcercaDeToolStripMenuItem
        '
        Me.AcercaDeToolStripMenuItem.Name = "AcercaDeToolStripMenuItem"
        Me.AcercaDeToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.AcercaDeToolStripMenuItem.Text = "Acerca de..."
        '
        'ContenidoToolStripMenuItem
        '
        Me.ContenidoToolStripMenuItem.Name = "ContenidoToolStripMenuItem"
        Me.ContenidoToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.ContenidoToolStripMenuItem.Text = "Contenido"
        '
        'ConfiguracionMenuItem
        '
        Me.ConfiguracionMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConfiguraciónToolStripMenuItem, Me.MadreToolStripMenuItem, Me.SistemasToolStripMenuItem, Me.MigraciónToolStripMenuItem, Me.CambiarDeEmpresaToolStripMenuItem, Me.SalirToolStripMenuItem})
        Me.ConfiguracionMenuItem.Name = "ConfiguracionMenuItem"
        Me.ConfiguracionMenuItem.Padding = New System.Windows.Forms.Padding(0, 15, 0, 15)
        Me.ConfiguracionMenuItem.Size = New System.Drawing.Size(207, 51)
        Me.ConfiguracionMenuItem.Text = "Seguridad"
        '
        'ConfiguraciónToolStripMenuItem
        '
        Me.ConfiguraciónToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SistemaToolStripMenuItem1, Me.BackupToolStripMenuItem, Me.RestaurarBackupToolStripMenuItem})
        Me.ConfiguraciónToolStripMenuItem.Name = "ConfiguraciónToolStripMenuItem"
        Me.ConfiguraciónToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.ConfiguraciónToolStripMenuItem.Text = "Configuración"
        '
        'SistemaToolStripMenuItem1
        '
        Me.SistemaToolStripMenuItem1.Name = "SistemaToolStripMenuItem1"
        Me.SistemaToolStripMenuItem1.Size = New System.Drawing.Size(176, 22)
        Me.SistemaToolStripMenuItem1.Text = "Sistema"
        '
        'BackupToolStripMenuItem
        '
        Me.BackupToolStripMenuItem.Name = "BackupToolStripMenuItem"
        Me.BackupToolStripMenuItem.Size = New System.Drawing.Size(176, 22)
        Me.BackupToolStripMenuItem.Text = "Backup"
        '
        'RestaurarBackupToolStripMenuItem
        '
        Me.RestaurarBackupToolStripMenuItem.Name = "RestaurarBackupToolStripMenuItem"
        Me.RestaurarBackupToolStripMenuItem.Size = New System.Drawing.Size(176, 22)
        Me.RestaurarBackupToolStripMenuItem.Text = "Restaurar Backup"
        '
        'MadreToolStripMenuItem
        '
        Me.MadreToolStripMenuItem.Name = "MadreToolStripMenuItem"
        Me.MadreToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.MadreToolStripMenuItem.Text = "Madre"
        '
        'SistemasToolStripMenuItem
        '
        Me.SistemasToolStripMenuItem.Name = "SistemasToolStripMenuItem"
        Me.SistemasToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.SistemasToolStripMenuItem.Text = "Sistemas"
        '
        'MigraciónToolStripMenuItem
        '
        Me.MigraciónToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TablasToolStripMenuItem, Me.ProveedoresToolStripMenuItem, Me.ProductosToolStripMenuItem, Me.ClientesToolStripMenuItem, Me.CtaCteClientesToolStripMenuItem})
        Me.MigraciónToolStripMenuItem.Name = "MigraciónToolStripMenuItem"
        Me.MigraciónToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.MigraciónToolStripMenuItem.Text = "Migración"
        '
        'TablasToolStripMenuItem
        '
        Me.TablasToolStripMenuItem.Name = "TablasToolStripMenuItem"
        Me.TablasToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.TablasToolStripMenuItem.Text = "Tablas"
        '
        'ProveedoresToolStripMenuItem
        '
        Me.ProveedoresToolStripMenuItem.Name = "ProveedoresToolStripMenuItem"
        Me.ProveedoresToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.ProveedoresToolStripMenuItem.Text = "Proveedores"
        '
        'ProductosToolStripMenuItem
        '
        Me.ProductosToolStripMenuItem.Name = "ProductosToolStripMenuItem"
        Me.ProductosToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.ProductosToolStripMenuItem.Text = "Productos"
        '
        'ClientesToolStripMenuItem
        '
        Me.ClientesToolStripMenuItem.Name = "ClientesToolStripMenuItem"
        Me.ClientesToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.ClientesToolStripMenuItem.Text = "Clientes"
        '
        'CtaCteClientesToolStripMenuItem
        '
        Me.CtaCteClientesToolStripMenuItem.Name = "CtaCteClientesToolStripMenuItem"
        Me.CtaCteClientesToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.CtaCteClientesToolStripMenuItem.Text = "Cta. Cte. Clientes"
        '
        'CambiarDeEmpresaToolStripMenuItem
        '
        Me.CambiarDeEmpresaToolStripMenuItem.Name = "CambiarDeEmpresaToolStripMenuItem"
        Me.CambiarDeEmpresaToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.CambiarDeEmpresaToolStripMenuItem.Text = "Cambiar de Empresa"
        '
        'SalirToolStripMenuItem
        '
        Me.SalirToolStripMenuItem.Name = "SalirToolStripMenuItem"
        Me.SalirToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.SalirToolStripMenuItem.Text = "Salir"
        '
        'Logo
        '
        Me.Logo.AutoSize = False
        Me.Logo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Logo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Logo.Enabled = False
        Me.Logo.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Logo.Margin = New System.Windows.Forms.Padding(0, 170, 0, 0)
        Me.Logo.Name = "Logo"
        Me.Logo.ShowShortcutKeys = False
        Me.Logo.Size = New System.Drawing.Size(211, 100)
        Me.Logo.Text = "                                                                                                        "
        '
        'MetroLabel1
        '
        Me.MetroLabel1.AutoSize = True
        Me.MetroLabel1.BackColor = System.Drawing.Color.Transparent
        Me.MetroLabel1.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.MetroLabel1.Location = New System.Drawing.Point(453, 25)
        Me.MetroLabel1.Name = "MetroLabel1"
        Me.MetroLabel1.Size = New System.Drawing.Size(257, 19)
        Me.MetroLabel1.TabIndex = 301
        Me.MetroLabel1.Text = "Elrivo - Stock - Version : 31.12.2018.1545"
        '
        'MetroLink1
        '
        Me.MetroLink1.BackColor = System.Drawing.Color.Transparent
        Me.MetroLink1.BackgroundImage = CType(resources.GetObject("MetroLink1.BackgroundImage"), System.Drawing.Image)
        Me.MetroLink1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.MetroLink1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.MetroLink1.Location = New System.Drawing.Point(1041, 13)
        Me.MetroLink1.Name = "MetroLink1"
        Me.MetroLink1.Size = New System.Drawing.Size(142, 44)
        Me.MetroLink1.TabIndex = 302
        Me.MetroLink1.Text = "PC 001"
        Me.MetroLink1.UseSelectable = True
        '
        'MetroLink2
        '
        Me.MetroLink2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MetroLink2.BackColor = System.Drawing.Color.Transparent
        Me.MetroLink2.BackgroundImage = CType(resources.GetObject("MetroLink2.BackgroundImage"), System.Drawing.Image)
        Me.MetroLink2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.MetroLink2.ForeColor = System.Drawing.Color.AliceBlue
        Me.MetroLink2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.MetroLink2.Location = New System.Drawing.Point(771, 13)
        Me.MetroLink2.Name = "MetroLink2"
        Me.MetroLink2.Size = New System.Drawing.Size(251, 43)
        Me.MetroLink2.TabIndex = 303
        Me.MetroLink2.Text = "Sucursal"
        Me.MetroLink2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.MetroLink2.UseSelectable = True
        '
        'MetroLink4
        '
        Me.MetroLink4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MetroLink4.AutoSize = True
        Me.MetroLink4.BackColor = System.Drawing.Color.Transparent
        Me.MetroLink4.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.MetroLink4.FontSize = MetroFramework.MetroLinkSize.Tall
        Me.MetroLink4.FontWeight = MetroFramework.MetroLinkWeight.Regular
        Me.MetroLink4.ForeColor = System.Drawing.SystemColors.Desktop
        Me.MetroLink4.Location = New System.Drawing.Point(3, 13)
        Me.MetroLink4.Name = "MetroLink4"
        Me.MetroLink4.Size = New System.Drawing.Size(211, 45)
        Me.MetroLink4.TabIndex = 304
        Me.MetroLink4.Text = "Empresa"
        Me.MetroLink4.UseCustomBackColor = True
        Me.MetroLink4.UseCustomForeColor = True
        Me.MetroLink4.UseSelectable = True
        '
        'Elrivo
        '
        Me.Elrivo.Icon = CType(resources.GetObject("Elrivo.Icon"), System.Drawing.Icon)
        Me.Elrivo.Text = "Elrivo"
        Me.Elrivo.Visible = True
        '
        'MDISecuridad2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.BackMaxSize = 1500
        Me.ClientSize = New System.Drawing.Size(1202, 635)
        Me.Controls.Add(Me.MetroLink1)
        Me.Controls.Add(Me.MetroLink4)
        Me.Controls.Add(Me.MetroLink2)
        Me.Controls.Add(Me.MetroLabel1)
        Me.Controls.Add(Me.MenuLateral)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Name = "MDISecuridad2"
        Me.Padding = New System.Windows.Forms.Padding(0, 61, 0, 0)
        Me.Style = MetroFramework.MetroColorStyle.Lime
        Me.TransparencyKey = System.Drawing.Color.Empty
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MenuLateral.ResumeLayout(False)
        Me.MenuLateral.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuLateral As System.Windows.Forms.MenuStrip
    Friend WithEvents ArchivosMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MovimientosMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InformesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConfiguracionMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents Logo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AsignarPermisosToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MonitoreoDeSucesosToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EliminarHistorialToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TerminarTransaccionesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PermisosToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RangosToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TablasActualizadasToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MovimientosActualizadosToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ListadoDeMódulosToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ListadoDeSistemasToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PorFechaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PorMovimientoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PorUsuarioToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PorFechaToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PorTablaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PorUsuarioToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem11 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem12 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem13 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem14 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem15 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem16 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AcercaDeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContenidoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MetroLabel1 As MetroFramework.Controls.MetroLabel
    Friend WithEvents MetroLink1 As MetroFramework.Controls.MetroLink
    Friend WithEvents MetroLink2 As MetroFramework.Controls.MetroLink
    Friend WithEvents MetroLink4 As MetroFramework.Controls.MetroLink
    Friend WithEvents ConfiguraciónToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SistemaToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BackupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RestaurarBackupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MadreToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SistemasToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MigraciónToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TablasToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProveedoresToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProductosToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClientesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CtaCteClientesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CambiarDeEmpresaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SalirToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Elrivo As System.Windows.Forms.NotifyIcon
End Class
