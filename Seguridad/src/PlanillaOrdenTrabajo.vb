''' <summary>
''' A Windows form that imports client rows from an Excel sheet into the client tables. The user
''' picks a workbook, either through the file dialog or by typing a path. Its sheet names are then
''' read through Excel automation into the combo box. Accepting the form passes the path, the chosen
''' sheet and the typed seller to the import routine. That routine inserts clients, contacts and
''' circuits and then reports what it loaded. The background is painted as a diagonal gradient
''' between two colour controls, whose colours and the window state come from the ElriVo.xml file
''' beside the executable.
''' </summary>
Public Class PlanillaOrdenTrabajo
    Inherits System.Windows.Forms.Form

    Dim SentOrdenTrabajo As New SentOTTelecel.Orden
    Dim Clientes As New SentClientes.Clientes
    Dim ContactoClientes As New SentContactoC.ContactoC
    Dim Circuitos As New sentCircuito.sentCircuito
    ''' <summary>
    ''' Holds the workbook path. The file dialog and TextBox1's Validated handler write it, and the
    ''' sheet reader reads it. Configuraciones declares its own local of the same name, so it does
    ''' not touch this field.
    ''' </summary>
    Dim directorio As String = ""
    Dim Archivos As OpenFileDialog

    Public dtTelecel As New DataTable
    Public Orden As String
    ''' <summary>
    ''' Per-import counters. CONT counts clients inserted under a new client number, and CONTA
    ''' counts clients inserted under a derived "number/count" code. LeerArchivo resets both at the
    ''' start.
    ''' </summary>
    Public CONT As Integer, CONTA As Integer
    ''' <summary>
    ''' Per-row scratch values filled by LeerArchivo from the imported sheet's columns. They are
    ''' overwritten on every row.
    ''' </summary>
    Dim dos, uno, tres, cuatro, cinco, seis, siete, ocho, cero As String
    Dim nueve, diez, once, doce, trece, catorce, quince, dieciseis As String
    Dim codigo, codigoruc, cantidadtexto As String
    ''' <summary>
    ''' Number of existing clients with the same RUC. It is used to build the suffix of a derived
    ''' client code.
    ''' </summary>
    Dim cantidad As Long = 0

    Dim Color1 As String
    Dim Color2 As String

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()
        MakeTableOrdenTrabajo()


    End Sub

    ''' <summary>
    ''' Stores the names of both gradient colours and repaints. The repaint redraws the background
    ''' through OnPaintBackground with the current colours.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Fills the whole client area with a top-left to bottom-right gradient instead of the default
    ''' background. Any drawing error is swallowed, and the brush is disposed in Finally.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        Dim br As Brush
        Try
            br = _
            New Drawing2D.LinearGradientBrush(Me.ClientRectangle, _
            TopLeftColor.Color, BottomRightColor.Color, _
            System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(br, Me.ClientRectangle)
        Catch
        Finally
            If br IsNot Nothing Then
                br.Dispose()
            End If
        End Try
    End Sub

    Public Sub Configuraciones()

        Dim ThisAssembly As System.Reflection.Assembly
        Dim AssemA1 As String
        ThisAssembly = System.Reflection.Assembly.GetExecutingAssembly()
        AssemA1 = ThisAssembly.Location() 'FileInfo
        Dim directorio As String = System.IO.Path.GetDirectoryName(AssemA1)
        ' ElriVo.xml must sit beside the executable. Load throws if it is missing, and this runs
        ' from Load.
        Dim ArchivoConfiguracion As New System.IO.FileInfo(directorio & "\ElriVo.xml")
        Dim XmlDoc As New System.Xml.XmlDocument()

        XmlDoc.Load(ArchivoConfiguracion.FullName)
        Dim Nodo As System.Xml.XmlNode
        ' Walks the children of configuration/Usuario. Each "add" node must carry both key and
        ' value attributes, because their values are read without a null check.
        For Each Nodo In XmlDoc.Item("configuration").Item("Usuario")



            If Nodo.Name = "add" Then

                If Nodo.Attributes.GetNamedItem("key").Value = "PlanillaOrdenTrabajo" Then
                    ' A value of exactly "1" maximizes the form. Any other value, including "0" or
                    ' an empty string, leaves it in the normal state.
                    If Nodo.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If

                If Nodo.Attributes.GetNamedItem("key").Value = "PlanillaOrdenTrabajoColor1" Then
                    ' The value is treated as a colour name, as Color.FromName expects.
                    Me.TopLeftColor.Color = Drawing.Color.FromName(Nodo.Attributes.GetNamedItem("value").Value.ToString)
                End If

                If Nodo.Attributes.GetNamedItem("key").Value = "PlanillaOrdenTrabajoColor2" Then
                    Me.BottomRightColor.Color = Drawing.Color.FromName(Nodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Resets the inputs and the table, then puts focus on the browse button. It runs on Load and
    ''' on Cancel.
    ''' </summary>
    Private Sub Limpiar()
        TextBox1.Text = ""
        TextBox3.Text = ""
        Label3.Text = ""
        FlatComboBox1.Text = ""
        dtTelecel.Rows.Clear()
        cmdUbicacion.Focus()
    End Sub

    Private Sub cmdUbicacion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUbicacion.Click
        SeleccionarDirectorio()
        ' The combo is emptied before reading. If the dialog is cancelled, directorio keeps its
        ' previous value, so the earlier workbook is read again when one was chosen before.
        FlatComboBox1.Items.Clear()
        TextBox1.Text = directorio
        If directorio <> "" Then
            ' The sheet list is filled before focus moves to the combo, because the sheets are
            ' read on the UI thread.
            LeerOtroT()
            Me.Refresh()
        End If
        FlatComboBox1.Focus()
    End Sub

    Private Sub LeerOtroT()
        Leerotro(directorio)
    End Sub

    ''' <summary>
    ''' Sets directorio only when the user confirms. The caller reads directorio rather than the
    ''' return value.
    ''' </summary>
    Private Function SeleccionarDirectorio() As Boolean
        Archivos = New OpenFileDialog
        Archivos.Title = "Seleccione el Archivo de origen...."
        ' Offers two filter entries: .xls files first and .xlsx files second.
        Archivos.Filter = "Todos los Archivos de Microsoft Excel(*.xls)|*.xls|(*.xlsx)|*.xlsx"
        If Archivos.ShowDialog() = DialogResult.OK Then
            directorio = Archivos.FileName
            Archivos.Dispose()
            Principal.MDI.Refresh()
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Lists the workbook's sheet names through a late-bound Excel instance. Sheets are numbered
    ''' from 1, and names are appended in workbook order.
    ''' </summary>
    Private Sub Leerotro(ByVal PathLibro As String)
        Me.Refresh()
        On Error GoTo ErrHandler
        Dim appXL As Object 'Aplicación Excel
        Dim libroXL As Object 'Libro Excel
        Dim hoja As Object 'Hoja Excel

        Dim intIndice As Integer ' este lo usamos como indice, osea que cada iteracion de la hoja se va guardando 

        appXL = CreateObject("Excel.Application") 'creamos el objeto excel
        'El método Open es utilizado para abrir el libro
        With appXL
            ' Turning off alerts keeps Excel from raising prompts that would block this hidden
            ' automation session.
            .DisplayAlerts = False
            .Workbooks.Open(PathLibro)


            'Obtenemos el numero de hojas que contiene el libro.
            For intIndice = 1 To .Worksheets.Count
                'Seleccionamos la hoja indicada por el indice del FOR
                hoja = .Sheets(intIndice)
                hoja.Select()


                Me.FlatComboBox1.Items.Add((hoja.Name))
            Next intIndice

            'Liberamos la memoria 
            libroXL = Nothing
            appXL.Quit()

            hoja = Nothing
            appXL = Nothing
            ' Selects the first sheet so the combo is never left empty after a successful read.
            FlatComboBox1.SelectedIndex = 0
        End With

Salir:
        ' Leaves before the handler on success, so the cleanup below runs only after an error.
        Exit Sub
ErrHandler:
        MsgBox(Err.Description)
        ' Resume Next keeps the cleanup going even when Excel was never created and appXL is still
        ' Nothing.
        On Error Resume Next
        appXL.Quit()

        hoja = Nothing
        appXL = Nothing


    End Sub

    ''' <summary>
    ''' An alternative sheet lister that checks the file exists before starting Excel and keeps the
    ''' instance invisible. The listing itself works as in Leerotro.
    ''' </summary>
    Private Sub LeerotroOriginal(ByVal PathLibro As String)

        Dim appXL As Object 'Aplicación Excel
        Dim libroXL As Object 'Libro Excel
        Dim hoja As Object 'Hoja Excel

        Dim intIndice As Integer ' este lo usamos como indice, osea que cada iteracion de la hoja se va guardando 


        ' Dir returns an empty string when no file matches the path, so a length of 0 means the
        ' file is missing.
        If Len(Dir(PathLibro)) = 0 Then 'Verificamos q el archivo exista
            MsgBox("El archivo xls que especificó no existe. Verifique la ruta", MsgBoxStyle.Critical)
            Exit Sub
        End If

        Me.Refresh()
        appXL = CreateObject("Excel.Application") 'creamos el objeto excel
        'El método Open es utilizado para abrir el libro
        With appXL
            .Visible = False
            .DisplayAlerts = False
            Me.Refresh()
            .Workbooks.Open(PathLibro)


            'Obtenemos el numero de hojas que contiene el libro.
            For intIndice = 1 To .Worksheets.Count

                'Seleccionamos la hoja indicada por el indice del FOR
                hoja = .Sheets(intIndice)
                hoja.Select()

                Me.FlatComboBox1.Items.Add((hoja.Name))
            Next

            'Liberamos la memoria 
            libroXL = Nothing
            appXL.Quit()

            hoja = Nothing
            appXL = Nothing
            FlatComboBox1.SelectedIndex = 0
        End With

Salir:
        Exit Sub
ErrHandler:
        MsgBox(Err.Description)
        On Error Resume Next
        appXL.Quit()

        hoja = Nothing
        appXL = Nothing


    End Sub

    Private Sub cmdAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAceptar.Click

        ' Asks for confirmation first. Answering No clears only the path and the sheet name, and
        ' the form stays open.
        Dim opc As Boolean = (MsgBox("Verificó la planilla Clientes?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Clientes") = MsgBoxResult.Yes)
        If opc = True Then
            Dim hilo As System.Threading.Thread

            ' The fields are checked in this order: path, sheet, seller. The first empty one gets
            ' focus, and the import does not start.
            If TextBox1.Text = "" Then
                Principal.Mensaje("Ingrese la Ubicación del Archivo", Nothing)
                TextBox1.Focus()
                Exit Sub
            End If

            If FlatComboBox1.Text = "" Then
                Principal.Mensaje("Ingrese el nombre de la Hoja de la Planilla", Nothing)
                FlatComboBox1.Focus()
                Exit Sub
            End If

            If TextBox3.Text = "" Then
                Principal.Mensaje("Ingrese el Vendedor", Nothing)
                TextBox3.Focus()
                Exit Sub
            End If

            Me.Cursor = Cursors.WaitCursor
            ' The import and its message box run on the UI thread and finish first. The form
            ' closes with OK only after that, whatever the import reported.
            LeerArchivoT()
            Me.Cursor = Cursors.Default


            TextBox1.Text = ""
            FlatComboBox1.Items.Clear()
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            TextBox1.Text = ""
            FlatComboBox1.Text = ""
        End If

    End Sub

    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Limpiar()
    End Sub

    ''' <summary>
    ''' Passes an empty range, so the import covers whatever Importar returns for the sheet when no
    ''' range is given.
    ''' </summary>
    Private Sub LeerArchivoT()
        LeerArchivo(TextBox1.Text, FlatComboBox1.Text, "")
    End Sub

    ''' <summary>
    ''' Core import. Each sheet row whose column 0 is not null is mapped to client fields as
    ''' follows: column 9 is the client number, 10 and 8 are name fields, 6 is the address, 7 is the
    ''' phone, 5 is the contact, 1 is the circuit and 3 is the PDV value. Rows with a null column 0
    ''' are skipped and appear in neither count of the final message.
    ''' </summary>
    Private Sub LeerArchivo(ByVal libro As String, ByVal hoja As String, ByVal rango As String)
        Dim contador As Integer = 0
        Dim I As Integer = 0
        Dim dt As New DataTable
        Dim codCliente As Long

        codCliente = Principal.funcion.Maximo("CODCLIENTE", "CLIENTES") + 1

        dt.Clear()
        ' Importar supplies the rows as a DataTable, and the columns are then read by position.
        ' Moving a column in the sheet would shift which field it fills.
        dt = SentOrdenTrabajo.Importar(libro, hoja, rango)
        Me.CONT = 0
        Me.CONTA = 0
        contador = 0
        Try
            If dt.Rows.Count > 0 Then
                For i = 0 To dt.Rows.Count - 1

                    If Not IsDBNull(dt.Rows(i)(0)) Then

                        If IsDBNull(dt.Rows(i)(9)) Then
                            uno = ""
                        Else
                            uno = CStr(dt.Rows(i)(9))
                        End If


                        If IsDBNull(dt.Rows(i)(10)) Then
                            dos = ""
                        Else
                            dos = CStr(dt.Rows(i)(10))
                            ' Lengths are tested on the trimmed text, but Truncar gets the
                            ' untrimmed value. For example, a 45-character trimmed name is cut to
                            ' 40.
                            If dos.Trim.Length > 40 Then dos = Global.Funcion.Cadenas.Truncar(dos, 40)
                        End If

                        If IsDBNull(dt.Rows(i)(8)) Then
                            tres = ""
                        Else
                            tres = CStr(dt.Rows(i)(8))
                            If tres.Trim.Length > 30 Then tres = Global.Funcion.Cadenas.Truncar(tres, 30)
                        End If

                        If IsDBNull(dt.Rows(i)(6)) Then
                            cuatro = ""
                        Else
                            cuatro = CStr(dt.Rows(i)(6))
                            If cuatro.Trim.Length > 80 Then cuatro = Global.Funcion.Cadenas.Truncar(cuatro, 80)

                        End If

                        If IsDBNull(dt.Rows(i)(7)) Then
                            cinco = ""
                        Else
                            cinco = CStr(dt.Rows(i)(7))
                            If cinco.Trim.Length > 25 Then cinco = Global.Funcion.Cadenas.Truncar(cinco, 25)

                        End If

                        If IsDBNull(dt.Rows(i)(5)) Then
                            seis = ""
                        Else
                            seis = CStr(dt.Rows(i)(5))
                            If seis.Trim.Length > 60 Then seis = Global.Funcion.Cadenas.Truncar(seis, 60)

                        End If

                        If IsDBNull(dt.Rows(i)(1)) Then
                            siete = ""
                        Else
                            siete = CStr(dt.Rows(i)(1))
                        End If

                        If IsDBNull(dt.Rows(i)(3)) Then
                            ocho = ""
                        Else
                            ocho = CStr(dt.Rows(i)(3))
                        End If

                        Dim codcirc, codven As Long
                        ' Validar_Tabla returns a code, and the code below treats 0, or a value
                        ' under 1, as no match. The seller lookup uses TextBox3's number and gives
                        ' the same result on every row.
                        codcirc = Principal.funcion.Validar_Tabla("CODCIRCUITO", "CIRCUITO", "DESCIRCUITO", siete, EmpCodigo)
                        codven = Principal.funcion.Validar_Tabla("CODCOBRADOR", "VENDEDOR", "NUMVENDEDOR", TextBox3.Text, EmpCodigo)

                        Dim hoy As Date = Today
                        ' Today's date in short format becomes the entry date of every client
                        ' inserted in this run.
                        Dim cadena As String = hoy.ToShortDateString
                        ' An unknown circuit description is created with the current maximum code
                        ' plus one. It is then looked up again, so the new code comes from the
                        ' table.
                        If codcirc = 0 Then


                            Dim codigoCircuito As Long = Principal.funcion.Maximo("CODCIRCUITO", "CIRCUITO") + 1

                            Circuitos.Insertar(codigoCircuito, siete, 1, UsuCodigo, EmpCodigo)
                            codcirc = Principal.funcion.Validar_Tabla("CODCIRCUITO", "CIRCUITO", "DESCIRCUITO", siete, EmpCodigo)

                        End If


                        ' When column 9 is empty, column 8 stands in as the client number.
                        If uno = "" Then
                            If tres <> "" Then
                                uno = tres
                            End If
                        End If

                        If uno <> "" Then
                            Dim cli As Long = Principal.funcion.Validar_Tabla("CODCLIENTE", "CLIENTES", "NUMCLIENTE", uno, EmpCodigo)
                            ' If no client has this number, the client is inserted under it,
                            ' followed by a contact with the column 5 value.
                            If cli < 1 Then
                                codigo = Clientes.Insertar(uno.Trim, "", dos.Trim, 1, cadena, "", tres.Trim, uno.Trim, "", 0, cuatro.Trim, cuatro.Trim, 0, "", cinco.Trim, "", "", "", codven, TextBox3.Tag, 0, 0, codcirc, 0, "0", "0", 0, "", "", 0, UsuCodigo, EmpCodigo, ocho.Trim, 0)
                                ' The contact is linked to the highest client code after the
                                ' insert. This relies on the new client holding the maximum
                                ' CODCLIENTE.
                                Dim codclientes As Long = Principal.funcion.Maximo("CODCLIENTE", "CLIENTES")
                                Dim codContacto As Long = Principal.funcion.Maximo("CODNOMBRECONTACTO2", "NOMBRECONTACTO2") + 1
                                ContactoClientes.Insertar(codContacto, seis, UsuCodigo, EmpCodigo, 1, codclientes)
                                Me.CONT = Me.CONT + 1
                            Else
                                ' If the number exists but no client has this phone, the client is
                                ' added again under a derived code.
                                Dim cel As Long = Principal.funcion.Validar_Tabla("CODCLIENTE", "CLIENTES", "CELULAR", cinco, EmpCodigo)
                                If cel < 1 Then
                                    cantidad = Principal.funcion.Cantidad_De_Registros("CODCLIENTE", "CLIENTES", "RUC", uno, EmpCodigo)
                                    cantidadtexto = CType(cantidad, String)
                                    ' For example, if uno is "8001" and three clients already
                                    ' carry that RUC, the new code is "8001/3".
                                    codigoruc = uno & "/" & cantidadtexto
                                    codigo = Clientes.Insertar(codigoruc.Trim, "", dos.Trim, 1, cadena, "", tres.Trim, uno.Trim, "", 0, cuatro.Trim, cuatro.Trim, 0, "", cinco.Trim, "", "", "", codven, TextBox3.Tag, 0, 0, codcirc, 0, "0", "0", 0, "", "", 0, UsuCodigo, EmpCodigo, ocho.Trim, 0)
                                    Me.CONTA = Me.CONTA + 1
                                Else
                                    ' If both the number and the phone exist, a row whose PDV
                                    ' value is new still yields a new derived-code client.
                                    ' Otherwise the row is counted as not loaded.
                                    Dim pdv As Long = Principal.funcion.Validar_Tabla("CODCLIENTE", "CLIENTES", "PDV", ocho, EmpCodigo)
                                    If pdv < 1 Then
                                        cantidad = Principal.funcion.Cantidad_De_Registros("CODCLIENTE", "CLIENTES", "RUC", uno, EmpCodigo)
                                        cantidadtexto = CType(cantidad, String)
                                        codigoruc = uno & "/" & cantidadtexto
                                        codigo = Clientes.Insertar(codigoruc.Trim, "", dos.Trim, 1, cadena, "", tres.Trim, uno.Trim, "", 0, cuatro.Trim, cuatro.Trim, 0, "", cinco.Trim, "", "", "", codven, TextBox3.Tag, 0, 0, codcirc, 0, "0", "0", 0, "", "", 0, UsuCodigo, EmpCodigo, ocho.Trim, 0)
                                        Me.CONTA = Me.CONTA + 1
                                    Else
                                        contador = contador + 1
                                    End If
                                End If
                            End If

                        Else
                            ' Rows with neither column 9 nor column 8 go uninserted and count
                            ' among those not loaded.
                            contador = contador + 1
                        End If

                    End If
                Next
                Dim valor As Integer = 0
                ' The loaded total joins both insert paths. contador holds rows rejected by the
                ' number, phone and PDV checks, or rows lacking a number.
                valor = Me.CONT + Me.CONTA
                If valor >= 0 Then
                    MessageBox.Show("Fueron cargados " & valor & " registros.. y  " & contador & " No fueron ingresados ")
                    Me.CONT = 0
                End If
            Else
                Mensajes("No hay registros.. que procesar.. verifique..")
            End If
        Catch ex As Exception
            ' Any exception ends the loop and shows its full text. Nothing here undoes the rows
            ' already inserted.
            MsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Shows a self-hiding popup. The literal "0" is treated as "no message" and shows nothing.
    ''' </summary>
    Private Sub Mensajes(ByVal mensaje_desplegar As String)

        If mensaje_desplegar = "0" Then
            Exit Sub
        End If
        WinPopup1.WinPopupTitulo = "ElriVo"
        WinPopup1.WinPopupMensaje = mensaje_desplegar
        WinPopup1.WinPopupAutoHide = True
        WinPopup1.WinPopupGosthSpeed = 25
        WinPopup1.WinPopupAutoShow = True
        WinPopup1.WinPopupGosth = True
    End Sub

    ''' <summary>
    ''' Built once from the constructor, so the table and its four columns exist before Load calls
    ''' Limpiar, which clears its rows.
    ''' </summary>
    Public Sub MakeTableOrdenTrabajo()


        dtTelecel = New DataTable("dtTelecel")

        Dim Lin As New DataColumn("Lin", GetType(System.Int64))
        Dim CodCliente As New DataColumn("CodCliente", GetType(System.String))
        Dim NumCliente As New DataColumn("NumCliente", GetType(System.String))
        Dim Fecha_ingreso As New DataColumn("Fecha_ingreso", GetType(System.String))


        dtTelecel.Columns.Add(Lin)
        dtTelecel.Columns.Add(CodCliente)
        dtTelecel.Columns.Add(NumCliente)
        dtTelecel.Columns.Add(Fecha_ingreso)

    End Sub
    ''' <summary>
    ''' Appends one row. Lin equals the new row count, and the row is then addressed by Lin minus
    ''' one. For example, with 3 existing rows, Lin becomes 4 and index 3 is written.
    ''' </summary>
    Public Sub MakeDataSetOrdenTrabajo()
        Dim row As DataRow
        Dim LenNumero As Integer = dtTelecel.Rows.Count + 1

        row = dtTelecel.NewRow
        row("Lin") = LenNumero
        dtTelecel.Rows.Add(row)

        dtTelecel.Rows(LenNumero - 1)("CodCliente") = cero
        dtTelecel.Rows(LenNumero - 1)("NumCliente") = uno
        dtTelecel.Rows(LenNumero - 1)("Fecha_ingreso") = dos


    End Sub

    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        ' Enter moves on to the sheet combo. Validated then reads the typed path.
        If KeyAscii = 13 Then
            FlatComboBox1.Focus()
        End If

        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        ' Characters absent from StringCadena become 0 and are swallowed by the check at the end.
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                cmdAceptar.Focus()
            End If

            ' An asterisk opens the seller search when TextBox2 is editable. A non-zero key from
            ' the search fills the tag, the number and the description, and the asterisk itself is
            ' never typed.
            If KeyAscii = 42 And TextBox2.ReadOnly = False Then
                Buscar_Tabla("VENDEDOR", "DESVENDEDOR", "CODVENDEDOR", "NUMVENDEDOR", "Buscar Vendedor", "", "", "", "", "", "", "", "", "", "", "", "")
                If Campo_clave_tablas <> 0 Then
                    TextBox3.Tag = Campo_clave_tablas
                    TextBox3.Text = Campo_numero_tablas
                    Label3.Text = Campo_descripcion_tablas
                End If
                KeyAscii = 0
            End If
        End If

        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub FlatComboBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FlatComboBox1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        ' Enter jumps straight to the accept button.
        If KeyAscii = 13 Then
            cmdAceptar.Focus()
        End If

        If KeyAscii = 0 Then
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' A typed or pasted path gets the same sheet listing as the browse button whenever it is not
    ''' empty.
    ''' </summary>
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        directorio = TextBox1.Text
        If directorio <> "" Then
            FlatComboBox1.Items.Clear()
            LeerOtroT()
            Me.Refresh()
        End If
        FlatComboBox1.Focus()

    End Sub

    Private Sub TextBox3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox3.Validated

        ' The validation routine is given the accept button, the seller box and its label, and its
        ' returned text is shown through Principal.Mensaje.
        Principal.Mensaje(Principal.funcion.validacion_codigo_tabla_dependiente(cmdAceptar, TextBox3, Label3, "CODVENDEDOR", "VENDEDOR", "DESVENDEDOR", "NUMVENDEDOR", EmpCodigo), Nothing)

    End Sub

    Private Sub PlanillaOrdenTrabajo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Order matters here: event wiring first, then clearing the inputs, then applying the
        ' saved window state and colours.
        Principal.AsignarEventos(Me)
        Limpiar()
        Configuraciones()
    End Sub

    Private Sub TextBox3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox3.TextChanged
    End Sub
End Class
