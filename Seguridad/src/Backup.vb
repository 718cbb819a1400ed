' Runs a backup to a folder the user picks, and keeps the form's gradient colours and window state
' in ElriVo.xml beside the executing assembly. On Load the text box is cleared, tooltips are set,
' and the saved state is applied from that file. The path is chosen with the folder dialog (button
' or F9) or typed, and both routes fill Direccion. The backup button checks that Direccion exists
' before handing it and the two checkbox states to SentBackup.Backup. On closing, the same XML
' entries are rewritten from the current window state and from Color1 and Color2.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports vb = Microsoft.VisualBasic
Imports Funcion.Funciones
Imports System.IO
Imports System.Windows.Forms.Form
Imports System.Xml

Public Class Backup

#Region " Código generado por el Diseñador de Windows Forms "

#Region " Variables "

    ''' <summary>
    ''' Set when the folder dialog returns OK and when the text in TextBox3 changes. It is this
    ''' value that the backup uses.
    ''' </summary>
    Dim Direccion As String
#End Region

#End Region

#Region " Variables "
    ''' <summary>
    ''' Colour names stored by ColorChanged and written back to ElriVo.xml by _Closing; they stay
    ''' unset until a picker raises ColorChanged.
    ''' </summary>
    Dim Color1 As String
    Dim Color2 As String
#End Region

#Region "Metodos Generales"
    ''' <summary>
    ''' Refresh repaints the gradient at once. Color.Name of a named colour such as Color.Red gives
    ''' "Red", which Color.FromName in Configuraciones turns back into the same colour.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Me.Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' Fills the whole client area with a top-left to bottom-right gradient between the two picker
    ''' colours. Any drawing error is swallowed, and the Finally block disposes the brush on both
    ''' paths.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim brush As Brush = Nothing
        Try
            brush = New LinearGradientBrush(ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, LinearGradientMode.ForwardDiagonal)

            e.Graphics.FillRectangle(brush, ClientRectangle)

        Catch ex As Exception
        Finally
            If Not brush Is Nothing Then brush.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' The gradient is built from ClientRectangle, so a resize must repaint or the old gradient
    ''' stays stretched over the new size.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Reads ElriVo.xml from the assembly's folder. Under configuration/Usuario, the key equal to
    ''' the form name holds "1" for maximized, and the name plus "Color1" or "Color2" holds the
    ''' gradient colours. A missing file or element throws out of Load.
    ''' </summary>
    Private Sub Configuraciones()
        Dim Archivoconfig As System.IO.FileInfo
        Dim assem As System.Reflection.Assembly
        Dim cb As String
        Dim Path As String
        assem = System.Reflection.Assembly.GetExecutingAssembly()
        cb = assem.Location
        Path = cb
        Path = System.IO.Path.GetDirectoryName(cb)
        ' The file path is built by joining the folder and the name with a backslash.
        Archivoconfig = New System.IO.FileInfo(Path + "\ElriVo.xml")
        Dim miXML As New System.Xml.XmlDocument()
        miXML.Load(Archivoconfig.FullName)
        Dim xNodo As XmlNode
        ' Every add node is tested against all three keys, so each matching entry is applied, and
        ' a later duplicate overrides an earlier one.
        For Each xNodo In miXML("configuration")("Usuario")
            If xNodo.Name = "add" Then
                If xNodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If xNodo.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If xNodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color1" Then
                    TopLeftColor.Color = Color.FromName(xNodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If xNodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color2" Then
                    BottomRightColor.Color = Color.FromName(xNodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Uses the same key scheme as Configuraciones. It only updates add nodes that already exist,
    ''' so a missing key is never created. The file is saved on every close.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim Archivoconfig As System.IO.FileInfo
        Dim cb As String
        Dim assem As System.Reflection.Assembly
        Dim Path As String
        assem = System.Reflection.Assembly.GetExecutingAssembly()
        cb = assem.Location
        Path = cb
        Path = System.IO.Path.GetDirectoryName(cb)
        Archivoconfig = New System.IO.FileInfo(Path + "\ElriVo.xml")

        Dim miXML As New System.Xml.XmlDocument()
        miXML.Load(Archivoconfig.FullName)
        Dim xNodo As XmlNode

        For Each xNodo In miXML("configuration")("Usuario")
            If xNodo.Name = "add" Then
                If xNodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    ' Only Maximized is written as "1". A minimized or normal window is written as
                    ' "0", which Configuraciones restores as Normal.
                    If Me.WindowState = FormWindowState.Maximized Then
                        xNodo.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        xNodo.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If xNodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color1" Then
                    xNodo.Attributes.GetNamedItem("value").Value = Color1
                End If
                If xNodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color2" Then
                    xNodo.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        miXML.Save(Archivoconfig.FullName)
    End Sub
    ''' <summary>
    ''' Closes on character code 27 (Escape). It has no Handles clause in this class.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii = 27 Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' The order matters: Configuraciones runs after Principal.AsignarEventos, so the saved window
    ''' state and colours are applied last.
    ''' </summary>
    Private Sub _Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call limpiar()
        Call Texto()
        Principal.AsignarEventos(Me)
        Call Configuraciones()
        Label7.ForeColor = Color.White
        Label8.ForeColor = Color.White
    End Sub

    Private Sub limpiar()
        ' Clearing the text raises TextBox3_TextChanged, which also empties Direccion.
        TextBox3.Text = ""
        TextBox3.Focus()
    End Sub

    Private Sub Texto()
        Tool.SetToolTip(cmdBackup, "Realiza la Copia de Seguridad de la Base de Datos")
        Tool.SetToolTip(cmdSalir, "Abandona la pantalla")
        Tool.SetToolTip(cmdDirección, "Busca la Dirección para Exportar")
    End Sub

    Private Sub cmdDirección_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDirección.Click
        Call BuscarDireccion()
    End Sub
    ''' <summary>
    ''' If the dialog is cancelled, the previous text and Direccion are kept. The message shows only
    ''' when the box is still empty afterwards.
    ''' </summary>
    Private Sub BuscarDireccion()
        dlBackup.Description = "Hacer Copia de Seguridad a: "
        dlBackup.RootFolder = System.Environment.SpecialFolder.MyComputer
        dlBackup.ShowNewFolderButton = True
        If dlBackup.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TextBox3.Text = dlBackup.SelectedPath
            Direccion = dlBackup.SelectedPath
        End If
        If String.IsNullOrEmpty(TextBox3.Text) Then
            Principal.Mensaje("No ha Seleccionado directorio Válido para la Copia de Seguridad")
        Else
        End If
    End Sub

    ''' <summary>
    ''' Enter (13) moves focus to the backup button so a second Enter starts it. A character code of
    ''' 0 is marked handled.
    ''' </summary>
    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii = 13 Then
            cmdBackup.Focus()
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Keeps Direccion equal to whatever is typed, so a hand-typed path is the one the backup uses.
    ''' </summary>
    Private Sub TextBox3_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox3.TextChanged
        Direccion = TextBox3.Text
    End Sub
    ''' <summary>
    ''' F9 is a keyboard shortcut for the same folder dialog as the button.
    ''' </summary>
    Private Sub TextBox3_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox3.KeyDown
        If e.KeyCode = Keys.F9 Then
            Call BuscarDireccion()
        End If
    End Sub

    ''' <summary>
    ''' Directory.Exists returns False for an empty or invalid path, so the backup never runs
    ''' without an existing folder; focus returns to the path box.
    ''' </summary>
    Private Sub _Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBackup.Click
        If System.IO.Directory.Exists(Direccion) = False Then
            Principal.Mensaje("No existe el directorio del backup")
            TextBox3.Focus()
        Else
            Call HacerBackup()
        End If
    End Sub
    ''' <summary>
    ''' The success message shows only when Backup returns True. A False result shows nothing here,
    ''' and any exception is replaced by one generic error message with its details discarded.
    ''' </summary>
    Sub HacerBackup()
        Dim objbackup As New SentBackup.Backup
        Try
            If objbackup.Backup(Me.Direccion, CheckBox1.Checked, CheckBox2.Checked) Then
                MsgBox("Copia de Seguridad realizada exitosamente....", MsgBoxStyle.Information, "Copia de Seguridad")
            End If
        Catch ex As Exception
            MsgBox("Ha ocurrido un error grave durante la Copia de Seguridad...", MsgBoxStyle.Critical, "Copia de Seguridad")
        End Try
    End Sub

    Private Sub cmdSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSalir.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The three buttons turn LightSeaGreen while the mouse is over them and return to black when
    ''' it leaves.
    ''' </summary>
    Private Sub cmdSalir_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSalir.MouseLeave
        cmdSalir.ForeColor = Color.Black
    End Sub

    Private Sub cmdSalir_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdSalir.MouseMove
        cmdSalir.ForeColor = Color.LightSeaGreen
    End Sub

    Private Sub cmdBackup_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdBackup.MouseMove
        cmdBackup.ForeColor = Color.LightSeaGreen
    End Sub

    Private Sub cmdBackup_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBackup.MouseLeave
        cmdBackup.ForeColor = Color.Black
    End Sub

    Private Sub cmdDirección_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdDirección.MouseMove
        cmdDirección.ForeColor = Color.LightSeaGreen
    End Sub

    Private Sub cmdDirección_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDirección.MouseLeave
        cmdDirección.ForeColor = Color.Black
    End Sub
    ''' <summary>
    ''' Escape closes the form when the form itself receives KeyDown.
    ''' </summary>
    Private Sub _KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub
#End Region

End Class
