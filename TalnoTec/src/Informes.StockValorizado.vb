Imports System.Data.SqlClient

Imports BD
Imports Funcion
Imports System.Windows.Forms
Imports TxtMoneda 'libreria que imprime importe en palabras ej: (cien mil)
Imports Ticket

Partial Public Class Informes

    ''' <summary>
    ''' Fills the Detalle and Cabecera tables of the shared ds with a stock valuation up to
    ''' HastaFecha. Each product row carries a quantity, a unit value and their product. condiciones
    ''' and condicionesSucursal are raw SQL fragments spliced into the WHERE clauses, and Orden is
    ''' spliced after the ORDER BY keys. The Des*, PRODUCTO*, MonedaInforme, titulo and resumen
    ''' values only reach the header row. The other parameters steer the query shape, the cost
    ''' choice, currency conversion and rounding.
    ''' </summary>
    Public Function InfStockValorizadoConOpciones(ByVal HastaFecha As String, ByVal DesSuc1 As String, ByVal DesSuc2 As String, ByVal DesFami1 As String, ByVal DesFami2 As String, ByVal DesLin1 As String, ByVal DesLin2 As String, ByVal DesRub1 As String, ByVal DesRub2 As String, ByVal DesProd1 As String, ByVal DesProd2 As String, ByVal MonedaInforme As String, ByVal CotizacionMonedaInf As String, ByVal codMoneda As Long, ByVal canDecimales As Integer, ByVal ultimocosto As Boolean, ByVal mostrarStockCero As Boolean, ByVal CotizafactorIngresado As Decimal, ByVal PRODUCTO1 As String, ByVal PRODUCTO2 As String, ByVal PRODUCTO3 As String, ByVal condiciones As String, ByVal condicionesSucursal As String, ByVal Orden As String, ByVal resumen As Boolean, ByVal recalcular As Boolean, ByVal titulo As Byte, ByVal tipo As Byte) As DataSet

        ' Clearing first removes rows left by an earlier report on the same ds, including one
        ' built by ImpTransferencia, which clears and refills the same object.
        ds.Clear()

        ' recalcular picks between two queries. The first rebuilds each product's stock from the
        ' branch's initial stock plus every movement dated from that branch's ULTIMOINVENTARIO to
        ' HastaFecha. The second trusts the stored PRODUCTOSUCURSAL.CANTIDAD and the product's
        ' stored COSTOPP.
        If recalcular = True Then
            ' In this query COSTOPP is COSTOPROMEDIO times the purchase's COTIZACION1, taken from
            ' the product's highest CODCOMPRA dated on or before HastaFecha. With no such
            ' purchase, it falls back to the product's COSTOPP, or ULTIMOCOSTO when COSTOPP is 0
            ' or NULL, times FACTORVENTA, and finally to 0. COTIZACION is the FACTORVENTA of the
            ' company's latest rate for the product currency on or before HastaFecha.
            ' condicionesSucursal is appended inside every PS/S subquery, so it must start with
            ' AND and may only use the aliases PS and S. The *ORDEN columns left-pad codes with
            ' zeros to a fixed width, so '7' becomes '0000000007' and sorts before '0000000012'.
            ' The movement sums filter on the sale state: VENTA counts only ESTADO 0. AJUSTEMAS
            ' takes TIPOAJUSTE 1 and AJUSTEMEN takes TIPOAJUSTE 0. Transfers count as outgoing by
            ' T.CODSUCURSAL and as incoming by T.SUCURSALDESTINO.
            sql = "SELECT " &
                  "P.CODPRODUCTO, " &
                  "RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " &
                  "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " &
                  "(ISNULL((SELECT MAX(CD.COSTOPROMEDIO * C.COTIZACION1) " &
                          " FROM COMPRASDETALLE CD, COMPRAS C " &
                          " WHERE CD.CODCOMPRA = C.CODCOMPRA " &
                          " AND CD.CODPRODUCTO = P.CODPRODUCTO " &
                          " AND CD.CODCOMPRA = (SELECT MAX(CDE.CODCOMPRA) FROM COMPRASDETALLE CDE, COMPRAS CO " &
                          " WHERE CDE.CODCOMPRA = CO.CODCOMPRA " &
                          "  AND CO.FECHACOMPRA <= CAST( @HastaFecha " &
                          " AS DATETIME ) " &
                          " AND CDE.CODPRODUCTO = P.CODPRODUCTO))," &
                                "(ISNULL((SELECT MAX(CASE WHEN PP.COSTOPP = 0 THEN PP.ULTIMOCOSTO " &
                                                " WHEN PP.COSTOPP IS NULL THEN PP.ULTIMOCOSTO " &
                                                 " ELSE PP.COSTOPP END * CM.FACTORVENTA) " &
                         " FROM  PRODUCTOS PP, MONEDA M, COTIZACION CM " &
                         " WHERE PP.CODMONEDA = M.CODMONEDA  " &
                         " AND M.CODMONEDA = CM.CODMONEDA " &
                         " AND PP.CODPRODUCTO = P.CODPRODUCTO " &
                         " AND CM.FECHAMOVIMIENTO = (SELECT MAX(CO.FECHAMOVIMIENTO) " &
                                                " FROM PRODUCTOS PR, MONEDA M, COTIZACION CO " &
                                                " WHERE PR.CODPRODUCTO = PP.CODPRODUCTO " &
                                                " AND PR.CODMONEDA = M.CODMONEDA " &
                                                " AND M.CODMONEDA = CO.CODMONEDA " &
                                                " AND PR.FECHAPP <= PP.FECHAPP)),0)))) " &
                                                " AS COSTOPP, " &
                  "P.CODFAMILIA, " &
                  "P.CODLINEA, " &
                  "P.CODRUBRO, " &
                  "RTRIM(F.NUMFAMILIA) AS NUMFAMILIA, " &
                  "ISNULL(P.ULTIMOCOSTO,0) AS ULTIMOCOSTO, " &
                  "ISNULL(RTRIM(CAST((SELECT RTRIM(M.NUMMONEDA) AS NUMMONEDA FROM MONEDA M " &
                  "WHERE M.CODMONEDA = P.CODMONEDA) AS VARCHAR(5))),'') AS MONEDACOSTO1, " &
                  "P.CODMONEDA AS MONEDACOSTO, " &
                  "ISNULL((SELECT C.FACTORVENTA FROM COTIZACION C WHERE C.FECHAMOVIMIENTO = (SELECT MAX(C.FECHAMOVIMIENTO) AS MAXIMO FROM COTIZACION C WHERE C.CODEMPRESA = " & empCodigo & " AND C.CODMONEDA = P.CODMONEDA AND C.FECHAMOVIMIENTO <= CAST(@HastaFecha AS DATETIME))AND C.CODEMPRESA =  " & empCodigo & " AND C.CODMONEDA = P.CODMONEDA), 0) AS COTIZACION, " &
                  "RTRIM(F.DESFAMILIA) AS DESFAMILIA, " &
                  "RTRIM(L.NUMLINEA) AS NUMLINEA, " &
                  "RTRIM(L.DESLINEA)AS DESLINEA, " &
                  "RTRIM(R.NUMRUBRO) AS NUMRUBRO, " &
                  "RTRIM(R.DESRUBRO) AS DESRUBRO, " &
                  "P.CODMONEDA, " &
                  "REPLICATE('0',10-LEN(F.NUMFAMILIA))+LTRIM(RTRIM(F.NUMFAMILIA)) AS NUMFAMILIAORDEN, " &
                  "REPLICATE('0',10-LEN(L.NUMLINEA))+LTRIM(RTRIM(L.NUMLINEA)) AS NUMLINEAORDEN, " &
                  "REPLICATE('0',10-LEN(R.NUMRUBRO))+LTRIM(RTRIM(R.NUMRUBRO)) AS NUMRUBROORDEN, " &
                  "REPLICATE('0',25-LEN(P.CODIGOBARRA))+LTRIM(RTRIM(P.CODIGOBARRA)) AS CODIGOBARRAORDEN, " &
                  "ISNULL(RTRIM(CAST((SELECT RTRIM(C.NUMCOLOR) AS NUMCOLOR FROM COLOR C WHERE " &
                  "C.NUMCOLOR = P.NUMCOLOR AND C.CODEMPRESA = P.COL_CODEMPRESA ) AS VARCHAR(5))),'') AS NUMCOLOR," &
                  "ISNULL(RTRIM(CAST((SELECT RTRIM(C.DESCOLOR) AS DESCOLOR FROM COLOR C WHERE " &
                  "C.NUMCOLOR = P.NUMCOLOR AND C.CODEMPRESA = P.COL_CODEMPRESA ) AS VARCHAR(40))),'') AS DESCOLOR, " &
                  "ISNULL(RTRIM(CAST((SELECT RTRIM(T.NUMTALLE) AS NUMTALLE FROM TALLE T WHERE " &
                  "T.NUMTALLE = P.NUMTALLE AND T.CODEMPRESA = P.TAL_CODEMPRESA ) AS VARCHAR(5))),'') AS NUMTALLE, " &
                  "ISNULL(RTRIM(CAST((SELECT RTRIM(T.DESTALLE) AS DESTALLE FROM TALLE T WHERE " &
                  "T.NUMTALLE = P.NUMTALLE AND T.CODEMPRESA = P.TAL_CODEMPRESA ) AS VARCHAR(40))),'') AS DESTALLE, " &
                  "ISNULL((SELECT SUM(PS.STOCKINICIAL) FROM PRODUCTOSUCURSAL PS, " &
                  "SUCURSAL S WHERE PS.CODSUCURSAL = S.CODSUCURSAL AND P.CODPRODUCTO = PS.CODPRODUCTO " & condicionesSucursal & ") ,0) AS CANTIDADSTK, " &
                  "ISNULL((SELECT MAX(PS.COSTOPPALCIERRE) FROM PRODUCTOSUCURSAL PS, " &
                  "SUCURSAL S WHERE PS.CODSUCURSAL = S.CODSUCURSAL AND PS.CODPRODUCTO = P.CODPRODUCTO " & condicionesSucursal & ") ,0) AS CPPALCIERRE, " &
                  "ISNULL((SELECT SUM(CD.CANTIDADCOMPRA) " &
                           "FROM COMPRAS C " &
                           "INNER JOIN COMPRASDETALLE CD " &
                           "ON C.CODCOMPRA = CD.CODCOMPRA " &
                           "INNER JOIN SUCURSAL S " &
                           "ON C.CODSUCURSAL = S.CODSUCURSAL " &
                           "INNER JOIN PRODUCTOSUCURSAL PS " &
                           "ON S.CODSUCURSAL = PS.CODSUCURSAL " &
                           "WHERE CD.CODPRODUCTO = P.CODPRODUCTO AND CD.CODPRODUCTO = PS.CODPRODUCTO " &
                           "AND C.FECHACOMPRA >= PS.ULTIMOINVENTARIO AND C.FECHACOMPRA <= CAST(" &
                           "@HastaFecha AS DATETIME) " & condicionesSucursal & ") , 0) AS COMPRA, " &
                  "ISNULL((SELECT SUM(VD.CANTIDADVENTA) " &
                           "FROM VENTAS V " &
                           "INNER JOIN VENTASDETALLE VD " &
                           "ON VD.CODVENTA = V.CODVENTA " &
                           "INNER JOIN SUCURSAL S " &
                           "ON S.CODSUCURSAL = VD.CODSUCURSAL " &
                           "INNER JOIN PRODUCTOSUCURSAL PS " &
                           "ON PS.CODSUCURSAL = S.CODSUCURSAL " &
                           "WHERE V.ESTADO = 0 " &
                           "AND VD.CODPRODUCTO = P.CODPRODUCTO AND VD.CODPRODUCTO = PS.CODPRODUCTO " &
                           "AND V.FECHAVENTA >= PS.ULTIMOINVENTARIO AND V.FECHAVENTA <= CAST(" &
                           "@HastaFecha AS DATETIME) " & condicionesSucursal & ") , 0) " &
                           " AS VENTA, " &
                  "ISNULL((SELECT SUM(AD.CANTIDADAJUSTE) " &
                           "FROM AJUSTE A " &
                           "INNER JOIN AJUSTEDETALLE AD " &
                           "ON AD.CODAJUSTE = A.CODAJUSTE " &
                           "INNER JOIN SUCURSAL S " &
                           "ON S.CODSUCURSAL = A.CODSUCURSAL " &
                           "INNER JOIN PRODUCTOSUCURSAL PS " &
                           "ON PS.CODSUCURSAL = S.CODSUCURSAL " &
                           "WHERE A.TIPOAJUSTE = 1 AND AD.CODPRODUCTO = P.CODPRODUCTO AND AD.CODPRODUCTO = PS.CODPRODUCTO " &
                           "AND A.FECHAAJUSTE >= PS.ULTIMOINVENTARIO AND A.FECHAAJUSTE <= CAST(" &
                           "@HastaFecha AS DATETIME) " & condicionesSucursal & ") , 0) AS AJUSTEMAS, " &
                  "ISNULL((SELECT SUM(AD.CANTIDADAJUSTE) " &
                           "FROM AJUSTE A " &
                           "INNER JOIN AJUSTEDETALLE AD " &
                           "ON AD.CODAJUSTE = A.CODAJUSTE " &
                           "INNER JOIN SUCURSAL S " &
                           "ON S.CODSUCURSAL = A.CODSUCURSAL " &
                           "INNER JOIN PRODUCTOSUCURSAL PS " &
                           "ON PS.CODSUCURSAL = S.CODSUCURSAL " &
                           "WHERE A.TIPOAJUSTE = 0 AND AD.CODPRODUCTO = P.CODPRODUCTO AND AD.CODPRODUCTO = PS.CODPRODUCTO " &
                           "AND A.FECHAAJUSTE >= PS.ULTIMOINVENTARIO AND A.FECHAAJUSTE <= CAST(" &
                           "@HastaFecha AS DATETIME) " & condicionesSucursal & ") , 0) " &
                           " AS AJUSTEMEN, " &
                  "ISNULL((SELECT SUM(TD.CANTIDADTRANFERENCIA) FROM " &
                  "TRANSFERENCIASDETALLE TD, TRANFERENCIA T, PRODUCTOSUCURSAL PS, " &
                  "SUCURSAL S WHERE  T.CODEMPRESA = " & empCodigo & " AND " &
                  "T.CODTRANSFERENCIA = TD.CODTRANSFERENCIA AND " &
                  "P.CODPRODUCTO = TD.CODPRODUCTO AND P.CODPRODUCTO = PS.CODPRODUCTO AND " &
                  "PS.CODSUCURSAL = T.CODSUCURSAL AND S.CODSUCURSAL=PS.CODSUCURSAL AND " &
                  "T.FECHATRANSFERENCIA >= PS.ULTIMOINVENTARIO " &
                  "AND T.FECHATRANSFERENCIA <= CAST(@HastaFecha AS DATETIME) " & condicionesSucursal & ") , 0) AS TRANSFESALIDA, " &
                  "ISNULL((SELECT SUM(TD.CANTIDADTRANFERENCIA* TD.COSTOPROMEDIO * T.COTIZACION1) FROM " &
                 "TRANSFERENCIASDETALLE TD, TRANFERENCIA T, PRODUCTOSUCURSAL PS, " &
                 "SUCURSAL S, PRODUCTOS PSS WHERE PSS.CODPRODUCTO = P.CODPRODUCTO AND T.CODEMPRESA = " & empCodigo & " AND " &
                 "T.CODTRANSFERENCIA = TD.CODTRANSFERENCIA AND PSS.CODPRODUCTO = TD.CODPRODUCTO AND PSS.CODPRODUCTO = PS.CODPRODUCTO AND " &
                 "PS.CODSUCURSAL = T.CODSUCURSAL AND S.CODSUCURSAL=PS.CODSUCURSAL AND " &
                 "T.FECHATRANSFERENCIA >= PS.ULTIMOINVENTARIO " &
                 "AND T.FECHATRANSFERENCIA <= CAST(@HastaFecha AS DATETIME) " & condicionesSucursal & ") , 0) AS TRANSFESALIDAINFORME, " &
                  "ISNULL((SELECT SUM(TD.CANTIDADTRANFERENCIA) FROM " &
                  "TRANSFERENCIASDETALLE TD, TRANFERENCIA T, PRODUCTOSUCURSAL PS, " &
                  "SUCURSAL S WHERE  T.CODEMPRESA = " & empCodigo & " AND " &
                  "T.CODTRANSFERENCIA = TD.CODTRANSFERENCIA AND " &
                  "P.CODPRODUCTO = TD.CODPRODUCTO AND P.CODPRODUCTO = PS.CODPRODUCTO AND " &
                  "PS.CODSUCURSAL = T.SUCURSALDESTINO AND S.CODSUCURSAL=PS.CODSUCURSAL AND " &
                  "T.FECHATRANSFERENCIA >= PS.ULTIMOINVENTARIO " &
                  "AND T.FECHATRANSFERENCIA <= CAST(@HastaFecha AS DATETIME) " & condicionesSucursal & ") , 0) AS TRANSFEENTRADA, " &
                  "ISNULL((SELECT SUM(TD.CANTIDADTRANFERENCIA* TD.COSTOPROMEDIO* T.COTIZACION1) FROM " &
                  "TRANSFERENCIASDETALLE TD, TRANFERENCIA T, PRODUCTOSUCURSAL PS, " &
                  "SUCURSAL S, PRODUCTOS PSS WHERE PSS.CODPRODUCTO = P.CODPRODUCTO AND " &
                  " T.CODEMPRESA = " & empCodigo & " AND " &
                  "T.CODTRANSFERENCIA = TD.CODTRANSFERENCIA AND PSS.CODPRODUCTO = TD.CODPRODUCTO AND PSS.CODPRODUCTO = PS.CODPRODUCTO AND " &
                  "PS.CODSUCURSAL = T.SUCURSALDESTINO AND S.CODSUCURSAL=PS.CODSUCURSAL AND " &
                  "T.FECHATRANSFERENCIA >= PS.ULTIMOINVENTARIO " &
                  "AND T.FECHATRANSFERENCIA <= CAST(@HastaFecha AS DATETIME) " & condicionesSucursal & ") , 0) AS TRANSFEENTRADAINFORME, " &
                  "ISNULL((SELECT SUM(DD.CANTIDADDEVUELTA) FROM " &
                  "DEVOLUCIONDETALLE DD, DEVOLUCION D, PRODUCTOSUCURSAL PS, " &
                  "SUCURSAL S WHERE D.CODEMPRESA = " & empCodigo & " AND " &
                  "D.CODDEVOLUCION = DD.CODDEVOLUCION AND P.CODPRODUCTO = DD.CODPRODUCTO AND P.CODPRODUCTO = PS.CODPRODUCTO AND " &
                  "PS.CODSUCURSAL = D.CODSUCURSAL AND S.CODSUCURSAL=PS.CODSUCURSAL AND " &
                  "D.FECHADEVOLUCION >= PS.ULTIMOINVENTARIO " &
                  "AND D.FECHADEVOLUCION <= CAST(@HastaFecha AS DATETIME) " & condicionesSucursal & "),0)AS DEVOLUCION, " &
                  "RTRIM(I.DESIVA) AS IVA, I.COHEFICIENTE " &
                  "FROM PRODUCTOS P, FAMILIA F, LINEA L, RUBRO R, IVA I WHERE " &
                  "P.CODFAMILIA = F.CODFAMILIA AND P.CODLINEA = L.CODLINEA AND " &
                  "P.CODRUBRO = R.CODRUBRO AND P.CODIVA = I.CODIVA " &
                  "AND P.CODEMPRESA = " & empCodigo & " "
            ' condiciones must begin with AND, because it follows the company filter directly.
            ' Orden comes after the family, line and rubro keys, so any extra sort keys it adds
            ' must start with a comma.
            sql = sql & condiciones & " " & "ORDER BY NUMFAMILIAORDEN, NUMLINEAORDEN, NUMRUBROORDEN " & Orden
        Else
            'SIN recalcular
            sql = "SELECT " &
                  "P.CODPRODUCTO, " &
                  "RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " &
                  "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA," &
                  "RTRIM(F.NUMFAMILIA) AS NUMFAMILIA, " &
                  "ISNULL(P.COSTOPP,0) AS COSTOPP," &
                  "ISNULL(P.ULTIMOCOSTO,0) AS ULTIMOCOSTO, " &
                  "P.CODMONEDA AS MONEDACOSTO, " &
                  "ISNULL((SELECT C.FACTORVENTA FROM COTIZACION C WHERE C.FECHAMOVIMIENTO = (SELECT MAX(C.FECHAMOVIMIENTO) AS MAXIMO FROM COTIZACION C WHERE C.CODEMPRESA = " & empCodigo & " AND C.CODMONEDA = P.CODMONEDA AND C.FECHAMOVIMIENTO <= CAST(@HastaFecha AS DATETIME))AND C.CODEMPRESA =  " & empCodigo & " AND C.CODMONEDA = P.CODMONEDA), 0) AS COTIZACION, " &
                  "RTRIM(F.DESFAMILIA) AS DESFAMILIA, " &
                  "RTRIM(L.NUMLINEA) AS NUMLINEA, " &
                  "RTRIM(L.DESLINEA)AS DESLINEA, " &
                  "RTRIM(R.NUMRUBRO) AS NUMRUBRO, " &
                  "RTRIM(R.DESRUBRO) AS DESRUBRO, " &
                  "P.CODMONEDA, " &
                  "REPLICATE('0',10-LEN(F.NUMFAMILIA))+LTRIM(RTRIM(F.NUMFAMILIA)) AS NUMFAMILIAORDEN, " &
                  "REPLICATE('0',10-LEN(L.NUMLINEA))+LTRIM(RTRIM(L.NUMLINEA)) AS NUMLINEAORDEN, " &
                  "REPLICATE('0',10-LEN(R.NUMRUBRO))+LTRIM(RTRIM(R.NUMRUBRO)) AS NUMRUBROORDEN, " &
                  "REPLICATE('0',25-LEN(P.CODIGOBARRA))+LTRIM(RTRIM(P.CODIGOBARRA)) AS CODIGOBARRAORDEN, " &
                  "ISNULL((SELECT SUM(PS.CANTIDAD) FROM PRODUCTOSUCURSAL PS, " &
                  "SUCURSAL S WHERE PS.CODSUCURSAL = S.CODSUCURSAL AND P.CODPRODUCTO = PS.CODPRODUCTO " & condicionesSucursal & ") ,0) AS CANTIDADSTK, " &
                  "RTRIM(I.DESIVA) AS IVA, I.COHEFICIENTE " &
                  "FROM PRODUCTOS P, FAMILIA F, LINEA L, RUBRO R, IVA I WHERE " &
                  "P.CODFAMILIA = F.CODFAMILIA AND P.CODLINEA = L.CODLINEA AND " &
                  "P.CODRUBRO = R.CODRUBRO AND P.CODIVA = I.CODIVA " &
                  "AND P.CODEMPRESA = " & empCodigo & " "
            ' Here condiciones is added without a leading space, so it must carry its own leading
            ' space or AND.
            sql = sql & condiciones
            ' tipo 1 sorts by the zero-padded columns, so numeric codes sort by value. Any other
            ' tipo sorts the raw text, where '12' comes before '7'.
            If tipo = 1 Then
                sql = sql & " " & "ORDER BY NUMFAMILIAORDEN, NUMLINEAORDEN, NUMRUBROORDEN, CODIGOBARRAORDEN " & Orden
            Else
                sql = sql & " " & "ORDER BY F.NUMFAMILIA, L.NUMLINEA, R.NUMRUBRO, P.CODIGOBARRA " & Orden
            End If
        End If

        Try

            ' importe holds the unit cost after the IVA coefficient, and is then rounded. cantidad
            ' holds the quantity used for the row.
            Dim importe As Decimal
            Dim cantidad As Decimal
            ' cotactual decides whether the current product gets a Detalle row.
            Dim cotactual As Boolean

            ' The report tables come from the XML at direccion. Detalle and Cabecera must exist
            ' there, since they are looked up by name below.
            ds.ReadXml(direccion)

            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' HastaFecha is sent as text and cast to DATETIME inside every subquery, so it must be
            ' in a form the server can convert. A conversion error lands in the Catch below.
            cmd.Parameters.AddWithValue("@HastaFecha", If(HastaFecha, String.Empty))

            ' dr is not declared in this method, and the Finally closes it on every path.
            dr = cmd.ExecuteReader

            While dr.Read()

                If recalcular = True Then
                    Dim codigobarra As String = dr("CODIGOBARRA") 'PARA LA CONSULTA RECALCULAR
                    Dim CAMPO As Decimal = dr("CANTIDADSTK") 'PARA LA CONSULTA RECALCULAR
                    ' Recomputed quantity = initial stock + purchases + positive adjustments -
                    ' sales + returns - negative adjustments - outgoing transfers + incoming
                    ' transfers. For example, 10 + 5 + 1 - 4 + 2 - 1 - 3 + 0 = 10.
                    cantidad = CDec(dr("CANTIDADSTK")) + CDec(dr("COMPRA")) + CDec(dr("AJUSTEMAS")) - CDec(dr("VENTA")) + CDec(dr("DEVOLUCION")) - CDec(dr("AJUSTEMEN")) - CDec(dr("TRANSFESALIDA")) + CDec(dr("TRANSFEENTRADA"))

                Else

                    ' Without recalculation, the stored branch total summed across the filtered
                    ' branches is used as is.
                    cantidad = dr("CANTIDADSTK")
                End If

                ' A nonzero quantity always produces a row, negative stock included. A zero
                ' quantity produces one only when mostrarStockCero is set.
                If cantidad <> 0 Then
                    cotactual = True
                Else
                    'PREGUNTAR SI MOSTRAR STOCK EN CERO
                    If mostrarStockCero = True Then
                        cotactual = True
                    Else
                        cotactual = False
                    End If
                End If

                If cotactual = True Then

                    ' Each row is created from the Detalle schema loaded by ReadXml. Campo1-9 take
                    ' the grouping codes, descriptions, barcode, product name and IVA label.
                    row = ds.Tables("Detalle").NewRow
                    row.Item("Campo1") = dr("NUMFAMILIA")
                    row.Item("Campo2") = dr("NUMLINEA")
                    row.Item("Campo3") = dr("NUMRUBRO")
                    row.Item("Campo4") = dr("DESFAMILIA")
                    row.Item("Campo5") = dr("DESLINEA")
                    row.Item("Campo6") = dr("DESRUBRO")
                    row.Item("Campo7") = dr("CODIGOBARRA")
                    row.Item("Campo8") = dr("DESPRODUCTO")
                    row.Item("Campo9") = dr("IVA")
                    row.Item("Numero1") = cantidad
                    ' The report currency rate is stored as given. The column type loaded from the
                    ' XML governs how the string is converted.
                    row.Item("Numero3") = CotizacionMonedaInf

                    ' The unit cost is either the average cost (COSTOPP) or the last cost. Both
                    ' are multiplied by the IVA table's COHEFICIENTE, so the value includes that
                    ' coefficient.
                    If ultimocosto = False Then
                        importe = dr("COSTOPP") * dr("COHEFICIENTE")
                    Else
                        importe = dr("ULTIMOCOSTO") * dr("COHEFICIENTE")
                    End If

                    ' Rounding happens before currency conversion, and again after it, so a
                    ' converted value is rounded twice.
                    importe = Math.Round(importe, canDecimales)
                    ' When the product's currency differs from the report currency, the unit value
                    ' is converted through the cost currency's rate. For example, importe 10,
                    ' COTIZACION 7000 and CotizacionMonedaInf 1 give 70000. A missing rate makes
                    ' COTIZACION 0, and the value becomes 0. A zero CotizacionMonedaInf raises a
                    ' division error, which the Catch reports before clearing ds.
                    If Not (codMoneda = dr("MONEDACOSTO")) Then
                        row.Item("Numero4") = Math.Round(((importe * dr("COTIZACION")) / CotizacionMonedaInf), canDecimales)
                    Else
                        ' Same currency: the rounded cost is used with no conversion.
                        row.Item("Numero4") = importe
                    End If

                    ' The line total is read back from Numero4, so it uses the converted unit
                    ' value. For example, 70000 × 3 = 210000, rounded to canDecimales.
                    row.Item("Numero2") = Math.Round(CDec(row.Item("Numero4")) * CDec(row.Item("Numero1")), canDecimales)

                    ds.Tables("Detalle").Rows.Add(row)

                End If

            End While

            ' Exactly one Cabecera row is added, after all details, whether or not any product
            ' qualified.
            row = ds.Tables("Cabecera").NewRow

            ' titulo is stored as a number in Numero2 for the report layout to read.
            row.Item("Numero2") = titulo
            row.Item("Campo1") = empDescripcion
            row.Item("Campo3") = RTrim(DesSuc1)
            row.Item("Campo4") = RTrim(DesSuc2)
            row.Item("Campo5") = RTrim(DesProd1)
            row.Item("Campo6") = RTrim(DesProd2)
            row.Item("Campo7") = RTrim(DesFami1)
            row.Item("Campo8") = RTrim(DesFami2)
            row.Item("Campo9") = RTrim(DesLin1)
            row.Item("Campo11") = RTrim(DesLin2)
            row.Item("Campo17") = RTrim(DesRub1)
            row.Item("Campo18") = RTrim(DesRub2)
            row.Item("Campo13") = MonedaInforme
            row.Item("Campo14") = PRODUCTO1
            row.Item("Campo15") = PRODUCTO2
            row.Item("Campo16") = PRODUCTO3
            ' The cutoff date is copied as the caller passed it, not in the server's parsed form.
            row.Item("Campo10") = HastaFecha
            ' Campo2 encodes the layout: "0" for summary, "1" for detail.
            If resumen = True Then
                row.Item("Campo2") = "0"
            Else
                row.Item("Campo2") = "1"
            End If

            ' Numero1 records which cost was used: 1 for last cost, 0 for average cost.
            If ultimocosto = True Then
                row.Item("Numero1") = 1
            Else
                row.Item("Numero1") = 0
            End If

            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            ' Any failure shows the full exception text, then removes all rows. The caller gets an
            ' empty ds rather than a partial report.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ' The Finally runs on success and on error. The reader is closed before the
            ' connection, and it may be Nothing if ExecuteReader was never reached.
            If dr IsNot Nothing Then dr.Close()
            ser.Cerrar(sqlc)
        End Try

        ' The returned object is the shared ds itself, not a copy. Any later method that clears ds
        ' also empties what this call returned.
        Return ds

    End Function

End Class
