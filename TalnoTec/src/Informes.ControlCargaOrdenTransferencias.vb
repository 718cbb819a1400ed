Imports BD
Imports System.Data.SqlClient

Partial Public Class Informes

    ''' <summary>
    ''' Builds the purchase-order control report: one Detalle row per order line and one Cabecera
    ''' row with the filter descriptions. moneda_informe is the report currency code compared with
    ''' each order's currency, and cotizacion is the Decimal divisor used for conversion. Rows are
    ''' limited by condiciones, which is appended after the company filter.
    ''' </summary>
    Public Function infControlCargaOrden(ByVal moneda_informe As Long, ByVal moneda_descripcion As String, ByVal cotizacion As Decimal, ByVal candecimales As Integer, ByVal sucursal_desde As String, ByVal suc_descripcion_desde As String, ByVal sucursal_hasta As String, ByVal suc_descripcion_hasta As String,
                                         ByVal codigo_desde As String, ByVal cod_descripcion_desde As String, ByVal codigo_hasta As String, ByVal cod_descripcion_hasta As String,
                                         ByVal comprobante_desde As String, ByVal comprobante_descripcion_desde As String, ByVal comprobante_hasta As String, ByVal comprobante_descripcion_hasta As String,
                                         ByVal moneda_desde As String, ByVal moneda_descripcion_desde As String, ByVal moneda_hasta As String, ByVal moneda_descripcion_hasta As String,
                                         ByVal fecha_desde As String, ByVal fecha_hasta As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet

        ' Clears the shared ds so rows from a previous report do not mix with these.
        ds.Clear()
        sql = ""
        ' TOTAL is quantity × cost in the order's currency, and TOTALINFORME is the same amount
        ' multiplied by the order's COTIZACION1. Example: quantity 5, cost 20, rate 7000 gives 100
        ' and 700000. CANTAUTORIZADO falls back to 0 when no quantity has been authorised.
        sql = " SELECT RTRIM(OC.NUMORDENCOMPRA) AS NUMORDENCOMPRA, OC.PLAZOENTREGA, " &
              " CONVERT(VARCHAR(10),OC.FECHAORDEN,103) AS FECHAORDEN, " &
              " RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " &
              " OCD.CANTIDAD AS CANTIDAD, OCD.COSTO AS COSTO, ISNULL(OCD.CANTIDADAUTORI,0) AS CANTAUTORIZADO, " &
              " OC.COTIZACION1 AS COTIZACION1, OC.COTIZACION2 AS COTIZACION2, " &
              " OCD.CANTIDAD*OCD.COSTO AS TOTAL, P.CODLINEA AS CODLINEA, " &
              " (OCD.CANTIDAD*OCD.COSTO) * OC.COTIZACION1 AS TOTALINFORME, " &
              " OC.CODMONEDA AS CODMONEDA,RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, " &
              " RTRIM(PRO.NUMPROVEEDOR) AS NUMPROVEEDOR, RTRIM(PRO.APELLIDO)+' '+RTRIM(PRO.NOMBRE) AS DESPROVEEDOR, " &
              " RTRIM(TC.NUMTIPOCOMPRO) AS TIPOCOMPROBANTE,RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " &
              " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL " &
              " FROM ORDENCOMPRA OC " &
              " INNER JOIN ORDENCOMPRADETALLE OCD ON OC.CODORDENCOMPRA = OCD.CODORDENCOMPRA " &
              " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = OCD.CODPRODUCTO " &
              " INNER JOIN MONEDA M ON M.CODMONEDA = OC.CODMONEDA " &
              " INNER JOIN PROVEEDOR PRO ON PRO.CODPROVEEDOR = OC.CODPROVEEDOR " &
              " INNER JOIN TIPOCOMPROBANTE TC ON OC.CODCOMPROBANTE = TC.CODCOMPROBANTE " &
              " INNER JOIN SUCURSAL S ON OC.CODSUCURSAL = S.CODSUCURSAL " &
              " WHERE OC.CODEMPRESA = " & empCodigo & " " & condiciones & " " &
              " ORDER BY NUMSUCURSAL, TIPOCOMPROBANTE, NUMORDENCOMPRA, LINEANUMERO "

        Try
            ' The tables filled below come from the XML at direccion and must contain every
            ' CampoN/NumeroN column used.
            ds.ReadXml(direccion)

            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            Try
                ' The query executes inside the inner Try, so its SqlException is shown and clears
                ' ds.
                dr = cmd.ExecuteReader
                Do While dr.Read()

                    row = ds.Tables("Detalle").NewRow

                    row("Campo1") = dr("SUCURSAL")
                    row("Campo3") = dr("DESCOMPROBANTE")
                    row("Campo4") = dr("NUMORDENCOMPRA")
                    row("Campo7") = dr("CODIGO")
                    ' Campo9 is fixed at "0" for every order line.
                    row("Campo9") = "0"
                    row("Campo2") = dr("FECHAORDEN")
                    row("Campo5") = dr("DESPROVEEDOR")
                    row("Campo6") = dr("DESMONEDA")
                    row("Numero4") = dr("COTIZACION1")
                    row("Campo8") = dr("DESCRIPCION")
                    row("Numero5") = dr("CANTIDAD")
                    ' Numero8 carries the authorised quantity, beside the ordered quantity in
                    ' Numero5.
                    row("Numero8") = dr("CANTAUTORIZADO")
                    row("Numero6") = dr("COSTO")
                    ' Numero7 keeps the native total unrounded.
                    row("Numero7") = dr("TOTAL")
                    ' Orders in the report currency use their total rounded to candecimales.
                    ' Others divide TOTALINFORME by cotizacion, e.g. 700000 / 7000 gives 100.
                    If dr("CODMONEDA") = moneda_informe Then
                        row("Numero10") = Math.Round(dr("TOTAL"), candecimales)
                    Else
                        row("Numero10") = Math.Round(dr("TOTALINFORME") / cotizacion, candecimales)
                    End If
                    ds.Tables("Detalle").Rows.Add(row)

                Loop

                ' Cargar la fila nueva de parametros en la tabla Cabecera
                ' Campo1 descripcion de la empresa
                row = ds.Tables("Cabecera").NewRow

                row("Numero1") = titulo
                row("Campo1") = empDescripcion
                row("Campo16") = suc_descripcion_desde
                row("Campo17") = suc_descripcion_hasta
                row("Campo18") = cod_descripcion_desde
                row("Campo19") = cod_descripcion_hasta
                row("Campo24") = comprobante_descripcion_desde
                row("Campo25") = comprobante_descripcion_hasta
                row("Campo26") = moneda_descripcion_desde
                row("Campo27") = moneda_descripcion_hasta
                row("Campo14") = fecha_desde
                row("Campo15") = fecha_hasta
                row("Campo28") = moneda_descripcion
                ' Campo29 stores the report rate that divided the converted totals.
                row("Campo29") = cotizacion

                ds.Tables("Cabecera").Rows.Add(row)

            Catch ex As SqlException
                MsgBox(ex.ToString)
                ds.Clear()
            Finally
                ser.Cerrar(sqlc)
            End Try

        Catch ex As Exception
            ' Failures while loading the XML or opening the connection are shown here and leave ds
            ' without rows.
            MsgBox(ex.ToString)
            ds.Clear()

        Finally

        End Try

        ' Returns the shared ds, whose rows the next report call will clear.
        Return ds

    End Function


    ''' <summary>
    ''' Builds the branch-transfer control report. It writes one Detalle row for each transferred
    ''' product line, showing the origin and destination branches, followed by one Cabecera row.
    ''' tipoCosto 0 values lines at the stored average cost and any other value at the last cost.
    ''' cotizacion is text and is converted at run time when used as a divisor.
    ''' </summary>
    Public Function infControlCargaTransferencias(ByVal codMoneda As Long, ByVal moneda As String, ByVal cotizacion As String, ByVal candecimales As Integer,
                                                  ByVal sucursalOrigenDesde As String, ByVal sucursalOrigenDescripcionDesde As String, ByVal sucursalOrigenHasta As String, ByVal sucursalOrigenDescripcionHasta As String,
                                                  ByVal sucursalDestinoDesde As String, ByVal sucursalDestinoDescripcionDesde As String, ByVal sucursalDestinoHasta As String, ByVal sucursalDestinoDescripcionHasta As String,
                                                  ByVal comprobanteDesde As String, ByVal comprobanteDescripcionDesde As String, ByVal comprobanteHasta As String, ByVal comprobanteDescripcionHasta As String,
                                                  ByVal numeroDesde As String, ByVal numeroHasta As String,
                                                  ByVal monedaDesde As String, ByVal monedaDescripciondesde As String, ByVal monedaHasta As String, ByVal monedaDescripcionHasta As String,
                                                  ByVal fechaDesde As String, ByVal fechaHasta As String,
                                                  ByVal condiciones As String, ByVal titulo As Byte, ByVal tipoCosto As Byte) As DataSet

        ds.Clear()
        sql = ""
        ' candecimales is written into the SQL, so TOTAL arrives already rounded by the server's
        ' ROUND, e.g. 3 × 1.005 at 2 places gives 3.02. ULTIMACOTIZACION is the latest FACTORVENTA
        ' of the product's currency dated on or before the transfer, or 0 if none exists. ORDER BY
        ' follows condiciones with no leading space, so condiciones must end in a space.
        sql = "SELECT RTRIM(SO.NUMSUCURSAL) AS NUMSUCURSALORIGEN, RTRIM(SO.DESSUCURSAL) AS DESSUCURSALORIGEN, " &
              "RTRIM(SD.NUMSUCURSAL) AS NUMSUCURSALDESTINO, RTRIM(SD.DESSUCURSAL) AS DESSUCURSALDESTINO, " &
              "CONVERT(VARCHAR(10),TRA.FECHATRANSFERENCIA,103) AS FECHATRANSFERENCIA, RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, " &
              "RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE, TRA.CODTRANSFERENCIA, RTRIM(TRA.NUMTRANSFERENCIA)AS NUMERO, " &
              "M.CODMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, TRA.COTIZACION1 AS COTIZACION, P.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGO, " &
              "RTRIM(P.DESPRODUCTO) AS DESCRIPCION, P.CODLINEA AS CODLINEA, TRAD.CANTIDADTRANFERENCIA AS CANTIDAD, TRAD.COSTOULTIMO AS COSTOULTIMO, " &
              "TRAD.COSTOULTIMO * TRA.COTIZACION1 AS COSTOULTIMOINFORME, ROUND(TRAD.CANTIDADTRANFERENCIA * TRAD.COSTOULTIMO, " & candecimales & ") AS TOTAL, " &
              "TRAD.CANTIDADTRANFERENCIA * TRAD.COSTOULTIMO * TRA.COTIZACION1 AS TOTALINFORME, ISNULL(TRAD.COSTOPROMEDIO,0) AS COSTOPPRECALCULADO, " &
              "ISNULL((SELECT FACTORVENTA FROM COTIZACION WHERE FECHAMOVIMIENTO = (SELECT  MAX(FECHAMOVIMIENTO) AS MAXIMO " &
              "FROM COTIZACION WHERE CODEMPRESA = " & empCodigo & " AND CODMONEDA = P.CODMONEDA AND FECHAMOVIMIENTO <= TRA.FECHATRANSFERENCIA)AND " &
              "CODEMPRESA = " & empCodigo & " AND CODMONEDA = P.CODMONEDA), 0) AS ULTIMACOTIZACION " &
              "FROM TRANFERENCIA TRA " &
              "INNER JOIN SUCURSAL SO ON TRA.CODSUCURSAL = SO.CODSUCURSAL " &
              "INNER JOIN SUCURSAL SD ON TRA.SUCURSALDESTINO = SD.CODSUCURSAL " &
              "INNER JOIN TIPOCOMPROBANTE T ON TRA.CODCOMPROBANTE = T.CODCOMPROBANTE " &
              "INNER JOIN MONEDA M ON TRA.CODMONEDA = M.CODMONEDA " &
              "INNER JOIN TRANSFERENCIASDETALLE TRAD ON TRA.CODTRANSFERENCIA = TRAD.CODTRANSFERENCIA " &
              "INNER JOIN PRODUCTOS P ON TRAD.CODPRODUCTO = P.CODPRODUCTO " &
              "WHERE TRA.CODEMPRESA = " & empCodigo & " " & condiciones & "ORDER BY NUMSUCURSALORIGEN, NUMSUCURSALDESTINO, NUMTIPOCOMPRO, TRA.FECHATRANSFERENCIA, NUMERO, LINEANUMERO "


        Try

            ' Loads the Detalle and Cabecera tables whose columns are filled below from the XML at
            ' direccion.
            ds.ReadXml(direccion)

            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql

            Try
                ' Because execution is inside the inner Try, a query error is shown and empties
                ' ds.
                dr = cmd.ExecuteReader


                Do While dr.Read()

                    row = ds.Tables("Detalle").NewRow

                    row("Campo1") = dr("NUMSUCURSALORIGEN")
                    row("Campo2") = dr("FECHATRANSFERENCIA")
                    row("Campo3") = dr("NUMCOMPROBANTE")
                    row("Campo4") = dr("NUMERO")
                    row("Campo5") = dr("NUMSUCURSALDESTINO")
                    row("Campo6") = dr("MONEDA")
                    row("Campo7") = dr("CODIGO")
                    row("Campo8") = dr("DESCRIPCION")
                    row("Campo9") = dr("DESSUCURSALORIGEN")
                    row("Campo10") = dr("DESSUCURSALDESTINO")
                    row("Campo11") = dr("TIPOCOMPROBANTE")
                    row("Numero4") = dr("COTIZACION")
                    row("Numero5") = dr("CANTIDAD")

                    ' Numero6 and Numero7 are in the transfer's currency. The average-cost total
                    ' is rounded here, while the last-cost total reuses the server-rounded TOTAL.
                    If tipoCosto = 0 Then
                        row("Numero6") = dr("COSTOPPRECALCULADO")
                        row("Numero7") = Math.Round(dr("COSTOPPRECALCULADO") * dr("CANTIDAD"), candecimales)
                    Else
                        row("Numero6") = dr("COSTOULTIMO")
                        row("Numero7") = dr("TOTAL")
                    End If


                    ' Numero8 is the line amount in the report currency. It is a plain copy when
                    ' the transfer is already in that currency and a conversion otherwise.
                    If codMoneda = dr("CODMONEDA") Then
                        If tipoCosto = 0 Then

                            row("Numero8") = Math.Round(dr("COSTOPPRECALCULADO") * dr("CANTIDAD"), candecimales)
                        Else
                            row("Numero8") = dr("TOTAL")
                        End If

                    Else
                        If tipoCosto = 0 Then
                            ' Average cost converts with ULTIMACOTIZACION, the rate of the
                            ' product's currency, rather than the transfer's rate. Example: cost
                            ' 2, rate 7000, cotizacion "7000", quantity 3 gives 6. A missing rate
                            ' row yields 0.
                            row("Numero8") = Math.Round(((dr("COSTOPPRECALCULADO") * dr("ULTIMACOTIZACION")) / cotizacion) * dr("CANTIDAD"), candecimales)
                        Else
                            ' Last cost converts with the transfer's own rate already applied in
                            ' TOTALINFORME, so only the division by the report rate remains.
                            row("Numero8") = Math.Round(dr("TOTALINFORME") / cotizacion, candecimales)
                        End If

                    End If

                    ds.Tables("Detalle").Rows.Add(row)
                Loop


                ' The header row is added even when no transfer matched. The destination range is
                ' stored in Campo22 and campo24, and the number range in Campo6 and Campo7.
                row = ds.Tables("Cabecera").NewRow

                row("Numero1") = titulo

                row("Campo1") = empDescripcion
                row("Campo16") = sucursalOrigenDescripcionDesde
                row("Campo17") = sucursalOrigenDescripcionHasta
                row("Campo22") = sucursalDestinoDescripcionDesde
                ' Name lookup on the row falls back to a case-insensitive match, so "campo24"
                ' fills Campo24.
                row("campo24") = sucursalDestinoDescripcionHasta
                row("Campo18") = comprobanteDescripcionDesde
                row("Campo19") = comprobanteDescripcionHasta
                row("Campo6") = numeroDesde
                row("Campo7") = numeroHasta
                row("Campo14") = fechaDesde
                row("Campo15") = fechaHasta
                row("Campo28") = moneda
                row("Campo29") = cotizacion
                ' Campo30 labels the costing basis with the same tipoCosto rule used for the
                ' lines.
                If tipoCosto = 0 Then
                    row("Campo30") = "Promedio"
                Else
                    row("Campo30") = "Unitario"
                End If


                ds.Tables("Cabecera").Rows.Add(row)

            Catch ex As SqlException

                ' A SqlException from the query or the reading loop is shown, and ds is emptied so
                ' no partial report is returned.
                MsgBox(ex.ToString)
                ds.Clear()

            Finally

                ' Closes the connection after reading, whether it succeeded or failed.
                ser.Cerrar(sqlc)

            End Try

        Catch ex As Exception

            ' Failures in loading the XML or opening the connection are reported here, and the
            ' caller still receives ds with its rows cleared.
            MsgBox(ex.ToString)
            ds.Clear()

        Finally

        End Try

        ' Every path returns the same shared ds instance.
        Return ds
    End Function


End Class
