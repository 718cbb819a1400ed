Imports System.Data.SqlClient

Partial Public Class Informes


#Region "Control Cargas Compras"
    ''' <summary>
    ''' Builds the purchase-load control report. It writes one Detalle row for each purchase detail
    ''' line, using that line's header, supplier, branch, voucher type, currency and product. It
    ''' then writes one Cabecera row that repeats the filter descriptions. Row selection comes from
    ''' condiciones, which is appended straight after the company filter, so it must start with a
    ''' conjunction such as AND. tipoCosto 0 selects the stored average cost and any other value
    ''' selects the invoiced unit cost. orden 0 sorts by purchase date and any other value sorts by
    ''' record date.
    ''' </summary>
    Function infControlCargaComprasSinGrupo(ByVal moneda_informe As Long, ByVal moneda_descripcion As String, ByVal cotizacion As Decimal, ByVal candecimales As Integer,
                                   ByVal sucursal_desde As String, ByVal suc_descripcion_desde As String, ByVal sucursal_hasta As String, ByVal suc_descripcion_hasta As String, _
                                   ByVal codigo_desde As String, ByVal cod_descripcion_desde As String, ByVal codigo_hasta As String, ByVal cod_descripcion_hasta As String, _
                                   ByVal comprobante_desde As String, ByVal comprobante_descripcion_desde As String, ByVal comprobante_hasta As String, ByVal comprobante_descripcion_hasta As String, _
                                   ByVal moneda_desde As String, ByVal moneda_descripcion_desde As String, ByVal moneda_hasta As String, ByVal moneda_descripcion_hasta As String, _
                                   ByVal fecha_desde As String, ByVal fecha_hasta As String, ByVal condiciones As String, ByVal titulo As Byte, ByVal tipoCosto As Byte, ByVal orden As Byte) As DataSet
        ' ds is shared by every report method and returned to the caller, so rows left by the
        ' previous report are removed before this one is loaded.
        ds.Clear()

        sql = ""
        ' Each result row is one purchase detail line, so header amounts such as TOTALCOMPRA and
        ' TOTALDESCUENTO repeat on every line of the same purchase. Dates come twice: as
        ' dd/mm/yyyy text (style 103) for display and as DATETIME for ORDER BY, because the text
        ' would sort by day first. The ...ORDEN columns left-pad codes with zeros so they sort as
        ' text, e.g. branch 7 becomes 00007. ULTIMACOTIZACION is the FACTORVENTA of the latest
        ' COTIZACION row for the product's currency dated on or before the purchase, or 0 if there
        ' is none.
        sql = " SELECT RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
                " CONVERT(VARCHAR(10),C.FECHACOMPRA,103) AS FECHACOMPRA, " & _
                " CAST(C.FECHACOMPRA AS DATETIME) AS ORDENFECHACOMPRA, " & _
                " CONVERT(VARCHAR(10),C.FECGRA,103) AS FECHAGRABACION, " & _
                " CAST(C.FECGRA AS DATETIME) AS ORDENFECHAGRABACION, " & _
                " C.CODCOMPRA AS CODCOMPRA,  " & _
                " RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE, " & _
                " RTRIM (C.NUMCOMPRA) AS NROCOMPROBANTE, " & _
                " RTRIM(RTRIM(PRO.APELLIDO)+', '+RTRIM(PRO.NOMBRE)) AS PROVEEDOR, " & _
                " C.TOTALEXENTA, C.TOTALGRAVADA, C.TOTALIVA, " & _
                " RTRIM(M.DESMONEDA) AS MONEDA, " & _
                " C.CODCOMPRA AS CODCOMPRA, " & _
                " C.COTIZACION1 AS COTIZACION, " & _
                " C.COTIZACION2 AS COTIZACION2, " & _
                " REPLICATE('0',5-LEN(S.NUMSUCURSAL))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSALORDEN, " & _
                " REPLICATE('0',5-LEN(T.NUMTIPOCOMPRO))+LTRIM(RTRIM(T.NUMTIPOCOMPRO)) AS NUMTIPOCOMPROORDEN, " & _
                " REPLICATE('0',10-LEN(C.NUMCOMPRA))+LTRIM(RTRIM(C.NUMCOMPRA)) AS NROCOMPROBANTEORDEN, " & _
                " RTRIM(P.CODIGOBARRA) AS CODIGO, " & _
                " RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
                " CD.CANTIDADCOMPRA AS CANTIDAD, " & _
                " CD.COSTOUNITARIO AS COSTOUNITARIO, " & _
                " CD.CANTIDADCOMPRA*CD.COSTOUNITARIO AS TOTAL, " & _
                " C.TOTALDESCUENTO AS TOTALDESCUENTO, " & _
                " P.CODMONEDA AS CODMONEDAPRODUCTO, " & _
                " P.CODPRODUCTO AS CODPRODUCTO, " & _
                " CD.LINEANUMERO AS CODLINEA, " & _
                " ISNULL(CD.COSTOPROMEDIO,0) AS COSTOPPRECALCULADO, " & _
                " ISNULL((SELECT FACTORVENTA FROM COTIZACION WHERE FECHAMOVIMIENTO = " & _
                " (SELECT  MAX(FECHAMOVIMIENTO) AS MAXIMO FROM COTIZACION" & _
                " WHERE CODEMPRESA = " & empCodigo & " " & _
                " AND CODMONEDA = P.CODMONEDA " & _
                " AND FECHAMOVIMIENTO <= C.FECHACOMPRA)" & _
                "AND CODEMPRESA = " & empCodigo & " " & _
                " AND CODMONEDA = P.CODMONEDA), 0) AS ULTIMACOTIZACION, " & _
                " C.TOTALCOMPRA AS TOTALCOMPRA, " & _
                " CONVERT(VARCHAR(10),C.FECGRA,103) AS FECHAINGRESO, M.CODMONEDA AS CODMONEDA, " & _
                " C.MODALIDADPAGO, ISNULL(RTRIM((SELECT TG.DESTIPOGASTODET FROM TIPOGASTODET TG WHERE TG.CODTIPOGASTODET = CD.CODTIPOGASTODET)), 'Sin Gasto') AS DESTIPOGASTODET " & _
                " FROM COMPRAS C INNER JOIN COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA " & _
                " INNER JOIN MONEDA M ON C.CODMONEDA = M.CODMONEDA " & _
                " INNER JOIN SUCURSAL S ON C.CODSUCURSAL = S.CODSUCURSAL " & _
                " INNER JOIN TIPOCOMPROBANTE T ON C.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
                " INNER JOIN PROVEEDOR PRO ON C.CODPROVEEDOR = PRO.CODPROVEEDOR " & _
                " INNER JOIN PRODUCTOS P ON CD.CODPRODUCTO = P.CODPRODUCTO " & _
                " WHERE P.CODEMPRESA = " & empCodigo & " " & condiciones & ""
        ' Within one date, the purchase code and then the line number keep each purchase's lines
        ' together and in entry order.
        If orden = 0 Then
            sql = sql & " ORDER BY ORDENFECHACOMPRA, C.CODCOMPRA, CODLINEA "
        Else
            sql = sql & " ORDER BY ORDENFECHAGRABACION, C.CODCOMPRA, CODLINEA "
        End If
        Try
            ' Loads the Detalle and Cabecera tables from the XML at direccion. Every
            ' CampoN/NumeroN column written below must exist there, or the assignment throws, the
            ' outer catch runs and ds comes back empty.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' Until the reader is closed, the connection is busy with this reader, so the loop
            ' below must finish before sqlc can run another command.
            dr = cmd.ExecuteReader
            Try
                While dr.Read
                    row = ds.Tables("Detalle").NewRow
                    row.Item("Campo1") = dr.Item("SUCURSAL")
                    row.Item("Campo3") = dr.Item("TIPOCOMPROBANTE")

                    row.Item("Campo4") = dr.Item("NROCOMPROBANTE")
                    row.Item("Campo7") = dr.Item("CODIGO")
                    ' Campo9 is fixed at "0" on every row of this report.
                    row.Item("Campo9") = "0"

                    row.Item("Campo2") = dr.Item("FECHACOMPRA")
                    row.Item("Campo5") = dr.Item("PROVEEDOR")
                    row.Item("Numero1") = dr.Item("TOTALEXENTA")
                    row.Item("Numero2") = dr.Item("TOTALGRAVADA")
                    row.Item("Numero3") = dr.Item("TOTALIVA")
                    row.Item("Campo6") = dr.Item("MONEDA")
                    row.Item("Numero4") = dr.Item("COTIZACION")
                    row.Item("Campo8") = dr.Item("DESCRIPCION")
                    row.Item("Numero5") = dr.Item("CANTIDAD")

                    row.Item("Numero8") = dr.Item("TOTALDESCUENTO")
                    row.Item("Numero9") = dr.Item("TOTALCOMPRA")
                    row.Item("Campo13") = dr.Item("CODCOMPRA")
                    row.Item("Campo15") = dr.Item("DESTIPOGASTODET")
                    ' MODALIDADPAGO is compared with the text "0" through late binding. That value
                    ' prints Contado, and every other value, including any other code, prints
                    ' Crédito.
                    If dr.Item("MODALIDADPAGO") = "0" Then
                        row.Item("Campo12") = "Contado"
                    Else
                        row.Item("Campo12") = "Crédito"
                    End If
                    ' Numero6 and Numero7 hold the cost and line amount in the purchase's own
                    ' currency. Average cost reads COSTOPROMEDIO, which becomes 0 when null.
                    ' Example: average 12.34 times quantity 3 with candecimales 2 gives 37.02.
                    If tipoCosto = 0 Then
                        row.Item("Numero6") = dr.Item("COSTOPPRECALCULADO")
                        row.Item("Numero7") = Math.Round(dr.Item("COSTOPPRECALCULADO") * dr.Item("CANTIDAD"), candecimales)
                    Else
                        row.Item("Numero6") = dr.Item("COSTOUNITARIO")
                        row.Item("Numero7") = Math.Round(dr.Item("COSTOUNITARIO") * dr.Item("CANTIDAD"), candecimales)
                    End If
                    ' When the purchase is already in the report currency, Numero10 and Numero11
                    ' copy the native amounts. Otherwise each amount is multiplied by a rate into
                    ' local terms and divided by the report cotizacion. For example, TOTALCOMPRA
                    ' 100 at COTIZACION 7000 with cotizacion 7000 stays 100, and with cotizacion 1
                    ' it becomes 700000.
                    If dr.Item("CODMONEDA") = moneda_informe Then
                        row.Item("Numero10") = dr.Item("TOTALCOMPRA")
                        If tipoCosto = 0 Then
                            row.Item("Numero11") = Math.Round(dr.Item("COSTOPPRECALCULADO") * dr.Item("CANTIDAD"), candecimales)
                        Else
                            row.Item("Numero11") = Math.Round(dr.Item("COSTOUNITARIO") * dr.Item("CANTIDAD"), candecimales)
                        End If
                    Else
                        ' The purchase total always converts with the purchase's own COTIZACION,
                        ' whatever tipoCosto is.
                        row.Item("Numero10") = Math.Round((dr.Item("TOTALCOMPRA") * dr.Item("COTIZACION")) / cotizacion, candecimales)
                        If tipoCosto = 0 Then
                            ' The average-cost line converts with ULTIMACOTIZACION, the rate of
                            ' the product's currency on or before the purchase date, not with the
                            ' purchase's rate. Example: average 2, ULTIMACOTIZACION 7000,
                            ' cotizacion 7000, quantity 3 gives 6. If no rate row exists,
                            ' ULTIMACOTIZACION is 0 and the converted cost is 0.
                            row.Item("Numero11") = Math.Round(((dr.Item("COSTOPPRECALCULADO") * dr.Item("ULTIMACOTIZACION")) / cotizacion) * dr.Item("CANTIDAD"), candecimales)
                        Else
                            row.Item("Numero11") = Math.Round(((dr.Item("COSTOUNITARIO") * dr.Item("COTIZACION")) / cotizacion) * dr.Item("CANTIDAD"), candecimales)
                        End If
                    End If
                    ds.Tables("Detalle").Rows.Add(row)

                End While

                ' This header row is added after the loop even when no purchase matched, so an
                ' empty report still shows its title and filter texts.
                row = ds.Tables("Cabecera").NewRow

                row.Item("Numero1") = titulo
                row.Item("Campo1") = empDescripcion
                ' Campo2 labels the costing basis with the same tipoCosto rule used for the detail
                ' rows.
                If tipoCosto = 0 Then
                    row.Item("Campo2") = "Promedio"
                Else
                    row.Item("Campo2") = "Unitario"
                End If
                row.Item("Campo16") = suc_descripcion_desde
                row.Item("Campo17") = suc_descripcion_hasta
                row.Item("Campo18") = cod_descripcion_desde
                row.Item("Campo19") = cod_descripcion_hasta
                row.Item("Campo24") = comprobante_descripcion_desde
                row.Item("Campo25") = comprobante_descripcion_hasta
                row.Item("Campo26") = moneda_descripcion_desde
                row.Item("Campo27") = moneda_descripcion_hasta
                row.Item("Campo14") = fecha_desde
                row.Item("Campo15") = fecha_hasta
                row.Item("Campo28") = moneda_descripcion
                ' Campo29 receives the same report rate that was used as the divisor for the
                ' converted amounts.
                row.Item("Campo29") = cotizacion
                ds.Tables("Cabecera").Rows.Add(row)
            Catch ex As SqlException
                MsgBox(ex.ToString)
                ds.Clear()
            Finally
                ' Closes the connection whether or not reading succeeded.
                ser.Cerrar(sqlc)
            End Try
        Catch ex As Exception
            ' Failures before reading starts, such as loading the XML, opening the connection or
            ' executing the query, are reported here and also leave ds empty.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ' Runs Cerrar on this outer path too, so the connection is also closed when the
            ' failure happened before the inner Try was entered.
            ser.Cerrar(sqlc)
        End Try
        ' Every path returns the same shared ds, so the next report call clears the rows of the
        ' DataSet this call returned.
        Return ds
    End Function
#End Region

#Region "Devoluciones de Ventas"
    ''' <summary>
    ''' Builds the sales-return control report, one Detalle row per returned product line plus one
    ''' Cabecera row. cotizacion arrives as text. The divisions below rely on Visual Basic
    ''' converting that text to a number at run time, which uses the current culture's number
    ''' format. Row selection again comes from condiciones appended after the company filter.
    ''' </summary>
    Function infControlCargaDevolucion(ByVal codMoneda As Long, ByVal moneda_informe As String, ByVal cotizacion As String, ByVal candecimales As Integer, _
                                       ByVal sucursal_Desde As String, ByVal sucursal_Descripcion_Desde As String, ByVal sucursal_Hasta As String, ByVal sucursal_Descripcion_Hasta As String, _
                                       ByVal cliente_desde As String, ByVal cli_descripcion_desde As String, ByVal cliente_hasta As String, ByVal cli_descripcion_hasta As String, _
                                       ByVal vendedor_desde As String, ByVal vend_descripcion_desde As String, ByVal vendedor_hasta As String, ByVal vend_descripcion_hasta As String, _
                                       ByVal comprobanteDesde As String, ByVal comprobanteDescripcionDesde As String, ByVal comprobanteHasta As String, ByVal comprobanteDescripcionHasta As String, _
                                       ByVal numeroDesde As String, ByVal numeroHasta As String, _
                                       ByVal zona_desde As String, ByVal zona_descripcion_desde As String, ByVal zona_hasta As String, ByVal zona_descripcion_hasta As String, _
                                       ByVal monedaDesde As String, ByVal monedaDescripciondesde As String, ByVal monedaHasta As String, ByVal monedaDescripcionHasta As String, _
                                       ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal condiciones As String, _
                                       ByVal titulo As Byte) As DataSet
        ' Empties the shared ds so no rows from an earlier report survive.
        ds.Clear()

        ' sql is also shared, so the whole statement is rebuilt from scratch.
        sql = ""
        ' TOTALFACTURA is computed for the whole return as exempt + taxed + VAT − discount and
        ' repeats on each of its lines, e.g. 100 + 200 + 20 − 10 = 310. TOTALNETO and TOTALBRUTO
        ' are per line: quantity times the net or gross price. The LEFT JOIN to VENTAS keeps
        ' returns that have no linked sale. The zone comes through the client, so a return whose
        ' client has no matching zone is dropped by the inner join.
        sql = " SELECT D.CODDEVOLUCION AS CODDEVOLUCION, RTRIM (D.NUMDEVOLUCION) AS NUMERO, RTRIM(T.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " & _
                " D.PORCENTAJEDESCUENTO AS DESCUENTO, D.COTIZACION1 AS COTIZACION, " & _
                " CONVERT(VARCHAR(10), D.FECGRA, 103) AS FECHAINGRESO, " & _
                " CONVERT(VARCHAR(10),D.FECHADEVOLUCION,103) AS FECHADEVOLUCION, " & _
                " D.TOTALEXENTA AS TOTALEXENTA, D.TOTALGRAVADA AS TOTALGRAVADA, " & _
                " D.TOTALIVA AS TOTALIVA, D.TOTALDESCUENTO AS MONTODESCUENTO, " & _
                " (D.TOTALEXENTA + D.TOTALGRAVADA + D.TOTALIVA - D.TOTALDESCUENTO) AS TOTALFACTURA, " & _
                " DD.CANTIDADDEVUELTA AS CANTIDAD, " & _
                " DD.PRECIOBRUTO AS PRECIOBRUTO, DD.PRECIONETO AS PRECIONETO, " & _
                " DD.CANTIDADDEVUELTA * DD.PRECIONETO AS TOTALNETO, " & _
                " DD.CANTIDADDEVUELTA * DD.PRECIOBRUTO AS TOTALBRUTO, " & _
                " M.CODMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, P.CODPRODUCTO AS CODPRODUCTO, " & _
                " RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE, RTRIM(DE.DESVENDEDOR) AS VENDEDOR, " & _
                " RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, P.CODLINEA AS CODLINEA, " & _
                " RTRIM(Z.DESZONA) AS ZONA, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
                " RTRIM(CL.APELLIDO) + ' ' + RTRIM(CL.NOMBRE) AS CLIENTE, " & _
                " RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, " & _
                " CL.LIMCREDITO AS LIMITECREDITO " & _
                " FROM DEVOLUCION D INNER JOIN TIPOCOMPROBANTE T ON D.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
                " INNER JOIN SUCURSAL S ON D.CODSUCURSAL = S.CODSUCURSAL " & _
                " INNER JOIN MONEDA M ON D.CODMONEDA = M.CODMONEDA " & _
                " INNER JOIN VENDEDOR DE ON D.CODVENDEDOR = DE.CODVENDEDOR " & _
                " INNER JOIN CLIENTES CL ON D.CODCLIENTE = CL.CODCLIENTE " & _
                " INNER JOIN ZONA Z ON CL.CODZONA = Z.CODZONA " & _
                " INNER JOIN DEVOLUCIONDETALLE DD ON D.CODDEVOLUCION = DD.CODDEVOLUCION " & _
                " INNER JOIN PRODUCTOS P ON DD.CODPRODUCTO = P.CODPRODUCTO " & _
                " LEFT OUTER JOIN VENTAS V ON D.CODVENTA = V.CODVENTA " & _
                " WHERE D.CODEMPRESA =  " & empCodigo & " " & condiciones & "" & _
                "  ORDER BY NUMSUCURSAL, D.FECHADEVOLUCION, NUMTIPOCOMPRO, NUMERO, LINEANUMERO "


        ' Both the XML load and the connection opening sit inside this Try, so their failures also
        ' end in an emptied ds.
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Try
                While dr.Read
                    row = ds.Tables("Detalle").NewRow
                    row.Item("Campo1") = dr.Item("NUMSUCURSAL")
                    row.Item("Campo2") = dr.Item("FECHADEVOLUCION")
                    row.Item("Campo3") = dr.Item("NUMTIPOCOMPRO")
                    row.Item("Campo15") = dr.Item("SUCURSAL")
                    row.Item("Campo17") = dr.Item("TIPOCOMPROBANTE")
                    row.Item("Campo4") = dr.Item("NUMERO")
                    row.Item("Campo5") = dr.Item("CLIENTE")
                    row.Item("Campo6") = dr.Item("VENDEDOR")
                    row.Item("Campo7") = dr.Item("MONEDA")
                    row.Item("Campo8") = dr.Item("CODIGO")
                    row.Item("Campo9") = dr.Item("DESCRIPCION")
                    row.Item("Campo10") = dr.Item("NUMTIPOCOMPRO")
                    row.Item("Campo12") = dr.Item("ZONA")
                    row.Item("Campo14") = dr.Item("NUMCLIENTE")
                    ' Numero1 carries the return's own rate as stored, unconverted.
                    row.Item("Numero1") = dr.Item("COTIZACION")
                    row.Item("Numero2") = dr.Item("CANTIDAD")
                    row.Item("Numero3") = dr.Item("PRECIOBRUTO")
                    row.Item("Numero4") = dr.Item("PRECIONETO")
                    ' Only the gross line total is rounded here. The converted amounts chosen
                    ' below are left unrounded, so their scale depends on the Detalle column type.
                    row.Item("Numero13") = Math.Round(dr.Item("TOTALBRUTO"), candecimales)
                    row.Item("Numero6") = dr.Item("TOTALEXENTA")
                    row.Item("Numero7") = dr.Item("TOTALGRAVADA")
                    row.Item("Numero8") = dr.Item("TOTALIVA")
                    row.Item("Numero10") = dr.Item("TOTALFACTURA")
                    row.Item("Numero11") = dr.Item("DESCUENTO")
                    ' Campo13 is always NORMAL in this report.
                    row.Item("Campo13") = "NORMAL"
                    ' If the return's currency equals codMoneda, the native totals are used.
                    ' Otherwise amount × the return's rate ÷ the report rate is used, e.g.
                    ' TOTALFACTURA 310 at rate 7000 with cotizacion "1" gives 2170000.
                    If codMoneda = dr.Item("CODMONEDA") Then
                        row.Item("Numero12") = dr.Item("TOTALFACTURA")
                        row.Item("Numero5") = dr.Item("TOTALNETO")
                    Else
                        row.Item("Numero12") = (dr.Item("TOTALFACTURA") * dr.Item("COTIZACION")) / cotizacion
                        row.Item("Numero5") = (dr.Item("TOTALNETO") * dr.Item("COTIZACION")) / cotizacion
                    End If
                    ds.Tables("Detalle").Rows.Add(row)
                End While

                ' The header row is added even when no lines were read. For the currency range it
                ' stores the codes monedaDesde and monedaHasta rather than their descriptions.
                row = ds.Tables("Cabecera").NewRow
                row.Item("Numero1") = titulo
                row.Item("Campo1") = empDescripcion
                row.Item("Campo16") = sucursal_Descripcion_Desde
                row.Item("Campo17") = sucursal_Descripcion_Hasta
                row.Item("Campo18") = cli_descripcion_desde
                row.Item("Campo19") = cli_descripcion_hasta
                row.Item("Campo20") = vend_descripcion_desde
                row.Item("Campo21") = vend_descripcion_hasta
                row.Item("Campo22") = comprobanteDescripcionDesde
                row.Item("Campo23") = comprobanteDescripcionHasta
                row.Item("Campo24") = numeroDesde
                row.Item("Campo25") = numeroHasta
                row.Item("Campo26") = zona_descripcion_desde
                row.Item("Campo27") = zona_descripcion_hasta
                row.Item("Campo31") = monedaDesde
                row.Item("Campo32") = monedaHasta
                row.Item("Campo14") = fechaDesde
                ' DataRow looks up column names case-insensitively when no exact match exists, so
                ' "campo15" writes to Campo15.
                row.Item("campo15") = fechaHasta
                row.Item("Campo2") = moneda_informe
                ' Numero2 receives the text cotizacion, converted to that column's type when
                ' assigned.
                row.Item("Numero2") = cotizacion
                ds.Tables("Cabecera").Rows.Add(row)
            Catch ex As SqlException
                ' A SqlException while reading is shown and ds is emptied, so the caller never
                ' sees a partial report.
                MsgBox(ex.ToString)
                ds.Clear()
            Finally
                ser.Cerrar(sqlc)
            End Try
        Catch ex As Exception
            ' Any other failure, including a missing column in the XML layout, also empties ds
            ' before the same shared instance is returned.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function
#End Region

End Class
