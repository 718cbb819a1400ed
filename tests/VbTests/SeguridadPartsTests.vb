Imports System.Data.SqlClient
Imports System.IO
Imports System.IO.Compression
Imports Xunit

' The tests share one database, and RESTORE needs it to itself: they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class SeguridadPartsTests

    ''' <summary>
    ''' Opens a connection through BD.ABD, runs one scalar query and closes the connection in
    ''' Finally, so a failing query still releases it. ExecuteScalar returns the first column of the
    ''' first row, or Nothing when there are no rows.
    ''' </summary>
    Private Shared Function Valor(ByVal sql As String) As Object
        Dim ser As New BD.ABD
        Dim cnn As SqlConnection = ser.Abrir()
        Try
            Return New SqlCommand(sql, cnn).ExecuteScalar()
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' MIN over an empty USUARIO table yields DBNull, and CLng of that throws, so every test here
    ''' needs at least one user row.
    ''' </summary>
    Private Shared Function Empresa() As Long
        Return CLng(Valor("SELECT MIN(CODEMPRESA) FROM USUARIO"))
    End Function

    ''' <summary>
    ''' Calls Empresa again, so each call costs two queries; the result is the lowest user code of
    ''' the lowest company.
    ''' </summary>
    Private Shared Function Usuario() As Long
        Return CLng(Valor("SELECT MIN(CODUSUARIO) FROM USUARIO WHERE CODEMPRESA = " & Empresa()))
    End Function

    ''' <summary>
    ''' Table name and code are both compared as text, so numeric codes are passed through CStr.
    ''' </summary>
    Private Shared Function Auditadas(ByVal tabla As String, ByVal numero As String) As Integer
        Return CInt(Valor("SELECT COUNT(*) FROM AUDITORIATABLAS WHERE TABLA = '" & tabla & "' AND NUMCODIGO = '" & numero & "'"))
    End Function

    <Fact>
    Public Sub SucursalAltaModificacionYBajaConAuditoria()
        Dim s As New SentSucursal.Sucursal
        ' The code is the time of day down to milliseconds, so 14:05:09.123 gives "T140509123". A
        ' rerun on the same database gets a new number, which keeps the audit count below tied to
        ' this run alone.
        Dim emp As Long = Empresa(), usu As Long = Usuario(), num As String = "T" & Now.ToString("HHmmssfff")
        ' The lowest existing branch of the company becomes the parent of the new one, so the
        ' company needs at least one branch.
        Dim madre As Long = CLng(Valor("SELECT MIN(CODSUCURSAL) FROM SUCURSAL WHERE CODEMPRESA = " & emp))
        Assert.True(s.Insertar(num, "Sucursal de prueba", Nothing, "Calle 1", "021 000", usu, emp, CDbl(madre)))
        Dim codigos As DataTable = s.DsRecorrerCodigo(emp)
        ' Takes the new branch's code from the last row of the code list, which relies on that
        ' list putting the newest code last.
        Dim cod As Long = CLng(codigos.Rows(codigos.Rows.Count - 1)("CODSUCURSAL"))
        Dim fila As DataRow = s.DsRecorrerDescripcion(cod).Rows(0)
        Assert.Equal(num, fila("NUMSUCURSAL"))
        Assert.Equal(madre, CLng(fila("CODSUCURSALPERTENECE")))
        ' The parent's description comes back joined onto the child row and is compared with the
        ' trimmed DESSUCURSAL of the parent itself.
        Assert.Equal(Valor("SELECT RTRIM(DESSUCURSAL) FROM SUCURSAL WHERE CODSUCURSAL = " & madre), fila("DESSUCURSALPERTENECE"))
        ' A parent of 0.0 removes the link, and the row then reads back 0 in CODSUCURSALPERTENECE.
        Assert.True(s.Modificar(cod, num, "Otra", Nothing, "Calle 2", "021 111", usu, emp, 0.0))
        fila = s.DsRecorrerDescripcion(cod).Rows(0)
        Assert.Equal("Otra", fila("DESSUCURSAL"))
        Assert.Equal(0, CLng(fila("CODSUCURSALPERTENECE")))
        Assert.True(s.Eliminar(cod, num, "Otra", usu, emp))
        ' After Eliminar, the lookup by code returns an empty table rather than failing.
        Assert.Equal(0, s.DsRecorrerDescripcion(cod).Rows.Count)
        ' Three audit rows are expected: insert, update and delete. All three are keyed by
        ' NUMSUCURSAL, which Modificar keeps unchanged.
        Assert.Equal(3, Auditadas("Sucursal", num))
    End Sub

    <Fact>
    Public Sub SucursalListaLasZonasDeLaEmpresa()
        Dim zonas As DataTable = New SentSucursal.Sucursal().Zona(Empresa())
        ' Zona must return one row per ZONA row of the company, with its columns named CODIGO and
        ' DESCRIPCION.
        Assert.Equal(CInt(Valor("SELECT COUNT(*) FROM ZONA WHERE CODEMPRESA = " & Empresa())), zonas.Rows.Count)
        Assert.True(zonas.Columns.Contains("CODIGO") AndAlso zonas.Columns.Contains("DESCRIPCION"))
    End Sub

    <Fact>
    Public Sub EmpresaAltaModificacionYBajaConAuditoria()
        Dim e As New SentEmpresa.Empresa
        Dim emp As Long = Empresa(), usu As Long = Usuario(), nombre As String = "EMPRESA " & Now.ToString("HHmmssfff")
        ' The code the insert will get is predicted as MAX + 1 beforehand. Earlier runs may have
        ' left audit rows under that same code for companies they deleted, so the count taken now
        ' makes the final check relative.
        Dim cod As Long = CLng(Valor("SELECT MAX(CODEMPRESA) + 1 FROM EMPRESA")), antes As Integer = Auditadas("Empresa", CStr(cod))
        Assert.True(e.Insertar(nombre, "80000000-1", "Calle 1", "021 000", usu, emp))
        Dim codigos As DataTable = e.DsRecorrerCodigo()
        ' The new company must be the last row of the code list and carry the predicted code.
        Assert.Equal(cod, CLng(codigos.Rows(codigos.Rows.Count - 1)("CODEMPRESA")))
        Assert.Equal(nombre, e.DsRecorrerDescripcion(cod).Rows(0)("NOMFANTASIA"))
        Assert.True(e.Modificar(cod, nombre, "80000000-2", "Calle 2", "021 111", usu, emp))
        Assert.Equal("80000000-2", e.DsRecorrerDescripcion(cod).Rows(0)("RUCCONTRIBUYENTE"))
        Assert.True(e.Eliminar(cod, nombre, usu, emp))
        Assert.Equal(0, e.DsRecorrerDescripcion(cod).Rows.Count)
        ' Insert, update and delete each add one audit row on top of those counted before.
        Assert.Equal(antes + 3, Auditadas("Empresa", CStr(cod)))
    End Sub

    <Fact>
    Public Sub CircuitoSeGrabaConLaClaveDada()
        ' ISNULL covers an empty table, where the first code is 1. Unlike Sucursal and Empresa,
        ' Circuito is given its key by the caller.
        Dim cod As Long = CLng(Valor("SELECT ISNULL(MAX(CODCIRCUITO), 0) + 1 FROM CIRCUITO"))
        Assert.True(New sentCircuito.sentCircuito().Insertar(cod, "CIRCUITO " & cod, 1, Usuario(), Empresa()))
        Assert.Equal("CIRCUITO " & cod, Valor("SELECT RTRIM(DESCIRCUITO) FROM CIRCUITO WHERE CODCIRCUITO = " & cod))
        ' Only the insert has happened, so exactly one audit row is expected for that code.
        Assert.Equal(1, Auditadas("Circuito", CStr(cod)))
    End Sub

    <Fact>
    Public Sub OrdenImportaLaHojaDelLibro()
        ' A unique name in the temp folder, so concurrent or leftover files cannot clash.
        Dim libro As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        Dim ns As String = "xmlns=""http://schemas.openxmlformats.org/"
        ' A minimal workbook written by hand as its five package parts. Cells use inline strings,
        ' so no shared-strings part is needed. Row 1 holds the headers; B2 is a number; row 3 has
        ' no B cell at all.
        Dim partes As New Dictionary(Of String, String) From {
            {"[Content_Types].xml", "<Types " & ns & "package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Default Extension=""xml"" ContentType=""application/xml""/><Override PartName=""/xl/workbook.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml""/><Override PartName=""/xl/worksheets/sheet1.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml""/></Types>"},
            {"_rels/.rels", "<Relationships " & ns & "package/2006/relationships""><Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument"" Target=""xl/workbook.xml""/></Relationships>"},
            {"xl/workbook.xml", "<workbook " & ns & "spreadsheetml/2006/main"" xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships""><sheets><sheet name=""Clientes"" sheetId=""1"" r:id=""rId1""/></sheets></workbook>"},
            {"xl/_rels/workbook.xml.rels", "<Relationships " & ns & "package/2006/relationships""><Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/worksheet"" Target=""worksheets/sheet1.xml""/></Relationships>"},
            {"xl/worksheets/sheet1.xml", "<worksheet " & ns & "spreadsheetml/2006/main""><sheetData>" &
                "<row r=""1""><c r=""A1"" t=""inlineStr""><is><t>CIRCUITO</t></is></c><c r=""B1"" t=""inlineStr""><is><t>RUC</t></is></c><c r=""C1"" t=""inlineStr""><is><t>NOMBRE</t></is></c></row>" &
                "<row r=""2""><c r=""A2"" t=""inlineStr""><is><t>NORTE</t></is></c><c r=""B2""><v>800123</v></c><c r=""C2"" t=""inlineStr""><is><t>ANA</t></is></c></row>" &
                "<row r=""3""><c r=""A3"" t=""inlineStr""><is><t>SUR</t></is></c><c r=""C3"" t=""inlineStr""><is><t>LUIS</t></is></c></row></sheetData></worksheet>"}}
        ' Disposing the archive writes its directory. The Using blocks therefore close every entry
        ' and the zip before Importar opens the file.
        Using zip As ZipArchive = ZipFile.Open(libro, ZipArchiveMode.Create)
            For Each p In partes
                Using w As New StreamWriter(zip.CreateEntry(p.Key).Open())
                    w.Write(p.Value)
                End Using
            Next
        End Using
        Try
            ' An empty range imports the whole sheet: row 1 becomes column names and rows 2 and 3
            ' become the two data rows.
            Dim dt As DataTable = New SentOTTelecel.Orden().Importar(libro, "Clientes", "")
            Assert.Equal(2, dt.Rows.Count)
            Assert.Equal("NORTE", dt.Rows(0)("CIRCUITO"))
            ' Column 1 is RUC; the numeric cell comes back as a Double.
            Assert.Equal(800123.0, CDbl(dt.Rows(0)(1)))
            ' The absent cell B3 comes back as DBNull instead of shifting NOMBRE into column 1.
            Assert.True(IsDBNull(dt.Rows(1)(1)))
            ' The range B1:C2 covers headers RUC and NOMBRE plus one data row, so one row with
            ' NOMBRE "ANA" is expected.
            dt = New SentOTTelecel.Orden().Importar(libro, "Clientes", "B1:C2")
            Assert.Equal(1, dt.Rows.Count)
            Assert.Equal("ANA", dt.Rows(0)("NOMBRE"))
        Finally
            ' The workbook is deleted even when an assertion fails.
            File.Delete(libro)
        End Try
    End Sub

    <Fact>
    Public Sub BackupComprimidoYRestauracion()
        ' A fresh folder named with a GUID, so Assert.Single sees only the file this backup
        ' writes.
        Dim carpeta As String = Path.Combine(Path.GetTempPath(), "Backup" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(carpeta)
        Try
            Dim b As New SentBackup.Backup
            Assert.True(b.Backup(carpeta, True, True))
            Dim archivo As String = Assert.Single(Directory.GetFiles(carpeta))
            Assert.EndsWith(".ONDABCK", archivo)
            ' This circuit exists only after the backup was taken. Restaurar must replace the
            ' database with the copy, so the row has to disappear. That is why the assembly runs
            ' its tests one at a time.
            Dim cod As Long = CLng(Valor("SELECT ISNULL(MAX(CODCIRCUITO), 0) + 1 FROM CIRCUITO"))
            Assert.True(New sentCircuito.sentCircuito().Insertar(cod, "DESPUES DEL BACKUP", 1, Usuario(), Empresa()))
            Assert.True(b.Restaurar(archivo))
            Assert.Equal(0, CInt(Valor("SELECT COUNT(*) FROM CIRCUITO WHERE CODCIRCUITO = " & cod)))
        Finally
            ' Recursive delete removes the backup file together with the folder.
            Directory.Delete(carpeta, True)
        End Try
    End Sub

    <Fact>
    Public Sub EncryptYDecryptFileDevuelvenElArchivo()
        ' GetTempFileName creates three empty files; the encrypt and decrypt calls write over two
        ' of them.
        Dim claro As String = Path.GetTempFileName(), cifrado As String = Path.GetTempFileName(), vuelta As String = Path.GetTempFileName()
        Dim c As New ClassLibrary1.ClassEncryp
        Try
            File.WriteAllText(claro, "<configuration><Usuario><add key=""Conect"" value=""x"" /></Usuario></configuration>")
            c.EncryptFile(claro, cifrado, "Password")
            ' The encrypted output must not carry the key name in readable form.
            Assert.DoesNotContain("Conect", File.ReadAllText(cifrado))
            c.DecryptFile(cifrado, vuelta, "Password")
            ' Decrypting with the same password must give back exactly the original text.
            Assert.Equal(File.ReadAllText(claro), File.ReadAllText(vuelta))
        Finally
            File.Delete(claro) : File.Delete(cifrado) : File.Delete(vuelta)
        End Try
    End Sub

    <Fact>
    Public Sub ConeccionLeeTotalYGuardaLaCadena()
        Dim ser As New BD.ABD
        ' Leer loads the connection string into Conect; a new Coneccion must report that string's
        ' catalog as BaseDatos.
        ser.Leer()
        Dim c As New Coneccion.Coneccion
        Assert.Equal(New SqlConnectionStringBuilder(ser.Conect).InitialCatalog, c.BaseDatos)
        Dim archivo As String = Path.GetTempFileName()
        Try
            ' Conect is not the first key and starts out empty. Saving must fill its value and
            ' leave the other key in place.
            File.WriteAllText(archivo, "<configuration><Usuario><add key=""Otra"" value=""1"" /><add key=""Conect"" value="""" /></Usuario></configuration>")
            c.Cliente = "CAJA1" : c.Servidor = "srv,1433" : c.BaseDatos = "BASE" : c.Usuario = "sa" : c.Contraseña = "clave"
            c.guardarDatosConeccion(archivo)
            Dim doc As New Xml.XmlDocument
            doc.Load(archivo)
            ' The saved value is parsed back as a connection string. Cliente lands in
            ' WorkstationID, and Servidor keeps its ", port" suffix in DataSource.
            Dim cadena As New SqlConnectionStringBuilder(doc.SelectSingleNode("configuration/Usuario/add[@key='Conect']/@value").Value)
            Assert.Equal({"CAJA1", "srv,1433", "BASE", "sa", "clave"}, {cadena.WorkstationID, cadena.DataSource, cadena.InitialCatalog, cadena.UserID, cadena.Password})
            Assert.NotNull(doc.SelectSingleNode("configuration/Usuario/add[@key='Otra']"))
        Finally
            File.Delete(archivo)
        End Try
    End Sub

    <Fact>
    Public Sub FechaCompletaLaFechaYAvisaLaInvalida()
        ' Six digits are read as day, month and a two-digit year, so "010514" becomes 01/05/2014;
        ' a Mensaje of "0" marks a valid date.
        Dim f As New Fecha.Fecha With {.Text = "010514"}
        Assert.Equal("01/05/2014", f.FechaCadena)
        Assert.Equal(New Date(2014, 5, 1), f.FechaDate)
        Assert.Equal("0", f.Mensaje)
        ' February has no 31st, so FechaCadena is emptied and Mensaje carries a notice instead of
        ' "0".
        f.Text = "31/02/2014"
        Assert.Equal("", f.FechaCadena)
        Assert.NotEqual("0", f.Mensaje)
    End Sub

    <Fact>
    Public Sub TxtContaSeparaLosNivelesDeLaCuenta()
        Dim t As New TextConta.TxtConta With {.Mask = "#&##&##&##&###", .Reset = True}
        ' Digits fill the mask's groups of 1, 2, 2, 2 and 3, joined by dots. "10101" fills three
        ' groups, giving "1.01.01" at level 3.
        t.SetText("10101")
        Assert.Equal("1.01.01", t.Cuenta)
        Assert.Equal(3L, t.NivelCuenta)
        ' Ten digits fill all five groups (1 + 2 + 2 + 2 + 3), so the account reaches level 5.
        t.SetText("1010101001")
        Assert.Equal("1.01.01.01.001", t.Cuenta)
        Assert.Equal(5L, t.NivelCuenta)
    End Sub
End Class
