Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports BD.BD
Imports System.Drawing.Printing
Imports Funcion.Funcion


Partial Public Class Informes

#Region "Informes de ventas"  
#Region "Ranking ventas por cliente"
    ''' <summary>
    ''' Builds the ranking report data: the Detalle table gets one row per client, holding name,
    ''' quantity, net amount and gross amount. The Cabecera table gets one row with the company, the
    ''' filter labels, the ranking caption and the gross total. The desde/hasta and PRODUCTO
    ''' arguments only fill header text. The rows are actually filtered by the SQL fragment in
    ''' condiciones. Returns the shared ds, which is emptied if an error occurs.
    ''' </summary>
    Public Function infRankingVentaCliente(ByVal desdeSucursal As String, ByVal hastaSucursal As String, ByVal desdeFamilia As String, ByVal hastaFamilia As String, ByVal desdeLinea As String, ByVal hastaLinea As String, ByVal desdeRubro As String, ByVal hastaRubro As String, ByVal desdeProducto As String, ByVal hastaProducto As String, ByVal desdeFecha As String, ByVal hastaFecha As String, ByVal codMoneda As Long, ByVal moneda As String, ByVal canDecimales As Integer, ByVal cotizacion As Decimal, ByVal cantidad As Integer, ByVal orden As String, ByVal PRODUCTO1 As String, ByVal PRODUCTO2 As String, ByVal PRODUCTO3 As String, ByVal condiciones As String) As DataSet
        ' ds is a member that is not declared here, so clearing it drops rows left from an earlier
        ' report before the schema is read again.
        ds.Clear()
        Dim totalImporte As Decimal
        sql = ""

        ' Groups by client code and takes MAX of the name because the name is not in the GROUP BY.
        ' Each line's price times quantity is multiplied by that sale's COTIZACION1 before
        ' summing. condiciones is spliced right after the company filter, so it must be empty or
        ' start with a conjunction such as " AND ...". Only sales with ESTADO = 0 are counted. TOP
        ' cantidad together with the gross-amount ordering picks the first or last clients.
        sql = " SELECT TOP " & cantidad & " MAX(RTRIM(CL.APELLIDO) + ' ' + RTRIM(CL.NOMBRE)) AS CLIENTE, " _
                                        & " SUM(VD.CANTIDADVENTA) AS CANTIDAD, " _
                                        & " SUM(VD.PRECIOVENTANETO * VD.CANTIDADVENTA * V.COTIZACION1) AS IMPORTENETO, " _
                                        & " SUM(VD.PRECIOVENTABRUTO * VD.CANTIDADVENTA * V.COTIZACION1) AS IMPORTEBRUTO " _
                                        & " FROM VENTAS V INNER JOIN SUCURSAL S ON V.CODSUCURSAL = S.CODSUCURSAL " _
                                        & " INNER JOIN VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA " _
                                        & " INNER JOIN PRODUCTOS P ON VD.CODPRODUCTO = P.CODPRODUCTO " _
                                        & " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " _
                                        & " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " _
                                        & " INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " _
                                        & " INNER JOIN CLIENTES CL ON CL.CODCLIENTE = V.CODCLIENTE " _
                                        & " WHERE V.CODEMPRESA = " & empCodigo _
                                        & condiciones _
                                        & " AND V.ESTADO = 0 " _
                                        & " GROUP BY CL.CODCLIENTE " _
                                        & " ORDER BY IMPORTEBRUTO " & orden
        Try
            Try
                ' The XML at direccion must provide the Detalle and Cabecera tables, because rows
                ' are created from them by name below.
                ds.ReadXml(direccion)
                ser.Abrir(sqlc)
                cmd.Connection = sqlc
                cmd.CommandText = sql
                dr = cmd.ExecuteReader()
                Try

                    While dr.Read()
                        row = ds.Tables("Detalle").NewRow

                        row("Campo1") = dr("CLIENTE")
                        row("Numero1") = dr("CANTIDAD")
                        ' Converts the summed amount into the requested currency by dividing by
                        ' cotizacion, then rounds. Example: IMPORTENETO 1000, cotizacion 5 and
                        ' canDecimales 2 give 200.00. A cotizacion of zero makes the division
                        ' fail, and the outer Catch then clears ds.
                        row("Numero2") = Math.Round(dr("IMPORTENETO") / cotizacion, canDecimales)
                        row("Numero3") = Math.Round(dr("IMPORTEBRUTO") / cotizacion, canDecimales)
                        ' The total is accumulated unrounded and rounded once at the end. It can
                        ' therefore differ from the sum of the rounded row values. For example,
                        ' three rows of 0.3333 show 0.33 each, but the total shows 1.00.
                        totalImporte += dr("IMPORTEBRUTO") / cotizacion
                        ds.Tables("Detalle").Rows.Add(row)

                    End While

                    ' Only one header row is added, after all detail rows have been read.
                    row = ds.Tables("Cabecera").NewRow
                    row("Campo1") = empDescripcion
                    row("Campo2") = PRODUCTO1
                    row("Campo3") = PRODUCTO2
                    row("Campo4") = PRODUCTO3
                    row("Campo5") = desdeSucursal
                    row("Campo6") = hastaSucursal
                    row("Campo7") = desdeFamilia
                    row("Campo8") = hastaFamilia
                    row("Campo9") = desdeLinea
                    row("Campo10") = hastaLinea
                    row("Campo11") = desdeRubro
                    row("Campo12") = hastaRubro
                    row("Campo13") = desdeProducto
                    row("Campo14") = hastaProducto
                    row("Campo15") = desdeFecha
                    row("Campo16") = hastaFecha
                    row("campo17") = moneda
                    ' Only the exact text "ASC" selects the "least sales" caption. Any other value
                    ' of orden gets the "most sales" caption.
                    If orden = "ASC" Then
                        row("campo18") = "Los " & cantidad.ToString & " con menos venta"
                    Else
                        row("campo18") = "Los " & cantidad.ToString & " con más venta"
                    End If

                    row("Numero1") = Math.Round(totalImporte, canDecimales)

                    ds.Tables("Cabecera").Rows.Add(row)
                    
                Catch ex As SqlException
                    MsgBox(ex.ToString)
                    ds.Clear()
                Finally
                    ser.Cerrar(sqlc)
                End Try

            Catch ex As Exception
                MsgBox(ex.ToString)
                ds.Clear()
            End Try
        Finally
            ' Closes the connection on every exit path, including when the inner Finally has
            ' already closed it.
            ser.Cerrar(sqlc)
        End Try

        Return ds

    End Function
#End Region


#Region "Impresion de factura de ventas en formato bonito"

    ''' <summary>
    ''' Prepares the invoice print data for one sale. The lines are repeated veces times, and each
    ''' copy is tagged in Campo1 with its copy number z. Each copy gets detail rows (when detalle is
    ''' True), an optional payment-method row, filler rows, an optional discount row and a PIE row
    ''' with the tax split and the total. Only one Cabecera row is written, and it carries the
    ''' decimal count.
    ''' </summary>
    Public Function ImpFacturaBonita(ByVal codventa As Long, ByVal candecimales As Integer, ByVal presupuestos As String, ByVal detalle As Boolean, ByVal veces As Integer) As DataSet
        ds.Clear()
        sql = ""
        ' Each result row is one sale line with all header, client, currency and seller columns
        ' repeated. Later code therefore reads header values from any row. ISNULL turns a missing
        ' RUC and product description into empty text. The lines come out in LINEANUMERO order.
        sql = "/*CABECERA*/ SELECT V.NUMVENTA AS NUMERO, V.NUMVENTATIMBRADO AS NUMVENTATIMBRADO, CONVERT(VARCHAR(10), V.FECHAVENTA, 103) AS FECHAVENTA, " _
                               & " V.MODALIDADPAGO AS MODALIDADPAGO, V.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA,  RTRIM(M.DESMONEDA) AS DESMONEDA, " _
                               & " V.COTIZACION1 AS COTIZACION, V.TIPOVENTA, V.PORCENTAJEDESCUENTO, V.TOTALEXENTA, V.TOTALGRAVADA, V.TOTALDESCUENTO, " _
                               & " V.TOTALIVA, I.COHEFICIENTE, RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, " _
                               & " RTRIM(CL.APELLIDO) + ' ' + RTRIM(CL.NOMBRE) AS CLIENTE, ISNULL(RTRIM(CL.RUC),'') AS RUC, RTRIM(CL.NUMCEDULA) AS NUMCEDULA, " _
                               & " RTRIM(CL.DIRECCION) AS DIRECCION, RTRIM(CL.DIRENVIO) AS LEY, RTRIM(V.DIRENVIO) AS OC, " _
                               & " RTRIM(CL.TELEFONO) AS TELEFONO , RTRIM(VEN.DESVENDEDOR) AS DESVENDEDOR, " _
                               & " RTRIM(VEN.NUMVENDEDOR) AS NUMVENDEDOR, CL.CLIENTEEXENTO, " _
                               & "/*DETALLE*/ VD.CANTIDADVENTA, ISNULL(VD.COSTOPROMEDIO,0) AS COSTOPROMEDIO, VD.COSTOULTIMO, VD.PRECIOVENTABRUTO, VD.PRECIOVENTANETO, VD.PRECIOVENTALISTA, VD.IVA, VD.[DESC], " _
                               & " VD.PORCENCOMI, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO " _
                               & " FROM VENTAS V INNER JOIN CLIENTES CL ON V.CODCLIENTE = CL.CODCLIENTE " _
                               & " INNER JOIN MONEDA M ON V.CODMONEDA = M.CODMONEDA " _
                               & " INNER JOIN SUCURSAL S ON V.CODSUCURSAL = S.CODSUCURSAL " _
                               & " INNER JOIN VENDEDOR VEN ON V.CODVENDEDOR = VEN.CODVENDEDOR " _
                               & " INNER JOIN VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA " _
                               & " INNER JOIN PRODUCTOS P ON VD.CODPRODUCTO = P.CODPRODUCTO " _
                               & " INNER JOIN IVA I ON P.CODIVA = I.CODIVA " _
                               & " INNER JOIN UNIDADMEDIDA U ON P.CODMEDIDA = U.CODMEDIDA " _
                               & " WHERE V.CODVENTA = " & codventa _
                               & " ORDER BY VD.LINEANUMERO"
        Try
            Dim index, fila As Integer
            Dim FC As String
            Dim dt As DataTable
            Dim fecha As Date
            Dim totalExenta, sumaExentas As Decimal
            Dim _descripcion As String
            Dim sumaIvaCinco, sumaIvaDiez, sumaGravadas As Decimal
            Dim ivaGrav, ivaDiez, sumaCinco, sumaDiez As Decimal
            Dim ivaCinco As Object
            Dim pordesc, totalexenta1, totalgravada1, totaliva1, totaldesc1, precioBrutoConDesc As Decimal
            Dim cantidad As Decimal
            Dim valorTipoVenta As Long
            Dim descripcion As String
            Dim exenta, cinco, diez As String
            Dim codigoFC As Long
            Dim formaCobroVarios As String
            Dim tf As Integer

            Try
                Dim z As Integer
                ds.ReadXml(direccion)
                ser.Abrir(sqlc)
                cmd.Connection = sqlc
                cmd.CommandText = sql

                ' The result is loaded into a DataTable rather than a reader because it is walked
                ' once per copy.
                dt = New DataTable("VENTA")
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                ' tf takes the sale's MODALIDADPAGO, but it is only assigned inside the detalle
                ' branch. When detalle is False it stays 0, so the payment-method lookup below
                ' still runs.
                tf = 0
                ' Every accumulator is reset at the start of a copy, so each copy's totals are
                ' computed independently from the same lines.
                For z = 1 To veces
                    ivaGrav = 0
                    ivaCinco = 0
                    ivaDiez = 0
                    sumaIvaCinco = 0
                    sumaIvaDiez = 0
                    totalExenta = 0
                    sumaExentas = 0
                    sumaGravadas = 0
                    sumaCinco = 0
                    sumaDiez = 0
                    If z = 1 Then
                        row = ds.Tables("Cabecera").NewRow
                        row("Numero1") = candecimales
                        ds.Tables("Cabecera").Rows.Add(row)
                    End If

                    For index = 0 To dt.Rows.Count - 1
                        If detalle = True Then
                            row = ds.Tables("Detalle").NewRow
                            row("Campo1") = z
                            row("Campo2") = dt.Rows(index)("NUMERO")
                            row("Campo4") = dt.Rows(index)("NUMVENTATIMBRADO")

                            ' Only the currency code "DL" prints the "Factor:" label with the
                            ' sale's exchange rate in Numero16. Other currencies leave the label
                            ' empty.
                            If dt.Rows(index)("NUMMONEDA") = "DL" Then
                                row("Campo17") = "Factor:  "
                                row("Numero16") = dt.Rows(index)("COTIZACION")
                            Else
                                row("Campo17") = ""
                            End If

                            tf = dt.Rows(index)("MODALIDADPAGO")
                            ' A payment mode of "0" marks the cash box, and any other value marks
                            ' the credit box. Campo2 and Campo3 act as the check marks, and Campo2
                            ' replaces the sale number stored just above.
                            If dt.Rows(index)("MODALIDADPAGO") = "0" Then
                                row("Campo18") = "CONTADO"
                                row("Campo2") = "X" ' contado
                                row("Campo3") = "" ' credito
                            Else
                                row("Campo18") = "CREDITO"
                                row("Campo2") = "" ' contado
                                row("Campo3") = "X" ' credito
                            End If
                            ' FECHAVENTA arrives as dd/mm/yyyy text (CONVERT style 103). VB
                            ' converts it to a Date using the current culture settings. The day is
                            ' printed without a leading zero.
                            fecha = dt.Rows(index)("FECHAVENTA")
                            'formato de fecha [06 DE MARZO DE 2015]
                            row("Campo5") = fecha.Day & " DE " & textomes(fecha.Month).ToUpper & " DE " & fecha.Year
                            row("Campo14") = dt.Rows(index)("DESVENDEDOR")
                            row("Campo6") = dt.Rows(index)("CLIENTE")
                            'para efecto de reporte si la direcion de envio es una direccion 
                            'se imprime la direccion de envio si 
                            'la direccion de envio esta vacia se imprime la direccion del cliente
                            If dt.Rows(index)("OC") = "" Then
                                row("Campo11") = dt.Rows(index)("DIRECCION")
                            Else
                                row("Campo11") = dt.Rows(index)("OC")
                            End If
                            row("Campo12") = dt.Rows(index)("TELEFONO")
                            ' When the RUC is empty, the identity number is printed in the same
                            ' column instead.
                            If dt.Rows(index)("RUC") = "" Then
                                row("Campo7") = dt.Rows(index)("NUMCEDULA")
                            Else
                                row("Campo7") = dt.Rows(index)("RUC")
                            End If
                            row("Campo15") = dt.Rows(index)("CODIGOBARRA")
                            row("Numero1") = dt.Rows(index)("CANTIDADVENTA")
                            row("Campo8") = dt.Rows(index)("DESPRODUCTO")
                            row("Numero2") = dt.Rows(index)("PRECIOVENTABRUTO")

                            precioBrutoConDesc = dt.Rows(index)("PRECIOVENTABRUTO")
                            cantidad = dt.Rows(index)("CANTIDADVENTA")
                            ' sumaGravadas adds the gross amount of every line, whatever its tax
                            ' rate. For example, 2 units at 5500 add 11000.
                            sumaGravadas += precioBrutoConDesc * cantidad

                            ' obtenemos el porcentaje de descuento
                            pordesc = dt.Rows(index)("DESC")
                            ' si el iva es exenta
                            If CDec(dt.Rows(index)("IVA")) = 0 Then
                                row("Numero3") = Math.Round(precioBrutoConDesc * cantidad, candecimales)
                                row("Numero4") = 0
                                row("Numero5") = 0

                                sumaExentas += precioBrutoConDesc * pordesc * cantidad / 100
                            Else
                                row("Numero3") = 0 'dejar exentas en cero
                                ' A rate of 5 fills column Numero4 and a rate of 10 fills column
                                ' Numero5. Any other nonzero rate adds no amounts and no totals.
                                ' The 10% base adds per-line rounded amounts, while the 5% base
                                ' adds unrounded ones. ivaCinco is an Object reset to 0, so its
                                ' addition is late-bound.
                                Select Case dt.Rows(index)("IVA")
                                    Case 5
                                        row("Numero4") = Math.Round(precioBrutoConDesc * cantidad, candecimales)
                                        row("Numero5") = 0  'siempre va en cero
                                        sumaIvaCinco += (precioBrutoConDesc * cantidad)

                                        ivaCinco += (precioBrutoConDesc * pordesc * cantidad / 100)
                                    Case 10
                                        row("Numero4") = 0
                                        row("Numero5") = Math.Round(precioBrutoConDesc * cantidad, candecimales)
                                        sumaIvaDiez += Math.Round(precioBrutoConDesc * cantidad, candecimales)
                                        ivaDiez += (precioBrutoConDesc * pordesc * cantidad / 100)

                                End Select
                            End If
                            ds.Tables("Detalle").Rows.Add(row)

                        Else
                            ' This branch performs the same accumulation as the detalle branch
                            ' without creating rows, so the totals match whether or not lines are
                            ' printed.
                            precioBrutoConDesc = dt.Rows(index)("PRECIOVENTABRUTO")
                            cantidad = dt.Rows(index)("CANTIDADVENTA")
                            sumaGravadas += precioBrutoConDesc * cantidad
                            ' obtenemos el porcentaje de descuento
                            pordesc = dt.Rows(index)("DESC")
                            If CDec(dt.Rows(index)("IVA")) = 0 Then
                                sumaExentas += precioBrutoConDesc * pordesc * cantidad / 100
                            Else
                                Select Case dt.Rows(index)("IVA")
                                    Case 5
                                        sumaIvaCinco += (precioBrutoConDesc * cantidad)
                                        ivaCinco += (precioBrutoConDesc * pordesc * cantidad / 100)
                                    Case 10
                                        sumaIvaDiez += Math.Round(precioBrutoConDesc * cantidad, candecimales)
                                        ivaDiez += (precioBrutoConDesc * pordesc * cantidad / 100)
                                End Select
                            End If
                        End If
                        ' pordesc is replaced by the sale-level discount percentage. The sale
                        ' totals and sale type are read from the last line, since every row
                        ' repeats them.
                        pordesc = dt.Rows(index)("PORCENTAJEDESCUENTO")
                        totalexenta1 = dt.Rows(index)("TOTALEXENTA")
                        totalgravada1 = dt.Rows(index)("TOTALGRAVADA")
                        totaliva1 = dt.Rows(index)("TOTALIVA")
                        totaldesc1 = dt.Rows(index)("TOTALDESCUENTO")
                        valorTipoVenta = Val(dt.Rows(index)("TIPOVENTA"))
                    Next
                    ' A sale type of 0 adds TOTALIVA to the gross sum before subtracting the
                    ' discount, and other types only subtract the discount. Example: lines of
                    ' 110000, TOTALIVA 10000, discount 0 and type 0 give 120000. Val turns
                    ' non-numeric text into 0.
                    If valorTipoVenta = 0 Then
                        sumaGravadas = sumaGravadas + totaliva1 - totaldesc1
                    Else
                        sumaGravadas = sumaGravadas - totaldesc1 ' sumamos las grabadas menos el descuento
                    End If
                    formaCobroVarios = ""
                    ' For cash sales, the income code of the collected invoice is looked up and
                    ' its payment forms are joined with single spaces. For example, forms A and B
                    ' become "A B". Credit sales leave the text empty.
                    If tf = 0 Then
                        FC = funcion.Validar_Tabla("CODINGRESO", "CAJAFACTURASCOBRADAS", "CODVENTA = " & codventa & " --", codventa, empCodigo)
                        Dim dtt As New DataTable
                        dtt = FormaCobro(FC)
                        For zx = 0 To dtt.Rows.Count - 1
                            If zx = 0 Then
                                formaCobroVarios = dtt.Rows(zx)("FORMA")
                            Else
                                formaCobroVarios = formaCobroVarios & " " & dtt.Rows(zx)("FORMA")

                            End If
                        Next

                    End If
                    ' The payment forms get their own detail row in Campo16, tagged with the copy
                    ' number.
                    If formaCobroVarios <> "" Then
                        row = ds.Tables("Detalle").NewRow
                        row("Campo1") = z
                        row("Campo16") = formaCobroVarios
                        ds.Tables("Detalle").Rows.Add(row)
                    End If
                    'Fin del primer recorrido
                    'Se llena las filas sin descripcion
                    If detalle = True Then
                        ' Counts blank rows so each copy fills a fixed number of rows. The limit
                        ' is 11 for cash or 16 otherwise, one less when a discount row follows,
                        ' minus the number of lines. Example: 4 lines, cash, no discount gives 7.
                        ' When the lines exceed the limit, the count is negative and the loop adds
                        ' nothing.
                        If totaldesc1 = 0 Then
                            If tf = 0 Then
                                fila = 11 - dt.Rows.Count
                            Else
                                fila = 16 - dt.Rows.Count

                            End If
                        Else
                            If tf = 0 Then
                                fila = 10 - dt.Rows.Count
                            Else
                                fila = 15 - dt.Rows.Count

                            End If

                        End If
                    Else
                        ' Without printed lines, the filler count is fixed at 12, or 10 when a
                        ' discount row is added.
                        If totaldesc1 = 0 Then
                            fila = 12
                        Else
                            fila = 10
                        End If
                    End If
                    Dim ley As String = dt.Rows(0)("LEY")
                    For index = 1 To fila
                        ' On the first filler row only, a client flagged exempt (value 1) with
                        ' non-empty LEY text gets that text printed. All other filler rows are
                        ' blank. An empty result set makes dt.Rows(0) fail, and the Catch clears
                        ' ds.
                        If dt.Rows(0)("CLIENTEEXENTO") = 1 And dt.Rows(0)("LEY") <> "" And index = 1 Then
                            row = ds.Tables("Detalle").NewRow
                            row("Campo1") = z
                            row("Campo8") = dt.Rows(0)("LEY")
                            ds.Tables("Detalle").Rows.Add(row)

                        Else
                            row = ds.Tables("Detalle").NewRow
                            row("Campo1") = z

                            row("Campo8") = ""
                            ds.Tables("Detalle").Rows.Add(row)
                        End If
                    Next

                    ' ver si hay descuento
                    If totaldesc1 <> 0 Then
                        row = ds.Tables("Detalle").NewRow
                        row("Campo1") = z
                        ' With a sale-level percentage, each column's discount is taken from its
                        ' total. For example, TOTALEXENTA 50000 at 10% gives 5000. Without a
                        ' percentage, the per-line discount sums collected above are used instead.
                        If pordesc > 0 Then
                            row("Campo8") = "DESC. " & Math.Round(pordesc, candecimales).ToString & " %"
                            totalExenta = Math.Round(totalexenta1 * pordesc / 100, candecimales)
                            If sumaIvaCinco > 0 Then
                                sumaCinco = Math.Round(sumaIvaCinco * pordesc / 100, candecimales)
                            End If
                            If sumaIvaDiez > 0 Then
                                sumaDiez = Math.Round(sumaIvaDiez * pordesc / 100, candecimales)
                            End If
                        Else
                            row("Campo8") = "DESC. "
                            totalExenta = Math.Round(sumaExentas, candecimales)
                            sumaCinco = Math.Round(ivaCinco, candecimales)
                            sumaDiez = Math.Round(ivaDiez, candecimales)
                        End If
                        row("Numero13") = totalExenta
                        row("Numero14") = sumaCinco
                        row("Numero15") = sumaDiez
                        ds.Tables("Detalle").Rows.Add(row)
                    End If
                    'se agrega el pie del detalle
                    row = ds.Tables("Detalle").NewRow
                    row("Campo1") = z
                    row("Campo8") = "PIE"
                    row("Numero6") = Math.Round(totalexenta1 - totalExenta, candecimales)
                    row("Numero7") = Math.Round(sumaIvaCinco - sumaCinco, candecimales)
                    row("Numero8") = Math.Round(sumaIvaDiez - sumaDiez, candecimales)
                    row("Numero9") = Math.Round(sumaGravadas, candecimales)

                    'Calculamos aqui la suma del IVA
                    Dim iva5, iva10 As Decimal
                    ' Takes the tax contained in a tax-included amount. Example: a 5% base of
                    ' 105000 gives 105000 / 1.05 × 5 / 100 = 5000. Likewise, a 10% base of 110000
                    ' gives 110000 / 1.1 × 10 / 100 = 10000.
                    iva5 = Math.Round((((sumaIvaCinco - sumaCinco) / 1.05) * 5) / 100, candecimales)
                    iva10 = Math.Round((((sumaIvaDiez - sumaDiez) / 1.1) * 10) / 100, candecimales)
                    ' When both rates are present, the rounding difference against TOTALIVA is
                    ' shifted onto iva5 so the two add up exactly. Example: iva5 5000, iva10 10001
                    ' and TOTALIVA 15000 make iva5 4999. When only one rate is present, that value
                    ' becomes TOTALIVA. When both are zero, they stay zero.
                    If iva5 > 0 And iva10 > 0 Then
                        Select Case iva5 + iva10
                            Case Is > totaliva1
                                Dim iva_aux As Decimal
                                iva_aux = (iva5 + iva10) - totaliva1
                                iva5 = iva5 - iva_aux
                            Case Is < totaliva1
                                Dim iva_aux As Decimal
                                iva_aux = totaliva1 - (iva5 + iva10)
                                iva5 = iva5 + iva_aux
                        End Select
                    ElseIf iva5 > 0 And iva10 = 0 Then
                        iva5 = totaliva1
                    ElseIf iva5 = 0 And iva10 > 0 Then
                        iva10 = totaliva1
                    End If
                    row("Numero10") = iva5
                    row("Numero11") = iva10
                    row("Numero12") = totaliva1
                    descripcion = dt.Rows(0)("DESMONEDA")
                    ' Campo9 holds the currency description followed by the result of
                    ' NumeroaLetras for the rounded total.
                    row("Campo9") = "" & descripcion & " " & NumeroaLetras(Math.Round(sumaGravadas, candecimales))

                    ds.Tables("Detalle").Rows.Add(row)
                Next
            Catch ex As Exception
                MsgBox(ex.ToString)
                ds.Clear()
            End Try
        Finally
            ' The connection is closed whether or not filling succeeded.
            ser.Cerrar(sqlc)
        End Try

        Return ds
    End Function
#End Region


#End Region

End Class
