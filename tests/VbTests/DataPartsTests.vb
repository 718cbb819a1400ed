Imports System.Data.SqlClient
Imports System.Linq
Imports Xunit

''' <summary>
''' Every class tagged with this collection name runs one test at a time and never alongside other
''' collections. The tests share one database, pick rows by MIN/MAX, and share the module counter,
''' so running them in parallel could let one test pick up or remove rows another test just wrote.
''' </summary>
<CollectionDefinition("BaseDeDatos", DisableParallelization:=True)>
Public Class BaseDeDatosVb
End Class

''' <summary>
''' Lecturas y filas de referencia para las pruebas de las partes de datos, por la conexión de BD.ABD
''' (Total.xml junto a las bibliotecas).
''' </summary>
Friend Module DatosPartes

    Friend Function Tabla(ByVal sql As String, ByVal ParamArray valores() As Object) As DataTable
        Dim ser As New BD.ABD
        ' The connection comes from Abrir and must be handed back to Cerrar. The Finally block
        ' does that even when Fill throws, and the exception still reaches the caller.
        Dim cnn As SqlConnection = ser.Abrir()
        Try
            Dim cmd As New SqlCommand(sql, cnn)
            ' With no values the loop does nothing, so the SQL must then name no @p parameter.
            For i As Integer = 0 To valores.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, valores(i))
            Next
            Dim dt As New DataTable
            Dim da As New SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    Friend Function Valor(ByVal sql As String, ByVal ParamArray valores() As Object) As Object
        Dim dt As DataTable = Tabla(sql, valores)
        ' An empty result gives Nothing. Aggregate queries such as MIN or MAX always return one
        ' row, so for them "nothing found" arrives as DBNull instead. That is why callers check
        ' both.
        If dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)(0)
    End Function

    Friend Sub Ejecutar(ByVal sql As String, ByVal ParamArray valores() As Object)
        ' The returned table is thrown away; only the side effect and any exception matter.
        Tabla(sql, valores)
    End Sub

    ''' <summary>
    ''' Runs the query on every read and is not cached. The EMPRESA table must have at least one
    ''' row, because CLng of DBNull throws.
    ''' </summary>
    Friend ReadOnly Property Emp As Long
        Get
            Return CLng(Valor("SELECT MIN(CODEMPRESA) FROM EMPRESA"))
        End Get
    End Property

    ''' <summary>
    ''' Reading this also reads Emp, so each access runs two queries. It needs a user with
    ''' NIVELCUENTA = 1 in that company.
    ''' </summary>
    Friend ReadOnly Property Usu As Long
        Get
            Return CLng(Valor("SELECT MIN(CODUSUARIO) FROM USUARIO WHERE CODEMPRESA = @p0 AND NIVELCUENTA = 1", Emp))
        End Get
    End Property

    Friend ReadOnly Property Suc As Long
        Get
            ' Needs at least one SUCURSAL row for the company, for the same DBNull reason as Emp.
            Return CLng(Valor("SELECT MIN(CODSUCURSAL) FROM SUCURSAL WHERE CODEMPRESA = @p0", Emp))
        End Get
    End Property

    ''' <summary>
    ''' A module-level field, so one counter is shared by every test in the process. Together with
    ''' the serialized collection, it keeps values made within the same second distinct.
    ''' </summary>
    Private contador As Integer

    ''' <summary>Número nuevo de pocas cifras para códigos y descripciones de prueba.</summary>
    Friend Function Unico() As String
        contador += 1
        ' Ticks are 100-nanosecond units, so the integer division gives whole seconds. Mod keeps
        ' the last five digits, and the counter is appended with at least two digits. Seconds
        ' ending in 12345 with counter 7 give "1234507". Counter 100 gives "12345100". Leading
        ' zeros of the seconds part are dropped, so 42 with counter 7 gives "4207". The result is
        ' always all digits, which the cobranza test relies on when it converts it with CLng.
        Return ((Now.Ticks \ 10000000L) Mod 100000L).ToString() & contador.ToString("00")
    End Function

    ''' <summary>Código de la primera fila de tabla; si no hay ninguna, inserta una con los valores dados.</summary>
    Friend Function Referencia(ByVal tabla As String, ByVal campoCodigo As String, ByVal columnas As String, ByVal valores As String) As Long
        ' On an empty table MIN returns one NULL row, which becomes DBNull and triggers the
        ' insert. The table, column and value strings are spliced into the SQL text. Callers
        ' therefore pass ready literals, such as quoted texts and Emp as a number.
        Dim codigo As Object = Valor("SELECT MIN(" & campoCodigo & ") FROM " & tabla)
        If codigo Is Nothing OrElse IsDBNull(codigo) Then
            Ejecutar("INSERT INTO " & tabla & "(" & campoCodigo & ", " & columnas & ") VALUES (1, " & valores & ")")
            ' Matches the literal 1 written by the INSERT, so the returned code is the seeded row.
            codigo = 1
        End If
        ' When rows already exist, this is the lowest existing code, not necessarily one with the
        ' seed values.
        Return CLng(codigo)
    End Function

    Friend Function OtraSucursal() As Long
        ' Looks only within the company and excludes Suc. It returns the highest other branch if
        ' one exists, so Suc and the result always differ.
        Dim codigo As Object = Valor("SELECT MAX(CODSUCURSAL) FROM SUCURSAL WHERE CODEMPRESA = @p0 AND CODSUCURSAL <> @p1", Emp, Suc)
        If codigo IsNot Nothing AndAlso Not IsDBNull(codigo) Then Return CLng(codigo)
        ' The new code is MAX + 1 over all companies, so it cannot collide with another company's
        ' branch. The SELECT … FROM form computes it in the same statement.
        Ejecutar("INSERT INTO SUCURSAL(CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA) SELECT MAX(CODSUCURSAL) + 1, 'D', 'DEPOSITO', @p0 FROM SUCURSAL", Emp)
        ' Re-reads the overall MAX, which is the row just inserted because its code was built as
        ' MAX + 1.
        Return CLng(Valor("SELECT MAX(CODSUCURSAL) FROM SUCURSAL"))
    End Function

    Friend Function Moneda() As Long
        ' The seed values apply only when MONEDA is empty. Otherwise the lowest existing code is
        ' returned, and the same holds for Comprobante and Iva.
        Return Referencia("MONEDA", "CODMONEDA", "NUMMONEDA, DESMONEDA, DECIMALES, CODEMPRESA", "'GS', 'GUARANIES', 0, " & Emp)
    End Function

    Friend Function Comprobante() As Long
        Return Referencia("TIPOCOMPROBANTE", "CODCOMPROBANTE", "NUMTIPOCOMPRO, DESCOMPROBANTE, CODEMPRESA", "'1', 'FACTURA', " & Emp)
    End Function

    Friend Function Iva() As Long
        ' Besides the code and text, it seeds the rate and coefficient (10 and 11) that IVA rows
        ' carry. The cobranza test's 110000 total splits into 100000 taxed plus 10000 tax, that is
        ' 110000 / 11.
        Return Referencia("IVA", "CODIVA", "NUMIVA, DESIVA, COHEFICIENTE, PORCENTAJEIVA, CODEMPRESA", "'10', 'IVA 10%', 11, 10, " & Emp)
    End Function

    ''' <summary>Producto mínimo escrito directamente, para las partes que lo usan.</summary>
    Friend Function ProductoNuevo(ByVal descripcion As String) As Long
        ' ISNULL makes the first product code 1 when PRODUCTOS is empty. The description is bound
        ' twice, as both barcode and description, so it must be unique; callers add Unico to it.
        Ejecutar("INSERT INTO PRODUCTOS(CODPRODUCTO, CODIGOBARRA, DESPRODUCTO, CODMONEDA, CODIVA, PRODUCTOACTIVO, CODEMPRESA) " &
                 "SELECT ISNULL(MAX(CODPRODUCTO), 0) + 1, @p0, @p0, @p1, @p2, 1, @p3 FROM PRODUCTOS", descripcion, Moneda(), Iva(), Emp)
        ' The code is read back by barcode; MAX picks the newest row if that text was ever
        ' inserted before.
        Dim codigo As Long = CLng(Valor("SELECT MAX(CODPRODUCTO) FROM PRODUCTOS WHERE CODIGOBARRA = @p0", descripcion))
        ' Removes any PRODUCTOSUCURSAL rows already carrying this code, so the stock checks start
        ' from zero for the new product.
        Ejecutar("DELETE FROM PRODUCTOSUCURSAL WHERE CODPRODUCTO = @p0", codigo)
        Return codigo
    End Function

    Friend Function Stock(ByVal producto As Long, ByVal sucursal As Long) As Decimal
        ' SUM over no rows gives NULL, and ISNULL turns it into 0, so CDec never sees DBNull.
        ' Several rows for the same product and branch are added together.
        Return CDec(Valor("SELECT ISNULL(SUM(CANTIDAD), 0) FROM PRODUCTOSUCURSAL WHERE CODPRODUCTO = @p0 AND CODSUCURSAL = @p1", producto, sucursal))
    End Function

    ''' <summary>Filas de AUDITORIATABLAS de la tabla cuyo NUMCODIGO es como patron (LIKE), en orden.</summary>
    Friend Function Auditado(ByVal archivo As String, ByVal patron As String) As DataTable
        ' patron goes to LIKE unchanged, so callers supply any wildcards. ORDER BY CODIGO puts the
        ' earliest entry, normally the insert, at row 0.
        Return Tabla("SELECT INSERTAR, MODIFICAR, ELIMINAR, DESCRIPCION, USUARIO, NIVEL FROM AUDITORIATABLAS WHERE TABLA = @p0 AND NUMCODIGO LIKE @p1 ORDER BY CODIGO", archivo, patron)
    End Function

    ''' <summary>Filas de AUDITORIAMOVIMIENTOS del movimiento y número, en orden.</summary>
    Friend Function Movimientos(ByVal movimiento As String, ByVal numero As String) As DataTable
        ' RTRIM on the stored number lets a trimmed value match a number stored with trailing
        ' spaces.
        Return Tabla("SELECT INSERTAR, MODIFICAR, ELIMINAR, IMPORTE, DETALLE, SUCURSAL, OBSERVACION FROM AUDITORIAMOVIMIENTOS WHERE MOVIMIENTO = @p0 AND RTRIM(NUMERO) = @p1 ORDER BY CODIGO", movimiento, numero)
    End Function

    ''' <summary>Las marcas insertar, modificar, eliminar de una fila de auditoría, como "1,0,0".</summary>
    Friend Function Marcas(ByVal fila As DataRow) As String
        ' Each flag goes through CInt, so Boolean True or 1 both print as 1. A NULL flag would
        ' throw.
        Return CInt(fila("INSERTAR")) & "," & CInt(fila("MODIFICAR")) & "," & CInt(fila("ELIMINAR"))
    End Function

End Module

''' <summary>
''' Joining the serialized collection defined at the top of the file.
''' </summary>
<Collection("BaseDeDatos")>
Public Class DataPartsTests

    <Fact>
    Public Sub UsuariosSeGrabanLeenYBorranConSusPermisos()
        Dim u As New sentUsuarios.sentUsuarios
        Dim nombre As String = "U" & Unico()
        ' Insertar reports only success. The new user's code is therefore read back by its unique
        ' name right after.
        Assert.True(u.Insertar(nombre, "clave", 3, CStr(Usu), Emp, "", "False", "", "", "1"))
        Dim codigo As Long = CLng(Valor("SELECT CODUSUARIO FROM USUARIO WHERE DESUSUARIO = @p0", nombre))
        Assert.Contains(u.DsRecorrerCodigo(Emp).Rows.Cast(Of DataRow), Function(r) CLng(r("CODUSUARIO")) = codigo)

        ' The expiry flag goes in as the text "True" and reads back as 1 in CADUCA. The date
        ' travels as dd/MM/yyyy text both ways.
        Assert.True(u.Modificar(codigo, nombre, "otra", 2, Usu, Emp, CStr(Suc), "True", "", "31/12/2030", "1"))
        Dim fila As DataRow = u.DsRecorrerDescripcion(codigo).Rows(0)
        Assert.Equal("otra", fila("PASSUSUARIO"))
        ' CStr lets this pass whether NIVELCUENTA is stored as text or as a number.
        Assert.Equal("2", CStr(fila("NIVELCUENTA")))
        Assert.Equal(1, CInt(fila("CADUCA")))
        Assert.Equal("31/12/2030", fila("FECHACADUCIDAD"))

        ' Permisos del usuario sobre un módulo de un sistema.
        Dim numSistema As String = "S" & Unico()
        Assert.True(u.InsertarSistemas(Emp, Usu, numSistema, "SISTEMA " & numSistema))
        ' numSistema is unique, so this lookup returns exactly the system just created.
        Dim sistema As Long = CLng(Valor("SELECT CODSISTEMAS FROM SISTEMAS WHERE NUMSISTEMAS = @p0", numSistema))
        Assert.True(u.InsertarModulos(Emp, Usu, sistema, "VENTAS"))
        ' The system is new and receives one module, so the single CODMODULO found is that module.
        Dim modulo As Long = CLng(Valor("SELECT CODMODULO FROM MODULOS WHERE CODSISTEMAS = @p0", sistema))
        Assert.True(u.InsertarModuloUsuario(modulo, codigo, 1, 1, 1, 1, 1, 0, 0, 0, 0, Emp))
        ' ExisteModuloUsuario returns the module code while the link exists and 0 after it is
        ' removed, as checked again below.
        Assert.Equal(modulo, u.ExisteModuloUsuario(sistema, codigo, modulo, Emp))
        ' Switches only the INSERT flag off. The listing below shows it as "No", while SELECT,
        ' left at 1, shows "Si".
        Assert.True(u.ModificarModuloPermiso(modulo, codigo, "INSERT", 0, Emp))
        Dim permiso As DataRow = New VelneLin.Auditoria().DsRecorrerModuloUsuario(codigo, sistema, Emp).Rows(0)
        Assert.Equal("VENTAS", permiso("DESMODULO"))
        Assert.Equal("No", permiso("INSERTS"))
        Assert.Equal("Si", permiso("SELECTS"))
        Assert.True(u.EliminarModuloUsuario(codigo, modulo, Emp))
        Assert.Equal(0L, u.ExisteModuloUsuario(sistema, codigo, modulo, Emp))

        Assert.True(u.Eliminar(codigo, Emp))
        ' After Eliminar, the lookup by code returns no rows.
        Assert.Equal(0, u.DsRecorrerDescripcion(codigo).Rows.Count)
    End Sub

    <Fact>
    Public Sub GrupoDeAccesoSeGrabaYSuBajaQuedaAuditada()
        Dim g As New SentGrupoAceeso.GrupoAcceso
        Dim num As String = "G" & Unico()
        Assert.True(g.Insertar(num, "GRUPO " & num, Usu, Emp, "2"))
        ' Insertar does not return the group code, so it is looked up by the unique NUMGRUPO.
        Dim codigo As Long = CLng(Valor("SELECT CODIGO_GRUPO FROM GRUPO_ACCESO WHERE NUMGRUPO = @p0", num))
        Assert.Contains(g.DsRecorrerCodigo(Emp).Tables(0).Rows.Cast(Of DataRow), Function(r) CLng(r("CODIGO_GRUPO")) = codigo)

        ' Here the group code is passed as the last argument, as text, while the number stays the
        ' same.
        Assert.True(g.Modificar(num, "CAJEROS " & num, Usu, Emp, "3", CStr(codigo)))
        Dim fila As DataRow = g.DsRecorrerDescripcion(codigo, Emp).Tables(0).Rows(0)
        Assert.Equal("CAJEROS " & num, fila("DESCRIPCION"))
        ' The level passed as "3" is stored in the GRUPO column.
        Assert.Equal(3, CInt(fila("GRUPO")))

        Assert.True(g.Eliminar(codigo, Emp, Usu, "CAJEROS " & num))
        Assert.Equal(0, g.DsRecorrerDescripcion(codigo, Emp).Tables(0).Rows.Count)
        ' The code is passed without wildcards, so LIKE matches only NUMCODIGO equal to it.
        Dim auditoria As DataTable = Auditado("Grupo de Usuarios", CStr(codigo))
        ' The last audit row, by CODIGO order, is the deletion, so only the ELIMINAR flag is set.
        ' Its description joins "Grupo: " with the description given to Eliminar.
        Assert.Equal("0,0,1", Marcas(auditoria.Rows(auditoria.Rows.Count - 1)))
        Assert.Equal("Grupo: CAJEROS " & num, auditoria.Rows(auditoria.Rows.Count - 1)("DESCRIPCION"))
    End Sub

    <Fact>
    Public Sub UsuariosDeUnGrupoTomanSuNivelYSusPermisos()
        Dim g As New SentGrupoAceeso.GrupoAcceso
        Dim gu As New SentGrupoUsuario.GrupoUsuario
        Dim num As String = "G" & Unico()
        Assert.True(g.Insertar(num, "GRUPO " & num, Usu, Emp, "2"))
        Dim grupo As Long = CLng(Valor("SELECT CODIGO_GRUPO FROM GRUPO_ACCESO WHERE NUMGRUPO = @p0", num))
        Assert.Equal("GRUPO " & num, gu.DsRecorrerDescripcion(grupo).Rows(0)("DESCRIPCION"))

        Dim nombre As String = "U" & Unico()
        Assert.True(gu.Insertar(nombre, "clave", 2, CStr(grupo), CStr(Usu), Emp))
        ' The group is new and has only this user, so row 0 of the group listing is that user.
        Dim codigo As Long = CLng(gu.VerModulo_PorGrupo(grupo, Emp).Rows(0)("CODIGO"))
        Assert.True(g.Modificar(num, "GRUPO " & num, Usu, Emp, "3", CStr(grupo)))
        ' Raising the group's level to 3 is expected to carry over to the member's NIVELCUENTA in
        ' USUARIO.
        Assert.Equal(3, CInt(Valor("SELECT NIVELCUENTA FROM USUARIO WHERE CODUSUARIO = @p0", codigo)))
        Assert.True(gu.Modificar(codigo, nombre, "nueva", 3, Usu, Emp))
        Assert.Equal("nueva", Valor("SELECT PASSUSUARIO FROM USUARIO WHERE CODUSUARIO = @p0", codigo))

        ' Permisos del grupo, leídos como los muestra PermisosGrupo.
        Dim numSistema As String = "S" & Unico()
        Assert.True(gu.InsertarSistemas(Emp, Usu, numSistema, "SISTEMA " & numSistema))
        Dim sistema As Long = CLng(Valor("SELECT CODSISTEMAS FROM SISTEMAS WHERE NUMSISTEMAS = @p0", numSistema))
        Assert.True(gu.InsertarModulos(Emp, Usu, sistema, "COMPRAS"))
        Dim modulo As Long = CLng(Valor("SELECT CODMODULO FROM MODULOS WHERE CODSISTEMAS = @p0", sistema))
        ' All nine permission flags start at 1. One is then cleared, so the listing can show "No"
        ' next to "Si".
        Assert.True(gu.InsertarModuloGrupoUsuario(modulo, grupo, 1, 1, 1, 1, 1, 1, 1, 1, 1, Emp))
        Assert.Equal(modulo, gu.ExisteModuloGrupoUsuario(sistema, grupo, modulo, Emp))
        Assert.True(gu.ModificarModuloPermiso(modulo, grupo, "DELETE", 0, Emp))
        Dim permisos As DataTable = New VelneLin.Auditoria().DsRecorrerModuloGrupo(grupo, sistema, Emp)
        ' The group permission listing reports its table name as MODULOUSUARIO, the same as for
        ' single users.
        Assert.Equal("MODULOUSUARIO", permisos.TableName)
        Assert.Equal("COMPRAS", permisos.Rows(0)("DESMODULO"))
        Assert.Equal("No", permisos.Rows(0)("DELETES"))
        Assert.Equal("Si", permisos.Rows(0)("INSERTS"))
        Assert.True(gu.EliminarModuloGrupo(grupo, modulo, Emp))
        Assert.Equal(0L, gu.ExisteModuloGrupoUsuario(sistema, grupo, modulo, Emp))

        ' The user is removed first. The group listing is then empty, and only after that is the
        ' group itself deleted.
        Assert.True(gu.Eliminar(codigo, Emp))
        Assert.Equal(0, gu.VerModulo_PorGrupo(grupo, Emp).Rows.Count)
        Assert.True(g.Eliminar(grupo, Emp, Usu, "GRUPO " & num))
    End Sub

    ''' <summary>
    ''' Builds one detail line with every column typed Decimal and Lin = 1. Both quantity columns
    ''' get the same amount, and all three cost columns get 1500. At that cost, 2.5 units total 3750
    ''' and 4 units total 6000, which are the totals the callers pass as text.
    ''' </summary>
    Private Function Detalle(ByVal producto As Long, ByVal cantidad As Decimal) As DataTable
        Dim dt As New DataTable
        For Each columna As String In {"Codproducto", "Lin", "Cantidad", "CantidadBruta", "CantidadMinima", "CantidadEnvase", "CostoUltimo", "CostoPromedio", "Costo"}
            dt.Columns.Add(columna, GetType(Decimal))
        Next
        dt.Rows.Add(producto, 1, cantidad, cantidad, 0, 0, 1500, 1500, 1500)
        Return dt
    End Function

    <Fact>
    Public Sub TransferenciaMueveStockEntreSucursalesYQuedaAuditada()
        Dim t As New SentTransferencias.Transferencias
        ' Starting from Suc and sending to OtraSucursal guarantees the two branches differ.
        Dim origen As Long = Suc, destino As Long = OtraSucursal()
        Dim producto As Long = ProductoNuevo("TRANSFERIDO " & Unico())
        ' Only the columns are defined, so the transfer carries no container lines.
        Dim envases As New DataTable
        For Each columna As String In {"CodProducto", "Lin", "CodEnvase", "Cantidad", "Peso", "ControlarPeso", "ControlarStock"}
            envases.Columns.Add(columna, GetType(Decimal))
        Next

        Dim codigo As Long = t.Insertar(origen, origen, destino, Comprobante(), Unico(), "15/03/2024", Moneda(), "1", "1", Emp, Usu,
                                        Detalle(producto, 2.5D), "127.0.0.1", "3750", envases, False, False, 0, 0, False, False)
        Assert.True(codigo > 0)
        ' The product starts with no stock rows, so one transfer of 2.5 leaves −2.5 at the source
        ' and +2.5 at the destination.
        Assert.Equal(-2.5D, t.ProductoSucursal(producto, origen))
        Assert.Equal(2.5D, t.ProductoSucursal(producto, destino))
        Dim cabecera As DataRow = t.DsRecorrerDescripcion(codigo).Rows(0)
        ' The stored number may carry trailing spaces. The trimmed form is what the audit queries,
        ' which use RTRIM, compare against.
        Dim numero As String = CStr(cabecera("NUMTRANSFERENCIA")).Trim
        Assert.Equal("15/03/2024", cabecera("FECHATRANSFERENCIA"))
        Assert.Equal(destino, CLng(cabecera("SUCURSALDESTINO")))
        Assert.Equal(2.5D, CDec(t.DsRecorrerDetalle(codigo).Rows(0)("CANTIDAD")))

        ' The modified quantity of 4 replaces the earlier 2.5 instead of adding to it. The
        ' balances become −4 and +4, not −6.5 and +6.5.
        Assert.True(t.Modificar(codigo, Moneda(), Usu, Emp, CInt(origen), CInt(destino), CInt(Comprobante()), numero, "16/03/2024", "1", "1", "6000", Detalle(producto, 4D)))
        Assert.Equal(-4D, Stock(producto, origen))
        Assert.Equal(4D, Stock(producto, destino))

        ' Deleting with the same 4-unit detail brings both branches back to zero.
        Assert.True(t.Eliminar(codigo, Detalle(producto, 4D), origen, destino, Usu, Emp, "1", "1", Comprobante(), Moneda(), "16/03/2024", numero, "6000"))
        Assert.Equal(0D, Stock(producto, origen))
        Assert.Equal(0D, Stock(producto, destino))
        Assert.Equal(0, t.DsRecorrerDescripcion(codigo).Rows.Count)
        Dim auditoria As DataTable = Movimientos("Transferencia", numero)
        ' The test expects two audit rows for this number, the creation with IMPORTE "3750" and
        ' the deletion, with no separate row for the modification.
        Assert.Equal(2, auditoria.Rows.Count)
        Assert.Equal("1,0,0", Marcas(auditoria.Rows(0)))
        Assert.Equal("3750", auditoria.Rows(0)("IMPORTE"))
        Assert.Equal("0,0,1", Marcas(auditoria.Rows(1)))
        ' The audit listing is filtered by the day the test runs, not by the movement date
        ' 15/03/2024. The string Select then keeps only this transfer's rows.
        Dim listado As DataRow() = New VelneLin.Auditoria().DsRecorrerDescripcionMovimientos(Now.ToString("dd/MM/yyyy"), Emp).Select("NUMERO = '" & numero & "'")
        Assert.Equal(2, listado.Length)
        Assert.All(listado, Sub(r) Assert.Equal("Transferencia", r("MOVIMIENTO")))
    End Sub

    <Fact>
    Public Sub AjusteMueveStockYQuedaAuditado()
        Dim a As New SentAjustes.Ajustes
        Dim producto As Long = ProductoNuevo("AJUSTADO " & Unico())
        Dim concepto As Long = Referencia("CONCEPTO", "CODCONCEPTO", "NUMCONCEPTO, DESCONCEPTO, CODEMPRESA", "'1', 'INVENTARIO', " & Emp)
        Dim numero As String = Unico()

        ' The number from Unico goes in, but it is re-read from the header below, and the audit
        ' lookups use that stored value.
        Dim codigo As Long = a.Insertar(Suc, Moneda(), Usu, Emp, CInt(Suc), CInt(Comprobante()), numero, "15/03/2024", "1", "1", CInt(concepto), 1, "3750", Detalle(producto, 2.5D), "127.0.0.1", False, 0)
        Assert.True(codigo > 0)
        ' The direction argument 1 adds the 2.5 units to the branch.
        Assert.Equal(2.5D, a.ProductoSucursal(producto, Suc))
        Dim cabecera As DataRow = a.DsRecorrerDescripcion(codigo).Rows(0)
        numero = CStr(cabecera("NUMAJUSTE")).Trim
        Assert.Equal("INVENTARIO", Valor("SELECT DESCONCEPTO FROM CONCEPTO WHERE CODCONCEPTO = @p0", cabecera("CODCONCEPTO")))
        Assert.Equal(2.5D, CDec(a.DsRecorrerDetalle(codigo).Rows(0)("CANTIDADAJUSTE")))

        ' As with transfers, the new quantity replaces the old one, so the stock is 4, not 6.5.
        Assert.True(a.Modificar(codigo, Moneda(), Usu, Emp, Suc, Comprobante(), numero, "16/03/2024", "1", "1", concepto, 1, "6000", Detalle(producto, 4D)))
        Assert.Equal(4D, a.ProductoSucursal(producto, Suc))
        ' Pasado a otra sucursal, el ajuste se deshace en la que tenía guardada.
        Dim otra As Long = OtraSucursal()
        ' Moving the adjustment to another branch takes its 4 units out of Suc and puts them into
        ' the new branch. Moving it back restores Suc.
        Assert.True(a.Modificar(codigo, Moneda(), Usu, Emp, otra, Comprobante(), numero, "16/03/2024", "1", "1", concepto, 1, "6000", Detalle(producto, 4D)))
        Assert.Equal(0D, a.ProductoSucursal(producto, Suc))
        Assert.Equal(4D, a.ProductoSucursal(producto, otra))
        Assert.True(a.Modificar(codigo, Moneda(), Usu, Emp, Suc, Comprobante(), numero, "16/03/2024", "1", "1", concepto, 1, "6000", Detalle(producto, 4D)))
        ' 4 units at the detail cost of 1500 give the 6000 total stored on the header.
        Assert.Equal(6000D, CDec(Valor("SELECT TOTALCOSTOAJUSTE FROM AJUSTE WHERE CODAJUSTE = @p0", codigo)))

        Assert.True(a.Eliminar(codigo, Suc, Detalle(producto, 4D), 1, Emp, Comprobante(), "1", "1", "6000", "16/03/2024", Moneda(), Usu, numero))
        Assert.Equal(0D, a.ProductoSucursal(producto, Suc))
        ' DsRecorrerCodigo returns a table, and Select with the numeric code confirms the header
        ' is gone.
        Assert.Equal(0, a.DsRecorrerCodigo(Emp).Select("CODAJUSTE = " & codigo).Length)
        Dim auditoria As DataTable = Movimientos("Ajustes", numero)
        Assert.Equal("1,0,0", Marcas(auditoria.Rows(0)))
        ' Valor reads only the first matching audit row, which must mention "AJUSTE EN MAS" in its
        ' COMPROBANTE text.
        Assert.Contains("AJUSTE EN MAS", CStr(Valor("SELECT COMPROBANTE FROM AUDITORIAMOVIMIENTOS WHERE MOVIMIENTO = 'Ajustes' AND RTRIM(NUMERO) = @p0", numero)))
        Assert.Equal("0,0,1", Marcas(auditoria.Rows(auditoria.Rows.Count - 1)))
    End Sub

    <Fact>
    Public Sub ProductoSeGrabaModificaYBorraConSuStock()
        ' Each reference table gets a seed row only if it is empty; otherwise its lowest code is
        ' used.
        Dim rubro As Long = Referencia("RUBRO", "CODRUBRO", "NUMRUBRO, DESRUBRO, CODEMPRESA", "'1', 'GENERAL', " & Emp)
        Dim familia As Long = Referencia("FAMILIA", "CODFAMILIA", "NUMFAMILIA, DESFAMILIA, CODEMPRESA", "'1', 'GENERAL', " & Emp)
        Dim linea As Long = Referencia("LINEA", "CODLINEA", "NUMLINEA, DESLINEA, CODEMPRESA", "'1', 'GENERAL', " & Emp)
        Dim medida As Long = Referencia("UNIDADMEDIDA", "CODMEDIDA", "NUMMEDIDA, DESMEDIDA, CODEMPRESA", "'UN', 'UNIDAD', " & Emp)
        Dim descuento As Long = Referencia("DESCUENTOPRODUCTO", "CODDESCUENTO", "NUMDESCUENTO, PORCENTAJEDESCUENTO, CODEMPRESA", "'0', 0, " & Emp)
        Dim estado As Long = Referencia("ESTADOPRODUCTO", "CODESTADOPRODUCTO", "NUMESTADOPRODUCTO, DESESTADOPRODUCTO, CODEMPRESA", "'1', 'NUEVO', " & Emp)
        Dim p As New SentProducto.Producto
        Dim barra As String = "B" & Unico()

        ' Amounts go in as text with "." for thousands and "," for decimals, so "1.234,5" becomes
        ' 1234.5. The -1 argument comes back as PRODUCTOACTIVO 1, and the lower-case description
        ' is stored upper-case.
        Assert.True(p.Insertar(barra, "O", 0, familia, linea, CStr(rubro), "", "", "", "", CInt(Iva()), CInt(medida), CStr(estado), CInt(Moneda()), CInt(descuento),
                               "0", "0", "0", "leche entera", "15/03/2024", -1, "1.234,5", "1.000", "1.100", "5", "10", "100", "", "1", "1", "1", Usu, Emp))
        Dim codigo As Long = CLng(Valor("SELECT CODPRODUCTO FROM PRODUCTOS WHERE CODIGOBARRA = @p0", barra))
        Dim fila As DataRow = p.DsRecorrerDescripcion(codigo).Rows(0)
        Assert.Equal("LECHE ENTERA", fila("DESPRODUCTO"))
        Assert.Equal(1234.5D, CDec(fila("ULTIMOCOSTO")))
        Assert.Equal(1, CInt(fila("PRODUCTOACTIVO")))
        Assert.Equal("15/03/2024", fila("FECHAINGRESO"))
        ' The pattern needs a space right after the barcode inside NUMCODIGO. This also keeps a
        ' longer barcode that starts the same way from matching.
        Assert.Equal("1,0,0", Marcas(Auditado("Producto", "%" & barra & " %").Rows(0)))

        ' La imagen se guarda tal como está en el archivo.
        Dim imagen As String = IO.Path.GetTempFileName()
        ' A three-byte file is enough to check that Modificar stores the file's bytes unchanged in
        ' IMAGEN. The temporary file is deleted once the bytes have been compared.
        IO.File.WriteAllBytes(imagen, {1, 2, 3})
        Assert.True(p.Modificar(codigo, "O", 0, familia, linea, CStr(rubro), "", "", "", "", CInt(Iva()), CInt(medida), CStr(estado), CInt(Moneda()), CInt(descuento),
                                "0", "0", "0", "leche descremada", "15/03/2024", 0, "2.000", "1.234,5", "1.500", "5", "10", "100", barra, "1", "1", "1", "", Usu, Emp, imagen))
        Assert.Equal(New Byte() {1, 2, 3}, CType(Valor("SELECT IMAGEN FROM PRODUCTOS WHERE CODPRODUCTO = @p0", codigo), Byte()))
        IO.File.Delete(imagen)
        fila = p.DsRecorrerDescripcion(codigo).Rows(0)
        Assert.Equal("LECHE DESCREMADA", fila("DESPRODUCTO"))
        Assert.Equal(2000D, CDec(fila("ULTIMOCOSTO")))
        ' Passing 0 instead of -1 clears PRODUCTOACTIVO.
        Assert.Equal(0, CInt(fila("PRODUCTOACTIVO")))
        Assert.Equal("0,1,0", Marcas(Auditado("Producto", "%" & barra & " %").Rows(1)))

        ' Existencia en la sucursal.
        Assert.True(p.InsertarExistencia(CStr(codigo), CStr(Suc), "10,5", "1.500", Usu, Emp))
        Assert.Equal(10.5D, Stock(codigo, Suc))
        Assert.True(p.ModificarExistencia(CStr(codigo), CStr(Suc), "1.007,25", "1.500", Usu, Emp))
        Assert.Equal(1007.25D, Stock(codigo, Suc))

        ' La otra versión de Insertar (categoría, paquete, observación) y su stock inicial.
        Dim barra2 As String = "B" & Unico()
        ' The other Insertar overload takes extra arguments, some given as the text "NULL". The
        ' test then checks that "2.500" ends up in COSTOPP and that -1 again means active.
        Assert.True(p.Insertar(barra2, "", "", "", "NULL", familia, linea, CStr(rubro), "NULL", "NULL", "NULL", "", "", "", "", CInt(Iva()), CInt(medida), CStr(estado), CInt(Moneda()), CInt(descuento),
                               "0", "0", "0", "yogur", "15/03/2024", -1, "2.500", "2.000", "5", "1", "10", "", "1", "1", "1", "12", "1", "0", "frio", "", Usu, Emp))
        Dim codigo2 As Long = CLng(Valor("SELECT CODPRODUCTO FROM PRODUCTOS WHERE CODIGOBARRA = @p0", barra2))
        Dim fila2 As DataRow = Tabla("SELECT PRODUCTOACTIVO, COSTOPP, OBSERVACION FROM PRODUCTOS WHERE CODPRODUCTO = @p0", codigo2).Rows(0)
        Assert.Equal(1, CInt(fila2("PRODUCTOACTIVO")))
        Assert.Equal(2500D, CDec(fila2("COSTOPP")))
        ' InsertarStock writes 3.5 and ModificarStock then sets 7, so the branch stock is 7, not
        ' 10.5.
        Assert.True(p.InsertarStock(codigo2, Suc, "3,5"))
        Assert.True(p.ModificarStock(codigo2, Suc, "7"))
        Assert.Equal(7D, Stock(codigo2, Suc))

        Assert.True(p.Eliminar(codigo, barra, "O", "LECHE DESCREMADA", "1", "1", "1", Usu, Emp))
        Assert.Equal(0, p.DsRecorrerDescripcion(codigo).Rows.Count)
        ' The deletion is the third audit entry for this barcode, after the creation and the
        ' modification.
        Assert.Equal("0,0,1", Marcas(Auditado("Producto", "%" & barra & " %").Rows(2)))
        Assert.True(p.Eliminar(codigo2, barra2, "", "YOGUR", "1", "1", "1", Usu, Emp))
        ' Clears the stock rows both products left in PRODUCTOSUCURSAL once they are deleted.
        Ejecutar("DELETE FROM PRODUCTOSUCURSAL WHERE CODPRODUCTO IN (@p0, @p1)", codigo, codigo2)
    End Sub

    <Fact>
    Public Sub PrecioDeVentaSeGrabaModificaYBorra()
        Dim producto As Long = ProductoNuevo("PRECIADO " & Unico())
        Dim tipoCliente As Long = Referencia("TIPOCLIENTE", "CODTIPOCLIENTE", "NUMTIPOCLIENTE, DESTIPOCLIENTE, CODEMPRESA", "'1', 'MINORISTA', " & Emp)
        Dim prioridad As Long = Referencia("PRECIOPRIORIDAD", "CODPRIORIDAD", "NUMPRIORIDAD, DESPRIORIDAD, ORDEN, CODEMPRESA", "'1', 'LISTA', 1, " & Emp)
        Dim m As New sentMantenimientoPrecio.sentMantenimientoPrecio

        ' The price text "12.500,5" follows the same separator rule and is stored as 12500.5.
        Assert.True(m.Insertar(producto, tipoCliente, Moneda(), prioridad, Suc, "12.500,5", Usu, Emp))
        Assert.True(m.ExisteDetallePrecio(CStr(producto), Suc, Emp, tipoCliente, Moneda(), prioridad))
        ' CargarPrecio is given 0 as its middle argument, and the test reads the net price from
        ' row 0.
        Assert.Equal(12500.5D, CDec(m.CargarPrecio(producto, 0, Emp).Rows(0)("PRECIOVENTANETO")))
        Assert.Contains(m.DsRecorrerCodigo(Emp).Rows.Cast(Of DataRow), Function(r) CLng(r("CODPRODUCTO")) = producto)

        Assert.True(m.Modificar(producto, tipoCliente, Moneda(), prioridad, Suc, "13.000", Usu, Emp))
        Assert.Equal(13000D, CDec(m.CargarPrecio(producto, 0, Emp).Rows(0)("PRECIOVENTANETO")))

        Assert.True(m.Eliminar(producto, tipoCliente, Moneda(), prioridad, Suc, "13.000", Usu, Emp))
        ' After Eliminar, no price remains for the product in the company.
        Assert.False(m.ExistePrecio(CStr(producto), Emp))
    End Sub

    <Fact>
    Public Sub PrioridadDePrecioSeGrabaReordenaYBorraConAuditoria()
        Dim p As New sentPrecioPrioridad.sentPrecioPrioridad
        Dim numA As String = "A" & Unico(), numB As String = "B" & Unico()
        ' Starting one past NuevoRegistro puts both new priorities after any existing ones in Emp.
        ' For example, if NuevoRegistro returns 4, then A gets 5 and B gets 6.
        Dim orden As Long = p.NuevoRegistro(Emp) + 1
        Assert.True(p.Insertar(numA, "MAYORISTA", orden, orden, Usu, Emp))
        Assert.True(p.Insertar(numB, "OFERTA", orden + 1, orden + 1, Usu, Emp))
        Dim codA As Long = CLng(Valor("SELECT CODPRIORIDAD FROM PRECIOPRIORIDAD WHERE NUMPRIORIDAD = @p0", numA))
        Dim codB As Long = CLng(Valor("SELECT CODPRIORIDAD FROM PRECIOPRIORIDAD WHERE NUMPRIORIDAD = @p0", numB))
        Dim numOtra As String = "C" & Unico()
        ' Giving another company the same orden lets the test check that reordering stays within
        ' one company.
        Assert.True(p.Insertar(numOtra, "DE OTRA EMPRESA", orden, orden, Usu, Emp + 1))
        Dim codOtra As Long = CLng(Valor("SELECT CODPRIORIDAD FROM PRECIOPRIORIDAD WHERE NUMPRIORIDAD = @p0", numOtra))

        ' B pasa delante de A: A baja un lugar; el orden de otra empresa no se toca.
        Assert.True(p.Modificar(codB, numB, "OFERTA ESPECIAL", orden, orden + 1, Usu, Emp))
        Assert.Equal(orden, CLng(p.DsRecorrerDescripcion(codB).Rows(0)("ORDEN")))
        Assert.Equal("OFERTA ESPECIAL", p.DsRecorrerDescripcion(codB).Rows(0)("DESPRIORIDAD"))
        Assert.Equal(orden + 1, CLng(p.DsRecorrerDescripcion(codA).Rows(0)("ORDEN")))
        Assert.Equal(orden, CLng(p.DsRecorrerDescripcion(codOtra).Rows(0)("ORDEN")))
        Assert.True(p.Eliminar(codOtra, numOtra, "DE OTRA EMPRESA", orden, orden, Usu, Emp + 1))

        Assert.True(p.Eliminar(codB, numB, "OFERTA ESPECIAL", orden, orden, Usu, Emp))
        Assert.True(p.Eliminar(codA, numA, "MAYORISTA", orden + 1, orden + 1, Usu, Emp))
        Assert.Equal(0, p.DsRecorrerDescripcion(codB).Rows.Count)
        ' numB is matched exactly. Its history is three rows in CODIGO order: insert, modify and
        ' delete.
        Dim auditoria As DataTable = Auditado("Prioridad de Precio", numB)
        Assert.Equal(3, auditoria.Rows.Count)
        Assert.Equal("1,0,0", Marcas(auditoria.Rows(0)))
        Assert.Equal("0,1,0", Marcas(auditoria.Rows(1)))
        Assert.Equal("0,0,1", Marcas(auditoria.Rows(2)))
        ' The test expects the audit to record the Usu user under the name ADMIN with the level
        ' text Administrador.
        Assert.Equal("ADMIN", auditoria.Rows(0)("USUARIO"))
        Assert.Equal("Administrador", auditoria.Rows(0)("NIVEL"))
    End Sub

    <Fact>
    Public Sub AuditoriaListaYBorraElHistorialDelDia()
        Dim p As New sentPrecioPrioridad.sentPrecioPrioridad
        Dim num As String = "H" & Unico()
        Assert.True(p.Insertar(num, "HISTORIAL", 0, 0, Usu, Emp))
        Dim codigo As Long = CLng(Valor("SELECT CODPRIORIDAD FROM PRECIOPRIORIDAD WHERE NUMPRIORIDAD = @p0", num))
        Assert.True(p.Eliminar(codigo, num, "HISTORIAL", 0, 0, Usu, Emp))

        Dim a As New VelneLin.Auditoria
        Dim hoy As String = Now.ToString("dd/MM/yyyy")
        ' FECHA is compared as dd/MM/yyyy text for the day the test runs.
        Assert.Contains(a.DsRecorrerCodigoTablas(Emp).Rows.Cast(Of DataRow), Function(r) CStr(r("FECHA")) = hoy)
        ' The daily listing names the record's number CODIGO and describes each change in ABM.
        ' Both the creation and the deletion appear.
        Dim filas As DataRow() = a.DsRecorrerDescripcionTablas(hoy, Emp).Select("CODIGO = '" & num & "'")
        Assert.Equal(2, filas.Length)
        Assert.Contains(filas, Function(r) CStr(r("ABM")) = "Registro creado")
        Assert.Contains(filas, Function(r) CStr(r("ABM")) = "Registro eliminado")
        Assert.Equal("Prioridad de Precio", filas(0)("ARCHIVO"))
        Assert.Contains(a.Tablas().Tables(0).Rows.Cast(Of DataRow), Function(r) CStr(r("ARCHIVO")) = "Prioridad de Precio")
        ' Monitoreo needs a connection object from the caller, and the test closes it after the
        ' call.
        Dim cnn As New SqlConnection
        Assert.Contains(a.Monitoreo(Emp, hoy, cnn).Rows.Cast(Of DataRow), Function(r) CStr(r("MOVIMIENTO")) = "Prioridad de Precio")
        cnn.Close()

        ' The filter is a SQL fragment that starts with " AND". Here it limits the deletion to
        ' this record's NUMCODIGO, so afterwards its audit history is empty.
        Assert.True(a.EliminarHistorialTablas(" AND NUMCODIGO = '" & num & "'", Emp))
        Assert.Equal(0, Auditado("Prioridad de Precio", num).Rows.Count)
    End Sub

    <Fact>
    Public Sub CobranzaAfectaLaFacturaYActualizaSuSaldo()
        Dim c As New SentCobranzas.Cobranzas
        Dim numero As String = Unico()
        ' Unico returns only digits, so the same value works as a sale number and as a numeric
        ' register.
        Dim registro As Long = CLng(numero)
        ' Two detail rows with commissions 4 and 6 under the same register give the 5 checked as
        ' PROMEDIOCOMISION.
        Ejecutar("INSERT INTO GS2.DBO.VENTAS_DET(NRO_REG, PORC_COMIS_PROD) VALUES (@p0, 4)", registro)
        Ejecutar("INSERT INTO GS2.DBO.VENTAS_DET(NRO_REG, PORC_COMIS_PROD) VALUES (@p0, 6)", registro)
        Dim venta As New DataTable
        For Each columna As String In {"CODCOMPROBANTE", "NRO", "CODCLIENTE", "CODVENDEDOR", "CODCONDICION", "CODMONEDA", "FECHAVENTA", "CODSUCURSAL",
                                       "TOTALEXENTO", "IMPORTE", "DESCUENTO", "CODIGO", "CODNUMEROCUOTA", "SALDOCUOTA", "FECHAVCTO"}
            venta.Columns.Add(columna)
        Next
        ' Two sales share the register, each with a 110000 total and nothing exempt. The test
        ' expects this to split into 100000 taxed and 10000 tax.
        venta.Rows.Add(Comprobante(), numero, 1, 1, 0, Moneda(), "15/03/2024", Suc, 0, 110000, 0, registro, 1, 110000, "15/04/2024")
        venta.Rows.Add(Comprobante(), numero & "2", 1, 1, 0, Moneda(), "15/03/2024", Suc, 0, 110000, 0, registro, 1, 110000, "15/04/2024")

        ' The exchange rate text "7.350,5" is expected to be stored as 7350.5 on both sales.
        Assert.True(c.InsertarVenta(Usu, Emp, "7.350,5", "1", "0", "5", "1", venta, "1", ""))
        ' La cotización dada como texto se lee una vez para todas las ventas de la carga.
        Assert.Equal({7350.5D, 7350.5D}, Tabla("SELECT COTIZACION1 FROM VENTAS WHERE NUMVENTA IN (@p0, @p1)", numero, numero & "2").Rows.Cast(Of DataRow).Select(Function(r) CDec(r(0))))
        Dim factura As DataRow = Tabla("SELECT CODVENTA, TOTALGRAVADA, TOTALIVA, PROMEDIOCOMISION FROM VENTAS WHERE NUMVENTA = @p0", numero).Rows(0)
        Assert.Equal(100000D, CDec(factura("TOTALGRAVADA")))
        Assert.Equal(10000D, CDec(factura("TOTALIVA")))
        Assert.Equal(5D, CDec(factura("PROMEDIOCOMISION")))
        Dim codVenta As Long = CLng(factura("CODVENTA"))

        Dim aplicada As New DataTable
        For Each columna As String In {"CODCOMPROBANTE", "NRO", "IMPORTE", "CODNUMEROCUOTA"}
            aplicada.Columns.Add(columna)
        Next
        ' Applies 40.000, read as 40000, to installment 1 of the first sale.
        aplicada.Rows.Add(Comprobante(), numero, "40.000", 1)
        Dim recibo As String = "R" & numero
        Assert.True(c.InsertarRecibo(Usu, Emp, Suc, Moneda(), Moneda(), Comprobante(), 1, "1", 1, recibo, 0, "40.000", "0", "20/03/2024", "0", "1", "1", "1", "1", "0",
                                     "20/03/2024", "40.000", "0", "0", aplicada, recibo, 0))
        Dim cobranza As Long = CLng(Valor("SELECT CODCOBRANZA FROM COBRANZAS WHERE NUMCOMPROBANTE = @p0", recibo))
        ' The link between receipt and invoice is found through the receipt's CODCOBRANZA and the
        ' sale's CODVENTA.
        Assert.Equal(40000D, CDec(Valor("SELECT IMPORTE FROM FACTURAAFECTADA WHERE CODCOBRANZA = @p0 AND CODVENTA = @p1", cobranza, codVenta)))

        Assert.True(c.ActualizarSaldoClientes())
        ' After the balances are refreshed, installment 1 drops from 110000 to 70000, that is
        ' 110000 − 40000.
        Assert.Equal(70000D, CDec(Valor("SELECT SALDOCUOTA FROM FACTURACOBRAR WHERE CODVENTA = @p0 AND CODNUMEROCUOTA = 1", codVenta)))
        Assert.Equal(1, CInt(Valor("SELECT TIPCOBRO FROM COBRANZAS WHERE CODCOBRANZA = @p0", cobranza)))
    End Sub

End Class
