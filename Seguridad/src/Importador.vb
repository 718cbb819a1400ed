Imports System.IO
Imports System.Xml
Imports Funcion
Imports System.ComponentModel
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports BD

''' <summary>
''' Windows form that imports a chart of accounts into a selected model. The source is either a
''' ".gr" file, which is decoded and split into fields in memory, or a dBase CTA010 table read
''' through ODBC. It also saves its window state and gradient colours to ElriVo.xml.
''' </summary>
Public Class Importador
    ''' <summary>
    ''' Form-level Sistema instance, used by the Load handler to find the application folder. Leer
    ''' creates its own local instance for the same purpose.
    ''' </summary>
    Private sentSistema As New Sistema
    ''' <summary>
    ''' Folder of the selected source, without a trailing backslash. For DBF imports it becomes the
    ''' DBQ of the ODBC connection string.
    ''' </summary>
    Dim Direccion As String
    Dim Color1 As String
    Dim Color2 As String
    Dim sentCadena As New Cadenas
    Dim strTemp(999999) As String
    ''' <summary>
    ''' Next free slot in strTemp, which equals the number of fields stored. Leer resets it to 0
    ''' before each parse.
    ''' </summary>
    Dim strTempId As Integer = 0
    ''' <summary>
    ''' Source kind chosen in Leer: 0 means nothing is selected, 1 a .gr file, 2 a DBF table.
    ''' cmdImportar_Click and cmdCount_Click branch on it.
    ''' </summary>
    Dim QueArchivo As Integer = 0
    ''' <summary>
    ''' Number of data lines read after the plan marker in the last .gr file. cmdCount_Click shows
    ''' it again without rereading the file.
    ''' </summary>
    Dim Cantidad As Long
    Dim NombreArchivo As String
    ''' <summary>
    ''' Status and error notices in this form are shown by setting the title, text and auto
    ''' show/hide options on WinPopup1. The Yes/No confirmation uses frmMensaje instead.
    ''' </summary>
    Public Sub Mensaje(ByVal mensaje_desplegar As String)
        WinPopup1.WinPopupTitulo = "ElriVo"
        WinPopup1.WinPopupMensaje = mensaje_desplegar
        WinPopup1.WinPopupAutoHide = True
        WinPopup1.WinPopupGosthSpeed = 25
        WinPopup1.WinPopupAutoShow = True
        WinPopup1.WinPopupGosth = True
    End Sub
    Private Sub CmdAbrir3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdAbrir1.Click
        Leer()
    End Sub
    ''' <summary>
    ''' Lets the user pick a source file. For .gr files it also decodes the content, checks for the
    ''' plan marker and fills strTemp, strTempId and Cantidad for ImportarLeer. For DBF files it
    ''' only records the path and leaves the reading to Importar or cmdCount_Click.
    ''' </summary>
    Public Sub Leer()
        Dim Texto As String
        Dim codCTA As String
        Dim nivCTA As String
        Dim linea As String
        Dim Res As String = ""
        Dim verificacion As String
        Dim sentSistema As New Sistema
        Dim app_path As String
        app_path = sentSistema.AppPath(False)
        Dim tempChar As Short
        Dim tempCaracter As Char
        Dim VarKey As Short
        Dim Progresar As Integer
        Dim Codigo As String
        Dim Datos1 As String
        Dim Datos2 As String
        Dim Datos3 As String
        Dim Datos4 As String
        Dim Datos5 As String
        Dim Inicio As Integer
        Dim Cont_largo As Long
        Dim Largo_total As Long
        Dim Cont As Long
        Dim Busca As Boolean

        ' The order of the two filter entries matters, because FilterIndex 1 is treated as .gr and
        ' any other index as DBF.
        With OpenFileDialog1
            .Filter = "Trust-Py GR (*.gr)|*.gr|Tablas FOX (*.dbf)|*.dbf" 'Define el tipo de extensión del archivo
            .ShowDialog()
            ' An empty FileName means the dialog was cancelled.
            If .FileName <> "" Then
                If .FilterIndex = 1 Then
                    QueArchivo = 1
                    TextBox1.Text = OpenFileDialog1.FileName
                    Try
                        ' File number 1 is the encoded source. It is reused below for the temp
                        ' file, so it must be closed before that reuse.
                        FileOpen(1, OpenFileDialog1.FileName, OpenMode.Input) 'Abre el archivo
                        verificacion = "93"
                        If verificacion = "" Then
                            Exit Sub
                        End If
                        ' The key is the constant 93. Each value read is XORed with it to get a
                        ' character code.
                        VarKey = CShort(verificacion)
                        Do While Not EOF(1)
                            ' Input reads the next delimited value from the file and converts it
                            ' to a Short. The file is therefore a list of numbers, not raw
                            ' characters.
                            Input(1, tempChar) 'captura el caraecter actual
                            ' Worked example: a stored value of 28 gives 28 Xor 93 = 65, which is
                            ' the character "A".
                            tempCaracter = Chr(tempChar Xor VarKey)
                            Res += tempCaracter
                        Loop

                        FileClose(1) 'Cierra el archivo
                        Dim fs, temp, f
                        ' The FileSystemObject is late-bound COM and is used here only to test
                        ' whether a stale temp.gr exists before it is deleted.
                        fs = CreateObject("Scripting.FileSystemObject")
                        If fs.FileExists(app_path & "\temp.gr") = True Then
                            File.Delete(app_path & "\temp.gr")
                        End If
                        ' The dialog is not displayed here. Its FileName only carries the temp
                        ' path used in the next lines.
                        SaveFileDialog1.FileName = app_path & "\temp.gr"

                        ' RichTextBox1 is hidden in Load and serves only as a text buffer between
                        ' decoding and writing the temp file.
                        RichTextBox1.Text = Res
                        If SaveFileDialog1.FileName <> "" Then
                            ' The decoded text is written to disk so it can be reread line by line
                            ' with LineInput. PrintLine adds a final line break.
                            FileOpen(1, SaveFileDialog1.FileName, OpenMode.Output)
                            PrintLine(1, RichTextBox1.Text)
                            FileClose(1)
                        End If
                        RichTextBox1.Text = ""
                        FileOpen(2, app_path & "\temp.gr", OpenMode.Input)
                        Dim Hubo As Boolean
                        Hubo = False
                        ' First pass: skip header lines until the exact marker line. Any blank
                        ' line met before the marker rejects the file.
                        Do While Not EOF(2) 'Realiza el ciclo hasta el final del archivo
                            linea = LineInput(2)
                            ' Trim means a line of only spaces also counts as blank, and the
                            ' method exits here. The Finally below still closes the files and
                            ' deletes the temp file.
                            If linea.Trim = "" Then
                                Mensaje("El Archivo Trust-Py GR seleccionado está corrupto")
                                Exit Sub
                            End If
                            If linea = "#@PLANDECUENTAS#@" Then
                                Hubo = True
                                Exit Do
                            End If
                        Loop
                        ' End of file without the marker means the file holds no chart of
                        ' accounts, so nothing is parsed.
                        If Hubo = False Then
                            Mensaje("El archivo no es un Plan de Cuentas")
                            Exit Sub
                        End If

                        ' Clearing the buffer sets every slot back to Nothing. Without this,
                        ' fields from a previously loaded file would survive past the new
                        ' strTempId, and ImportarLeer's Nothing check relies on empty slots.
                        strTempId = 0
                        Array.Clear(strTemp, 0, strTemp.Length)

                        Cantidad = 0
                        ' Second pass: every remaining line is split on "@k@". Fields from all
                        ' lines are appended to strTemp in one continuous sequence.
                        Do While Not EOF(2) 'Realiza el ciclo hasta el final del archivo
                            Datos1 = ""
                            Datos2 = ""
                            Datos3 = ""
                            Datos4 = ""
                            Datos5 = ""
                            linea = LineInput(2)
                            ' Inicio is always the start of the current field plus 3, so "Inicio -
                            ' 3" gives the field's start. Cont_largo counts characters since that
                            ' start.
                            Inicio = 3
                            Progresar = 0
                            Cont_largo = 0
                            Largo_total = Len(linea) - 1
                            Cont = 0
                            Do While Cont <= Largo_total
                                ' Trace for "A@k@B@k@": a separator is found at index 1, giving
                                ' "A" (start 0, length 1). Another is found at index 5, giving "B"
                                ' (start 4, length 1). Text after the last separator is never
                                ' stored.
                                If linea.Substring(Cont, 3) = "@k@" Then
                                    Codigo = linea.Substring(Inicio - 3, Cont_largo)
                                    strTemp(strTempId) = Codigo
                                    ' After a match, Cont jumps past the 3-character separator.
                                    ' The increments below then leave Cont_largo at 1 when Cont
                                    ' reaches the next field's second character.
                                    Inicio = Cont + 6
                                    Cont = Cont + 3
                                    strTempId += 1
                                    Cont_largo = 0
                                End If
                                Cont_largo += 1
                                Cont += 1
                            Loop
                            ' One is added per data line, whatever the number of fields the line
                            ' produced.
                            Cantidad += 1
                        Loop
                        TextBox4.Text = Cantidad
                        Mensaje("Se procesaron " & Cantidad & " Lineas")
                    Catch
                        Mensaje("Se ha producido un error abriendo el archivo.")
                    Finally
                        ' Runs on success, on error and on the early exits. Errors from closing
                        ' unopened file numbers or deleting a missing temp file are swallowed.
                        Try
                            FileClose(1, 2) 'cierr el archivo temporal
                            File.Delete(app_path & "\temp.gr") ' elimino el archivo temporal
                        Catch ex As Exception
                        End Try
                    End Try
                Else
                    ' DBF selection: only the path is kept. The record count is reset until
                    ' cmdCount_Click queries the table.
                    TextBox1.Text = OpenFileDialog1.FileName
                    TextBox4.Text = 0
                    QueArchivo = 2
                End If

            Else
                Mensaje("No ha seleccionado ningún archivo Trust-Py GR válido")
            End If

        End With
    End Sub
    ''' <summary>
    ''' Builds today's date as day/month/four-digit year, for example "05/03/2024".
    ''' </summary>
    Private Function funFecha() As String
        funFecha = Format(Now, "dd")
        funFecha = funFecha & "/" & Format(Now, "MM")
        funFecha = funFecha & "/" & Format(Now, "yyyy")
    End Function
    ''' <summary>
    ''' Repaints so the gradient uses the new colours. The colour names are kept so the Closing
    ''' handler can write them to ElriVo.xml.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Me.Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub
    ''' <summary>
    ''' Paints the whole client area with a diagonal gradient from TopLeftColor to BottomRightColor.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim brush As System.Drawing.Brush
        ' LinearGradientBrush throws on a zero-width or zero-height rectangle, for example when
        ' the form is minimised. The empty Catch skips painting in that case.
        Try
            brush = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(brush, Me.ClientRectangle)
        Catch
        Finally
            If Not brush Is Nothing Then
                brush.Dispose()
            End If
        End Try
    End Sub
    Public Sub Limpiar()

        TextBox1.Text = ""
        TextBox2.Text = ""
        TextBox3.Text = ""
        TextBox4.Text = ""
    End Sub
    ''' <summary>
    ''' Sets the fixed Spanish captions and fills the company code and description from EmpCodigo
    ''' and EmpDescripcion.
    ''' </summary>
    Public Sub Texto()

        cmdImportar.Text = "&Importar"
        Label1.Text = "Dirección del DBF"
        Label2.Text = "Código de la Empresa"
        Label3.Text = "Descripción de la Empresa"
        Label4.Text = "Cantidad de Registros en el Archivo"
        Label5.Text = "Modelo"

        TextBox2.Text = EmpCodigo
        TextBox3.Text = EmpDescripcion
    End Sub
    ''' <summary>
    ''' Reads the form's saved settings from ElriVo.xml, next to the executing assembly. Only "add"
    ''' elements under configuration/Usuario with the keys ImportarPlan, ImportarPlanColor1 and
    ''' ImportarPlanColor2 are used.
    ''' </summary>
    Public Sub Configuraciones()

        Dim app As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim executablePath As String = app.Location
        Dim archivo As String = executablePath
        archivo = System.IO.Path.GetDirectoryName(executablePath)

        Dim fi As New FileInfo(archivo & "\ElriVo.xml")
        Dim _xmlDoc As New Xml.XmlDocument
        Dim Nodo As XmlNode
        ' With no resolver, Load does not fetch external DTDs or entities named in the file.
        _xmlDoc.XmlResolver = Nothing
        _xmlDoc.Load(fi.FullName)
        ' A missing file, configuration or Usuario element, or an "add" element without a key
        ' attribute, raises an exception that is not caught here. The exception reaches the Load
        ' handler.
        For Each Nodo In _xmlDoc("configuration")("Usuario")
            If Nodo.Name = "add" Then
                If Nodo.Attributes.GetNamedItem("key").Value = "ImportarPlan" Then
                    ' "1" means maximised. Any other value, including an empty one, gives a normal
                    ' window.
                    If Nodo.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = "ImportarPlanColor1" Then
                    ' Colours are stored by name, such as "Blue" or an ARGB hex name, and are
                    ' rebuilt with Color.FromName.
                    Me.TopLeftColor.Color = Color.FromName(Nodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = "ImportarPlanColor2" Then
                    Me.BottomRightColor.Color = Color.FromName(Nodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Mirror of Configuraciones: on closing, it rewrites the same three keys with the current
    ''' window state and the colour names kept by ColorChanged, then saves the file in place.
    ''' </summary>
    Private Sub ImportarPlan_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim app As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim executablePath As String = app.Location
        Dim archivo As String = executablePath
        archivo = System.IO.Path.GetDirectoryName(executablePath)
        Dim fi As New FileInfo(archivo & "\ElriVo.xml")
        Dim _xmlDoc As New Xml.XmlDocument
        Dim Nodo As XmlNode
        _xmlDoc.XmlResolver = Nothing
        _xmlDoc.Load(fi.FullName)
        For Each Nodo In _xmlDoc("configuration")("Usuario")
            If Nodo.Name = "add" Then
                If Nodo.Attributes.GetNamedItem("key").Value = "ImportarPlan" Then
                    ' A minimised form is stored as "0", the same value as a normal window.
                    If Me.WindowState = FormWindowState.Maximized Then
                        Nodo.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        Nodo.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = "ImportarPlanColor1" Then
                    Nodo.Attributes.GetNamedItem("value").Value = Color1
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = "ImportarPlanColor2" Then
                    Nodo.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        _xmlDoc.Save(fi.FullName)
    End Sub
    ''' <summary>
    ''' Sets the member paths used to display model descriptions and to return model codes from
    ''' comboModelo. cmdImportar_Click and ImportarLeer read the chosen model through SelectedValue.
    ''' </summary>
    Public Sub cargarModelo()
        comboModelo.DisplayMember = "Table.DESMODELO"
        comboModelo.ValueMember = "Table.CODMODELO"

    End Sub
    ''' <summary>
    ''' Applies the global font sizes and colours to each direct child of elControl and hooks
    ''' Escape-to-close on each one. It does not recurse, so controls nested inside a GroupBox keep
    ''' their own styling.
    ''' </summary>
    Private Sub AsignarEventos(ByVal elControl As Control)

        Dim obja As New Funcion.Funcion
        Dim otroControl As Control
        Dim sngValor1 As Single
        Dim sngValor2 As Single
        Dim sngValor3 As Single
        Dim sngValor4 As Single

        ' Every size is the configured TAMANO value plus 0.25 points. For example, 8 becomes 8.25.
        sngValor1 = TAMANO1 + 0.25
        sngValor2 = TAMANO2 + 0.25
        sngValor3 = TAMANO3 + 0.25
        sngValor4 = TAMANO4 + 0.25

        For Each otroControl In elControl.Controls
            AddHandler otroControl.KeyPress, AddressOf Salir
            ' Matching uses the runtime type name, so derived controls only match when their class
            ' name is listed, as TxtConta is here.
            If otroControl.GetType().Name = "TextBox" Or otroControl.GetType().Name = "RadioButton" Or otroControl.GetType().Name = "TxtConta" Or otroControl.GetType().Name = "ComboBox" Then
                otroControl.Font = New System.Drawing.Font("Microsoft Sans Serif", sngValor1, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CType(0, Byte))
                ' The CONCOLOR value is split into red, green and blue parts by Funcion, and CByte
                ' requires each part to be in the range 0 to 255.
                otroControl.ForeColor = Color.FromArgb(CByte(obja.ColorRed(CONCOLOR1)), CByte(obja.ColorGreen(CONCOLOR1)), CByte(obja.ColorBlue(CONCOLOR1)))
            End If
            If otroControl.GetType().Name = "Label" Or otroControl.GetType().Name = "GroupBox" Then
                otroControl.Font = New System.Drawing.Font("Microsoft Sans Serif", sngValor2, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CType(0, Byte))
                otroControl.ForeColor = Color.FromArgb(CByte(obja.ColorRed(CONCOLOR2)), CByte(obja.ColorGreen(CONCOLOR2)), CByte(obja.ColorBlue(CONCOLOR2)))
            End If
            If otroControl.GetType().Name = "CheckBox" Then
                otroControl.Font = New System.Drawing.Font("Microsoft Sans Serif", sngValor1, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CType(0, Byte))
                otroControl.ForeColor = Color.FromArgb(CByte(obja.ColorRed(CONCOLOR4)), CByte(obja.ColorGreen(CONCOLOR4)), CByte(obja.ColorBlue(CONCOLOR4)))
            End If
            If otroControl.GetType().Name = "Button" Then
                otroControl.Font = New System.Drawing.Font("Microsoft Sans Serif", sngValor3, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CType(0, Byte))
                otroControl.ForeColor = Color.FromArgb(CByte(obja.ColorRed(CONCOLOR3)), CByte(obja.ColorGreen(CONCOLOR3)), CByte(obja.ColorBlue(CONCOLOR3)))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Attached to every child control by AsignarEventos. Pressing Escape (code 27) anywhere closes
    ''' the form.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 27 Then Me.Close()
    End Sub
    ''' <summary>
    ''' Setup order: styling and Escape handlers, captions, default folder, then the saved settings
    ''' from ElriVo.xml and the model combo binding.
    ''' </summary>
    Private Sub Importador_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        RichTextBox1.Visible = False
        AsignarEventos(Me)

        Limpiar()
        Texto()
        Direccion = sentSistema.AppPath(False)
        Try
            Dim dir As String
            ' If the application path ends in "bin", the last four characters (the separator plus
            ' "bin") are removed. For example, "C:\App\bin" becomes "C:\App". A path shorter than
            ' three characters throws and is left unchanged.
            dir = Direccion.Substring(Direccion.Length - 3, 3)
            If dir = "bin" Then
                Direccion = Direccion.Substring(0, Direccion.Length - 4)
            End If
        Catch ex As Exception
        Finally
            TextBox1.Text = Direccion
        End Try

        Configuraciones()
        cargarModelo()
        TxtConta1.Visible = False
    End Sub

    ''' <summary>
    ''' Validates the model and the source, asks for confirmation, then runs the importer that
    ''' matches QueArchivo. The button is disabled while the import runs.
    ''' </summary>
    Private Sub cmdImportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImportar.Click
        Dim i As Long
        Dim Dir As String
        ' Walks backward from the end of the path to the last backslash. Dir keeps everything
        ' before it. For example, "C:\data\cta.dbf" gives "C:\data". A path without a backslash
        ' leaves Dir empty.
        i = Len(TextBox1.Text.Trim)
        Do While i > 0
            If TextBox1.Text.Substring(i - 1, 1) <> "\" Then
                Dir = TextBox1.Text.Substring(0, i - 1)
            Else
                Dir = TextBox1.Text.Substring(0, i - 1)
                i = -1
            End If
            i = i - 1
        Loop
        Direccion = Dir
        ' A SelectedValue of 0 is treated as "no model chosen".
        If comboModelo.SelectedValue = 0 Then
            Mensaje("Debe elegir un modelo")
            comboModelo.Focus()
        Else
            ' Only values 1 and 2 pass, so 0 (nothing loaded yet) is rejected before the dialog is
            ' shown.
            If QueArchivo <> 1 Then
                If QueArchivo <> 2 Then
                    Mensaje("No ha seleccionado ningún archivo")
                    Exit Sub
                End If
            End If
            Dim frm As New frmMensaje
            frm.lblMensaje.Text = "Desea importar el plan de cuentas desde la dirección " & TextBox1.Text.Trim & "?"
            frm.ShowDialog()
            If frm.DialogResult = DialogResult.Yes Then
                cmdImportar.Enabled = False
                ' QueArchivo 2 reads the DBF through ODBC. QueArchivo 1 writes the fields already
                ' parsed by Leer.
                If QueArchivo = 2 Then
                    Importar()
                End If
                If QueArchivo = 1 Then
                    ImportarLeer()
                End If

            End If
            frm.Dispose()
            cmdImportar.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Reads CTA010 from the DBF folder in code order and normalises each account code through
    ''' TxtConta1. Any error while reading rows is reported through Mensaje. The reader and
    ''' connection are closed in Finally blocks.
    ''' </summary>
    Public Sub Importar()
        Dim strOdbc As String
        Dim strSQL As String
        Dim linea As String

        Dim objConn As OdbcConnection
        Dim objCmd As OdbcCommand
        Dim datosRdr As OdbcDataReader

        Dim idEmpresa As Long = comboModelo.SelectedValue
        Dim numItinerario As Long
        Dim numCircuito As Long

        Dim Secuencia As Integer

        Dim dsn As String = Direccion

        ' The dBase ODBC driver treats the folder as the database, and each .dbf file in it as a
        ' table.
        strOdbc = "Driver={Microsoft dBase Driver (*.dbf)};DBQ=" & dsn
        objConn = New OdbcConnection(strOdbc)

        ' The Open call comes before the Try, so a connection failure is not reported by Mensaje
        ' here and reaches the caller.
        strSQL = "SELECT CODIGOCTA, DESCRIPCTA, IMPUTABLE, NIVEL, subcuenta FROM CTA010 ORDER BY CODIGOCTA"

        objConn.Open()

        Try

            objCmd = New OdbcCommand(strSQL, objConn)
            datosRdr = objCmd.ExecuteReader()
            Try
                Dim vabd As BD.ABD
                Dim a As Integer
                Dim nombre As String
                Dim imputable As String
                Dim Cuenta As String
                Dim Corregir As String
                Dim PCuenta As String

                Do While datosRdr.Read
                    Cuenta = datosRdr("CODIGOCTA")
                    ' A "0" is inserted after the first character. For example, "1010000000"
                    ' becomes "10010000000" (11 characters).
                    Cuenta = Cuenta.Insert(1, "0")
                    Dim cont As Long
                    cont = Len(Cuenta)
                    ' ley is the shortest length the code may be trimmed to. Each later non-zero
                    ' group overrides it, so the rightmost non-zero group wins. For "10010000000",
                    ' only the group at index 2 ("01") is non-zero, so ley is 3.
                    Dim ley As Integer = 0
                    If Cuenta.Substring(Cuenta.Length - 9, 2) > 0 Then
                        ley = 3
                    End If
                    If Cuenta.Substring(Cuenta.Length - 7, 2) > 0 Then
                        ley = 5
                    End If
                    If Cuenta.Substring(Cuenta.Length - 5, 2) > 0 Then
                        ley = 7
                    End If
                    If Cuenta.Substring(Cuenta.Length - 3, 3) > 0 Then
                        ley = 10
                    End If
                    ' Codes ending in a non-zero digit, or with a non-zero last group of three,
                    ' are kept whole. Other codes lose trailing zeros.
                    If (Cuenta.Substring(cont - 1, 1) <> 0) Or Cuenta.Substring(Cuenta.Length - 3, 3) > 0 Then
                        Corregir = Cuenta
                    Else
                        ' Trailing zeros are cut until a non-zero digit appears or the length
                        ' reaches ley. For "10010000000" with ley 3, the cut stops at "1001"
                        ' because index 3 holds "1".
                        Do While cont > ley
                            If Cuenta.Substring(cont - 1, 1) = 0 Then
                                Corregir = Cuenta.Substring(0, cont - 1)
                            Else
                                cont = -1
                            End If
                            cont = cont - 1
                        Loop
                    End If
                    ' The hidden TxtConta1 control is reset and given the trimmed code. The
                    ' formatted account is then read back from its Cuenta property.
                    TxtConta1.Reset = True
                    TxtConta1.Text = Corregir
                    TxtConta1.SetText(TxtConta1.Text)
                    PCuenta = TxtConta1.Cuenta

                    imputable = datosRdr("IMPUTABLE")
                    imputable = imputable.Trim
                    ' Only an exact "N" (after Trim) maps to 0. Any other value maps to 1.
                    If imputable = "N" Then
                        a = 0
                    Else
                        a = 1
                    End If
                    Dim b As Integer = 0

                    nombre = datosRdr("DESCRIPCTA")
                    Dim k As Integer = 0
                    k = nombre.IndexOf("'")
                    nombre = nombre.Replace("'", " ")
                Loop
            Catch
                Mensaje("Ocurrio un error al importar el plan de cuentas")
            Finally
                datosRdr.Close()
            End Try
        Finally
            objConn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the .gr fields collected by Leer into PLANES for the selected model. All rows are
    ''' sent in a single batch through Funcion.Insertar, and its Boolean result decides the message.
    ''' </summary>
    Public Sub ImportarLeer()
        Dim InsertSql As String
        Dim Texto As String = ""
        Dim fun As New Funcion.Funcion
        Dim cont As Long
        Dim con As New SqlConnection
        Dim orden As Long
        Dim abr As New ABD
        con = abr.Abrir
        ' The connection is opened only to get the starting key from MaximoMas1, then closed.
        ' Insertar receives just the SQL text.
        orden = fun.MaximoMas1("CODPLANCUENTAMOD", "PLANES", con)
        con.Close()
        InsertSql = "INSERT INTO PLANES(CODPLANCUENTAMOD, CODMODELO, NUMPLANCUENTAMOD, DESPLANCUENTAMOD, TIPOCUENTAMOD, ASENTABLEMOD, NIVELCUENTAMOD, SUBCUENTAMOD, USUGRA, FECGRA) " & " "
        ' One is subtracted here because each row adds 1 before use. The first inserted row
        ' therefore gets exactly the value returned by MaximoMas1.
        orden = orden - 1
        Dim codigo As String
        Dim nombre As String
        Dim tipo As String
        Dim asentable As String
        Dim subcta As String

        ' Steps through strTemp five slots at a time: code, description, type, posting flag and
        ' sub-account. The loop runs up to strTempId inclusive, and the slots it reaches there are
        ' Nothing after the clear in Leer.
        For cont = 0 To strTempId Step 5
            codigo = strTemp(cont)
            nombre = strTemp(cont + 1)
            tipo = strTemp(cont + 2)
            asentable = strTemp(cont + 3)
            subcta = strTemp(cont + 4)
            ' In VB a Nothing string compares equal to "", so both missing and empty codes skip
            ' the row without using a key.
            If codigo <> Nothing Then
                orden += 1
                Texto &= InsertSql & vbCrLf
                ' Single quotes in text fields are doubled for the SQL literal. The fifth field
                ' fills NIVELCUENTAMOD, and SUBCUENTAMOD gets a literal 0.
                Texto += " VALUES " & "('" & orden & "', '" & comboModelo.SelectedValue & "', '" & Replace(codigo.Trim, "'", "''") & "','" & Replace(nombre, "'", "''") & "', '" & Replace(tipo, "'", "''") & "', '" & Replace(asentable, "'", "''") & "', '" & Replace(subcta, "'", "''") & "', 0,'" & UsuCodigo & "', GETDATE())" & vbCrLf
            End If
        Next
        Dim hubo As Boolean
        hubo = fun.Insertar(Texto)
        If hubo = True Then
            Mensaje("Se ha importado correctamente el Plan de Cuentas")
        Else
            Mensaje("Ha ocurrido un error al grabar las cuentas en su modelo")
        End If
    End Sub

    ''' <summary>
    ''' Forces a full repaint so the gradient in OnPaintBackground stretches to the new size.
    ''' </summary>
    Private Sub ImportarPlan_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Only letters (including ñ and accented vowels), digits, "/&amp;#@", space, Backspace and
    ''' Enter are accepted. Enter moves focus along the chain TextBox1, TextBox2, TextBox3,
    ''' TextBox4, cmdImportar.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        Dim permitidos As Object
        ' The list has no "\", ":" or ".", so a full path normally reaches TextBox1 from Leer or
        ' the Load handler rather than by typing.
        permitidos = "abcdefghijklmnñopqrstuvwxyzABCDEFGHIJKLMNÑOPQRSTUVWXYZáéíóúÁÉÍÓÚ/&#@0123456789" & Chr(8) & Chr(13) & " "
        If InStr(permitidos, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                TextBox2.Focus()
            End If
        End If
        ' Rejected keys are zeroed above, and Handled stops the TextBox from inserting them.
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Same whitelist as TextBox1. Enter moves focus to TextBox3.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        Dim permitidos As Object
        permitidos = "abcdefghijklmnñopqrstuvwxyzABCDEFGHIJKLMNÑOPQRSTUVWXYZáéíóúÁÉÍÓÚ/&#@0123456789" & Chr(8) & Chr(13) & " "
        If InStr(permitidos, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                TextBox3.Focus()
            End If
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Same whitelist as TextBox1. Enter moves focus to TextBox4.
    ''' </summary>
    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        Dim permitidos As Object
        permitidos = "abcdefghijklmnñopqrstuvwxyzABCDEFGHIJKLMNÑOPQRSTUVWXYZáéíóúÁÉÍÓÚ/&#@0123456789" & Chr(8) & Chr(13) & " "
        If InStr(permitidos, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                TextBox4.Focus()
            End If
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Same whitelist as TextBox1. Enter moves focus to the import button, which ends the chain.
    ''' </summary>
    Private Sub TextBox4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        Dim permitidos As Object
        permitidos = "abcdefghijklmnñopqrstuvwxyzABCDEFGHIJKLMNÑOPQRSTUVWXYZáéíóúÁÉÍÓÚ/&#@0123456789" & Chr(8) & Chr(13) & " "
        If InStr(permitidos, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                cmdImportar.Focus()
            End If
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub


    ''' <summary>
    ''' Shows the record count: the line count from the last .gr parse, or a COUNT(*) over CTA010 in
    ''' the DBF folder.
    ''' </summary>
    Private Sub cmdCount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCount.Click
        Dim i As Long
        Dim Dir As String
        If QueArchivo = 1 Then
            TextBox4.Text = Cantidad
        Else
            Try
                Dim strOdbc As String
                Dim strSQL As String
                Dim objConn As OdbcConnection
                Dim objCmd As OdbcCommand
                Dim datosRdr As OdbcDataReader

                i = Len(TextBox1.Text.Trim)
                ' Same backward scan as cmdImportar_Click to take the folder part of the path. A
                ' path without a backslash throws inside this Try and shows 0.
                Do While i >= 0
                    If TextBox1.Text.Substring(i - 1, 1) <> "\" Then
                        Dir = TextBox1.Text.Substring(0, i - 1)
                    Else
                        Dir = TextBox1.Text.Substring(0, i - 1)
                        i = -1
                    End If
                    i = i - 1
                Loop
                Direccion = Dir

                Dim dsn As String = Direccion
                strOdbc = "Driver={Microsoft dBase Driver (*.dbf)};DBQ=" & dsn
                objConn = New OdbcConnection(strOdbc)

                strSQL = "select count(*) as max from cta010"
                objConn.Open()
                Try
                    objCmd = New OdbcCommand(strSQL, objConn)
                    datosRdr = objCmd.ExecuteReader()

                    Try
                        While datosRdr.Read
                            TextBox4.Text = datosRdr("max")
                            TextBox4.Text = TextBox4.Text.Trim
                        End While
                    Finally
                        datosRdr.Close()
                    End Try
                Finally
                    objConn.Close()
                End Try
            Catch
                ' Any failure, whether in path handling, connection or query, shows 0 instead of
                ' an error.
                TextBox4.Text = 0
            Finally
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Keeps cmdCount attached to the right edge of TextBox4, overlapping it by one pixel, and
    ''' matches its height.
    ''' </summary>
    Private Sub TextBox4_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox4.Resize
        cmdCount.SetBounds(TextBox4.Location.X + TextBox4.Width - 1, TextBox4.Location.Y, cmdCount.Width, TextBox4.Height)
    End Sub

    ''' <summary>
    ''' Keeps CmdAbrir1 attached to the right of TextBox1 and gives cmdImportar the same height as
    ''' the text box.
    ''' </summary>
    Private Sub TextBox1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Resize
        CmdAbrir1.SetBounds(TextBox1.Location.X + TextBox1.Width - 1, TextBox1.Location.Y, CmdAbrir1.Width, TextBox1.Height)
        cmdImportar.SetBounds(cmdImportar.Location.X, cmdImportar.Location.Y, cmdImportar.Width, TextBox1.Height)
    End Sub
End Class
