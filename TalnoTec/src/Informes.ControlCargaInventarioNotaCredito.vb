Imports System.Data
Imports System.Data.SqlClient

Partial Public Class Informes

    ''' <summary>
    ''' Builds the inventory-load control report. It writes one Detalle row for each inventory
    ''' detail line, with its branch, voucher type, type label and last cost, followed by one
    ''' Cabecera row. Only COSTOULTIMO feeds the cost columns. Rows are limited by condiciones,
    ''' which is appended after the company filter, and the text cotizacion is converted at run time
    ''' wherever it is used as a divisor.
    ''' </summary>
    Public Function infControlCargaInventario(ByVal codMoneda As Long, ByVal moneda As String, ByVal cotizacion As String, ByVal candecimales As Integer, ByVal sucursalDesde As String, ByVal sucursalDescripcionDesde As String, ByVal sucursalHasta As String,
                                              ByVal sucursalDescripcionHasta As String, ByVal comprobanteDesde As String, ByVal comprobanteDescripcionDesde As String, ByVal comprobanteHasta As String, ByVal comprobanteDescripcionHasta As String,
                                              ByVal numeroDesde As String, ByVal numeroHasta As String, ByVal monedaDesde As String, ByVal monedaDescripciondesde As String, ByVal monedaHasta As String, ByVal monedaDescripcionHasta As String, ByVal fechaDesde As String,
                                              ByVal fechaHasta As String, ByVal condiciones As String, ByVal TARJETA As Long, ByVal ESN As Long, ByVal SIMCARD As Long, ByVal mostrarDetalle As Boolean, ByVal titulo As Byte, ByVal tipoCosto As Byte) As DataSet
        ' Removes rows from the shared ds left by an earlier report.
        ds.Clear()
        sql = ""

        ' The query prepares native values (TOTAL = quantity × last cost) and the same values
        ' multiplied by the inventory's COTIZACION1, so the loop only has to divide by the report
        ' rate. Example: quantity 4, cost 2.5, rate 7000 gives TOTAL 10 and TOTALINFORME 70000.
        ' Three columns are named CODMONEDA. Name lookup on the reader returns the first,
        ' I.CODMONEDA, which equals M.CODMONEDA through the join.
        sql = " SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " &
              " CONVERT(VARCHAR(10),I.FECHAINVENTARIO,103) AS FECHAINVENTARIO, RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPRO, " &
              "  RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE, RTRIM (I.NUMINVENTARIO) AS NROINVENTARIO, " &
              "  RTRIM(M.DESMONEDA) AS MONEDA, I.TIPOINVENTARIO AS TIPOINVENTARIO, P.CODPRODUCTO, I.COTIZACION1 AS COTIZACION, " &
              " RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, IND.CANTIDAD AS CANTIDAD,  " &
              " I.CODMONEDA AS CODMONEDA, " &
              " IND.COSTOULTIMO * I.COTIZACION1 AS ULTIMOCOSTOINFORME, IND.COSTOULTIMO AS ULTIMOCOSTO,  " &
              " IND.CANTIDAD * IND.COSTOULTIMO AS TOTAL, " &
              " IND.CANTIDAD * IND.COSTOULTIMO * I.COTIZACION1 AS TOTALINFORME,  " &
              " CONVERT(VARCHAR(10),I.FECGRA,103) AS FECHAINGRESO, M.CODMONEDA, P.CODMONEDA " &
              "  FROM INVENTARIO I " &
              " INNER JOIN INVENTARIODETALLE IND ON I.CODINVENTARIO = IND.CODINVENTARIO " &
              " INNER JOIN PRODUCTOS P ON IND.CODPRODUCTO = P.CODPRODUCTO " &
              " INNER JOIN SUCURSAL S ON I.CODSUCURSAL = S.CODSUCURSAL " &
              " INNER JOIN MONEDA M ON I.CODMONEDA = M.CODMONEDA " &
              " INNER JOIN TIPOCOMPROBANTE T ON I.CODCOMPROBANTE = T.CODCOMPROBANTE " &
              " WHERE I.CODEMPRESA = " & empCodigo & " " & condiciones &
              "  ORDER BY S.NUMSUCURSAL, I.TIPOINVENTARIO, T.NUMTIPOCOMPRO, I.FECHAINVENTARIO, I.NUMINVENTARIO, LINEANUMERO "

        Try
            ' The Detalle and Cabecera tables come from the XML at direccion, and their
            ' CampoN/NumeroN columns must exist for the assignments below.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql

            Try
                ' ExecuteReader sits inside the inner Try here, so a SqlException raised by the
                ' query itself is shown and empties ds before the connection is closed.
                dr = cmd.ExecuteReader
                While dr.Read
                    row = ds.Tables("Detalle").NewRow
                    row.Item("Campo1") = dr("NUMSUCURSAL")
                    row.Item("Campo10") = dr("SUCURSAL")
                    ' TIPOINVENTARIO 0 prints PARCIAL, and any other value prints GENERAL.
                    If dr("TIPOINVENTARIO") = 0 Then
                        row.Item("Campo5") = "PARCIAL"
                    Else
                        row.Item("Campo5") = "GENERAL"
                    End If
                    row.Item("Campo3") = dr("NUMCOMPRO")
                    row.Item("Campo9") = dr("TIPOCOMPROBANTE")
                    row.Item("Campo4") = dr("NROINVENTARIO")
                    row.Item("Campo2") = dr("FECHAINVENTARIO")
                    row.Item("Campo6") = dr("MONEDA")
                    row.Item("Numero4") = dr("COTIZACION")
                    row.Item("Campo7") = dr("CODIGO")
                    row.Item("Campo8") = dr("DESCRIPCION")
                    row.Item("Numero5") = dr("CANTIDAD")
                    row.Item("Numero5") = dr("CANTIDAD")
                    ' Numero7 keeps the native total unrounded, while Numero10 below is rounded to
                    ' candecimales.
                    row.Item("Numero7") = dr("TOTAL")

                    ' Inventories already in the report currency copy the native total and cost.
                    ' Other inventories divide the local-terms values by the report rate, e.g.
                    ' TOTALINFORME 70000 with cotizacion "7000" gives 10, and with "1" gives
                    ' 70000.
                    If codMoneda = dr("CODMONEDA") Then
                        row.Item("Numero10") = Math.Round(dr("TOTAL"), candecimales)
                        row.Item("Numero6") = dr("ULTIMOCOSTO")
                    Else
                        row.Item("Numero10") = Math.Round(dr("TOTALINFORME") / cotizacion, candecimales)
                        row.Item("Numero6") = Math.Round(dr("ULTIMOCOSTOINFORME") / cotizacion, candecimales)
                    End If

                    ds.Tables("Detalle").Rows.Add(row)
                End While

                ' One header row is always added after the loop, even for an empty result. Here
                ' the report currency name goes to Campo29 and the rate to Numero2.
                row = ds.Tables("Cabecera").NewRow
                row.Item("Numero1") = titulo
                row.Item("Campo1") = empDescripcion
                row.Item("Campo16") = sucursalDescripcionDesde
                row.Item("Campo17") = sucursalDescripcionHasta
                row.Item("Campo18") = comprobanteDescripcionDesde
                row.Item("Campo19") = comprobanteDescripcionHasta
                row.Item("Campo20") = numeroDesde
                row.Item("Campo21") = numeroHasta
                row.Item("Campo14") = fechaDesde
                row.Item("Campo15") = fechaHasta
                row.Item("Campo29") = moneda
                row.Item("Numero2") = cotizacion

                ds.Tables("Cabecera").Rows.Add(row)
            Catch ex As SqlException
                MsgBox(ex.ToString)
                ds.Clear()
            Finally
                ' Closes the connection once reading finishes or fails.
                ser.Cerrar(sqlc)

            End Try
        Catch ex As Exception
            ' Failures outside the reading block, such as loading the XML or opening the
            ' connection, are shown here and leave ds with no rows.
            MsgBox(ex.ToString)
            ds.Clear()

        Finally

        End Try
        ' Returns the shared ds, which the next report call will clear.
        Return ds
    End Function

    ''' <summary>
    ''' Builds the credit-note control report at document level: one Detalle row per DEVOLUCION
    ''' header, with no product lines, plus one Cabecera row. Amounts are shown in the document's
    ''' currency or converted to the report currency. The company filter is passed through a T-SQL
    ''' variable, and condiciones is appended after it.
    ''' </summary>
    Public Function infControlCargaNotaCredito(ByVal codMoneda As Long, ByVal moneda_informe As String, ByVal cotizacion As String, ByVal candecimales As Integer, ByVal sucursal_Desde As String, ByVal sucursal_Descripcion_Desde As String,
                                                 ByVal sucursal_Hasta As String, ByVal sucursal_Descripcion_Hasta As String, ByVal cliente_desde As String, ByVal cli_descripcion_desde As String,
                                                 ByVal cliente_hasta As String, ByVal cli_descripcion_hasta As String, ByVal comprobanteDesde As String, ByVal comprobanteDescripcionDesde As String, ByVal comprobanteHasta As String, ByVal comprobanteDescripcionHasta As String,
                                                 ByVal numeroDesde As String, ByVal numeroHasta As String, ByVal monedaDesde As String, ByVal monedaDescripciondesde As String, ByVal monedaHasta As String, ByVal monedaDescripcionHasta As String, ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet

        ds.Clear()
        sql = ""
        ' Every amount is wrapped in ISNULL, so a missing part counts as 0. A null COTIZACION1
        ' turns the *INFORME product into null and therefore 0. TOTALGRAVADA here is taxed minus
        ' VAT, but TOTALFACTURA uses the raw taxed amount. Example: taxed 110, VAT 10, exempt 50,
        ' discount 5 gives TOTALGRAVADA 100 and TOTALFACTURA 155. Each *INFORME column repeats its
        ' expression with every amount multiplied by the document's rate.
        sql = " DECLARE @CODEMPRESA NUMERIC(18) " &
            " SET @CODEMPRESA = " & empCodigo & " " &
            " SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, " &
            " RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " &
            " CONVERT(VARCHAR(10),D.FECHADEVOLUCION,103) AS FECHADEVOLUCION, " &
            " RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " &
            " RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " &
            " D.NUMDEVOLUCION AS NUMDEVOLUCION, " &
            " RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, " &
            " RTRIM(CL.APELLIDO) + ' ' + RTRIM(CL.NOMBRE) AS CLIENTE, " &
            " ISNULL(D.TOTALGRAVADA,0) - ISNULL(D.TOTALIVA,0) AS TOTALGRAVADA, " &
            " ISNULL(D.TOTALGRAVADA*D.COTIZACION1,0) - ISNULL(D.TOTALIVA*D.COTIZACION1,0) AS TOTALGRAVADAINFORME, " &
            " ISNULL(D.TOTALEXENTA,0) AS TOTALEXENTA, " &
            " ISNULL(D.TOTALEXENTA*D.COTIZACION1,0) AS TOTALEXENTAINFORME, " &
            " ISNULL(D.TOTALDESCUENTO,0) AS TOTALDESCUENTO, " &
            " ISNULL(D.TOTALDESCUENTO*D.COTIZACION1,0) AS TOTALDESCUENTOINFORME, " &
            " ISNULL(D.TOTALIVA,0) AS TOTALIVA, " &
            " ISNULL(D.TOTALIVA*D.COTIZACION1,0) AS TOTALIVAINFORME, " &
            " ISNULL(D.TOTALGRAVADA,0) + ISNULL(D.TOTALEXENTA,0) - ISNULL(D.TOTALDESCUENTO,0) AS TOTALFACTURA, " &
            " ISNULL(D.TOTALGRAVADA*D.COTIZACION1,0) + ISNULL(D.TOTALEXENTA*D.COTIZACION1,0) - ISNULL(D.TOTALDESCUENTO*D.COTIZACION1,0) AS TOTALFACTURAINFORME, " &
            " D.CODMONEDA AS CODMONEDA " &
            " FROM DEVOLUCION  D" &
            " INNER JOIN SUCURSAL S ON D.CODSUCURSAL = S.CODSUCURSAL " &
            " INNER JOIN TIPOCOMPROBANTE TC ON  D.CODCOMPROBANTE = TC.CODCOMPROBANTE " &
            " INNER JOIN CLIENTES CL ON D.CODCLIENTE = CL.CODCLIENTE " &
            " INNER JOIN MONEDA M ON D.CODMONEDA = M.CODMONEDA " &
            " WHERE D.CODEMPRESA = @CODEMPRESA " & condiciones &
            "  ORDER BY NUMSUCURSAL,D.FECHADEVOLUCION,NUMTIPOCOMPRO,NUMDEVOLUCION "

        Try

            ' The XML at direccion supplies the Detalle and Cabecera tables whose columns are
            ' filled below.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql

            Try
                ' A failure while executing the query is caught by the inner SqlException handler
                ' and empties ds.
                dr = cmd.ExecuteReader

                While dr.Read

                    row = ds.Tables("Detalle").NewRow
                    row.Item("Campo1") = dr("NUMSUCURSAL")
                    row.Item("Campo15") = dr("DESSUCURSAL")
                    row.Item("Campo2") = dr("FECHADEVOLUCION")
                    row.Item("Campo3") = dr("NUMTIPOCOMPRO")
                    row.Item("Campo17") = dr("DESCOMPROBANTE")
                    row.Item("Campo18") = dr("NUMDEVOLUCION")
                    row.Item("Campo8") = dr("NUMCLIENTE")
                    row.Item("Campo9") = dr("CLIENTE")

                    ' Documents in the report currency copy the native amounts. Others divide the
                    ' local-terms amounts by cotizacion and round, e.g. TOTALFACTURAINFORME
                    ' 1085000 (155 × 7000) with cotizacion "7000" gives 155.
                    If codMoneda = dr("CODMONEDA") Then
                        row.Item("Numero2") = dr("TOTALGRAVADA")
                        row.Item("Numero3") = dr("TOTALEXENTA")
                        row.Item("Numero4") = dr("TOTALDESCUENTO")
                        row.Item("Numero6") = dr("TOTALIVA")
                        row.Item("Numero5") = dr("TOTALFACTURA")
                    Else

                        row.Item("Numero2") = Math.Round(dr("TOTALGRAVADAINFORME") / cotizacion, candecimales)
                        row.Item("Numero3") = Math.Round(dr("TOTALEXENTAINFORME") / cotizacion, candecimales)
                        row.Item("Numero4") = Math.Round(dr("TOTALDESCUENTOINFORME") / cotizacion, candecimales)
                        row.Item("Numero6") = Math.Round(dr("TOTALIVAINFORME") / cotizacion, candecimales)
                        row.Item("Numero5") = Math.Round(dr("TOTALFACTURAINFORME") / cotizacion, candecimales)
                    End If

                    ds.Tables("Detalle").Rows.Add(row)
                End While

                ' The header row is written even when no document matched. Currency-range codes go
                ' to Campo31 and Campo32, and the report currency name goes to Campo2.
                row = ds.Tables("Cabecera").NewRow
                row.Item("Numero1") = titulo
                row.Item("Campo1") = empDescripcion
                row.Item("Campo16") = sucursal_Descripcion_Desde
                row.Item("Campo17") = sucursal_Descripcion_Hasta
                row.Item("Campo18") = cli_descripcion_desde
                row.Item("Campo19") = cli_descripcion_hasta
                row.Item("Campo22") = comprobanteDescripcionDesde
                row.Item("Campo23") = comprobanteDescripcionHasta
                row.Item("Campo24") = numeroDesde
                row.Item("Campo25") = numeroHasta
                row.Item("Campo31") = monedaDesde
                row.Item("Campo32") = monedaHasta
                row.Item("Campo14") = fechaDesde
                ' Column lookup falls back to a case-insensitive match, so "campo15" fills
                ' Campo15.
                row.Item("campo15") = fechaHasta
                row.Item("Campo2") = moneda_informe
                row.Item("Numero2") = cotizacion
                ds.Tables("Cabecera").Rows.Add(row)
            Catch ex As SqlException
                MsgBox(ex.ToString)
                ds.Clear()
            Finally
                ser.Cerrar(sqlc)
            End Try
        Catch ex As Exception
            ' Failures in loading the XML or opening the connection arrive here, and the caller
            ' gets ds with its rows cleared.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
        End Try
        ' The same shared ds is returned on every path.
        Return ds
    End Function


End Class
