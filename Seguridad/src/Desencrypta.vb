Imports ClassLibrary1.ClassEncryp

''' <summary>
''' Windows form that encrypts or decrypts a chosen XML file with the shared key into a chosen
''' folder, restoring its window state and gradient colours from a settings XML file on load and
''' saving them back on close.
''' </summary>
Public Class Desencrypta
    Dim sentSistema As New Funcion.Sistema
    Dim Direccion As String
    Dim Color1 As String
    Dim Color2 As String
    Dim sentCadena As New Funcion.Cadenas
    Dim encryp As New ClassLibrary1.ClassEncryp()
    ''' <summary>
    ''' Both EncryptFile in Button1_Click and DecryptFile in cmdDes_Click use this same key, so a
    ''' file encrypted by this form can be decrypted by it.
    ''' </summary>
    Const sSecretKey As String = "Password"
    ''' <summary>
    ''' Field initializers run in declaration order, so sentSistema already exists when this line
    ''' calls AppPath on it.
    ''' </summary>
    Dim path As String = sentSistema.AppPath(False)
    Dim strTemp(999999) As String
    Dim strTempId As Integer = 0
    ''' <summary>
    ''' Set to 1 or 2 by Leer; cmdDes_Click and Button1_Click continue only when it holds one of
    ''' those two values.
    ''' </summary>
    Dim QueArchivo As Integer = 1
    Dim Cantidad As Long
    Dim NombreArchivo As String

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Only configures WinPopup1's title, text and auto-hide, fade and auto-show settings; the
    ''' popup's display timing is left to that component.
    ''' </summary>
    Public Sub Mensaje(ByVal mensaje_desplegar As String)
        WinPopup1.WinPopupTitulo = "OndaNet"
        WinPopup1.WinPopupMensaje = mensaje_desplegar
        WinPopup1.WinPopupAutoHide = True ' (Siempre)
        WinPopup1.WinPopupGosthSpeed = 25 ' (Con la rapidez que quieras)
        WinPopup1.WinPopupAutoShow = True
        WinPopup1.WinPopupGosth = True
    End Sub
    ''' <summary>
    ''' Lets the user pick an .xml file, puts its full path in TextBox1 and records the choice in
    ''' QueArchivo; cancelling leaves FileName empty and shows a warning instead.
    ''' </summary>
    Sub Leer()

        Dim factura As String = ""
        Dim registro As Long = 0
        OpenFileDialog1.Filter = "Archivo XML (*.xml)|*.xml"
        OpenFileDialog1.ShowDialog()
        If OpenFileDialog1.FileName <> "" Then
            If OpenFileDialog1.FilterIndex = 1 Then

                QueArchivo = 1
                TextBox1.Text = OpenFileDialog1.FileName

                Try
                    Mensaje("Se procesaron " & Cantidad & " Lineas")
                Catch
                    Mensaje("Se ha producido un error abriendo el archivo.")
                Finally
                    ' Closes VB file number 2 and deletes temp.gr in the application path,
                    ' ignoring any error, so a missing file or unopened handle doesn't interrupt
                    ' the flow.
                    Try

                        FileClose(2)
                        System.IO.File.Delete(path & "\temp.gr")
                    Catch ex As Exception

                    End Try

                End Try


            Else
                TextBox1.Text = OpenFileDialog1.FileName
                QueArchivo = 2
            End If
        Else

            Mensaje("No ha seleccionado ningún archivo Trust-Py GR válido")
        End If
    End Sub
    ''' <summary>
    ''' Builds the current date as a two-digit day, two-digit month and four-digit year joined by
    ''' slashes, reading Now separately for each part.
    ''' </summary>
    Private Function funFecha() As String
        Dim strTexto As String = Format(Now, "dd")
        strTexto = strTexto & "/" & Format(Now, "MM")
        strTexto = strTexto & "/" & Format(Now, "yyyy")
        Return (strTexto)
    End Function

    ''' <summary>
    ''' Handles both colour pickers; Refresh repaints the gradient, and Color1 and Color2 keep the
    ''' colour names that ImportarPlan_Closing writes to the settings file.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BottomRightColor.ColorChanged, TopLeftColor.ColorChanged
        Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub
    ''' <summary>
    ''' Replaces the default background with a diagonal gradient from TopLeftColor to
    ''' BottomRightColor over the client area; paint errors are swallowed and the brush is disposed
    ''' in Finally even when painting fails.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim LinearGradientBrush As Drawing.Brush = Nothing
        Try
            LinearGradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(LinearGradientBrush, Me.ClientRectangle)
        Catch
        Finally
            If Not LinearGradientBrush Is Nothing Then
                LinearGradientBrush.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Clears both path boxes; Importador_Load calls it before refilling TextBox1 with the
    ''' application folder.
    ''' </summary>
    Public Sub Limpiar()
        TextBox1.Text = ""
        TextBox2.Text = ""

    End Sub
    Public Sub Texto()
        Label1.Text = "Dirección del Archivo XML"
    End Sub

    ''' <summary>
    ''' Reads the settings file next to the executing assembly and applies the add entries under
    ''' configuration/Usuario: ImportarPlan value 1 maximizes the form and any other value restores
    ''' it, while ImportarPlanColor1 and ImportarPlanColor2 supply gradient colour names for
    ''' Color.FromName.
    ''' </summary>
    Public Sub Configuraciones()
        Dim asm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
        Dim result As String = asm.Location
        Dim rt As String = result
        rt = System.IO.Path.GetDirectoryName(result)

        Dim myconf As New System.IO.FileInfo(rt & "\OndaNet.xml")
        Dim settings As New Xml.XmlDocument
        settings.Load(myconf.FullName)
        ' Load throws if the file or the configuration/Usuario elements are missing, and
        ' Configuraciones has no handler, so the exception reaches Importador_Load.
        For Each str As Xml.XmlNode In settings("configuration")("Usuario")
            If str.Name = "add" Then
                If str.Attributes.GetNamedItem("key").Value = "ImportarPlan" Then
                    If str.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        WindowState = FormWindowState.Normal
                    End If
                End If
                If str.Attributes.GetNamedItem("key").Value = "ImportarPlanColor1" Then
                    TopLeftColor.Color = System.Drawing.Color.FromName(str.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If str.Attributes.GetNamedItem("key").Value = "ImportarPlanColor2" Then
                    BottomRightColor.Color = System.Drawing.Color.FromName(str.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirror of Configuraciones: it loads the same file, writes 1 or 0 for the maximized state and
    ''' the stored Color1 and Color2 names into the matching entries, and saves the file. Only
    ''' ColorChanged fills Color1 and Color2.
    ''' </summary>
    Private Sub ImportarPlan_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim asm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
        Dim result As String = asm.Location
        Dim rt As String = result
        rt = System.IO.Path.GetDirectoryName(result)
        Dim myconf As New System.IO.FileInfo(rt & "\OndaNet.xml")
        Dim settings As New Xml.XmlDocument
        settings.Load(myconf.FullName)
        For Each str As Xml.XmlNode In settings("configuration")("Usuario")
            If str.Name = "add" Then
                If str.Attributes.GetNamedItem("key").Value = "ImportarPlan" Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        str.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        str.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If str.Attributes.GetNamedItem("key").Value = "ImportarPlanColor1" Then
                    str.Attributes.GetNamedItem("value").Value = Color1
                End If
                If str.Attributes.GetNamedItem("key").Value = "ImportarPlanColor2" Then
                    str.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        settings.Save(myconf.FullName)
    End Sub
    ''' <summary>
    ''' Walks only the direct children of the given control, not controls nested in containers,
    ''' hooking Escape-to-close on each one and applying font size and colour by the control's
    ''' simple type name.
    ''' </summary>
    Private Sub AsignarEventos(ByVal elControl As Windows.Forms.Control)
        Dim fun1 As New Funcion.Funcion
        Dim tam1, tam2, tam3, tam4 As Single
        ' Each configured size is converted with CDbl and enlarged by a quarter point, so a size
        ' of 8 gives a font of 8.25 points.
        tam1 = CDbl(TAMANO1) + 0.25
        tam2 = CDbl(TAMANO2) + 0.25
        tam3 = CDbl(TAMANO3) + 0.25
        tam4 = CDbl(TAMANO4) + 0.25
        Dim elControlx As Control
        For Each elControlx In elControl.Controls
            AddHandler elControlx.KeyPress, AddressOf Salir
            ' Matching is by GetType.Name, so a subclass with a different type name gets no
            ' styling; CheckBox shares tam1 with text inputs but uses the fourth colour.
            If elControlx.GetType.Name = "TextBox" Or elControlx.GetType.Name = "RadioButton" Or elControlx.GetType.Name = "TxtConta" Or elControlx.GetType.Name = "ComboBox" Then
                elControlx.Font = New Font("Microsoft Sans Serif", tam1, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                elControlx.ForeColor = Color.FromArgb(fun1.ColorRed(CONCOLOR1), fun1.ColorGreen(CONCOLOR1), fun1.ColorBlue(CONCOLOR1))
            End If
            If elControlx.GetType.Name = "Label" Or elControlx.GetType.Name = "GroupBox" Then
                elControlx.Font = New Font("Microsoft Sans Serif", tam2, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                elControlx.ForeColor = Color.FromArgb(fun1.ColorRed(CONCOLOR2), fun1.ColorGreen(CONCOLOR2), fun1.ColorBlue(CONCOLOR2))
            End If

            If elControlx.GetType.Name = "CheckBox" Then
                elControlx.Font = New Font("Microsoft Sans Serif", tam1, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                elControlx.ForeColor = Color.FromArgb(fun1.ColorRed(CONCOLOR4), fun1.ColorGreen(CONCOLOR4), fun1.ColorBlue(CONCOLOR4))
            End If
            If elControlx.GetType.Name = "Button" Then
                elControlx.Font = New Font("Microsoft Sans Serif", tam3, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                elControlx.ForeColor = Color.FromArgb(fun1.ColorRed(CONCOLOR3), fun1.ColorGreen(CONCOLOR3), fun1.ColorBlue(CONCOLOR3))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Attached to every direct child's KeyPress by AsignarEventos; character code 27 is Escape,
    ''' which closes the form.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim intKey As Short = Asc(e.KeyChar)
        If intKey = 27 Then Me.Close()
    End Sub
    ''' <summary>
    ''' Startup order: hide RichTextBox1, style controls, clear and label the fields, prefill
    ''' TextBox1 with the application folder, then apply the saved window state and colours.
    ''' </summary>
    Private Sub Importador_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RichTextBox1.Visible = False
        AsignarEventos(Me)

        Limpiar()
        Me.Texto()
        Direccion = sentSistema.AppPath(False)
        Try
            ' If the folder ends in bin, four characters are removed so the separator goes too:
            ' C:\App\bin becomes C:\App. Paths shorter than three characters make Substring throw,
            ' which is caught, and Finally still fills TextBox1.
            Dim xT = Direccion.Substring(Direccion.Length - 3, 3)
            If xT = "bin" Then

                Direccion = Direccion.Substring(0, Direccion.Length - 4)


            End If
        Catch ex As Exception

        Finally
            TextBox1.Text = Direccion
        End Try

        Configuraciones()
        TxtConta1.Visible = False



    End Sub

    ''' <summary>
    ''' Decrypts the file in TextBox1 into temp.xml inside the folder in TextBox2, after checking
    ''' that both boxes are filled and the user confirms in frmMensaje.
    ''' </summary>
    Private Sub cmdDes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDes.Click

        If TextBox1.Text.Length = 0 Then
            Mensaje("No ha seleccionado ningún archivo")
        Else
            If TextBox2.Text.Length = 0 Then
                Mensaje("No ha seleccionado ningúna direccion de archivo")
            Else
                Dim xLen As Long

                Dim NombreAntiguo As String = Nothing
                xLen = Len(TextBox1.Text.Trim)
                While xLen > 0

                    If TextBox1.Text.Substring(xLen - 1, 1) <> "\" Then
                        NombreAntiguo = TextBox1.Text.Substring(0, xLen - 1)
                    Else
                        NombreAntiguo = TextBox1.Text.Substring(0, xLen - 1)
                        xLen = -1
                    End If

                    xLen = xLen - 1
                End While
                Direccion = NombreAntiguo


                If QueArchivo <> 1 Then
                    If QueArchivo <> 2 Then
                        Mensaje("No ha seleccionado ningún archivo")
                        Exit Sub
                    End If
                End If
                Dim resp As New frmMensaje
                resp.lblMensaje.Text = "Desea desencryptar desde la dirección " & TextBox1.Text.Trim & "?"
                resp.ShowDialog()
                Try
                If resp.DialogResult = Windows.Forms.DialogResult.Yes Then
                    Me.cmdDes.Enabled = False
                    ' Any existing temp.xml is deleted first, so the decrypted output is written
                    ' to a new file.
                    Dim fs = CreateObject("Scripting.FileSystemObject")
                    If fs.FileExists(TextBox2.Text.Trim & "\temp.xml") = True Then
                        System.IO.File.Delete(TextBox2.Text.Trim & "\temp.xml")
                    End If

                    ' Any exception from decryption is caught below and reported as a popup;
                    ' Finally always disposes the dialog and re-enables cmdDes, whatever the
                    ' answer or outcome.
                    encryp.DecryptFile(TextBox1.Text.Trim, TextBox2.Text.Trim & "\temp.xml", sSecretKey)
                    Mensaje("Archivo Desencryptado")
                End If
                Catch ex As Exception
                    Mensaje("Se ha producido un error desencryptando el archivo.")
                Finally
                    Call resp.Dispose()
                    Me.cmdDes.Enabled = True
                End Try
            End If
        End If
    End Sub
    Public Sub Importar()

    End Sub

    Public Sub ImportarLeer()



    End Sub

    ''' <summary>
    ''' Repaints on resize so the gradient in OnPaintBackground is redrawn to fit the new client
    ''' area.
    ''' </summary>
    Private Sub ImportarPlan_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Refresh()
    End Sub

    ''' <summary>
    ''' Keeps only letters including ñ and accented vowels, digits, the symbols / &amp; # @,
    ''' Backspace, Enter and space; any other character is suppressed by setting Handled. Enter
    ''' moves focus to TextBox2.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim intKey As Short = Asc(e.KeyChar)
        Dim strABC As Object = "abcdefghijklmnñopqrstuvwxyzABCDEFGHIJKLMNÑOPQRSTUVWXYZáéíóúÁÉÍÓÚ/&#@0123456789" & Chr(Keys.Back) & Chr(Keys.Enter) & Chr(32)
        If InStr(strABC, Chr(intKey)) = 0 Then
            intKey = 0
        Else
            If intKey = 13 Then TextBox2.Focus()
        End If
        If intKey = 0 Then e.Handled = True
    End Sub


    ''' <summary>
    ''' Browse button for the source file; the path and QueArchivo are set in Leer.
    ''' </summary>
    Private Sub CmdAbrir3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdAbrir3.Click
        Leer()
    End Sub


    ''' <summary>
    ''' Browse button for the output folder; a cancelled dialog returns an empty SelectedPath and
    ''' shows a warning instead.
    ''' </summary>
    Private Sub CmdAbrir1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdAbrir1.Click
        Dim factura As String = ""
        Dim registro As Long = 0

        FolderBrowserDialog1.ShowDialog()
        If FolderBrowserDialog1.SelectedPath <> "" Then

            TextBox2.Text = FolderBrowserDialog1.SelectedPath
        Else

            Mensaje("No ha seleccionado ninguna direccion valida")
        End If


    End Sub

    ''' <summary>
    ''' Encryption counterpart of cmdDes_Click: it takes the same checks, folder scan and
    ''' confirmation, then encrypts the file in TextBox1 into Total.xml in the TextBox2 folder,
    ''' deleting any existing total.xml first.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If TextBox1.Text.Length = 0 Then
            Mensaje("No ha seleccionado ningún archivo")
        Else
            If TextBox2.Text.Length = 0 Then
                Mensaje("No ha seleccionado ningúna direccion de archivo")
            Else
                Dim xLen As Long

                Dim NombreAntiguo As String = Nothing
                xLen = Len(TextBox1.Text.Trim)
                While xLen > 0

                    If TextBox1.Text.Substring(xLen - 1, 1) <> "\" Then
                        NombreAntiguo = TextBox1.Text.Substring(0, xLen - 1)
                    Else
                        NombreAntiguo = TextBox1.Text.Substring(0, xLen - 1)
                        xLen = -1
                    End If

                    xLen = xLen - 1
                End While
                Direccion = NombreAntiguo

                If QueArchivo <> 1 Then
                    If QueArchivo <> 2 Then
                        Mensaje("No ha seleccionado ningún archivo")
                        Exit Sub
                    End If
                End If
                Dim resp As New frmMensaje
                resp.lblMensaje.Text = "Desea encryptar desde la dirección " & TextBox1.Text.Trim & "?"
                resp.ShowDialog()
                Try
                If resp.DialogResult = Windows.Forms.DialogResult.Yes Then
                    ' Disables cmdDes during the work; the Finally block re-enables it after the
                    ' dialog is disposed.
                    Me.cmdDes.Enabled = False
                    Dim fs = CreateObject("Scripting.FileSystemObject")
                    If fs.FileExists(TextBox2.Text.Trim & "\total.xml") = True Then
                        System.IO.File.Delete(TextBox2.Text.Trim & "\total.xml")
                    End If

                    encryp.EncryptFile(TextBox1.Text.Trim, TextBox2.Text.Trim & "\Total.xml", sSecretKey)
                    Mensaje("Archivo Encryptado")
                End If
                Catch ex As Exception
                    Mensaje("Se ha producido un error encryptando el archivo.")
                Finally
                    Call resp.Dispose()
                    Me.cmdDes.Enabled = True
                End Try
            End If
        End If
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged

    End Sub


    Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged

    End Sub

    ''' <summary>
    ''' Arrow-key navigation: Up goes to cmdDes and Down to TextBox2; Handled stops the key from
    ''' moving the caret.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                cmdDes.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox2.Focus()
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Continues the same arrow-key chain: Up returns to TextBox1 and Down moves to Button1.
    ''' </summary>
    Private Sub TextBox2_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox1.Focus()
                e.Handled = True
            Case Keys.Down
                Button1.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub TextBox2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress

    End Sub

    Private Sub Button1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Button1.KeyPress

    End Sub

    Private Sub Button1_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Validated

    End Sub
End Class
