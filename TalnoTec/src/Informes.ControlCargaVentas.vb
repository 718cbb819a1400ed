Imports BD.ABD
Imports System.Data.SqlClient
Imports TxtMoneda
Partial Public Class Informes

    ''' <summary>
    ''' Builds the sales-entry control report from one query over sale detail lines. Each line
    ''' becomes a row in the "Detalle" table of the shared DataSet, and one "Cabecera" row carries
    ''' the filter descriptions. Rows are filtered only by the company, ESTADO = 0 and the SQL text
    ''' in condiciones, which is concatenated as is, so it must start with its own AND/OR. total = 1
    ''' puts gross line totals in Numero13; any other value puts net totals there. On a handled
    ''' error the DataSet comes back cleared instead of an exception reaching the caller.
    ''' </summary>
    Public Function infControlCargaVentas(ByVal codMoneda As Long, ByVal moneda_informe As String, ByVal cotizacion As String, _
                                          ByVal candecimales As Integer, _
                                          ByVal sucursal_Desde As String, ByVal sucursal_Descripcion_Desde As String, _
                                          ByVal sucursal_Hasta As String, ByVal sucursal_Descripcion_Hasta As String, _
                                          ByVal cliente_desde As String, ByVal cli_descripcion_desde As String, _
                                          ByVal cliente_hasta As String, ByVal cli_descripcion_hasta As String, _
                                          ByVal vendedor_desde As String, ByVal vend_descripcion_desde As String, _
                                          ByVal vendedor_hasta As String, ByVal vend_descripcion_hasta As String, _
                                          ByVal comprobanteDesde As String, ByVal comprobanteDescripcionDesde As String, _
                                          ByVal comprobanteHasta As String, ByVal comprobanteDescripcionHasta As String, _
                                          ByVal numeroDesde As String, ByVal numeroHasta As String, _
                                          ByVal zona_desde As String, ByVal zona_descripcion_desde As String, _
                                          ByVal zona_hasta As String, ByVal zona_descripcion_hasta As String, _
                                          ByVal monedaDesde As String, ByVal monedaDescripciondesde As String, _
                                          ByVal monedaHasta As String, ByVal monedaDescripcionHasta As String, _
                                          ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal condiciones As String, _
                                          ByVal titulo As Byte, ByVal total As Byte) As DataSet
        ' ds, sql, cmd, dr and row are instance members reused by every report in this class, so
        ' clearing first keeps rows from a previously built report out of this one.
        ds.Clear()
        sql = ""
        ' Each result row is one detail line joined to its sale header, so header amounts such as
        ' TOTALEXENTA or TOTALFACTURA repeat on every line of the same sale. TOTALFACTURA is
        ' exempt + taxed + VAT − discount, e.g. 100 + 200 + 20 − 10 = 310. Dates come back as
        ' dd/mm/yyyy text (style 103). The ORDER BY casts the real FECHAVENTA column, so sales
        ' sort by date rather than by day-first text.
        sql = " SELECT V.CODVENTA AS CODVENTA, RTRIM (V.NUMVENTA) AS NUMERO, RTRIM(T.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " & _
              " V.PORCENTAJEDESCUENTO AS DESCUENTO, V.COTIZACION1 AS COTIZACION, " & _
              " CONVERT(VARCHAR(10), V.FECGRA, 103) AS FECHAINGRESO, " & _
              " CONVERT(VARCHAR(10),V.FECHAVENTA,103) AS FECHAVENTA, " & _
              " V.TOTALEXENTA AS TOTALEXENTA, V.TOTALGRAVADA AS TOTALGRAVADA, " & _
              " V.TOTALIVA AS TOTALIVA, V.ESTADO AS ESTADO, V.TOTALDESCUENTO AS MONTODESCUENTO, " & _
              " (V.TOTALEXENTA + V.TOTALGRAVADA + V.TOTALIVA - V.TOTALDESCUENTO) AS TOTALFACTURA, " & _
              " VD.CANTIDADVENTA AS CANTIDAD, " & _
              " VD.PRECIOVENTABRUTO AS PRECIOVENTABRUTO, VD.PRECIOVENTANETO AS PRECIOVENTANETO, " & _
              " VD.CANTIDADVENTA * VD.PRECIOVENTABRUTO AS TOTALBRUTO, " & _
              " VD.CANTIDADVENTA * VD.PRECIOVENTANETO AS TOTALNETO, " & _
              " M.CODMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, P.CODPRODUCTO AS CODPRODUCTO, " & _
              " RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE, RTRIM(VE.NUMVENDEDOR) + ' - ' + RTRIM(VE.DESVENDEDOR) AS VENDEDOR, " & _
              " RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
              " RTRIM(Z.DESZONA) AS ZONA, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
              " LTRIM(RTRIM(CL.APELLIDO) + ' ' + RTRIM(CL.NOMBRE)) AS CLIENTE, RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, " & _
              " CL.LIMCREDITO AS LIMITECREDITO, V.MODALIDADPAGO, V.FECGRA AS FECGRA " & _
              " FROM VENTAS V INNER JOIN TIPOCOMPROBANTE T ON V.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
              " INNER JOIN SUCURSAL S ON V.CODSUCURSAL = S.CODSUCURSAL " & _
              " INNER JOIN MONEDA M ON V.CODMONEDA = M.CODMONEDA " & _
              " INNER JOIN VENDEDOR VE ON V.CODVENDEDOR = VE.CODVENDEDOR " & _
              " INNER JOIN CLIENTES CL ON V.CODCLIENTE = CL.CODCLIENTE " & _
              " INNER JOIN ZONA Z ON CL.CODZONA = Z.CODZONA " & _
              " INNER JOIN VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA " & _
              " INNER JOIN PRODUCTOS P ON VD.CODPRODUCTO = P.CODPRODUCTO " & _
              " WHERE V.CODEMPRESA = " & empCodigo & _
              " AND V.ESTADO = 0 " & condiciones & _
              "  ORDER BY NUMSUCURSAL, CAST(V.FECHAVENTA AS DATETIME), NUMTIPOCOMPRO, NUMERO, LINEANUMERO "
        Try
            ' ReadXml loads the report's table layout from the file at direccion; the "Detalle"
            ' and "Cabecera" tables filled below must exist after this call.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            ' The inner Finally closes the connection whether the read completes, throws a
            ' SqlException or throws anything else that escapes to the outer handler.
            Try
                cmd.Connection = sqlc
                cmd.CommandText = sql
                dr = cmd.ExecuteReader
                While dr.Read
                    ' Campo3 and Campo10 both receive NUMTIPOCOMPRO.
                    row = ds.Tables("Detalle").NewRow
                    row.Item("Campo1") = dr.Item("NUMSUCURSAL")
                    row.Item("Campo2") = dr.Item("FECHAVENTA")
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
                    row.Item("Numero1") = dr.Item("COTIZACION")
                    row.Item("Numero2") = dr.Item("CANTIDAD")
                    row.Item("Numero3") = dr.Item("PRECIOVENTABRUTO")
                    row.Item("Numero4") = dr.Item("PRECIOVENTANETO")
                    ' Only Numero13 is rounded. With candecimales = 2, a line total of 12.3456 is
                    ' stored as 12.35.
                    If total = 1 Then
                        row.Item("Numero13") = Math.Round(dr.Item("TOTALBRUTO"), candecimales)
                    Else
                        row.Item("Numero13") = Math.Round(dr.Item("TOTALNETO"), candecimales)
                    End If
                    row.Item("Numero6") = dr.Item("TOTALEXENTA")
                    row.Item("Numero7") = dr.Item("TOTALGRAVADA")
                    row.Item("Numero8") = dr.Item("TOTALIVA")
                    row.Item("Numero9") = dr.Item("MONTODESCUENTO")
                    row.Item("Numero10") = dr.Item("TOTALFACTURA")
                    row.Item("Numero11") = dr.Item("DESCUENTO")
                    ' The query only returns ESTADO = 0 sales, so the status label is fixed here
                    ' rather than derived from the row.
                    row.Item("Campo13") = "NORMAL"
                    'si la moneda de la venta es la misma que la del informe, no se hace nada, si no, se convierte a la moneda del informe
                    If codMoneda = dr.Item("CODMONEDA") Then
                        row.Item("Numero12") = dr.Item("TOTALFACTURA")
                        row.Item("Numero5") = dr.Item("TOTALNETO")
                    Else
                        row.Item("Numero12") = (dr.Item("TOTALFACTURA") * dr.Item("COTIZACION")) / cotizacion
                        row.Item("Numero5") = (dr.Item("TOTALNETO") * dr.Item("COTIZACION")) / cotizacion
                    End If
                    ' Campo20 receives the raw entry timestamp, not the dd/mm/yyyy text.
                    row.Item("Campo20") = dr.Item("FECGRA")
                    ds.Tables("Detalle").Rows.Add(row)
                End While
                ' The header row is added once, after all detail lines. Numero2 keeps the report
                ' rate so the printed report can show which cotizacion was used.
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
                row.Item("campo15") = fechaHasta
                row.Item("Campo2") = moneda_informe
                row.Item("Numero2") = cotizacion
                ds.Tables("Cabecera").Rows.Add(row)
            Catch ex As SqlException
                MsgBox(ex.ToString)
                ds.Clear()
                Return ds
            Finally
                ser.Cerrar(sqlc)
            End Try
        Catch w As Exception
            MsgBox(w.ToString)
            ds.Clear()
            Return ds
        Finally

        End Try
        Return ds
    End Function
End Class
