Imports System.Reflection
Imports Xunit

' Los informes de TalnoTec.Informes como los llama el programa (empCodigo y empDescripcion puestos,
' como Seguridad hace con Principal.informe), sobre filas que escribe cada prueba para una empresa
' propia: todas sus filas llevan el código k, y se borran al terminar.
<Collection("BaseDeDatos")>
Public Class InformesTests
    Implements IDisposable

    ''' <summary>
    ''' Company code for this run. Random.Next(1, 99999999) yields 1 to 99999998, so k lies between
    ''' 900000001 and 999999998. k + 1 is also used as a second code, and Dispose removes rows for
    ''' both.
    ''' </summary>
    Private ReadOnly k As Long = 900000000L + New Random().Next(1, 99999999)
    Private ReadOnly informe As New TalnoTec.Informes
    ''' <summary>
    ''' Fixed business date. The facts compare its dd/MM/yyyy text 15/03/2024 and, with 10.5 hours
    ''' added, the time 10:30:00.
    ''' </summary>
    Private ReadOnly dia As New Date(2024, 3, 15)

    ''' <summary>
    ''' xUnit builds a new instance for each fact, so each test gets its own k. The EMPRESA row goes
    ''' in before anything else, and the report object is then pointed at that company.
    ''' </summary>
    Public Sub New()
        Fila("EMPRESA", "CODEMPRESA", k, "NOMFANTASIA", "EMPRESA INFORMES", "RUCCONTRIBUYENTE", "80000001-1", "DIRECCION", "ASUNCION", "TELEFONO", "")
        informe.empCodigo = k
        informe.empDescripcion = "EMPRESA INFORMES"
    End Sub

    ''' <summary>
    ''' Runs after each fact. The first loop clears every listed table that carries CODEMPRESA. The
    ''' second loop covers tables keyed by another column, given as table.column and matched against
    ''' both k and k + 1, because detail rows hang off headers numbered k and k + 1, and
    ''' AUDITORIAMOVIMIENTOS keeps the company in EMPRESA.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each t As String In {"EMPRESA", "SUCURSAL", "MONEDA", "TIPOCOMPROBANTE", "CLIENTES", "PROVEEDOR", "VENDEDOR", "IVA",
                                 "UNIDADMEDIDA", "PRODUCTOS", "PAIS", "DEPARTAMENTO", "CIUDAD", "ZONA", "DESCUENTOPRODUCTO",
                                 "VENTAS", "COMPRAS", "AJUSTE", "TRANFERENCIA", "GRUPO_ACCESO", "USUARIO", "SISTEMAS", "MODULOS", "MODULOGRUPO"}
            Ejecutar("DELETE FROM " & t & " WHERE CODEMPRESA = @p0", k)
        Next
        For Each t As String In {"AUDITORIAMOVIMIENTOS.EMPRESA", "DESCUENTOCLIENTEPRODUCTO.CODCLIENTE", "VENTASDETALLE.CODVENTA",
                                 "COMPRASDETALLE.CODCOMPRA", "AJUSTEDETALLE.CODAJUSTE", "TRANSFERENCIASDETALLE.CODTRANSFERENCIA"}
            ' Split on "." gives the table name and the key column. Only the two codes go in as
            ' parameters.
            Ejecutar("DELETE FROM " & t.Split("."c)(0) & " WHERE " & t.Split("."c)(1) & " IN (@p0, @p1)", k, k + 1)
        Next
    End Sub

    ''' <summary>Inserta una fila: tabla, luego columna y valor alternados.</summary>
    Private Shared Sub Fila(ByVal tabla As String, ByVal ParamArray columnasYValores() As Object)
        ' Values go in as parameters, while table and column names are joined into the SQL text.
        ' That is why reserved names such as SELECT are passed already bracketed.
        Dim columnas As New List(Of String), marcas As New List(Of String), valores As New List(Of Object)
        ' Arguments must come in complete column/value pairs. With an odd count, the last i + 1
        ' indexes past the array and throws IndexOutOfRangeException.
        For i As Integer = 0 To columnasYValores.Length - 1 Step 2
            columnas.Add(CStr(columnasYValores(i)))
            ' The marker number is taken from valores.Count before the value is added. Markers
            ' therefore run @p0, @p1 and so on, in the same order as the values handed to
            ' Ejecutar.
            marcas.Add("@p" & valores.Count)
            valores.Add(columnasYValores(i + 1))
        Next
        Ejecutar("INSERT INTO " & tabla & " (" & String.Join(", ", columnas) & ") VALUES (" & String.Join(", ", marcas) & ")", valores.ToArray())
    End Sub

    ''' <summary>
    ''' Corre el informe cerrando las cajas de mensaje que abra (así muestra Informes sus errores);
    ''' falla si no abrió tantas como avisos (ninguna, si no se dice).
    ''' </summary>
    Private Shared Function SinAvisos(ByVal llamada As Func(Of DataSet), Optional ByVal avisos As Integer = 0) As DataSet
        ' Collects the text of every message box closed while the report runs.
        Dim textos As New List(Of String)
        ' A Windows Forms timer ticks on the UI thread. MessageBox.Show runs a modal message loop,
        ' so ticks keep arriving while a box is open; the handler can close the box and let the
        ' report call return.
        Dim reloj As New Timer With {.Interval = 200}
        AddHandler reloj.Tick,
            Sub()
                ' OpenForms is copied with ToList because closing a form removes it from that
                ' collection during the loop.
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                    ' The message box is recognised by its type name, and its text is read through
                    ' reflection from the non-public instance field msgbox_text.
                    If f.GetType.Name = "MessageBoxForm" Then
                        textos.Add(CStr(f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                        f.Close()
                    End If
                Next
            End Sub
        reloj.Start()
        Try
            Dim ds As DataSet = llamada()
            ' The count is checked only after the call returns. With the default of 0, any message
            ' box fails the test.
            Assert.Equal(avisos, textos.Count)
            Return ds
        Finally
            ' Stopped in Finally, so a throwing report or a failed assertion does not leave the
            ' timer closing forms in later tests.
            reloj.Stop()
        End Try
    End Function

    ''' <summary>Sucursal, moneda, comprobante, cliente, proveedor, vendedor, IVA, unidad y los productos k y k + 1 de la empresa.</summary>
    Private Sub Maestros()
        ' Every master row uses k as both its code and its company, so later rows can point at
        ' them with k. CODZONA k links to the zone that only the branch listing test inserts.
        Fila("SUCURSAL", "CODSUCURSAL", k, "NUMSUCURSAL", "1", "DESSUCURSAL", "CASA MATRIZ", "DIRECCION", "RUTA 2", "TELEFONO", "021 600", "CODZONA", k, "CODEMPRESA", k)
        Fila("MONEDA", "CODMONEDA", k, "NUMMONEDA", "GS", "DESMONEDA", "GUARANIES", "DECIMALES", 0, "CODESTANDAR", "PYG", "CODEMPRESA", k)
        Fila("TIPOCOMPROBANTE", "CODCOMPROBANTE", k, "NUMTIPOCOMPRO", "FC", "DESCOMPROBANTE", "FACTURA CONTADO", "CODEMPRESA", k)
        Fila("CLIENTES", "CODCLIENTE", k, "NUMCLIENTE", "10", "NOMBRE", "JUAN", "APELLIDO", "PEREZ", "RUC", "", "NUMCEDULA", "1234567", "CODZONA", k, "CODEMPRESA", k)
        Fila("PROVEEDOR", "CODPROVEEDOR", k, "NUMPROVEEDOR", "20", "NOMBRE", "SA", "APELLIDO", "ACEROS", "RUC", "80012345-6", "CODEMPRESA", k)
        Fila("VENDEDOR", "CODVENDEDOR", k, "NUMVENDEDOR", "5", "DESVENDEDOR", "MARTA", "CODEMPRESA", k)
        ' IVA rate 10 with coefficient 11: a tax-inclusive amount divided by 11 gives its 10% tax,
        ' as in 100000 / 11 ≈ 9091 in the factura test.
        Fila("IVA", "CODIVA", k, "NUMIVA", "10", "DESIVA", "IVA 10%", "PORCENTAJEIVA", 10, "COHEFICIENTE", 11, "CODEMPRESA", k)
        Fila("UNIDADMEDIDA", "CODMEDIDA", k, "NUMMEDIDA", "UN", "DESMEDIDA", "UNIDAD", "CODEMPRESA", k)
        ' Two products: k (barcode 7840001, YERBA) and k + 1 (7840002, AZUCAR), both using the
        ' IVA, unit and currency rows above.
        Fila("PRODUCTOS", "CODPRODUCTO", k, "CODIGOBARRA", "7840001", "DESPRODUCTO", "YERBA", "CODIVA", k, "CODMEDIDA", k, "CODMONEDA", k, "CODEMPRESA", k)
        Fila("PRODUCTOS", "CODPRODUCTO", k + 1, "CODIGOBARRA", "7840002", "DESPRODUCTO", "AZUCAR", "CODIVA", k, "CODMEDIDA", k, "CODMONEDA", k, "CODEMPRESA", k)
    End Sub

    <Fact>
    Public Sub AuditoriaDeMovimientosPorUsuarioTomaLaCondicionDelFormulario()
        ' ANA appears twice and BETO once, so the ANA-ANA range should yield 2 rows and an open
        ' range 3.
        For Each usuario As String In {"ANA", "ANA", "BETO"}
            Fila("AUDITORIAMOVIMIENTOS", "CODIGO", k, "EMPRESA", k, "MOVIMIENTO", "Ventas", "SUCURSAL", "CASA MATRIZ", "COMPROBANTE", "FACTURA",
                 "NUMERO", "001-001-0000001", "MONEDA", "GUARANIES", "IMPORTE", "150000", "DETALLE", "1 línea", "USUARIO", usuario, "NIVEL", "OPERADOR",
                 "INSERTAR", 1, "MODIFICAR", 0, "ELIMINAR", 0, "FECHA", dia.AddHours(10.5))
        Next

        ' La condición como la arma MovimientosActPorUsuarioCtaCble para el rango de usuarios ANA-ANA.
        Dim ds As DataSet = SinAvisos(Function() informe.infMovimientosActPorUsuarioCtaCble("ANA", "ANA", "", "", "AND A.USUARIO >= 'ANA' AND A.USUARIO <= 'ANA' ", 1))
        ' Only the two ANA rows satisfy the condition text passed in.
        Assert.Equal(2, ds.Tables("Detalle").Rows.Count)
        Dim d As DataRow = ds.Tables("Detalle").Rows(0)
        Assert.Equal("ANA", d("Campo3"))
        ' FECHA was stored as dia plus 10.5 hours and comes back split into the date 15/03/2024
        ' and the time 10:30:00.
        Assert.Equal("15/03/2024", d("Campo5"))
        Assert.Equal("10:30:00", d("Campo6"))
        ' INSERTAR = 1 is reported as "Registro creado".
        Assert.Equal("Registro creado", d("Campo8"))
        ' The header takes the company name set on informe in the constructor.
        Assert.Equal("EMPRESA INFORMES", ds.Tables("Cabecera").Rows(0)("Campo1"))
        Assert.Equal(1D, CDec(ds.Tables("Cabecera").Rows(0)("Numero1")))

        ' With empty bounds and an empty condition, all three rows of this company come back.
        Assert.Equal(3, SinAvisos(Function() informe.infMovimientosActPorUsuarioCtaCble("", "", "", "", "", 0)).Tables("Detalle").Rows.Count)
    End Sub

    <Fact>
    Public Sub GruposDeAccesoListanSusUsuariosYPermisos()
        ' Group level 3, which the group list is expected to show as OPERADOR.
        Fila("GRUPO_ACCESO", "CODIGO_GRUPO", k, "NUMGRUPO", "G1", "DESCRIPCION", "CAJEROS", "NIVELGRUPO", 3, "FECGRA", dia, "CODEMPRESA", k)
        ' CAJERA belongs to group k and is the one user the group list must show.
        Fila("USUARIO", "CODUSUARIO", k, "DESUSUARIO", "CAJERA", "NIVELCUENTA", 3, "CODIGO_GRUPO", k, "CODEMPRESA", k)
        Fila("SISTEMAS", "CODSISTEMAS", k, "NUMSISTEMAS", "S1", "DESSISTEMAS", "VENTAS", "CODEMPRESA", k)
        Fila("MODULOS", "CODMODULO", k, "CODSISTEMAS", k, "DESMODULO", "FACTURACION", "CODEMPRESA", k)
        ' Permission flags, with reserved words bracketed. The permissions report is expected to
        ' show 1 as "Si" and 0 as "No".
        Fila("MODULOGRUPO", "CODIGO_GRUPO", k, "CODMODULO", k, "[SELECT]", 1, "[INSERT]", 0, "[UPDATE]", 1, "[DELETE]", 0, "[PRINT]", 1,
             "VENCIDAS", 0, "LIMITECREDITO", 0, "[DESC]", 0, "ANULAR", 1, "CODEMPRESA", k)

        ' Como lo llama GruposAcceso: empresa y sucursal de la sesión, sin rango.
        Dim ds As DataSet = SinAvisos(Function() informe.infGrupoUsuarios(k, "EMPRESA INFORMES", 1, "CASA MATRIZ", "", "", 0))
        ' Single fails unless exactly one group/user row comes back.
        Dim d As DataRow = ds.Tables("Detalle").Rows.Cast(Of DataRow).Single()
        Assert.Equal({"G1", "CAJEROS", "OPERADOR", "15/03/2024", "CAJERA"}, {d("Campo1"), d("Campo2"), d("Campo3"), d("Campo4"), d("Campo5")})
        Assert.Equal("CASA MATRIZ", ds.Tables("Cabecera").Rows(0)("Campo2"))

        ' Range on group description CAJEROS, with the condition text built from the same bounds.
        ds = SinAvisos(Function() informe.infRangoPermisosGrupo("", "", "CAJEROS", "CAJEROS", "AND U.DESCRIPCION >= 'CAJEROS' AND U.DESCRIPCION <= 'CAJEROS' ", 1))
        d = ds.Tables("Detalle").Rows.Cast(Of DataRow).Single()
        Assert.Equal({"S1", "VENTAS", "FACTURACION", "CAJEROS"}, {d("Campo1"), d("Campo2"), d("Campo3"), d("Campo4")})
        ' The flags SELECT 1, INSERT 0, UPDATE 1, DELETE 0, PRINT 1 and ANULAR 1 surface as these
        ' Si/No texts.
        Assert.Equal({"No", "Si", "No", "Si", "Si", "Si"}, {d("Campo5"), d("Campo6"), d("Campo7"), d("Campo8"), d("Campo9"), d("Campo13")})
        ' Only system S1 exists, so a lower bound of S2 leaves the detail empty without any
        ' message box.
        Assert.Equal(0, SinAvisos(Function() informe.infRangoPermisosGrupo("S2", "", "", "", "AND S.NUMSISTEMAS >= 'S2'", 0)).Tables("Detalle").Rows.Count)
    End Sub

    <Fact>
    Public Sub ListadosDeSucursalesYDescuentosDeClientes()
        ' Masters come first, because the branch's CODZONA k links to the zone chain below.
        Maestros()
        Fila("PAIS", "CODPAIS", k, "NUMPAIS", "1", "DESPAIS", "PARAGUAY", "CODEMPRESA", k)
        Fila("DEPARTAMENTO", "CODDEPARTAMENTO", k, "CODPAIS", k, "NUMDEPARTAMENTO", "11", "DESDEPARTAMENTO", "CENTRAL", "CODEMPRESA", k)
        Fila("CIUDAD", "CODCIUDAD", k, "CODDEPARTAMENTO", k, "NUMCIUDAD", "3", "DESCIUDAD", "LUQUE", "CODEMPRESA", k)
        ' The chain runs zone k → city k → department k → country k, and the listing joins it into
        ' one text.
        Fila("ZONA", "CODZONA", k, "CODCIUDAD", k, "NUMZONA", "1", "DESZONA", "ZONA NORTE", "CODEMPRESA", k)
        ' infSucursal lists the one branch of company k, which Single confirms.
        Dim d As DataRow = SinAvisos(Function() informe.infSucursal(1)).Tables("Detalle").Rows.Cast(Of DataRow).Single()
        ' Campo5 orders the chain as zone / country / department / city.
        Assert.Equal({"1", "CASA MATRIZ", "RUTA 2", "021 600", "ZONA NORTE / PARAGUAY / CENTRAL / LUQUE"},
                     {d("Campo1"), d("Campo2"), d("Campo3"), d("Campo4"), d("Campo5")})

        ' Sin orden del llamador el listado sale por cliente y producto.
        Fila("DESCUENTOPRODUCTO", "CODDESCUENTO", k, "NUMDESCUENTO", "D5", "PORCENTAJEDESCUENTO", 5, "CODEMPRESA", k)
        ' The row for product k + 1 goes in first, so the order checked below comes from the
        ' report, not from insertion.
        Fila("DESCUENTOCLIENTEPRODUCTO", "CODCLIENTE", k, "CODPRODUCTO", k + 1, "CODDESCUENTO", k)
        Fila("DESCUENTOCLIENTEPRODUCTO", "CODCLIENTE", k, "CODPRODUCTO", k, "CODDESCUENTO", k)
        Dim filas As DataRowCollection = SinAvisos(Function() informe.infDescuentoClienteProducto("")).Tables("Detalle").Rows
        ' Campo2 shows the client as APELLIDO NOMBRE.
        Assert.Equal({"7840001", "7840002"}, {filas(0)("Campo3"), filas(1)("Campo3")})
        Assert.Equal({"PEREZ JUAN", "YERBA", "D5"}, {filas(0)("Campo2"), filas(0)("Campo4"), filas(0)("Campo5")})
        ' The 5% discount percentage arrives in Numero1.
        Assert.Equal(5D, CDec(filas(0)("Numero1")))
    End Sub

    <Fact>
    Public Sub MovimientoDeVentasSinAnuladasYEnLaMonedaDelInforme()
        Maestros()
        ' Sale k gets ESTADO 0 and number ...0000001; sale k + 1 gets ESTADO 1 and number
        ' ...0000002. Only the first is expected back.
        For Each v As Long In {k, k + 1}
            Fila("VENTAS", "CODVENTA", v, "NUMVENTA", "001-001-000000" & (v - k + 1), "FECHAVENTA", dia, "ESTADO", v - k, "COTIZACION1", 1,
                 "CODCLIENTE", k, "CODMONEDA", k, "CODCOMPROBANTE", k, "CODSUCURSAL", k, "CODVENDEDOR", k, "CODEMPRESA", k)
            ' Each sale has one line: 2 units at gross 40000, with a 10% discount and net 36500.
            Fila("VENTASDETALLE", "CODVENTA", v, "LINEANUMERO", 1, "CODPRODUCTO", k, "CANTIDADVENTA", 2, "PRECIOVENTABRUTO", 40000,
                 "PRECIOVENTANETO", 36500, "[DESC]", 10, "IVA", 10)
        Next

        ' Informe en dólares a 7.300 guaraníes (la cotización llega escrita como en pantalla).
        Dim ds As DataSet = SinAvisos(Function() informe.InfMovimientoVenta(k + 5, "DOLARES", "7.300", 2, "", "", "", "", "", "", "", "", "", "", "", "",
                                                                             "", "", "", "", "01/03/2024", "31/03/2024", "", 1))
        ' Single confirms that sale k + 1, with ESTADO 1, is left out.
        Dim d As DataRow = ds.Tables("Detalle").Rows.Cast(Of DataRow).Single()
        Assert.Equal({"001-001-0000001", "15/03/2024", "PEREZ JUAN", "MARTA", "YERBA"}, {d("Campo4"), d("Campo2"), d("Campo5"), d("Campo7"), d("Campo6")})
        ' Net line total: 2 × 36500 = 73000.
        Assert.Equal(73000D, CDec(d("Numero4")))
        ' Discount: 10% of 2 × 40000 = 8000.
        Assert.Equal(8000D, CDec(d("Numero5")))
        ' Total converted at the report's rate: 73000 / 7300 = 10.
        Assert.Equal(10D, CDec(d("Numero6")))
        ' The rate text "7.300" reaches the header as 7300.
        Assert.Equal(7300D, CDec(ds.Tables("Cabecera").Rows(0)("Numero2")))

        ' En la moneda de la venta el total queda como está.
        d = SinAvisos(Function() informe.InfMovimientoVenta(k, "GUARANIES", "1", 0, "", "", "", "", "", "", "", "", "", "", "", "",
                                                            "", "", "", "", "", "", "AND V.CODSUCURSAL = " & k, 1)).Tables("Detalle").Rows(0)
        ' With rate 1 the total stays 73000. This call filters by a branch condition instead of
        ' dates.
        Assert.Equal(73000D, CDec(d("Numero6")))
    End Sub

    <Fact>
    Public Sub MovimientoDeComprasConTotalBruto()
        Maestros()
        Fila("COMPRAS", "CODCOMPRA", k, "NUMCOMPRA", "4512", "FECHACOMPRA", dia, "COTIZACION1", 1, "TOTALEXENTA", 0, "TOTALGRAVADA", 130000, "TOTALIVA", 13000,
             "CODPROVEEDOR", k, "CODMONEDA", k, "CODCOMPROBANTE", k, "CODSUCURSAL", k, "CODEMPRESA", k)
        Fila("COMPRASDETALLE", "CODCOMPRA", k, "LINEANUMERO", 1, "CODPRODUCTO", k, "CANTIDADCOMPRA", 3, "COSTOBRUTO", 22000, "COSTOUNITARIO", 20000, "IVA", 10)
        Fila("COMPRASDETALLE", "CODCOMPRA", k, "LINEANUMERO", 2, "CODPRODUCTO", k + 1, "CANTIDADCOMPRA", 5, "COSTOBRUTO", 11000, "COSTOUNITARIO", 10000, "IVA", 10)

        Dim ds As DataSet = SinAvisos(Function() informe.InfMovimientoCompras(k, "GUARANIES", 1, 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "",
                                                                               "", "", "", "", "", "", "", 0, 0, 0, 1, 1))
        Dim filas As DataRowCollection = ds.Tables("Detalle").Rows
        Assert.Equal(2, filas.Count)
        ' Campo3 is the voucher code FC, and Campo5 is the supplier as APELLIDO NOMBRE.
        Assert.Equal({"CASA MATRIZ", "15/03/2024", "FC", "4512", "ACEROS SA", "7840001"}, {filas(0)("Campo1"), filas(0)("Campo2"), filas(0)("Campo3"), filas(0)("Campo4"), filas(0)("Campo5"), filas(0)("Campo7")})
        ' Numero7 is quantity times gross cost, not COSTOUNITARIO: 3 × 22000 = 66000 and 5 × 11000
        ' = 55000.
        Assert.Equal({66000D, 55000D}, {filas(0)("Numero7"), filas(1)("Numero7")})
        ' The header names the cost basis used, Bruto.
        Assert.Equal("Bruto", ds.Tables("Cabecera").Rows(0)("Campo2"))
    End Sub

    <Fact>
    Public Sub MovimientoDeAjustesDeStock()
        Maestros()
        ' TIPOAJUSTE 0, which the report marks (-).
        Fila("AJUSTE", "CODAJUSTE", k, "NUMAJUSTE", "7", "FECHAAJUSTE", dia, "TIPOAJUSTE", 0, "COTIZACION1", 1, "CODMONEDA", k, "CODCOMPROBANTE", k,
             "CODSUCURSAL", k, "CODEMPRESA", k)
        Fila("AJUSTEDETALLE", "CODAJUSTE", k, "LINEANUMERO", 1, "CODPRODUCTO", k, "CANTIDADAJUSTE", 4, "COSTOULTIMO", 12500)

        ' Single: one detail row for the one adjustment line.
        Dim d As DataRow = SinAvisos(Function() informe.InfMovimientoAjustes(k, "GUARANIES", "1", 0, "", "", "", "", "", "", "", "", "", "", "", 1)).Tables("Detalle").Rows.Cast(Of DataRow).Single()
        ' Campo1 is the branch number, Campo4 the adjustment number and Campo10 the sign.
        Assert.Equal({"1", "7840001", "7", "(-)", "15/03/2024"}, {d("Campo1"), d("Campo7"), d("Campo4"), d("Campo10"), d("Campo2")})
        ' 4 units × last cost 12500 = 50000, expected in both Numero7 and Numero8.
        Assert.Equal(50000D, CDec(d("Numero7")))
        Assert.Equal(50000D, CDec(d("Numero8")))
    End Sub

    <Fact>
    Public Sub ImpresosDeTransferenciaYEtiquetas()
        Maestros()
        ' Destination branch k + 1, inserted without address or zone.
        Fila("SUCURSAL", "CODSUCURSAL", k + 1, "NUMSUCURSAL", "2", "DESSUCURSAL", "DEPOSITO", "CODEMPRESA", k)
        Fila("TRANFERENCIA", "CODTRANSFERENCIA", k, "NUMTRANSFERENCIA", "31", "FECHATRANSFERENCIA", dia, "CODSUCURSAL", k, "SUCURSALDESTINO", k + 1,
             "CODCOMPROBANTE", k, "OBSERVACION", "REPOSICION", "CODEMPRESA", k)
        Fila("TRANSFERENCIASDETALLE", "CODTRANSFERENCIA", k, "LINEANUMERO", 1, "CODPRODUCTO", k, "CANTIDADTRANFERENCIA", 6, "COSTOULTIMO", 12500)
        Fila("TRANSFERENCIASDETALLE", "CODTRANSFERENCIA", k, "LINEANUMERO", 2, "CODPRODUCTO", k + 1, "CANTIDADTRANFERENCIA", 2, "COSTOULTIMO", 8000)

        Dim ds As DataSet = SinAvisos(Function() informe.ImpTransferencia(k, 0))
        ' Detail lines keep line order: YERBA, then AZUCAR.
        Assert.Equal({"YERBA", "AZUCAR"}, ds.Tables("Detalle").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Campo9"))))
        ' First line: 6 units × 12500 = 75000.
        Assert.Equal(75000D, CDec(ds.Tables("Detalle").Rows(0)("Numero5")))
        Dim c As DataRow = ds.Tables("Cabecera").Rows(0)
        Assert.Equal({"CASA MATRIZ", "DEPOSITO", "15/03/2024", "REPOSICION"}, {c("Campo4"), c("Campo5"), c("Campo3"), c("Campo2")})
        ' Transfer number 31 comes back as a number in Numero7.
        Assert.Equal(31D, CDec(c("Numero7")))
        ' La nota de remisión que no puede leer el depósito sin dirección muestra el error y sale vacía.
        Assert.Equal(0, SinAvisos(Function() informe.ImpNotaRemisión(k, 0, 0, 0, 0), 1).Tables("Detalle").Rows.Count)

        ' Una etiqueta con su código de barras por unidad.
        Dim productos As New DataTable
        ' Columns added without a type default to String.
        For Each columna As String In {"CODIGO", "DESCRIPCION", "CANTIDAD", "Precio"}
            productos.Columns.Add(columna)
        Next
        productos.Rows.Add("7840001", "YERBA", "3", "15000")
        Dim etiquetas As DataTable = SinAvisos(Function() informe.ImpEtiqueta(productos, "021 600")).Tables("Detalle")
        ' CANTIDAD 3 yields three label rows.
        Assert.Equal(3, etiquetas.Rows.Count)
        ' Campo6 joins code and price as "code - Prec price", Campo7 is the phone passed in, and
        ' Campo4 must equal bar128 of the code.
        Assert.Equal({"YERBA", "7840001 - Prec 15000", "021 600", informe.bar128("7840001")},
                     {etiquetas.Rows(2)("Campo1"), etiquetas.Rows(2)("Campo6"), etiquetas.Rows(2)("Campo7"), etiquetas.Rows(2)("Campo4")})
    End Sub

    <Fact>
    Public Sub TicketDeVentaDeUnClienteSinRuc()
        Maestros()
        ' Sets CODLINEA on both products of company k; the single parameter @p0 serves as both
        ' value and filter.
        Ejecutar("UPDATE PRODUCTOS SET CODLINEA = @p0 WHERE CODEMPRESA = @p0", k)
        Fila("CLIENTES", "CODCLIENTE", k + 1, "NUMCLIENTE", "11", "NOMBRE", "ANA", "APELLIDO", "GOMEZ", "CODZONA", k, "CODEMPRESA", k)
        Fila("VENTAS", "CODVENTA", k, "NUMVENTATIMBRADO", "001-001-0000011", "FECHAVENTA", dia, "TOTALDESCUENTO", 0,
             "CODCLIENTE", k + 1, "CODSUCURSAL", k, "CODEMPRESA", k)
        Fila("VENTASDETALLE", "CODVENTA", k, "LINEANUMERO", 1, "CODPRODUCTO", k, "CANTIDADVENTA", 2, "PRECIOVENTABRUTO", 15000, "IVA", 10)
        ' Sin RUC ni cédula el ticket se arma igual; la impresora no está, así que no se imprime.
        SinAvisos(Function()
                      ' Passes only if no message box appears. Nothing is returned because
                      ' SinAvisos takes a function returning a DataSet.
                      informe.ImprimirTicket("TICKET", k, k, 50000, "CAJA", 0, 0, 0, 0, 0)
                      Return Nothing
                  End Function)
    End Sub

    <Fact>
    Public Sub FacturaOficioConSusTotalesIvaYMontoEnLetras()
        Maestros()
        Fila("VENTAS", "CODVENTA", k, "NUMVENTA", "001-001-0000009", "FECHAVENTA", dia, "MODALIDADPAGO", 0, "TIPOVENTA", 1, "COTIZACION1", 1,
             "PORCENTAJEDESCUENTO", 0, "TOTALEXENTA", 0, "TOTALGRAVADA", 121000, "TOTALIVA", 10091, "TOTALDESCUENTO", 0, "ESTADO", 0,
             "CODCLIENTE", k, "CODMONEDA", k, "CODCOMPROBANTE", k, "CODSUCURSAL", k, "CODVENDEDOR", k, "CODEMPRESA", k)
        Fila("VENTASDETALLE", "CODVENTA", k, "LINEANUMERO", 1, "CODPRODUCTO", k, "CANTIDADVENTA", 2, "PRECIOVENTABRUTO", 50000, "[DESC]", 0, "IVA", 10)
        Fila("VENTASDETALLE", "CODVENTA", k, "LINEANUMERO", 2, "CODPRODUCTO", k + 1, "CANTIDADVENTA", 1, "PRECIOVENTABRUTO", 21000, "[DESC]", 0, "IVA", 5)

        ' The text PRESUPUESTO 12 reappears in the footer's Campo10.
        Dim filas As List(Of DataRow) = SinAvisos(Function() informe.ImpFacturaOficio(k, 0, "PRESUPUESTO 12", True)).Tables("Detalle").Rows.Cast(Of DataRow).ToList()
        ' Dos copias de 16 filas: las 2 líneas, 13 en blanco y el pie.
        Assert.Equal(32, filas.Count)
        Dim linea As DataRow = filas(0)
        ' Campo1 is the copy number, Campo5 the date in words, Campo6 the client as APELLIDO
        ' NOMBRE and Campo7 the cédula.
        Assert.Equal({"1", "001-001-0000009", "XXX", "15 DE MARZO DE 2024", "PEREZ JUAN", "1234567", "YERBA"},
                     {linea("Campo1"), linea("Campo2"), linea("Campo3"), linea("Campo5"), linea("Campo6"), linea("Campo7"), linea("Campo8")})
        Assert.Equal({0D, 100000D}, {linea("Numero4"), linea("Numero5")})
        ' Index 15 is the 16th row, the footer of the first copy.
        Dim pie As DataRow = filas(15)
        Assert.Equal("PIE", pie("Campo8"))
        ' Footer: 5% base 21000, 10% base 100000, total 121000, IVA 21000 / 21 = 1000, IVA 100000
        ' / 11 = 9090.9 rounded to 9091, and total IVA 10091.
        Assert.Equal({21000D, 100000D, 121000D, 1000D, 9091D, 10091D}, {pie("Numero7"), pie("Numero8"), pie("Numero9"), pie("Numero10"), pie("Numero11"), pie("Numero12")})
        ' The amount in words is prefixed with the currency name.
        Assert.Equal("GUARANIES " & Funcion.Funcion.NumeroaLetras(121000), pie("Campo9"))
        Assert.Equal("PRESUPUESTO 12", pie("Campo10"))
        ' Row 16 opens the second copy, numbered 2.
        Assert.Equal("2", filas(16)("Campo1"))
    End Sub

    <Fact>
    Public Sub FacturaAutoimpresorConElIvaDeCadaLinea()
        Maestros()
        ' The sale carries a time of 10:30, so the header can show both date and time.
        Fila("VENTAS", "CODVENTA", k, "NUMVENTA", "0010010000007", "FECHAVENTA", dia.AddHours(10.5), "MODALIDADPAGO", 0, "COTIZACION1", 1, "TOTALEXENTA", 0,
             "TOTALGRAVADA", 130000, "TOTALIVA", 11000, "TOTALDESCUENTO", 0, "CODCLIENTE", k, "CODMONEDA", k, "CODSUCURSAL", 1, "CODEMPRESA", k)
        Fila("VENTASDETALLE", "CODVENTA", k, "LINEANUMERO", 1, "CODPRODUCTO", k, "CANTIDADVENTA", 2, "PRECIOVENTABRUTO", 55000, "PRECIOVENTANETO", 55000, "IVA", 10)
        Fila("VENTASDETALLE", "CODVENTA", k, "LINEANUMERO", 2, "CODPRODUCTO", k + 1, "CANTIDADVENTA", 1, "PRECIOVENTABRUTO", 21000, "PRECIOVENTANETO", 21000, "IVA", 5)
        Fila("VENTASDETALLE", "CODVENTA", k, "LINEANUMERO", 3, "CODPRODUCTO", k, "CANTIDADVENTA", 1, "PRECIOVENTABRUTO", 10000, "PRECIOVENTANETO", 9000, "[DESC]", 10, "IVA", 0)
        ' La sucursal cabe en un Short, y la cabecera electrónica toma el tipo de transacción 1.
        Fila("TIPOTRANSACCION", "CODTIPOTRANSACCION", 1, "DESTIPOTRANSACCION", "Venta de mercadería")
        ' TIPOTRANSACCION is not keyed by company, so Dispose does not clear it; the Finally below
        ' removes code 1.
        Try
            Dim factura As DataSet = SinAvisos(Function() informe.ImpfacturaautoimpresorDE2(k, 0, "", True, 1))
            Dim filas As DataRowCollection = factura.Tables("Detalle").Rows
            ' Las 3 líneas, 6 en blanco y los totales.
            Assert.Equal(10, filas.Count)
            ' Campo4 holds each line's barcode.
            Assert.Equal({"7840001", "7840002"}, {filas(0)("Campo4"), filas(1)("Campo4")})
            Assert.Equal({110000D, 21000D}, {CDec(filas(0)("Numero6")), CDec(filas(1)("Numero4"))})
            ' El precio neto descuenta el importe del descuento por unidad, no su porcentaje.
            Assert.Equal(9000D, CDec(filas(2)("Numero8")))
            ' Totals row: IVA 5% is 21000 / 21 = 1000 and IVA 10% is 110000 / 11 = 10000.
            Assert.Equal({1000D, 10000D}, {CDec(filas(9)("Numero16")), CDec(filas(9)("Numero17"))})
            ' La fecha y hora de emisión de la venta, en las dos formas de la factura.
            Dim emision As String = "15 DE MARZO DE 2024   " & dia.AddHours(10.5).ToLongTimeString
            ' ToLongTimeString follows the current culture, so the expected text is built the same
            ' way in this process.
            Assert.Equal(emision, factura.Tables("Cabecera").Rows(0)("Campo1"))
            ' The Async variant, given the same sale, must produce the same header text.
            Assert.Equal(emision, SinAvisos(Function() informe.ImpfacturaautoimpresorDEAsync(k, 0, "", True, 1, "", "")).Tables("Cabecera").Rows(0)("Campo1"))
        Finally
            ' Removes the transaction-type row inserted above.
            Ejecutar("DELETE FROM TIPOTRANSACCION WHERE CODTIPOTRANSACCION = 1")
        End Try
    End Sub

End Class
