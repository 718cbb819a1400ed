Imports Funcion.BD
Imports System
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Math
Imports Ticket
Imports System.Drawing.Printing
Imports System.Security.Cryptography
Imports TxtMoneda

Partial Public Class Informes
    ''' <summary>
    ''' Builds a stock card for each product and branch pair from the main query. For each pair it
    ''' computes an opening balance, then lists every movement in the chosen window with a running
    ''' balance. Rows are selected only by empCodigo and condiciones; the range and description
    ''' arguments only fill the header. tipo picks the sort keys and titulo goes to the header. A
    ''' pair with no movements in the window adds no detail row at all.
    ''' </summary>
    Public Function InfFichaArticulo(ByVal moneda_informe As String, ByVal sucursal_desde As String, ByVal suc_descripcion_desde As String, _
                                 ByVal sucursal_hasta As String, ByVal suc_descripcion_hasta As String, _
                                 ByVal codigo_desde As String, ByVal cod_descripcion_desde As String, _
                                 ByVal codigo_hasta As String, ByVal cod_descripcion_hasta As String, _
                                 ByVal familia_desde As String, ByVal fam_descripcion_desde As String, _
                                 ByVal familia_hasta As String, ByVal fam_descripcion_hasta As String, _
                                 ByVal linea_desde As String, ByVal linea_descripcion_desde As String, _
                                 ByVal linea_hasta As String, ByVal linea_descripcion_hasta As String, _
                                 ByVal rubro_desde As String, ByVal rubro_descripcion_desde As String, _
                                 ByVal rubro_hasta As String, ByVal rubro_descripcion_hasta As String, _
                                 ByVal fecha_desde As String, ByVal fecha_hasta As String, _
                                 ByVal productos1 As String, ByVal productos2 As String, ByVal productos3 As String, _
                                 ByVal tipo As Byte, ByVal titulo As Byte, Optional ByVal condiciones As String = "", Optional ByVal orden As String = "") As DataSet
        ' Limpiamos el dataset de la anterior consulta
        ds.Clear()
        ds.Dispose()

        ' concepto first holds the sales date filter for the opening balance and is then rebuilt
        ' for the movement window. SaldoAnterior is the opening balance and SaldoActual the
        ' running balance.
        Dim concepto As String
        Dim SaldoActual, SaldoAnterior As Decimal
        Dim ejecutar As Boolean = True

        ' sqlConsul, cmd1, dr1 and sqlc1 carry the per-product queries. A second connection is
        ' needed because a SqlConnection without multiple active result sets allows only one open
        ' reader, and dr holds sqlc for the whole outer loop.
        Dim sqlConsul As String
        Dim cmd1 As New SqlCommand
        Dim dr1 As SqlDataReader

        Dim sqlc1 As New SqlConnection

        Try
            sql = ""

            ' Returns one row per product and branch that has a PRODUCTOSUCURSAL row. The ORDEN*
            ' columns left-pad codes with zeros to 5 characters (25 for the barcode) so that text
            ' sorts numerically: '7' becomes '00007' and sorts before '00012', while plain '7'
            ' would sort after '12'. A code longer than the pad width makes REPLICATE's count
            ' negative, which gives NULL. FECHAINVENTARIO is the last inventory date as yyyymmdd
            ' text, or '' when there is none. STOCKINICIAL and CANTIDAD default to 0.
            sql = "SELECT  REPLICATE('0',5-LEN(RTRIM(S.NUMSUCURSAL)))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS ORDENNUMSUCURSAL, " & _
                                    " REPLICATE('0',5-LEN(RTRIM(F.NUMFAMILIA)))+LTRIM(RTRIM(F.NUMFAMILIA)) AS ORDENNUMFAMILIA," & _
                                    " REPLICATE('0',5-LEN(RTRIM(L.NUMLINEA)))+LTRIM(RTRIM(L.NUMLINEA)) AS ORDENNUMLINEA, " & _
                                    " REPLICATE('0',5-LEN(RTRIM(R.NUMRUBRO)))+LTRIM(RTRIM(R.NUMRUBRO)) AS ORDENNUMRUBRO, " & _
                                    " REPLICATE('0',25-LEN(RTRIM(P.CODIGOBARRA)))+LTRIM(RTRIM(P.CODIGOBARRA)) AS ORDENCODIGOBARRA, " & _
                                    " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, S.CODSUCURSAL AS CODSUCURSAL, " & _
                                    " RTRIM(F.NUMFAMILIA) AS NUMFAMILIA, RTRIM(F.DESFAMILIA) AS FAMILIA, " & _
                                    " RTRIM(L.NUMLINEA) AS NUMLINEA, RTRIM(L.DESLINEA) AS LINEA, " & _
                                    " RTRIM(R.NUMRUBRO) AS NUMRUBRO, RTRIM(R.DESRUBRO) AS RUBRO, " & _
                                    " RTRIM(P.CODPRODUCTO) AS CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
                                    " ISNULL((SELECT CONVERT(VARCHAR(10), ULTIMOINVENTARIO,112) " & _
                                    " FROM PRODUCTOSUCURSAL " & _
                                    " WHERE CODPRODUCTO = P.CODPRODUCTO AND CODSUCURSAL = S.CODSUCURSAL),'') AS FECHAINVENTARIO, " & _
                                    " ISNULL((SELECT STOCKINICIAL " & _
                                    " FROM PRODUCTOSUCURSAL " & _
                                    " WHERE CODPRODUCTO = P.CODPRODUCTO AND CODSUCURSAL = S.CODSUCURSAL),0) AS STOCKINICIAL, " & _
                                    " ISNULL((SELECT CANTIDAD " & _
                                    " FROM PRODUCTOSUCURSAL " & _
                                    " WHERE CODPRODUCTO = P.CODPRODUCTO AND CODSUCURSAL = S.CODSUCURSAL),0) AS CANTIDAD " & _
                                    " FROM PRODUCTOS P, PRODUCTOSUCURSAL PS, SUCURSAL S, MONEDA M, " & _
                                    " FAMILIA F, LINEA L, RUBRO R " & _
                                    " WHERE P.CODEMPRESA = " & empCodigo & _
                                    " AND P.CODMONEDA = M.CODMONEDA " & _
                                    " AND P.CODFAMILIA = F.CODFAMILIA " & _
                                    " AND P.CODLINEA = L.CODLINEA " & _
                                    " AND P.CODRUBRO = R.CODRUBRO " & _
                                    " AND PS.CODSUCURSAL = S.CODSUCURSAL " & _
                                    " AND PS.CODPRODUCTO = P.CODPRODUCTO "

            ' condiciones is appended after the last join, so it must be empty or start with AND,
            ' and it may use P, PS, S, M, F, L and R. A non-empty orden gets a leading comma so it
            ' extends the ORDER BY list; for example, 'P.DESPRODUCTO' becomes ', P.DESPRODUCTO'.
            If condiciones.Trim.Length > 0 Then sql = sql & condiciones
            If orden.Trim.Length > 0 Then orden = "," & orden

            ' tipo = 1 sorts by the zero-padded keys; any other value sorts by the raw codes in
            ' text order.
            If tipo = 1 Then
                sql = sql & " ORDER BY ORDENNUMSUCURSAL, ORDENNUMFAMILIA, ORDENNUMLINEA, ORDENNUMRUBRO, ORDENCODIGOBARRA " & orden
            Else
                sql = sql & " ORDER BY S.NUMSUCURSAL, F.NUMFAMILIA, L.NUMLINEA, R.NUMRUBRO, P.CODIGOBARRA " & orden
            End If


            ' The report schema has to be loaded before NewRow is called on Detalle or Cabecera.
            Call ds.ReadXml(direccion)

            ser.Abrir(sqlc)

            ' Both connections are opened before the loop and stay open until the Finally blocks
            ' at the end.
            ser.Abrir(sqlc1)

            cmd.Connection = sqlc
            cmd.CommandText = sql

            ' cmd1 is rebuilt for every query below; this first assignment only binds it to the
            ' second connection.
            cmd1.Connection = sqlc1

            dr = cmd.ExecuteReader
            Try
                ' Each row of the outer loop is one product in one branch, and every per-product
                ' query below interpolates its CODPRODUCTO and CODSUCURSAL.
                Do While dr.Read()

                    ' This sets the sales window for the opening balance. With both an inventory
                    ' date and fecha_desde, the window runs from the inventory date up to, but not
                    ' including, fecha_desde. With only fecha_desde, it covers everything before
                    ' fecha_desde; with only the inventory date, everything before that date; with
                    ' neither, there is no date filter.
                    If Len(dr("FECHAINVENTARIO")) = 0 And fecha_desde.Trim = "" Then
                        concepto = ""
                    ElseIf fecha_desde.Trim <> "" And Len(dr("FECHAINVENTARIO")) <> 0 Then
                        ' FECHAINVENTARIO is pasted in as unseparated yyyymmdd text, a form CAST
                        ' to DATETIME reads the same way under any language setting.
                        concepto = " V.FECHAVENTA >= CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND V.FECHAVENTA < CAST(@FECHADESDE AS DATETIME) AND "
                    Else
                        If fecha_desde.Trim = "" Then
                            concepto = " V.FECHAVENTA < CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND "
                        Else
                            concepto = " V.FECHAVENTA < CAST(@FECHADESDE AS DATETIME) AND "
                        End If
                    End If

                    ' Only sales with ESTADO = 0 count toward stock; rows with ESTADO = 1, the
                    ' ones InfFacturasAnuladas lists, are left out.
                    concepto = concepto & " V.ESTADO = 0 AND "

                    ' The remaining opening-balance filters (purchases, adjustments, transfers,
                    ' production orders, production ingress and returns) follow the same pattern.
                    ' Only their fecha_desde branches matter, because these strings are used
                    ' solely in the query built when fecha_desde is not empty. With an inventory
                    ' date the window runs from that date up to, but not including, fecha_desde;
                    ' without one it covers everything before fecha_desde.
                    Dim condicion_venta_anterior_detalle As String
                    If Len(dr("FECHAINVENTARIO")) = 0 And fecha_desde.Trim = "" Then condicion_venta_anterior_detalle = ""
                    If fecha_desde.Trim <> "" And Len(dr("FECHAINVENTARIO")) <> 0 Then
                        condicion_venta_anterior_detalle = " C.FECHACOMPRA >= CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND " & _
                                                           " C.FECHACOMPRA < CAST(@FECHADESDE AS DATETIME) AND "
                    Else
                        If fecha_desde.Trim = "" Then
                            condicion_venta_anterior_detalle = " C.FECHACOMPRA < CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND "
                        Else
                            condicion_venta_anterior_detalle = " C.FECHACOMPRA < CAST(@FECHADESDE AS DATETIME) AND "
                        End If
                    End If

                    Dim condicionAjuste As String
                    ' Both adjustment types share this window; the balance query subtracts
                    ' TIPOAJUSTE 0 and adds TIPOAJUSTE 1.
                    If fecha_desde.Trim <> "" And Len(dr("FECHAINVENTARIO")) <> 0 Then
                        condicionAjuste = " A.FECHAAJUSTE >= CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND A.FECHAAJUSTE < CAST(@FECHADESDE AS DATETIME) AND "
                    Else
                        If fecha_desde.Trim = "" Then
                            condicionAjuste = " A.FECHAAJUSTE < CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND "
                        Else
                            condicionAjuste = " A.FECHAAJUSTE < CAST(@FECHADESDE AS DATETIME) AND "
                        End If
                    End If

                    Dim condicion_operacion_produccion_anterior_detalle As String
                    If Len(dr("FECHAINVENTARIO")) = 0 And fecha_desde.Trim = "" Then condicion_operacion_produccion_anterior_detalle = ""
                    ' The alias T matches the transfer subqueries of the balance query, and the
                    ' same filter serves both the outgoing and the incoming sum.
                    If fecha_desde.Trim <> "" And Len(dr("FECHAINVENTARIO")) <> 0 Then
                        condicion_operacion_produccion_anterior_detalle = " T.FECHATRANSFERENCIA >= CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND T.FECHATRANSFERENCIA < CAST(@FECHADESDE AS DATETIME) AND "
                    Else
                        If fecha_desde.Trim = "" Then
                            condicion_operacion_produccion_anterior_detalle = " T.FECHATRANSFERENCIA < CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND "
                        Else
                            condicion_operacion_produccion_anterior_detalle = " T.FECHATRANSFERENCIA < CAST(@FECHADESDE AS DATETIME) AND "
                        End If
                    End If

                    Dim condicionOPPerecedero As String
                    If Len(dr("FECHAINVENTARIO")) = 0 And fecha_desde.Trim = "" Then condicionOPPerecedero = ""
                    ' Raw material consumed by production orders is limited by the order date
                    ' OPC.FECHAOP.
                    If fecha_desde.Trim <> "" And Len(dr("FECHAINVENTARIO")) <> 0 Then
                        condicionOPPerecedero = " OPC.FECHAOP >= CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND OPC.FECHAOP < CAST(@FECHADESDE AS DATETIME) AND "
                    Else
                        If fecha_desde.Trim = "" Then
                            condicionOPPerecedero = " OPC.FECHAOP < CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND "
                        Else
                            condicionOPPerecedero = " OPC.FECHAOP < CAST(@FECHADESDE AS DATETIME) AND "
                        End If
                    End If

                    Dim condicionIngresoProducto As String
                    If Len(dr("FECHAINVENTARIO")) = 0 And fecha_desde.Trim = "" Then condicionIngresoProducto = ""
                    If fecha_desde.Trim <> "" And Len(dr("FECHAINVENTARIO")) <> 0 Then
                        condicionIngresoProducto = " PIC.FECHACOMPROBANTE >= CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND PIC.FECHACOMPROBANTE < CAST(@FECHADESDE AS DATETIME) AND "
                    Else
                        If fecha_desde.Trim = "" Then
                            condicionIngresoProducto = " PIC.FECHACOMPROBANTE < CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND "
                        Else
                            condicionIngresoProducto = " PIC.FECHACOMPROBANTE < CAST(@FECHADESDE AS DATETIME) AND "
                        End If
                    End If

                    Dim condicionDevoluciones As String
                    If Len(dr("FECHAINVENTARIO")) = 0 And fecha_desde.Trim = "" Then condicionDevoluciones = ""
                    If fecha_desde.Trim <> "" And Len(dr("FECHAINVENTARIO")) <> 0 Then
                        condicionDevoluciones = " D.FECHADEVOLUCION >= CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND D.FECHADEVOLUCION < CAST(@FECHADESDE AS DATETIME) AND "
                    Else
                        If fecha_desde.Trim = "" Then
                            condicionDevoluciones = " D.FECHADEVOLUCION < CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND "
                        Else
                            condicionDevoluciones = " D.FECHADEVOLUCION < CAST(@FECHADESDE AS DATETIME) AND "
                        End If
                    End If

                    ' Without fecha_desde the opening balance is just STOCKINICIAL; every movement
                    ' then falls into the listing window built below.
                    If fecha_desde = "" Then
                        sqlConsul = ""
                        sqlConsul = "SELECT PS.STOCKINICIAL AS SALDOANTERIOR " & _
                                    " FROM PRODUCTOSUCURSAL PS " & _
                                    " WHERE PS.CODPRODUCTO = " & dr("CODPRODUCTO") & " AND PS.CODSUCURSAL = " & dr("CODSUCURSAL") & " "

                    Else
                        sqlConsul = ""
                        ' Opening balance = STOCKINICIAL + purchases - sales - TIPOAJUSTE 0
                        ' adjustments - production raw material + TIPOAJUSTE 1 adjustments -
                        ' transfers out of this branch + transfers into it + production ingress +
                        ' returns. Each term is summed over the pre-window and turned into 0 by
                        ' ISNULL when nothing matches. Example: 10 + 5 - 3 - 1 - 0 + 2 - 4 + 1 + 0
                        ' + 0 = 10. The outer PS row fixes the branch that each subquery
                        ' correlates on.
                        sqlConsul = "SELECT PS.STOCKINICIAL  + ISNULL((SELECT SUM(CD.CANTIDADCOMPRA) FROM COMPRASDETALLE CD, COMPRAS C " & _
                                    " WHERE " & condicion_venta_anterior_detalle & " CD.CODPRODUCTO = " & dr("CODPRODUCTO") & " AND C.CODCOMPRA = CD.CODCOMPRA AND PS.CODSUCURSAL = C.CODSUCURSAL),0) " & _
                                    " - ISNULL((SELECT SUM(VD.CANTIDADVENTA) FROM VENTASDETALLE VD, VENTAS V " & _
                                    " WHERE " & concepto & " VD.CODPRODUCTO = " & dr("CODPRODUCTO") & " AND V.CODVENTA = VD.CODVENTA AND PS.CODSUCURSAL = VD.CODSUCURSAL),0) " & _
                                    " - ISNULL((SELECT SUM(AD.CANTIDADAJUSTE) FROM AJUSTEDETALLE AD, AJUSTE A " & _
                                    " WHERE " & condicionAjuste & " AD.CODPRODUCTO = " & dr("CODPRODUCTO") & " AND A.TIPOAJUSTE = 0 AND A.CODAJUSTE = AD.CODAJUSTE AND A.CODSUCURSAL = PS.CODSUCURSAL),0) " & _
                                    " - ISNULL((SELECT SUM(OPD.CANTIDAD) FROM ORDENPRODUCCIONDETMPRIMA OPD, ORDENPRODUCCIONCABECERA OPC " & _
                                    " WHERE " & condicionOPPerecedero & " OPD.CODPRODUCTO = " & dr("CODPRODUCTO") & " AND  OPC.CODORDENPRODUCCION = OPD.CODORDENPRODUCCION AND OPC.CODSUCURSAL = PS.CODSUCURSAL),0) " & _
                                    " +  ISNULL((SELECT SUM(AD.CANTIDADAJUSTE) FROM AJUSTEDETALLE AD, AJUSTE A " & _
                                    " WHERE " & condicionAjuste & " AD.CODPRODUCTO = " & dr("CODPRODUCTO") & " AND A.TIPOAJUSTE = 1 AND A.CODAJUSTE = AD.CODAJUSTE AND A.CODSUCURSAL = PS.CODSUCURSAL),0) " & _
                                    " - ISNULL((SELECT SUM(CANTIDADTRANFERENCIA) FROM TRANSFERENCIASDETALLE TD, TRANFERENCIA T " & _
                                    " WHERE " & condicion_operacion_produccion_anterior_detalle & " TD.CODPRODUCTO = " & dr("CODPRODUCTO") & " AND T.CODTRANSFERENCIA = TD.CODTRANSFERENCIA AND T.CODSUCURSAL = PS.CODSUCURSAL),0) " & _
                                   " + ISNULL((SELECT SUM(CANTIDADTRANFERENCIA) FROM TRANSFERENCIASDETALLE TD, TRANFERENCIA T " & _
                                    " WHERE " & condicion_operacion_produccion_anterior_detalle & " TD.CODPRODUCTO = " & dr("CODPRODUCTO") & " AND T.CODTRANSFERENCIA = TD.CODTRANSFERENCIA AND T.SUCURSALDESTINO = PS.CODSUCURSAL),0) " & _
                                    " + ISNULL((SELECT SUM(CANTIDAD) FROM PRODUCCIONINGRESOPRODUCTODET PID, PRODUCCIONINGRESOPRODUCTO PIC " & _
                                    " WHERE " & condicionIngresoProducto & " PID.CODPRODUCTO = " & dr("CODPRODUCTO") & " AND PIC.CODINGRESOPROTER = PID.CODINGRESOPROTER AND PIC.CODSUCURSAL = PS.CODSUCURSAL),0) " & _
                                    " + ISNULL((SELECT SUM(CANTIDADDEVUELTA) FROM DEVOLUCIONDETALLE DD, DEVOLUCION D " & _
                                    " WHERE " & condicionDevoluciones & " DD.CODPRODUCTO = " & dr("CODPRODUCTO") & " AND D.CODDEVOLUCION = DD.CODDEVOLUCION AND D.CODSUCURSAL = PS.CODSUCURSAL),0) AS SALDOANTERIOR " & _
                                   " FROM PRODUCTOSUCURSAL PS " & _
                                    " WHERE PS.CODPRODUCTO = " & dr("CODPRODUCTO") & " AND PS.CODSUCURSAL = " & dr("CODSUCURSAL") & " "

                    End If

                    ' CommandTimeout 0 removes the time limit. Both dates go in as strings, and
                    ' SQL Server's CAST reads them under the session's date format. @FECHAHASTA is
                    ' supplied even when the text does not use it.
                    cmd1 = New SqlCommand(sqlConsul, sqlc1)
                    cmd1.CommandTimeout = 0
                    cmd1.Parameters.AddWithValue("@FECHADESDE", fecha_desde)
                    cmd1.Parameters.AddWithValue("@FECHAHASTA", fecha_hasta)
                    dr1 = cmd1.ExecuteReader
                    SaldoAnterior = 0
                    Try
                        ' The query targets one product and branch pair. The last row read wins,
                        ' and if no row comes back the balance stays 0. On a failure here the
                        ' message is shown and ds is cleared, and the outer loop goes on with the
                        ' next product.
                        Do While dr1.Read()
                            SaldoAnterior = dr1("SALDOANTERIOR")
                        Loop
                    Catch ex As Exception
                        MsgBox(ex.Message)
                        ds.Clear()
                    Finally
                        dr1.Close()
                    End Try

                    ' The running balance starts from the opening balance and changes with each
                    ' listed movement.
                    SaldoActual = SaldoAnterior

                    'Traemos el listado de Movimientos entre Fechas

                    If fecha_desde.Trim = "" And fecha_hasta.Trim = "" Then
                        ' If neither date is given, the window covers movements strictly after the
                        ' inventory date, or all movements when the product has none.
                        If Len(dr("FECHAINVENTARIO")) = 0 Then
                            concepto = ""
                        Else
                            concepto = " V.FECHAVENTA > CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND "
                        End If
                    Else
                        ' With both dates the window is a BETWEEN, inclusive at both ends. With
                        ' only fecha_desde it runs from that date onward.
                        If fecha_desde.Trim <> "" And fecha_hasta.Trim <> "" Then
                            concepto = " V.FECHAVENTA BETWEEN CAST(@FECHADESDE AS DATETIME) AND CAST(@FECHAHASTA AS DATETIME) AND "
                        Else
                            If fecha_hasta.Trim = "" Then
                                concepto = " V.FECHAVENTA >= CAST(@FECHADESDE AS DATETIME) AND "
                            Else
                                ' With only fecha_hasta, the window starts at the inventory date
                                ' itself, inclusive.
                                concepto = " V.FECHAVENTA BETWEEN CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND CAST(@FECHAHASTA AS DATETIME) AND "
                            End If
                        End If
                    End If
                    ' The same ESTADO = 0 rule as the opening balance applies, so listed sales and
                    ' the balance count the same rows.
                    concepto = concepto & " V.ESTADO = 0 AND "

                    ' Purchases, adjustments, transfers, production orders, production ingress and
                    ' returns use the same four-way window. The transfer filter uses the alias TRA
                    ' because the movement query does, while the opening-balance query used T.
                    Dim condicion_venta_anterior_detalle_entre As String
                    If fecha_desde.Trim = "" And fecha_hasta.Trim = "" Then
                        If Len(dr("FECHAINVENTARIO")) = 0 Then
                            condicion_venta_anterior_detalle_entre = ""
                        Else
                            condicion_venta_anterior_detalle_entre = " C.FECHACOMPRA > CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND "
                        End If
                    Else
                        If fecha_desde.Trim <> "" And fecha_hasta.Trim <> "" Then
                            condicion_venta_anterior_detalle_entre = " C.FECHACOMPRA BETWEEN CAST(@FECHADESDE AS DATETIME) AND CAST(@FECHAHASTA AS DATETIME) AND "
                        Else
                            If fecha_hasta.Trim = "" Then
                                condicion_venta_anterior_detalle_entre = " C.FECHACOMPRA >= CAST(@FECHADESDE AS DATETIME) AND "
                            Else
                                condicion_venta_anterior_detalle_entre = " C.FECHACOMPRA BETWEEN CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND CAST(@FECHAHASTA AS DATETIME) AND "
                            End If
                        End If
                    End If

                    Dim condicionAjusteEntre As String
                    If fecha_desde.Trim = "" And fecha_hasta.Trim = "" Then
                        If Len(dr("FECHAINVENTARIO")) = 0 Then
                            condicionAjusteEntre = ""
                        Else
                            condicionAjusteEntre = " A.FECHAAJUSTE > CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND "
                        End If
                    Else
                        If fecha_desde.Trim <> "" And fecha_hasta.Trim <> "" Then
                            condicionAjusteEntre = " A.FECHAAJUSTE BETWEEN CAST(@FECHADESDE AS DATETIME) AND CAST(@FECHAHASTA AS DATETIME) AND "
                        Else
                            If fecha_hasta.Trim = "" Then
                                condicionAjusteEntre = " A.FECHAAJUSTE >= CAST(@FECHADESDE AS DATETIME) AND "
                            Else
                                condicionAjusteEntre = " A.FECHAAJUSTE BETWEEN CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND CAST(@FECHAHASTA AS DATETIME) AND "
                            End If
                        End If
                    End If

                    Dim condicion_operacion_produccion_anterior_detalle_entre As String
                    If fecha_desde.Trim = "" And fecha_hasta.Trim = "" Then
                        If Len(dr("FECHAINVENTARIO")) = 0 Then
                            condicion_operacion_produccion_anterior_detalle_entre = ""
                        Else
                            condicion_operacion_produccion_anterior_detalle_entre = " TRA.FECHATRANSFERENCIA > CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND "
                        End If
                    Else
                        If fecha_desde.Trim <> "" And fecha_hasta.Trim <> "" Then
                            condicion_operacion_produccion_anterior_detalle_entre = " TRA.FECHATRANSFERENCIA BETWEEN CAST(@FECHADESDE AS DATETIME) AND CAST(@FECHAHASTA AS DATETIME) AND "
                        Else
                            If fecha_hasta.Trim = "" Then
                                condicion_operacion_produccion_anterior_detalle_entre = " TRA.FECHATRANSFERENCIA >= CAST(@FECHADESDE AS DATETIME) AND "
                            Else
                                condicion_operacion_produccion_anterior_detalle_entre = " TRA.FECHATRANSFERENCIA BETWEEN CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND CAST(@FECHAHASTA AS DATETIME) AND "
                            End If
                        End If
                    End If

                    Dim condicionOPPerecederoEntre As String
                    If fecha_desde.Trim = "" And fecha_hasta.Trim = "" Then
                        If Len(dr("FECHAINVENTARIO")) = 0 Then
                            condicionOPPerecederoEntre = ""
                        Else
                            condicionOPPerecederoEntre = " OPC.FECHAOP > CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND "
                        End If
                    Else
                        If fecha_desde.Trim <> "" And fecha_hasta.Trim <> "" Then
                            condicionOPPerecederoEntre = " OPC.FECHAOP BETWEEN CAST(@FECHADESDE AS DATETIME) AND CAST(@FECHAHASTA AS DATETIME) AND "
                        Else
                            If fecha_hasta.Trim = "" Then
                                condicionOPPerecederoEntre = " OPC.FECHAOP >= CAST(@FECHADESDE AS DATETIME) AND "
                            Else
                                condicionOPPerecederoEntre = " OPC.FECHAOP BETWEEN CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND CAST(@FECHAHASTA AS DATETIME) AND "
                            End If
                        End If
                    End If

                    Dim condicionIngresoProductoEntre As String
                    If fecha_desde.Trim = "" And fecha_hasta.Trim = "" Then
                        If Len(dr("FECHAINVENTARIO")) = 0 Then
                            condicionIngresoProductoEntre = ""
                        Else
                            condicionIngresoProductoEntre = " PIC.FECHACOMPROBANTE > CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND "
                        End If
                    Else
                        If fecha_desde.Trim <> "" And fecha_hasta.Trim <> "" Then
                            condicionIngresoProductoEntre = " PIC.FECHACOMPROBANTE BETWEEN CAST(@FECHADESDE AS DATETIME) AND CAST(@FECHAHASTA AS DATETIME) AND "
                        Else
                            If fecha_hasta.Trim = "" Then
                                condicionIngresoProductoEntre = " PIC.FECHACOMPROBANTE >= CAST(@FECHADESDE AS DATETIME) AND "
                            Else
                                condicionIngresoProductoEntre = " PIC.FECHACOMPROBANTE BETWEEN CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND CAST(@FECHAHASTA AS DATETIME) AND "
                            End If
                        End If
                    End If

                    Dim condicionDevolucionesEntre As String
                    If fecha_desde.Trim = "" And fecha_hasta.Trim = "" Then
                        If Len(dr("FECHAINVENTARIO")) = 0 Then
                            condicionDevolucionesEntre = ""
                        Else
                            condicionDevolucionesEntre = " D.FECHADEVOLUCION > CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND "
                        End If
                    Else
                        If fecha_desde.Trim <> "" And fecha_hasta.Trim <> "" Then
                            condicionDevolucionesEntre = " D.FECHADEVOLUCION BETWEEN CAST(@FECHADESDE AS DATETIME) AND CAST(@FECHAHASTA AS DATETIME) AND "
                        Else
                            If fecha_hasta.Trim = "" Then
                                condicionDevolucionesEntre = " D.FECHADEVOLUCION >= CAST(@FECHADESDE AS DATETIME) AND "
                            Else
                                condicionDevolucionesEntre = " D.FECHADEVOLUCION BETWEEN CAST('" & dr("FECHAINVENTARIO") & "' AS DATETIME) AND CAST(@FECHAHASTA AS DATETIME) AND "
                            End If
                        End If
                    End If

                    Dim codigo_actual As String = ""
                    codigo_actual = dr("CODPRODUCTO")

                    Dim sucursal_actual As String = ""
                    sucursal_actual = dr("CODSUCURSAL")

                    sqlConsul = ""

                    ' The movement list is eight UNION ALL branches, each tagged with
                    ' TIPOMOVIMIENTO (1 adds to stock, any other value subtracts) and a TIPOMOV
                    ' label. Adjustments carry their own TIPOAJUSTE, matching the signs of the
                    ' opening balance. Transfers appear twice: leaving this branch (0, with
                    ' PROPIETARIO the destination) and arriving at it (1, with PROPIETARIO the
                    ' origin). ENTREGA is non-zero only for sales, where it sums VENTASENTREGA for
                    ' that sale and product. Rows sort by movement date, then by FECGRA, so the
                    ' running balance follows the order of events; the text after -- is a SQL
                    ' comment.
                    sqlConsul = "SELECT V.FECHAVENTA AS FECHAORDEN, V.FECGRA AS FECHAORDEN1, CONVERT(VARCHAR(10), V.FECHAVENTA, 103) AS FECHAMOVIMIENTO, RTRIM(V.NUMVENTA) AS NUMMOVIMIENTO, " & _
                                "RTRIM(CL.APELLIDO) + ' ' + RTRIM(CL.NOMBRE) AS PROPIETARIO, T.NUMTIPOCOMPRO AS COMPROBANTE, " & _
                                " VD.CANTIDADVENTA AS CANTIDAD, 0 AS TIPOMOVIMIENTO, 'Venta' AS TIPOMOV, ISNULL((SELECT SUM(VE.CANTIDAD) FROM VENTASENTREGA VE WHERE VE.CODVENTA = VD.CODVENTA AND VE.CODPRODUCTO = VD.CODPRODUCTO),0) AS ENTREGA FROM VENTAS V, VENTASDETALLE VD, TIPOCOMPROBANTE T, CLIENTES CL " & _
                                "WHERE " & concepto & " V.CODVENTA = VD.CODVENTA AND V.CODCOMPROBANTE = T.CODCOMPROBANTE AND VD.CODPRODUCTO = " & dr("CODPRODUCTO") & "  " & _
                                "AND V.CODSUCURSAL = " & dr("CODSUCURSAL") & " " & _
                                "AND V.CODCLIENTE = CL.CODCLIENTE " & _
                                "AND V.CODEMPRESA = " & empCodigo & " " & _
                                "UNION ALL " & _
                                "SELECT C.FECHACOMPRA AS FECHAORDEN, C.FECGRA AS FECHAORDEN1, CONVERT(VARCHAR(10), C.FECHACOMPRA, 103) AS FECHAMOVIMIENTO, RTRIM(C.NUMCOMPRA) AS NUMMOVIMIENTO, " & _
                                "RTRIM(PRO.APELLIDO) + ' ' + RTRIM(PRO.NOMBRE) AS PROPIETARIO, " & _
                                "T.NUMTIPOCOMPRO AS COMPROBANTE, " & _
                                " CD.CANTIDADCOMPRA AS CANTIDAD, 1 AS TIPOMOVIMIENTO, 'Compra' AS TIPOMOV, 0 AS ENTREGA " & _
                                "FROM COMPRAS C, COMPRASDETALLE CD, TIPOCOMPROBANTE T, PROVEEDOR PRO " & _
                                "WHERE " & condicion_venta_anterior_detalle_entre & " C.CODCOMPRA = CD.CODCOMPRA " & _
                                "AND C.CODCOMPROBANTE = T. CODCOMPROBANTE " & _
                                "AND CD.CODPRODUCTO = " & dr("CODPRODUCTO") & "  " & _
                                "AND C.CODSUCURSAL = " & dr("CODSUCURSAL") & " " & _
                                "AND C.CODPROVEEDOR = PRO.CODPROVEEDOR " & _
                                "AND C.CODEMPRESA = " & empCodigo & " " & _
                                "UNION ALL " & _
                                "SELECT A.FECHAAJUSTE AS FECHAORDEN, A.FECGRA AS FECHAORDEN1, CONVERT(VARCHAR(10), A.FECHAAJUSTE, 103) AS FECHAMOVIMIENTO, RTRIM(A.NUMAJUSTE) AS NUMMOVIMIENTO, '' AS PROPIETARIO, " & _
                                "T.NUMTIPOCOMPRO AS COMPROBANTE, " & _
                                " AD.CANTIDADAJUSTE AS CANTIDAD, A.TIPOAJUSTE AS TIPOMOVIMIENTO, 'Ajuste' AS TIPOMOV, 0 AS ENTREGA " & _
                                "FROM AJUSTE A, AJUSTEDETALLE AD, TIPOCOMPROBANTE T " & _
                                "WHERE " & condicionAjusteEntre & " A.CODAJUSTE = AD.CODAJUSTE " & _
                                "AND A.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
                                "AND AD.CODPRODUCTO = " & dr("CODPRODUCTO") & " " & _
                                "AND A.CODSUCURSAL = " & dr("CODSUCURSAL") & " " & _
                                "AND A.CODEMPRESA = " & empCodigo & " " & _
                                "UNION ALL " & _
                                "SELECT TRA.FECHATRANSFERENCIA AS FECHAORDEN, TRA.FECGRA AS FECHAORDEN1, CONVERT(VARCHAR(10), TRA.FECHATRANSFERENCIA, 103) AS FECHAMOVIMIENTO, RTRIM(TRA.NUMTRANSFERENCIA) AS NUMMOVIMIENTO, RTRIM(SU.NUMSUCURSAL) + ' ' + RTRIM(SU.DESSUCURSAL) AS PROPIETARIO, " & _
                                "T.NUMTIPOCOMPRO AS COMPROBANTE, " & _
                                " TRAD.CANTIDADTRANFERENCIA AS CANTIDAD, 0 AS TIPOMOVIMIENTO, 'Transferencia' AS TIPOMOV, 0 AS ENTREGA " & _
                                "FROM TRANFERENCIA TRA, TRANSFERENCIASDETALLE TRAD, TIPOCOMPROBANTE T, SUCURSAL SU " & _
                                "WHERE " & condicion_operacion_produccion_anterior_detalle_entre & " TRA.CODTRANSFERENCIA = TRAD.CODTRANSFERENCIA " & _
                                "AND TRA.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
                                "AND TRAD.CODPRODUCTO = " & dr("CODPRODUCTO") & " " & _
                                "AND TRA.CODSUCURSAL = " & dr("CODSUCURSAL") & " " & _
                                "AND SU.CODSUCURSAL = TRA.SUCURSALDESTINO " & _
                                "AND TRA.CODEMPRESA = " & empCodigo & " " & _
                                "UNION ALL " & _
                                "SELECT TRA.FECHATRANSFERENCIA AS FECHAORDEN, TRA.FECGRA AS FECHAORDEN1, CONVERT(VARCHAR(10), TRA.FECHATRANSFERENCIA, 103) AS FECHAMOVIMIENTO, RTRIM(TRA.NUMTRANSFERENCIA) AS NUMMOVIMIENTO, RTRIM(SU.NUMSUCURSAL) + ' ' + RTRIM(SU.DESSUCURSAL) AS PROPIETARIO, " & _
                                "T.NUMTIPOCOMPRO AS COMPROBANTE, " & _
                                " TRAD.CANTIDADTRANFERENCIA AS CANTIDAD, 1 AS TIPOMOVIMIENTO, 'Transferencia' AS TIPOMOV, 0 AS ENTREGA " & _
                                "FROM TRANFERENCIA TRA, TRANSFERENCIASDETALLE TRAD, TIPOCOMPROBANTE T, SUCURSAL SU " & _
                                "WHERE " & condicion_operacion_produccion_anterior_detalle_entre & " TRA.CODTRANSFERENCIA = TRAD.CODTRANSFERENCIA " & _
                                "AND TRA.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
                                "AND TRAD.CODPRODUCTO = " & dr("CODPRODUCTO") & " " & _
                                "AND TRA.SUCURSALDESTINO = " & dr("CODSUCURSAL") & " " & _
                                "AND SU.CODSUCURSAL = TRA.CODSUCURSAL " & _
                                "AND TRA.CODEMPRESA = " & empCodigo & " " & _
                                "UNION ALL " & _
                                "SELECT OPC.FECHAOP AS FECHAORDEN, OPC.FECGRA AS FECHAORDEN1, CONVERT(VARCHAR(10), OPC.FECHAOP, 103) AS FECHAMOVIMIENTO, RTRIM(OPC.NUMEROOP) AS NUMMOVIMIENTO, " & _
                                " '' AS PROPIETARIO, " & _
                                "T.NUMTIPOCOMPRO AS COMPROBANTE, " & _
                                " OPD.CANTIDAD AS CANTIDAD, 0 AS TIPOMOVIMIENTO, 'Orden Producción' AS TIPOMOV, 0 AS ENTREGA " & _
                                "FROM ORDENPRODUCCIONCABECERA OPC, ORDENPRODUCCIONDETALLE OPDE, ORDENPRODUCCIONDETMPRIMA OPD, TIPOCOMPROBANTE T " & _
                                "WHERE " & condicionOPPerecederoEntre & " OPC.CODORDENPRODUCCION = OPDE.CODORDENPRODUCCION " & _
                                "AND OPDE.CODORDENPRODUCCION = OPD.CODORDENPRODUCCION " & _
                                "AND OPDE.CODLINEA = OPD.CODLINEA " & _
                                "AND OPC.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
                                "AND OPD.CODPRODUCTO = " & dr("CODPRODUCTO") & " " & _
                                "AND OPC.CODSUCURSAL = " & dr("CODSUCURSAL") & " " & _
                                "AND OPC.CODEMPRESA = " & empCodigo & " " & _
                                "UNION ALL " & _
                                "SELECT PIC.FECHACOMPROBANTE AS FECHAORDEN, PIC.FECGRA AS FECHAORDEN1, CONVERT(VARCHAR(10), PIC.FECHACOMPROBANTE, 103) AS FECHAMOVIMIENTO, RTRIM(PIC.NUMCOMPROBANTE) AS NUMMOVIMIENTO, " & _
                                " '' AS PROPIETARIO, " & _
                                "T.NUMTIPOCOMPRO AS COMPROBANTE, " & _
                                " PID.CANTIDAD AS CANTIDAD, 1 AS TIPOMOVIMIENTO, 'Ingreso Productos' AS TIPOMOV, 0 AS ENTREGA " & _
                                "FROM PRODUCCIONINGRESOPRODUCTO PIC, PRODUCCIONINGRESOPRODUCTODET PID, TIPOCOMPROBANTE T " & _
                                "WHERE " & condicionIngresoProductoEntre & " PIC.CODINGRESOPROTER = PID.CODINGRESOPROTER " & _
                                "AND PIC.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
                                "AND PID.CODPRODUCTO = " & dr("CODPRODUCTO") & " " & _
                                "AND PIC.CODSUCURSAL = " & dr("CODSUCURSAL") & " " & _
                                "AND PIC.CODEMPRESA = " & empCodigo & " " & _
                                "UNION ALL " & _
                                "SELECT D.FECHADEVOLUCION AS FECHAORDEN, D.FECGRA AS FECHAORDEN1, CONVERT(VARCHAR(10), D.FECHADEVOLUCION, 103) AS FECHAMOVIMIENTO, RTRIM(D.NUMDEVOLUCION) AS NUMMOVIMIENTO, " & _
                                "'' AS PROPIETARIO, " & _
                                "T.NUMTIPOCOMPRO AS COMPROBANTE, " & _
                                " DD.CANTIDADDEVUELTA AS CANTIDAD, 1 AS TIPOMOVIMIENTO, 'Devolución' AS TIPOMOV, 0 AS ENTREGA " & _
                                "FROM DEVOLUCION D, DEVOLUCIONDETALLE DD, TIPOCOMPROBANTE T " & _
                                "WHERE " & condicionDevolucionesEntre & " D.CODDEVOLUCION = DD.CODDEVOLUCION " & _
                                "AND D.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
                                "AND DD.CODPRODUCTO = " & dr("CODPRODUCTO") & " " & _
                                "AND D.CODSUCURSAL = " & dr("CODSUCURSAL") & " " & _
                                "AND D.CODEMPRESA = " & empCodigo & " " & _
                                 "ORDER BY FECHAORDEN, FECHAORDEN1--, TIPOMOVIMIENTO DESC "


                    ' A new command can run on sqlc1 here only because the Finally of the
                    ' opening-balance read closed dr1.
                    cmd1 = New SqlCommand(sqlConsul, sqlc1)
                    cmd1.CommandTimeout = 0
                    cmd1.Parameters.AddWithValue("@FECHADESDE", fecha_desde)
                    cmd1.Parameters.AddWithValue("@FECHAHASTA", fecha_hasta)
                    dr1 = cmd1.ExecuteReader
                    Try
                        ' Every movement row repeats the product and branch columns from dr, so
                        ' each detail row carries its own product data.
                        Do While dr1.Read
                            row = ds.Tables("Detalle").NewRow
                            row("Campo1") = dr("SUCURSAL")
                            row("Campo13") = dr("NUMSUCURSAL")
                            row("Campo2") = dr("FAMILIA")
                            row("Campo14") = dr("NUMFAMILIA")
                            row("Campo3") = dr("LINEA")
                            row("Campo15") = dr("NUMLINEA")
                            row("Campo4") = dr("RUBRO")
                            row("Campo16") = dr("NUMRUBRO")
                            row("Campo5") = dr("CODIGO")
                            row("Campo6") = dr("DESCRIPCION")
                            ' FECHAINVENTARIO arrives as yyyymmdd, and Mid takes characters 7-8,
                            ' 5-6 and 1-4 to build dd/mm/yyyy. An empty value is copied as it is.
                            If Len(dr("FECHAINVENTARIO")) = 0 Then
                                row("Campo7") = dr("FECHAINVENTARIO")
                            Else
                                row("Campo7") = Mid(dr("FECHAINVENTARIO"), 7, 2) & "/" & Mid(dr("FECHAINVENTARIO"), 5, 2) & "/" & Mid(dr("FECHAINVENTARIO"), 1, 4)
                            End If
                            ' Numero1 and Numero2 are the branch's STOCKINICIAL and CANTIDAD from
                            ' PRODUCTOSUCURSAL, repeated on each movement.
                            row("Numero1") = dr("STOCKINICIAL")
                            row("Numero2") = dr("CANTIDAD")
                            row("Campo8") = dr1("FECHAMOVIMIENTO")
                            row("Campo9") = dr1("COMPROBANTE")
                            row("Campo10") = dr1("NUMMOVIMIENTO")
                            row("Numero9") = dr1("TIPOMOVIMIENTO")
                            row("Campo11") = dr1("TIPOMOV")
                            row("Campo12") = dr1("PROPIETARIO")
                            ' TIPOMOVIMIENTO 1 adds the quantity and fills the incoming column
                            ' Numero7; any other value subtracts it and fills the outgoing column
                            ' Numero3. Example: opening 10, a sale of 3 gives 7, then a purchase
                            ' of 5 gives 12.
                            If dr1("TIPOMOVIMIENTO") = 1 Then
                                SaldoActual = SaldoActual + dr1("CANTIDAD")
                                row("Numero3") = 0
                                row("Numero7") = dr1("CANTIDAD")
                            Else
                                SaldoActual = SaldoActual - dr1("CANTIDAD")
                                row("Numero3") = dr1("CANTIDAD")
                                row("Numero7") = 0
                            End If
                            ' Numero4 is the balance after this movement, Numero5 the opening
                            ' balance, and Numero6 the delivered quantity, which is non-zero only
                            ' for sales.
                            row("Numero4") = SaldoActual
                            row("Numero5") = SaldoAnterior
                            row("Numero6") = dr1("ENTREGA")

                            ds.Tables("Detalle").Rows.Add(row)
                        Loop
                    Catch ex As Exception
                        ' Rethrows to the Catch around the outer loop, which shows the message,
                        ' clears ds and stops processing the remaining products.
                        Throw
                    End Try

                    SaldoActual = 0
                    ejecutar = True

                    ' dr1 must be closed before the next product's first query runs on sqlc1.
                    dr1.Close()

                Loop

                ' One header row is added after all products, even when none produced movements.
                ' Range codes go to Campo2-Campo13 and each description sits 14 columns later
                ' (Campo2 to Campo16, Campo13 to Campo27). The three product labels are written
                ' twice, and the dates are stored as entered.
                row = ds.Tables("Cabecera").NewRow

                row("Numero1") = titulo
                row("Campo28") = RTrim(productos1)
                row("Campo29") = RTrim(productos2)
                row("Campo30") = RTrim(productos3)
                row("Campo31") = RTrim(productos1)
                row("Campo32") = RTrim(productos2)
                row("Campo33") = RTrim(productos3)
                row("Campo1") = empDescripcion
                row("Campo2") = sucursal_desde
                row("Campo16") = suc_descripcion_desde
                row("Campo3") = sucursal_hasta
                row("Campo17") = suc_descripcion_hasta
                row("Campo4") = codigo_desde
                row("Campo18") = cod_descripcion_desde
                row("Campo5") = codigo_hasta
                row("Campo19") = cod_descripcion_hasta
                row("Campo8") = familia_desde
                row("Campo22") = fam_descripcion_desde
                row("Campo9") = familia_hasta
                row("Campo23") = fam_descripcion_hasta
                row("Campo10") = linea_desde
                row("Campo24") = linea_descripcion_desde
                row("Campo11") = linea_hasta
                row("Campo25") = linea_descripcion_hasta
                row("Campo12") = rubro_desde
                row("Campo26") = rubro_descripcion_desde
                row("Campo13") = rubro_hasta
                row("Campo27") = rubro_descripcion_hasta
                row("Campo14") = fecha_desde
                row("Campo15") = fecha_hasta
                ds.Tables("Cabecera").Rows.Add(row)

            Catch ex As Exception
                MsgBox(ex.Message)
                ds.Clear()
            Finally
                dr.Close()
                ser.Cerrar(sqlc)

                ' sqlc1 is closed directly and then through ser.Cerrar, in the same order as the
                ' main connection above.
                sqlc1.Close()
                ser.Cerrar(sqlc1)

            End Try

        Catch ex As SqlException
            ' Only SqlException is caught at this level. Other errors, such as one from ReadXml,
            ' reach the caller after the Finally closes both connections.
            MsgBox(ex.Message)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
            ser.Cerrar(sqlc1)
        End Try

        ' Returns the shared ds field, which holds the rows built here or is empty after a handled
        ' error.
        Return ds

    End Function

End Class
