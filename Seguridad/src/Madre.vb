''' <summary>
''' Template of the ABM forms of the console (the form the others were copied from): the gradient
''' background with its colours, the saved window state and the button bar that switches between
''' browsing and editing. It keeps no table of its own.
''' </summary>
Public Class Madre
    ''' <summary>
    ''' Colour names that _Closing writes back to the settings file. Only ColorChanged fills them.
    ''' </summary>
    Dim Color1, Color2 As String

    Private Sub ColorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Refresh()
        Color1 = Me.TopLeftColor.Color.Name.ToString
        Color2 = Me.BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' LinearGradientBrush throws on a zero-size client area, as when the form is minimized. The
    ''' empty Catch then skips painting, and Finally still disposes any brush that was made.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim lgb As Drawing.Brush = Nothing
        Try
            lgb = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, Me.TopLeftColor.Color, Me.BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(lgb, Me.ClientRectangle)
        Catch
        Finally
            If Not (lgb Is Nothing) Then lgb.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Repaints on every resize so the diagonal gradient is recalculated over the new client area.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Refresh()
    End Sub

    ''' <summary>
    ''' Reads ElriVo.xml from the folder of the executing assembly; Load throws if the file is
    ''' absent. Three keys are matched. For the form name itself, "1" maximizes the window and any
    ''' other value restores it to normal. The name plus "Color1" or "Color2" sets the gradient
    ''' ends. Every add element under Usuario needs key and value attributes, or GetNamedItem
    ''' returns Nothing and the .Value access throws.
    ''' </summary>
    Private Sub Configuraciones()
        Dim pConfig As New System.IO.FileInfo(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & "\ElriVo.xml")
        Dim doc As New Xml.XmlDocument
        doc.Load(pConfig.FullName)
        For Each NodoHijo As Xml.XmlNode In doc("configuration")("Usuario")
            If NodoHijo.Name = "add" Then
                If NodoHijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If NodoHijo.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If NodoHijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    TopLeftColor.Color = System.Drawing.Color.FromName(NodoHijo.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If NodoHijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    BottomRightColor.Color = System.Drawing.Color.FromName(NodoHijo.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirrors Configuraciones on every close, Esc included. The form-name key gets "1" when
    ''' maximized and "0" otherwise, so a minimized window is saved as normal. Only existing add
    ''' entries are changed, and a missing key is not created. The file is saved even if nothing
    ''' changed.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim pConfig As New System.IO.FileInfo(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & "\ElriVo.xml")
        Dim doc As New Xml.XmlDocument
        doc.Load(pConfig.FullName)
        For Each NodoHijo As Xml.XmlNode In doc("configuration")("Usuario")
            If NodoHijo.Name = "add" Then
                If NodoHijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        NodoHijo.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        NodoHijo.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If NodoHijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    NodoHijo.Attributes.GetNamedItem("value").Value = Color1
                End If
                If NodoHijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    NodoHijo.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        doc.Save(pConfig.FullName)
    End Sub

    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Asc(e.KeyChar) = 27 Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Browse state: every button is on except Grabar and Cancelar. DeshabilitarBotones sets the
    ''' exact opposite, so only one of the two groups is usable at a time.
    ''' </summary>
    Private Sub HabilitarBotones()
        cmdNuevo.Enabled = True
        cmdModificar.Enabled = True
        cmdGrabar.Enabled = False
        cmdCancelar.Enabled = False
        cmdEliminar.Enabled = True
        cmdBuscar.Enabled = True
        cmdPrimero.Enabled = True
        cmdAnterior.Enabled = True
        cmdSiguiente.Enabled = True
        cmdUltimo.Enabled = True
        cmdReporte.Enabled = True
    End Sub

    Private Sub DeshabilitarBotones()
        cmdNuevo.Enabled = False
        cmdModificar.Enabled = False
        cmdGrabar.Enabled = True
        cmdCancelar.Enabled = True
        cmdEliminar.Enabled = False
        cmdBuscar.Enabled = False
        cmdPrimero.Enabled = False
        cmdAnterior.Enabled = False
        cmdSiguiente.Enabled = False
        cmdUltimo.Enabled = False
        cmdReporte.Enabled = False
    End Sub

    ''' <summary>
    ''' Salir is attached with AddHandler rather than Handles, so Texto must run only once or each
    ''' Esc would call Close twice.
    ''' </summary>
    Private Sub Texto()
        ttAyudaBotones.SetToolTip(cmdNuevo, "Crea un registro nuevo")
        ttAyudaBotones.SetToolTip(cmdModificar, "Modifica un registro")
        ttAyudaBotones.SetToolTip(cmdGrabar, "Graba los datos introducidos")
        ttAyudaBotones.SetToolTip(cmdCancelar, "Cancela la acción actual")
        ttAyudaBotones.SetToolTip(cmdEliminar, "Elimina un registro")
        ttAyudaBotones.SetToolTip(cmdPrimero, "Se ubica en el primer registro")
        ttAyudaBotones.SetToolTip(cmdAnterior, "Se ubica en el registro anterior al actual")
        ttAyudaBotones.SetToolTip(cmdSiguiente, "Se ubica en el siguiente registro al actual")
        ttAyudaBotones.SetToolTip(cmdUltimo, "Se ubica en el último registro")
        ttAyudaBotones.SetToolTip(cmdBuscar, "Busca registros")
        AddHandler KeyPress, AddressOf Salir
    End Sub

    ''' <summary>
    ''' Texto runs first so Esc works from the start. Configuraciones then applies the saved window
    ''' state and colours, and HabilitarBotones leaves the form in browse mode.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call Texto()
        AsignarEventos(Me)
        Call Configuraciones()
        Call HabilitarBotones()
    End Sub

    ''' <summary>
    ''' Nuevo and Modificar share this handler, and both just switch to edit mode.
    ''' </summary>
    Private Sub cmdNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNuevo.Click, cmdModificar.Click
        Call DeshabilitarBotones()
    End Sub

    ''' <summary>
    ''' Grabar and Cancelar share this handler. Both only return to browse mode and put focus on
    ''' Nuevo, which is enabled again by then.
    ''' </summary>
    Private Sub cmdGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGrabar.Click, cmdCancelar.Click
        Call HabilitarBotones()
        cmdNuevo.Focus()
    End Sub

End Class
