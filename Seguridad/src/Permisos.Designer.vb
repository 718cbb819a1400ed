Partial Class Permisos
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents BottomRightColor As LaMarvin.Windows.Forms.ColorPicker
    Friend WithEvents TopLeftColor As LaMarvin.Windows.Forms.ColorPicker
    Friend WithEvents Tool1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdSiguiente As System.Windows.Forms.Button
    Friend WithEvents cmdAnterior As System.Windows.Forms.Button
    Friend WithEvents cmdBuscar As System.Windows.Forms.Button
    Friend WithEvents cmdDeshabilitar As System.Windows.Forms.Button
    Friend WithEvents cmdHabilitar As System.Windows.Forms.Button
    Friend WithEvents FlatComboBox2 As vbWindowsUI.FlatComboBox
    Friend WithEvents dgDetalle As System.Windows.Forms.DataGrid
    Friend WithEvents cdmGenerarModulos As System.Windows.Forms.Button
    Friend WithEvents cmdBuscarModulo As System.Windows.Forms.Button
    Friend WithEvents cmdHabilitarModulo As System.Windows.Forms.Button
    Friend WithEvents cdmDeshabilitarModulo As System.Windows.Forms.Button

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Permisos))
        Me.BottomRightColor = New LaMarvin.Windows.Forms.ColorPicker
        Me.TopLeftColor = New LaMarvin.Windows.Forms.ColorPicker
        Me.Tool1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdSiguiente = New System.Windows.Forms.Button
        Me.cmdAnterior = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdBuscar = New System.Windows.Forms.Button
        Me.FlatComboBox2 = New vbWindowsUI.FlatComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmdDeshabilitar = New System.Windows.Forms.Button
        Me.cmdHabilitar = New System.Windows.Forms.Button
        Me.dgDetalle = New System.Windows.Forms.DataGrid
        Me.cdmGenerarModulos = New System.Windows.Forms.Button
        Me.cmdBuscarModulo = New System.Windows.Forms.Button
        Me.cmdHabilitarModulo = New System.Windows.Forms.Button
        Me.cdmDeshabilitarModulo = New System.Windows.Forms.Button
        CType(Me.dgDetalle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BottomRightColor
        '
        Me.BottomRightColor.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BottomRightColor.Color = System.Drawing.SystemColors.Control
        Me.BottomRightColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BottomRightColor.ForeColor = System.Drawing.Color.Cyan
        Me.BottomRightColor.Location = New System.Drawing.Point(685, 499)
        Me.BottomRightColor.Name = "BottomRightColor"
        Me.BottomRightColor.Size = New System.Drawing.Size(12, 12)
        Me.BottomRightColor.TabIndex = 1
        Me.BottomRightColor.Text = "ColorPicker1"
        Me.BottomRightColor.TextDisplayed = False
        '
        'TopLeftColor
        '
        Me.TopLeftColor.Color = System.Drawing.SystemColors.Control
        Me.TopLeftColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.TopLeftColor.ForeColor = System.Drawing.Color.Cyan
        Me.TopLeftColor.Location = New System.Drawing.Point(0, 0)
        Me.TopLeftColor.Name = "TopLeftColor"
        Me.TopLeftColor.Size = New System.Drawing.Size(12, 12)
        Me.TopLeftColor.TabIndex = 0
        Me.TopLeftColor.Text = "ColorPicker1"
        Me.TopLeftColor.TextDisplayed = False
        '
        'cmdSiguiente
        '
        Me.cmdSiguiente.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSiguiente.BackColor = System.Drawing.Color.Transparent
        Me.cmdSiguiente.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdSiguiente.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSiguiente.ForeColor = System.Drawing.Color.SteelBlue
        Me.cmdSiguiente.Location = New System.Drawing.Point(408, 456)
        Me.cmdSiguiente.Name = "cmdSiguiente"
        Me.cmdSiguiente.Size = New System.Drawing.Size(280, 32)
        Me.cmdSiguiente.TabIndex = 4
        Me.cmdSiguiente.Text = ">>"
        Me.cmdSiguiente.UseVisualStyleBackColor = False
        '
        'cmdAnterior
        '
        Me.cmdAnterior.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdAnterior.BackColor = System.Drawing.Color.Transparent
        Me.cmdAnterior.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdAnterior.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAnterior.ForeColor = System.Drawing.Color.SteelBlue
        Me.cmdAnterior.Location = New System.Drawing.Point(8, 456)
        Me.cmdAnterior.Name = "cmdAnterior"
        Me.cmdAnterior.Size = New System.Drawing.Size(280, 32)
        Me.cmdAnterior.TabIndex = 2
        Me.cmdAnterior.Text = "<<"
        Me.cmdAnterior.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.IndianRed
        Me.Label1.Location = New System.Drawing.Point(8, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(680, 24)
        Me.Label1.TabIndex = 523
        Me.Label1.Text = "Label1"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdBuscar
        '
        Me.cmdBuscar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdBuscar.BackColor = System.Drawing.Color.Transparent
        Me.cmdBuscar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdBuscar.ForeColor = System.Drawing.Color.SteelBlue
        Me.cmdBuscar.Location = New System.Drawing.Point(296, 456)
        Me.cmdBuscar.Name = "cmdBuscar"
        Me.cmdBuscar.Size = New System.Drawing.Size(104, 32)
        Me.cmdBuscar.TabIndex = 3
        Me.cmdBuscar.Text = "&Buscar"
        Me.cmdBuscar.UseVisualStyleBackColor = False
        '
        'FlatComboBox2
        '
        Me.FlatComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FlatComboBox2.Location = New System.Drawing.Point(208, 48)
        Me.FlatComboBox2.Name = "FlatComboBox2"
        Me.FlatComboBox2.Size = New System.Drawing.Size(248, 21)
        Me.FlatComboBox2.TabIndex = 530
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(24, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(176, 20)
        Me.Label2.TabIndex = 531
        Me.Label2.Text = "Label2"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdDeshabilitar
        '
        Me.cmdDeshabilitar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDeshabilitar.BackColor = System.Drawing.Color.Transparent
        Me.cmdDeshabilitar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdDeshabilitar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cmdDeshabilitar.ForeColor = System.Drawing.Color.SteelBlue
        Me.cmdDeshabilitar.Location = New System.Drawing.Point(496, 80)
        Me.cmdDeshabilitar.Name = "cmdDeshabilitar"
        Me.cmdDeshabilitar.Size = New System.Drawing.Size(192, 24)
        Me.cmdDeshabilitar.TabIndex = 533
        Me.cmdDeshabilitar.Text = "&Deshabilitar Sistema a Usuario"
        Me.cmdDeshabilitar.UseVisualStyleBackColor = False
        '
        'cmdHabilitar
        '
        Me.cmdHabilitar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdHabilitar.BackColor = System.Drawing.Color.Transparent
        Me.cmdHabilitar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdHabilitar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cmdHabilitar.ForeColor = System.Drawing.Color.SteelBlue
        Me.cmdHabilitar.Location = New System.Drawing.Point(256, 80)
        Me.cmdHabilitar.Name = "cmdHabilitar"
        Me.cmdHabilitar.Size = New System.Drawing.Size(200, 24)
        Me.cmdHabilitar.TabIndex = 532
        Me.cmdHabilitar.Text = "&Habilitar Sistema a Usuario"
        Me.cmdHabilitar.UseVisualStyleBackColor = False
        '
        'dgDetalle
        '
        Me.dgDetalle.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgDetalle.BackgroundColor = System.Drawing.Color.Silver
        Me.dgDetalle.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgDetalle.CaptionBackColor = System.Drawing.Color.LightGray
        Me.dgDetalle.CaptionForeColor = System.Drawing.Color.Black
        Me.dgDetalle.CaptionText = "Módulos"
        Me.dgDetalle.DataMember = ""
        Me.dgDetalle.FlatMode = True
        Me.dgDetalle.HeaderFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgDetalle.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDetalle.Location = New System.Drawing.Point(9, 144)
        Me.dgDetalle.Name = "dgDetalle"
        Me.dgDetalle.Size = New System.Drawing.Size(679, 296)
        Me.dgDetalle.TabIndex = 534
        '
        'cdmGenerarModulos
        '
        Me.cdmGenerarModulos.BackColor = System.Drawing.Color.Transparent
        Me.cdmGenerarModulos.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cdmGenerarModulos.ForeColor = System.Drawing.Color.SteelBlue
        Me.cdmGenerarModulos.Location = New System.Drawing.Point(8, 80)
        Me.cdmGenerarModulos.Name = "cdmGenerarModulos"
        Me.cdmGenerarModulos.Size = New System.Drawing.Size(200, 24)
        Me.cdmGenerarModulos.TabIndex = 535
        Me.cdmGenerarModulos.Text = "&Generar Módulos"
        Me.cdmGenerarModulos.UseVisualStyleBackColor = False
        '
        'cmdBuscarModulo
        '
        Me.cmdBuscarModulo.BackColor = System.Drawing.Color.Transparent
        Me.cmdBuscarModulo.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdBuscarModulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cmdBuscarModulo.ForeColor = System.Drawing.Color.SteelBlue
        Me.cmdBuscarModulo.Location = New System.Drawing.Point(8, 112)
        Me.cmdBuscarModulo.Name = "cmdBuscarModulo"
        Me.cmdBuscarModulo.Size = New System.Drawing.Size(200, 24)
        Me.cmdBuscarModulo.TabIndex = 536
        Me.cmdBuscarModulo.Text = "&Buscar Módulo"
        Me.cmdBuscarModulo.UseVisualStyleBackColor = False
        '
        'cmdHabilitarModulo
        '
        Me.cmdHabilitarModulo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdHabilitarModulo.BackColor = System.Drawing.Color.Transparent
        Me.cmdHabilitarModulo.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdHabilitarModulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cmdHabilitarModulo.ForeColor = System.Drawing.Color.SteelBlue
        Me.cmdHabilitarModulo.Location = New System.Drawing.Point(256, 112)
        Me.cmdHabilitarModulo.Name = "cmdHabilitarModulo"
        Me.cmdHabilitarModulo.Size = New System.Drawing.Size(200, 24)
        Me.cmdHabilitarModulo.TabIndex = 537
        Me.cmdHabilitarModulo.Text = "&Habilitar Módulo"
        Me.cmdHabilitarModulo.UseVisualStyleBackColor = False
        '
        'cdmDeshabilitarModulo
        '
        Me.cdmDeshabilitarModulo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cdmDeshabilitarModulo.BackColor = System.Drawing.Color.Transparent
        Me.cdmDeshabilitarModulo.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cdmDeshabilitarModulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cdmDeshabilitarModulo.ForeColor = System.Drawing.Color.SteelBlue
        Me.cdmDeshabilitarModulo.Location = New System.Drawing.Point(496, 112)
        Me.cdmDeshabilitarModulo.Name = "cdmDeshabilitarModulo"
        Me.cdmDeshabilitarModulo.Size = New System.Drawing.Size(192, 24)
        Me.cdmDeshabilitarModulo.TabIndex = 538
        Me.cdmDeshabilitarModulo.Text = "&Deshabilitar Módulo"
        Me.cdmDeshabilitarModulo.UseVisualStyleBackColor = False
        '
        'Permisos
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(696, 510)
        Me.Controls.Add(Me.cdmDeshabilitarModulo)
        Me.Controls.Add(Me.cmdHabilitarModulo)
        Me.Controls.Add(Me.cmdBuscarModulo)
        Me.Controls.Add(Me.cdmGenerarModulos)
        Me.Controls.Add(Me.dgDetalle)
        Me.Controls.Add(Me.cmdDeshabilitar)
        Me.Controls.Add(Me.cmdHabilitar)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.FlatComboBox2)
        Me.Controls.Add(Me.cmdBuscar)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdAnterior)
        Me.Controls.Add(Me.cmdSiguiente)
        Me.Controls.Add(Me.BottomRightColor)
        Me.Controls.Add(Me.TopLeftColor)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "Permisos"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Permisos de Usuarios"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.dgDetalle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
