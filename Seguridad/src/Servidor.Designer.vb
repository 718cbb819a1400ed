Partial Class Servidor
    Inherits System.Windows.Forms.Form

    'Reemplazar a Dispose para limpiar la lista de componentes.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
    'Puede modificarse utilizando el Diseñador de Windows Forms. 
    'No lo haga con el editor de código.
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents FlatTextBox6 As vbWindowsUI.FlatTextBox
    Friend WithEvents FlatTextBox5 As vbWindowsUI.FlatTextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents FlatTextBox4 As vbWindowsUI.FlatTextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents FlatTextBox3 As vbWindowsUI.FlatTextBox
    Friend WithEvents FlatTextBox2 As vbWindowsUI.FlatTextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents TopLeftColor As LaMarvin.Windows.Forms.ColorPicker
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents BottomRightColor As LaMarvin.Windows.Forms.ColorPicker
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Servidor))
        Me.FlatTextBox6 = New vbWindowsUI.FlatTextBox()
        Me.FlatTextBox5 = New vbWindowsUI.FlatTextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.FlatTextBox4 = New vbWindowsUI.FlatTextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.FlatTextBox3 = New vbWindowsUI.FlatTextBox()
        Me.FlatTextBox2 = New vbWindowsUI.FlatTextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TopLeftColor = New LaMarvin.Windows.Forms.ColorPicker()
        Me.BottomRightColor = New LaMarvin.Windows.Forms.ColorPicker()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'FlatTextBox6
        '
        Me.FlatTextBox6.BorderColor = System.Drawing.Color.White
        Me.FlatTextBox6.Location = New System.Drawing.Point(184, 104)
        Me.FlatTextBox6.MaxLength = 80
        Me.FlatTextBox6.Name = "FlatTextBox6"
        Me.FlatTextBox6.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.FlatTextBox6.Size = New System.Drawing.Size(240, 20)
        Me.FlatTextBox6.TabIndex = 4
        Me.FlatTextBox6.Text = "FlatTextBox6"
        Me.FlatTextBox6.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'FlatTextBox5
        '
        Me.FlatTextBox5.BorderColor = System.Drawing.Color.White
        Me.FlatTextBox5.Location = New System.Drawing.Point(184, 80)
        Me.FlatTextBox5.MaxLength = 80
        Me.FlatTextBox5.Name = "FlatTextBox5"
        Me.FlatTextBox5.Size = New System.Drawing.Size(240, 20)
        Me.FlatTextBox5.TabIndex = 3
        Me.FlatTextBox5.Text = "FlatTextBox5"
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(88, 104)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(88, 20)
        Me.Label7.TabIndex = 31
        Me.Label7.Text = "Label7"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(88, 80)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(88, 20)
        Me.Label6.TabIndex = 30
        Me.Label6.Text = "Label6"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FlatTextBox4
        '
        Me.FlatTextBox4.BorderColor = System.Drawing.Color.White
        Me.FlatTextBox4.Location = New System.Drawing.Point(184, 56)
        Me.FlatTextBox4.MaxLength = 20
        Me.FlatTextBox4.Name = "FlatTextBox4"
        Me.FlatTextBox4.Size = New System.Drawing.Size(240, 20)
        Me.FlatTextBox4.TabIndex = 2
        Me.FlatTextBox4.Text = "FlatTextBox4"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(88, 56)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(88, 20)
        Me.Label5.TabIndex = 29
        Me.Label5.Text = "Label5"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FlatTextBox3
        '
        Me.FlatTextBox3.BorderColor = System.Drawing.Color.White
        Me.FlatTextBox3.Location = New System.Drawing.Point(184, 32)
        Me.FlatTextBox3.MaxLength = 120
        Me.FlatTextBox3.Name = "FlatTextBox3"
        Me.FlatTextBox3.Size = New System.Drawing.Size(240, 20)
        Me.FlatTextBox3.TabIndex = 1
        Me.FlatTextBox3.Text = "FlatTextBox3"
        '
        'FlatTextBox2
        '
        Me.FlatTextBox2.BorderColor = System.Drawing.Color.White
        Me.FlatTextBox2.Location = New System.Drawing.Point(184, 8)
        Me.FlatTextBox2.MaxLength = 120
        Me.FlatTextBox2.Name = "FlatTextBox2"
        Me.FlatTextBox2.Size = New System.Drawing.Size(240, 20)
        Me.FlatTextBox2.TabIndex = 0
        Me.FlatTextBox2.Text = "FlatTextBox2"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(88, 32)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(88, 20)
        Me.Label4.TabIndex = 28
        Me.Label4.Text = "Label4"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(88, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(88, 20)
        Me.Label3.TabIndex = 27
        Me.Label3.Text = "Label3"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.Button3)
        Me.GroupBox1.Controls.Add(Me.Button2)
        Me.GroupBox1.Controls.Add(Me.Button1)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 136)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(504, 64)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GroupBox1"
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(320, 16)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(144, 40)
        Me.Button3.TabIndex = 2
        Me.Button3.Text = "&Subir al Ftp"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(168, 16)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(144, 40)
        Me.Button2.TabIndex = 1
        Me.Button2.Text = "&Cancelar"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(16, 16)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(144, 40)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "&Grabar"
        '
        'TopLeftColor
        '
        Me.TopLeftColor.Color = System.Drawing.SystemColors.Control
        Me.TopLeftColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.TopLeftColor.ForeColor = System.Drawing.Color.Cyan
        Me.TopLeftColor.Location = New System.Drawing.Point(0, 0)
        Me.TopLeftColor.Name = "TopLeftColor"
        Me.TopLeftColor.Size = New System.Drawing.Size(12, 12)
        Me.TopLeftColor.TabIndex = 32
        Me.TopLeftColor.TabStop = False
        Me.TopLeftColor.Text = "ColorPicker1"
        Me.TopLeftColor.TextDisplayed = False
        '
        'BottomRightColor
        '
        Me.BottomRightColor.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BottomRightColor.Color = System.Drawing.SystemColors.Control
        Me.BottomRightColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BottomRightColor.ForeColor = System.Drawing.Color.Cyan
        Me.BottomRightColor.Location = New System.Drawing.Point(519, 212)
        Me.BottomRightColor.Name = "BottomRightColor"
        Me.BottomRightColor.Size = New System.Drawing.Size(12, 12)
        Me.BottomRightColor.TabIndex = 33
        Me.BottomRightColor.TabStop = False
        Me.BottomRightColor.Text = "ColorPicker1"
        Me.BottomRightColor.TextDisplayed = False
        '
        'Servidor
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(530, 223)
        Me.ControlBox = False
        Me.Controls.Add(Me.BottomRightColor)
        Me.Controls.Add(Me.TopLeftColor)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.FlatTextBox6)
        Me.Controls.Add(Me.FlatTextBox5)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.FlatTextBox4)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.FlatTextBox3)
        Me.Controls.Add(Me.FlatTextBox2)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Servidor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Ingrese los datos de la nueva conexion"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
