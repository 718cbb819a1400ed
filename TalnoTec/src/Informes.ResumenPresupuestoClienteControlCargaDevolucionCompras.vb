Imports System.Data
Imports System.Data.SqlClient

Partial Public Class Informes
#Region "DECLARACION_VARIABLES"
#End Region

#Region "DatosGenerales"
#End Region

''' <summary>
''' Builds the budget summary report: one Detalle row per line of each budget in state 0, plus one
''' Cabecera row describing the filters. Most range parameters are only echoed in the header. The
''' real filtering comes from condiciones, which is appended as raw SQL text after the company and
''' state filters, so it must be empty or begin with a connector such as AND. The result is the
''' shared ds field, which is refilled on every call.
''' </summary>
Public Function infResumenPresupuestoCliente(ByVal codMoneda As Long, ByVal moneda_informe As String, ByVal cotizacion As String, ByVal candecimales As Integer, ByVal sucursal_Desde As String, ByVal sucursal_Descripcion_Desde As String, ByVal sucursal_Hasta As String, ByVal sucursal_Descripcion_Hasta As String, ByVal cliente_desde As String, ByVal cli_descripcion_desde As String, ByVal cliente_hasta As String, ByVal cli_descripcion_hasta As String, ByVal vendedor_desde As String, ByVal vend_descripcion_desde As String, ByVal vendedor_hasta As String, ByVal vend_descripcion_hasta As String, ByVal comprobanteDesde As String, ByVal comprobanteDescripcionDesde As String, ByVal comprobanteHasta As String, ByVal comprobanteDescripcionHasta As String, ByVal numeroDesde As String, ByVal numeroHasta As String, ByVal zona_desde As String, ByVal zona_descripcion_desde As String, ByVal zona_hasta As String, ByVal zona_descripcion_hasta As String, ByVal monedaDesde As String, ByVal monedaDescripciondesde As String, ByVal monedaHasta As String, ByVal monedaDescripcionHasta As String, ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal condiciones As String, ByVal titulo As Byte, ByVal total As Byte) As DataSet
        ds.Clear()
        sql = ""
        ' The query returns one row per budget line, and the budget-level totals repeat on every
        ' line of the same budget. The left joins through VENTASPRESUPUESTO keep budgets that have
        ' no sale, and their sale columns come back as empty strings. A budget linked to two sales
        ' returns each of its lines twice. Dates are formatted as dd/mm/yyyy text (style 103).
        sql = " SELECT PV.CODPRESUPUESTO AS CODPRESUPUESTO, RTRIM (PV.NUMPRESUPUESTO) AS NUMERO, RTRIM(T.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " & _
            " PV.PORCENTAJEDESCUENTO AS DESCUENTO, PV.COTIZACION1 AS COTIZACION, " & _
            " CONVERT(VARCHAR(10), PV.FECGRA, 103) AS FECHAINGRESO, " & _
            " CONVERT(VARCHAR(10),PV.FECHAPRESUPUESTO,103) AS FECHAPRESUPUESTO, " & _
            " PV.TOTALEXENTA AS TOTALEXENTA, PV.TOTALGRAVADA AS TOTALGRAVADA, " & _
            " PV.TOTALIVA AS TOTALIVA, PV.ESTADO AS ESTADO, PV.TOTALDESCUENTO AS MONTODESCUENTO, " & _
            " (PV.TOTALEXENTA + PV.TOTALGRAVADA + PV.TOTALIVA - PV.TOTALDESCUENTO) AS TOTALFACTURA, " & _
            " PVD.CANTIDAD AS CANTIDAD, " & _
            " PVD.PRECIOVENTABRUTO AS PRECIOVENTABRUTO, PVD.PRECIOVENTANETO AS PRECIOVENTANETO, " & _
            " PVD.CANTIDAD * PVD.PRECIOVENTABRUTO AS TOTALBRUTO, " & _
            " PVD.CANTIDAD * PVD.PRECIOVENTANETO AS TOTALNETO, " & _
            " M.CODMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, P.CODPRODUCTO AS CODPRODUCTO, " & _
            " RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE, RTRIM(VE.NUMVENDEDOR) + ' - ' + RTRIM(VE.DESVENDEDOR) AS VENDEDOR, " & _
            " RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
            " RTRIM(Z.DESZONA) AS ZONA, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
            " LTRIM(RTRIM(CL.APELLIDO) + ' ' + RTRIM(CL.NOMBRE)) AS CLIENTE, RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, " & _
            " CL.LIMCREDITO AS LIMITECREDITO, " & _
            " ISNULL(RTRIM(TC.NUMTIPOCOMPRO), '') AS NUMTIPOCOMPROVENTA, ISNULL(RTRIM(V.NUMVENTA), '') AS NUMVENTA " & _
            " FROM PRESUPUESTOVENTAS PV INNER JOIN TIPOCOMPROBANTE T ON PV.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
            " INNER JOIN SUCURSAL S ON PV.CODSUCURSAL = S.CODSUCURSAL " & _
            " INNER JOIN MONEDA M ON PV.CODMONEDA = M.CODMONEDA " & _
            " INNER JOIN VENDEDOR VE ON PV.CODVENDEDOR = VE.CODVENDEDOR " & _
            " INNER JOIN CLIENTES CL ON PV.CODCLIENTE = CL.CODCLIENTE " & _
            " INNER JOIN ZONA Z ON CL.CODZONA = Z.CODZONA " & _
            " INNER JOIN PRESUPUESTOVENTASDETALLE PVD ON PV.CODPRESUPUESTO = PVD.CODPRESUPUESTO " & _
            " INNER JOIN PRODUCTOS P ON PVD.CODPRODUCTO = P.CODPRODUCTO " & _
            " LEFT OUTER JOIN VENTASPRESUPUESTO VP ON VP.CODPRESUPUESTO = PV.CODPRESUPUESTO " & _
            " LEFT OUTER JOIN VENTAS V ON VP.CODVENTA = V.CODVENTA " & _
            " LEFT OUTER JOIN TIPOCOMPROBANTE TC ON V.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
            " WHERE PV.CODEMPRESA = " & empCodigo & " AND PV.ESTADO = 0 " & condiciones & " " & _
            " ORDER BY CLIENTE, NUMTIPOCOMPRO, NUMERO, LINEANUMERO "
        Try
            ' Loads the report layout from the file at direccion. It must define the Detalle and
            ' Cabecera tables and the Campo/Numero columns written below, or the first row access
            ' throws and the outer handler empties ds.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            'Asignando la conexion a utilizar
            cmd.Connection = sqlc
            'Asignando la consulta sql a ejecutar
            cmd.CommandText = sql
            'Ejecutando el comando sql
            dr = cmd.ExecuteReader
            Try
                ' Each record becomes one Detalle row. NUMTIPOCOMPRO is copied to both Campo3 and
                ' Campo10.
                While dr.Read
                    row = ds.Tables("Detalle").NewRow
                    row("Campo1") = dr("NUMSUCURSAL")
                    row("Campo2") = dr("FECHAPRESUPUESTO")
                    row("Campo3") = dr("NUMTIPOCOMPRO")
                    row("Campo15") = dr("SUCURSAL")
                    row("Campo17") = dr("TIPOCOMPROBANTE")
                    row("Campo4") = dr("NUMERO")
                    row("Campo5") = dr("CLIENTE")
                    row("Campo6") = dr("VENDEDOR")
                    row("Campo7") = dr("MONEDA")
                    row("Campo8") = dr("CODIGO")
                    row("Campo9") = dr("DESCRIPCION")
                    row("Campo10") = dr("NUMTIPOCOMPRO")
                    row("Campo12") = dr("ZONA")
                    row("Campo14") = dr("NUMCLIENTE")
                    row("Numero1") = dr("COTIZACION")
                    row("Numero2") = dr("CANTIDAD")
                    row("Numero3") = dr("PRECIOVENTABRUTO")
                    row("Numero4") = dr("PRECIOVENTANETO")
                    ' total selects the line amount in Numero13. A value of 1 uses quantity times
                    ' gross price, and any other value uses quantity times net price, rounded to
                    ' candecimales. For example, 3 units at a net 12.5 with 0 decimals gives 37.5,
                    ' which Math.Round's default to-even rounding turns into 38.
                    If total = 1 Then
                        row("Numero13") = Math.Round(dr("TOTALBRUTO"), candecimales)
                    Else
                        row("Numero13") = Math.Round(dr("TOTALNETO"), candecimales)
                    End If
                    row("Numero6") = dr("TOTALEXENTA")
                    row("Numero7") = dr("TOTALGRAVADA")
                    row("Numero8") = dr("TOTALIVA")
                    row("Numero9") = dr("MONTODESCUENTO")
                    row("Numero10") = dr("TOTALFACTURA")
                    row("Numero11") = dr("DESCUENTO")
                    row("Campo13") = "NORMAL"
                    ' When the budget's currency is the report currency, the amounts are copied as
                    ' stored. Otherwise they become amount × the budget's COTIZACION / cotizacion,
                    ' without rounding. For example, a total of 100 at rate 7000, shown in a
                    ' currency at rate 1, becomes 700000. cotizacion arrives as text and is
                    ' converted for the division, so it must hold a nonzero number.
                    If codMoneda = dr("CODMONEDA") Then
                        row("Numero12") = dr("TOTALFACTURA")
                        row("Numero5") = dr("TOTALNETO")
                    Else
                        row("Numero12") = (dr("TOTALFACTURA") * dr("COTIZACION")) / cotizacion
                        row("Numero5") = (dr("TOTALNETO") * dr("COTIZACION")) / cotizacion
                    End If
                    ' Joins the sale's voucher type and number. For a budget with no sale, both
                    ' parts are empty and only a single space remains.
                    row("Campo20") = dr("NUMTIPOCOMPROVENTA") & " " & dr("NUMVENTA")
                    ds.Tables("Detalle").Rows.Add(row)
                End While
                ' The header row is added after the loop, so it exists even when no budget
                ' matches. It stores the descriptions of most range limits, but for currency it
                ' stores monedaDesde and monedaHasta themselves.
                row = ds.Tables("Cabecera").NewRow
                row("Numero1") = titulo
                row("Campo1") = empDescripcion
                row("Campo16") = sucursal_Descripcion_Desde
                row("Campo17") = sucursal_Descripcion_Hasta
                row("Campo18") = cli_descripcion_desde
                row("Campo19") = cli_descripcion_hasta
                row("Campo20") = vend_descripcion_desde
                row("Campo21") = vend_descripcion_hasta
                row("Campo22") = comprobanteDescripcionDesde
                row("Campo23") = comprobanteDescripcionHasta
                row("Campo24") = numeroDesde
                row("Campo25") = numeroHasta
                row("Campo26") = zona_descripcion_desde
                row("Campo27") = zona_descripcion_hasta
                row("Campo31") = monedaDesde
                row("Campo32") = monedaHasta
                row("Campo14") = fechaDesde
                row("campo15") = fechaHasta
                row("Campo2") = moneda_informe
                row("Numero2") = cotizacion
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
        Finally
            ser.Cerrar(sqlc)
        End Try
        ' The returned object is the shared ds field, so the next report call on this instance
        ' clears it.
        Return ds
    End Function
    ''' <summary>
    ''' Builds the purchase-return control report in the same layout as
    ''' infResumenPresupuestoCliente, with one Detalle row per returned line and one Cabecera row.
    ''' Unlike the budget report, it has no state filter and no gross/net choice for Numero13, and
    ''' it fills neither Numero9 nor Campo6. condiciones is again appended as raw SQL and must start
    ''' with a connector.
    ''' </summary>
    Public Function infControlCargaDevolucionCompras(ByVal codMoneda As Long, ByVal moneda_informe As String, ByVal cotizacion As String, ByVal candecimales As Integer, ByVal sucursal_Desde As String, ByVal sucursal_Descripcion_Desde As String, ByVal sucursal_Hasta As String, ByVal sucursal_Descripcion_Hasta As String, ByVal Proveedor_desde As String, ByVal Prov_descripcion_desde As String, ByVal Proveedor_hasta As String, ByVal Prov_descripcion_hasta As String, ByVal comprobanteDesde As String, ByVal comprobanteDescripcionDesde As String, ByVal comprobanteHasta As String, ByVal comprobanteDescripcionHasta As String, ByVal numeroDesde As String, ByVal numeroHasta As String, ByVal zona_desde As String, ByVal zona_descripcion_desde As String, ByVal zona_hasta As String, ByVal zona_descripcion_hasta As String, ByVal monedaDesde As String, ByVal monedaDescripciondesde As String, ByVal monedaHasta As String, ByVal monedaDescripcionHasta As String, ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet
        ds.Clear()
        sql = ""
        ' Zona is a left join, so a supplier without a zone still appears with ZONA null. The
        ' inner join to COMPRAS drops returns whose CODCOMPRA matches no purchase. Sorting uses
        ' D.FECHADEVOLUCION itself rather than its dd/mm/yyyy text, so dates within a branch come
        ' out in calendar order.
        sql = " SELECT D.CODDEVOLUCION AS CODDEVOLUCION, RTRIM (D.NUMDEVOLUCION) AS NUMERO, RTRIM(T.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " & _
            " D.PORCENTAJEDESCUENTO AS DESCUENTO, D.COTIZACION1 AS COTIZACION, " & _
            " CONVERT(VARCHAR(10), D.FECGRA, 103) AS FECHAINGRESO, " & _
            " CONVERT(VARCHAR(10),D.FECHADEVOLUCION,103) AS FECHADEVOLUCION, " & _
            " D.TOTALEXENTA AS TOTALEXENTA, D.TOTALGRAVADA AS TOTALGRAVADA, " & _
            " D.TOTALIVA AS TOTALIVA, D.TOTALDESCUENTO AS MONTODESCUENTO, " & _
            " (D.TOTALEXENTA + D.TOTALGRAVADA + D.TOTALIVA - D.TOTALDESCUENTO) AS TOTALFACTURA, " & _
            " DD.CANTIDADDEVUELTA AS CANTIDAD, " & _
            " DD.COSTOBRUTO AS COSTOBRUTO, DD.COSTONETO AS COSTONETO, " & _
            " DD.CANTIDADDEVUELTA * DD.COSTONETO AS TOTALNETO, " & _
            " DD.CANTIDADDEVUELTA * DD.COSTOBRUTO AS TOTALBRUTO, " & _
            " M.CODMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, P.CODPRODUCTO AS CODPRODUCTO, " & _
            " RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE, " & _
            " RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, P.CODLINEA AS CODLINEA, " & _
            " RTRIM(Z.DESZONA) AS ZONA, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
            " RTRIM(PR.APELLIDO) + ' ' + RTRIM(PR.NOMBRE) AS PROVEEDOR, " & _
            " RTRIM(PR.NUMPROVEEDOR) AS NUMPROVEEDOR " & _
            " FROM DEVOLUCIONCOMPRA D INNER JOIN TIPOCOMPROBANTE T ON D.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
            " INNER JOIN SUCURSAL S ON D.CODSUCURSAL = S.CODSUCURSAL " & _
            " INNER JOIN MONEDA M ON D.CODMONEDA = M.CODMONEDA " & _
            " INNER JOIN PROVEEDOR PR ON D.CODPROVEEDOR = PR.CODPROVEEDOR " & _
            " LEFT OUTER JOIN ZONA Z ON PR.CODZONA = Z.CODZONA " & _
            " INNER JOIN DEVOLUCIONCOMPRADETALLE DD ON D.CODDEVOLUCION = DD.CODDEVOLUCION " & _
            " INNER JOIN PRODUCTOS P ON DD.CODPRODUCTO = P.CODPRODUCTO " & _
            " INNER JOIN COMPRAS C ON D.CODCOMPRA = C.CODCOMPRA " & _
            " WHERE D.CODEMPRESA =  " & empCodigo & "  " & condiciones & " " & _
            " ORDER BY NUMSUCURSAL, D.FECHADEVOLUCION, NUMTIPOCOMPRO, NUMERO, LINEANUMERO "
        Try
            ' The layout file must provide the same Detalle and Cabecera tables used by the budget
            ' report.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            'Asignando la conexion a utilizar
            cmd.Connection = sqlc
            'Asignando la consulta sql a ejecutar
            cmd.CommandText = sql
            'Ejecutando el comando sql
            dr = cmd.ExecuteReader
            Try
                While dr.Read
                    row = ds.Tables("Detalle").NewRow
                    row("Campo1") = dr("NUMSUCURSAL")
                    row("Campo2") = dr("FECHADEVOLUCION")
                    row("Campo3") = dr("NUMTIPOCOMPRO")
                    row("Campo15") = dr("SUCURSAL")
                    row("Campo17") = dr("TIPOCOMPROBANTE")
                    row("Campo4") = dr("NUMERO")
                    row("Campo5") = dr("PROVEEDOR")
                    row("Campo7") = dr("MONEDA")
                    row("Campo8") = dr("CODIGO")
                    row("Campo9") = dr("DESCRIPCION")
                    row("Campo10") = dr("NUMTIPOCOMPRO")
                    ' ZONA can be DBNull through the left join, and in that case the cell is
                    ' stored as null.
                    row("Campo12") = dr("ZONA")
                    row("Campo14") = dr("NUMPROVEEDOR")
                    row("Numero1") = dr("COTIZACION")
                    row("Numero2") = dr("CANTIDAD")
                    row("Numero3") = dr("COSTOBRUTO")
                    row("Numero4") = dr("COSTONETO")
                    ' Numero13 is always the gross cost total, quantity returned × COSTOBRUTO,
                    ' rounded to candecimales. Numero5 below carries the net total instead.
                    row("Numero13") = Math.Round(dr("TOTALBRUTO"), candecimales)
                    row("Numero6") = dr("TOTALEXENTA")
                    row("Numero7") = dr("TOTALGRAVADA")
                    row("Numero8") = dr("TOTALIVA")
                    row("Numero10") = dr("TOTALFACTURA")
                    row("Numero11") = dr("DESCUENTO")
                    row("Campo13") = "NORMAL"
                    ' Uses the same conversion rule as the budget report: amounts in another
                    ' currency become amount × the return's rate / cotizacion.
                    If codMoneda = dr("CODMONEDA") Then
                        row("Numero12") = dr("TOTALFACTURA")
                        row("Numero5") = dr("TOTALNETO")
                    Else
                        row("Numero12") = (dr("TOTALFACTURA") * dr("COTIZACION")) / cotizacion
                        row("Numero5") = (dr("TOTALNETO") * dr("COTIZACION")) / cotizacion
                    End If
                    ds.Tables("Detalle").Rows.Add(row)
                End While
                ' The header stores the supplier descriptions in Campo18 and Campo19. Campo20 and
                ' Campo21 stay empty in this report.
                row = ds.Tables("Cabecera").NewRow
                row("Numero1") = titulo
                row("Campo1") = empDescripcion
                row("Campo16") = sucursal_Descripcion_Desde
                row("Campo17") = sucursal_Descripcion_Hasta
                row("Campo18") = Prov_descripcion_desde
                row("Campo19") = Prov_descripcion_hasta
                row("Campo22") = comprobanteDescripcionDesde
                row("Campo23") = comprobanteDescripcionHasta
                row("Campo24") = numeroDesde
                row("Campo25") = numeroHasta
                row("Campo26") = zona_descripcion_desde
                row("Campo27") = zona_descripcion_hasta
                row("Campo31") = monedaDesde
                row("Campo32") = monedaHasta
                row("Campo14") = fechaDesde
                row("campo15") = fechaHasta
                row("Campo2") = moneda_informe
                row("Numero2") = cotizacion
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
        Finally
            ser.Cerrar(sqlc)
        End Try
        ' This is the same shared ds field the budget report returns, so running either report
        ' empties the other's result.
        Return ds
    End Function


End Class
