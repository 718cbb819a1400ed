Imports System.Data.SqlClient
Imports BD.SERVIDOR
Imports Funcion.FUNCIONES
Imports TxtMoneda.NumALet
Imports TalnoTec.FacturasM

Partial Public Class Informes

    ''' <summary>
    ''' Builds the detailed stock report. It creates one Detalle row per active product and branch
    ''' row that passes condiciones, with optional grouping by familia, linea and rubro, plus one
    ''' Cabecera row that echoes the filters. Each cut flag, 0 or 1, adds its level to the ORDER BY
    ''' and decides whether that level's number and name are copied. The desde/hasta parameters are
    ''' only written to the header. condiciones is appended after the company test, so it must be
    ''' empty or start with AND.
    ''' </summary>
    Function infRangoExistenciaDetallado(ByVal desdesucursal As String, ByVal hastasucursal As String, ByVal desdeproducto As String, ByVal hastaproducto As String, _
                                   ByVal familia As String, ByVal desdefamilia As String, ByVal hastafamilia As String, ByVal linea As String, ByVal desdelinea As String, ByVal hastalinea As String, _
                                   ByVal rubro As String, ByVal desderubro As String, ByVal hastarubro As String, ByVal desdefechaingreso As String, ByVal hastafechaingreso As String, _
                                   ByVal titulo As Byte, ByVal condiciones As String, ByVal orden As String, ByVal tipo As Byte, _
                                   ByVal cortefamilia As Byte, ByVal cortelinea As Byte, ByVal corterubro As Byte) As DataSet

        '******************************
        '* INFORME DE SALDO DE EXISTENCIA DETALLADO *
        '******************************

        ds.Clear()
        ' sql is not declared here, so it is reset before the query text is rebuilt from scratch.
        sql = ""

        ' INNER joins keep only products that have a familia, linea, rubro, moneda and
        ' PRODUCTOSUCURSAL row. This yields one row per product and branch, repeated for each
        ' matching TPY, equipment or SIM stock row. The ESTADO tests keep rows with no match or
        ' with ESTADO 0, so a match with another ESTADO drops that row. The INFORME costs multiply
        ' by the FACTORVENTA of the currency's latest COTIZACION: cost 10, quantity 3 and factor 7
        ' give 30, 70 and 210. With no cotización the result is NULL, and two rows on the latest
        ' date make the subquery fail.
        sql = " SELECT REPLICATE('0',25-LEN(RTRIM(P.CODIGOBARRA)))+LTRIM(RTRIM(P.CODIGOBARRA)) AS ORDENCODIGO, " & _
               " REPLICATE('0',5-LEN(RTRIM(F.NUMFAMILIA)))+LTRIM(RTRIM(F.NUMFAMILIA)) AS ORDENFAMILIA, " & _
               " REPLICATE('0',5-LEN(RTRIM(L.NUMLINEA)))+LTRIM(RTRIM(L.NUMLINEA)) AS ORDENLINEA, " & _
               " REPLICATE('0',5-LEN(RTRIM(R.NUMRUBRO)))+LTRIM(RTRIM(R.NUMRUBRO)) AS ORDENRUBRO, " & _
               " REPLICATE('0',5-LEN(RTRIM(S.NUMSUCURSAL)))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS ORDENSUCURSAL, " & _
               " CONVERT(DATETIME, P.FECHAINGRESO) AS ORDENFECHAINGRESO, " & _
               " RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
               " RTRIM(F.NUMFAMILIA) AS NUMFAMILIA, ISNULL(RTRIM(F.DESFAMILIA), '') AS DESFAMILIA, " & _
               " RTRIM(L.NUMLINEA) AS NUMLINEA, ISNULL(RTRIM(L.DESLINEA), '') AS DESLINEA, " & _
               " RTRIM(R.NUMRUBRO) AS NUMRUBRO, ISNULL(RTRIM(R.DESRUBRO),'') AS DESRUBRO, " & _
               " CONVERT(VARCHAR(10), P.FECHAINGRESO, 103) AS FECHAINGRESO, " & _
               " RTRIM(P.CODIGOORIGINAL) AS ORIGINAL, " & _
               " RTRIM(E.NUMESTADOPRODUCTO) AS NUMESTADO, " & _
               " RTRIM(E.DESESTADOPRODUCTO) AS DESESTADO, " & _
               " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
               " PS.CANTIDAD AS CANTIDAD, P.CODMONEDA AS CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, " & _
               " RTRIM(M.DESMONEDA) AS MONEDA, P.ULTIMOCOSTO AS ULTIMOCOSTO, " & _
               " (P.ULTIMOCOSTO * PS.CANTIDAD) AS TOTALULTIMOCOSTO, " & _
               " P.ULTIMOCOSTO * (SELECT ISNULL(FACTORVENTA,0) FROM COTIZACION WHERE CODMONEDA =  " & _
               " P.CODMONEDA  " & _
               " AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO) FROM COTIZACION WHERE CODMONEDA =  " & _
               " P.CODMONEDA  )) AS ULTIMOCOSTOINFORME, " & _
               " (P.ULTIMOCOSTO * PS.CANTIDAD) * " & _
               "(SELECT ISNULL(FACTORVENTA,0) FROM COTIZACION WHERE CODMONEDA =  " & _
               " P.CODMONEDA  AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO) FROM COTIZACION WHERE CODMONEDA = " & _
               "P.CODMONEDA )) AS TOTALULTIMOCOSTOINFORME, " & _
               " P.COSTOPP AS COSTOPROMEDIO, " & _
               " (ISNULL(P.COSTOPP,0) * PS.CANTIDAD) AS TOTALCOSTOPROMEDIO, " & _
               " ISNULL(P.COSTOPP,0) * " & _
               "(SELECT ISNULL(FACTORVENTA,0) FROM COTIZACION WHERE CODMONEDA = " & _
               " P.CODMONEDA  AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO) FROM COTIZACION WHERE CODMONEDA = " & _
               " P.CODMONEDA )) AS COSTOPROMEDIOINFORME, " & _
               " (ISNULL(P.COSTOPP,0) * PS.CANTIDAD) * " & _
               "(SELECT ISNULL(FACTORVENTA,0) FROM COTIZACION WHERE CODMONEDA =  " & _
               " P.CODMONEDA  AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO) FROM COTIZACION WHERE CODMONEDA = " & _
               " P.CODMONEDA )) AS TOTALCOSTOPROMEDIOINFORME, " & _
               " ISNULL(RTRIM(T.NUMPTY), '') AS NUMTPY, " & _
               " ISNULL(CONVERT(VARCHAR(10),T.FECHAULTIMOMOV,103),'') AS FECHATPY, " & _
               " ISNULL(RTRIM(Q.ESN), '') AS ESN, " & _
               " ISNULL(CONVERT(VARCHAR(10),Q.FECHAULTIMOMOV,103),'') AS FECHAESN, " & _
               " ISNULL(SI.NUMSINCARD, '') AS NUMSIMCARD, " & _
               " ISNULL(CONVERT(VARCHAR(10),SI.FECHAULTIMOMOV,103),'') AS FECHASIMCARD, " & _
               " ISNULL((SELECT CONVERT(VARCHAR(10),A.FECHAAJUSTE,103) FROM AJUSTE A WHERE A.CODAJUSTE = T.CODAJUSTE),'') AS FECHAAJUSTETPY , " & _
               " ISNULL((SELECT CONVERT(VARCHAR(10),TT.FECHATRANSFERENCIA,103) FROM TRANFERENCIA TT " & _
               " WHERE TT.CODTRANSFERENCIA = T.CODTRANSFERENCIA),'') AS FECHATRANSFERENCIATPY , " & _
               " ISNULL((SELECT CONVERT(VARCHAR(10),V.FECHAVENTA,103) FROM VENTAS V " & _
               " WHERE V.CODVENTA = T.CODVENTA),'') AS FECHAVENTATPY , " & _
               " ISNULL((SELECT CONVERT(VARCHAR(10),C.FECHACOMPRA,103) FROM COMPRAS C " & _
               " WHERE C.CODCOMPRA = T.CODCOMPRA),'') AS FECHACOMPRATPY, " & _
               " ISNULL((SELECT CONVERT(VARCHAR(10),D.FECHADEVOLUCION,103) FROM DEVOLUCION D " & _
               " WHERE D.CODDEVOLUCION = T.CODDEVOLUCION),'') AS FECHADEVOLUCIONTPY, " & _
               " ISNULL((SELECT CONVERT(VARCHAR(10),A.FECHAAJUSTE,103) FROM AJUSTE A WHERE A.CODAJUSTE = Q.CODAJUSTE),'') AS FECHAAJUSTEESN , " & _
               " ISNULL((SELECT CONVERT(VARCHAR(10),TT.FECHATRANSFERENCIA,103) FROM TRANFERENCIA TT " & _
               " WHERE TT.CODTRANSFERENCIA = Q.CODTRANSFERENCIA),'') AS FECHATRANSFERENCIAESN , " & _
               " ISNULL((SELECT CONVERT(VARCHAR(10),V.FECHAVENTA,103) FROM VENTAS V " & _
               " WHERE V.CODVENTA = Q.CODVENTA),'') AS FECHAVENTAESN , " & _
               " ISNULL((SELECT CONVERT(VARCHAR(10),C.FECHACOMPRA,103) FROM COMPRAS C " & _
               " WHERE C.CODCOMPRA = Q.CODCOMPRA),'') AS FECHACOMPRAESN, " & _
               " ISNULL((SELECT CONVERT(VARCHAR(10),D.FECHADEVOLUCION,103) FROM DEVOLUCION D " & _
               " WHERE D.CODDEVOLUCION = Q.CODDEVOLUCION),'') AS FECHADEVOLUCIONESN, " & _
               " ISNULL((SELECT CONVERT(VARCHAR(10),A.FECHAAJUSTE,103) FROM AJUSTE A WHERE A.CODAJUSTE = SI.CODAJUSTE),'') AS FECHAAJUSTESIMCARD , " & _
               " ISNULL((SELECT CONVERT(VARCHAR(10),T.FECHATRANSFERENCIA,103) FROM TRANFERENCIA T " & _
               " WHERE T.CODTRANSFERENCIA = SI.CODTRANSFERENCIA),'') AS FECHATRANSFERENCIASIMCARD , " & _
               " ISNULL((SELECT CONVERT(VARCHAR(10),V.FECHAVENTA,103) FROM VENTAS V " & _
               " WHERE V.CODVENTA = SI.CODVENTA),'') AS FECHAVENTASIMCARD , " & _
               " ISNULL((SELECT CONVERT(VARCHAR(10),C.FECHACOMPRA,103) FROM COMPRAS C " & _
               " WHERE C.CODCOMPRA = SI.CODCOMPRA),'') AS FECHACOMPRASIMCARD, " & _
               " ISNULL((SELECT CONVERT(VARCHAR(10),D.FECHADEVOLUCION,103) FROM DEVOLUCION D " & _
               " WHERE D.CODDEVOLUCION = SI.CODDEVOLUCION),'') AS FECHADEVOLUCIONSIMCARD " & _
               " FROM PRODUCTOS P " & _
               " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
               " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " & _
               " INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " & _
               " INNER JOIN MONEDA M ON P.CODMONEDA = M.CODMONEDA " & _
               " INNER JOIN PRODUCTOSUCURSAL PS ON P.CODPRODUCTO = PS.CODPRODUCTO " & _
               " INNER JOIN SUCURSAL S ON PS.CODSUCURSAL = S.CODSUCURSAL " & _
               " LEFT OUTER JOIN ESTADOPRODUCTO E ON P.CODESTADOPRODUCTO = E.CODESTADOPRODUCTO " & _
               " LEFT OUTER JOIN TPYSTOCK T ON P.CODPRODUCTO = T.CODPRODUCTO AND S.CODSUCURSAL = T.CODSUCURSAL " & _
               " LEFT OUTER JOIN EQUIPOSSTOCK Q ON P.CODPRODUCTO = Q.CODPRODUCTO AND S.CODSUCURSAL = Q.CODSUCURSAL " & _
               " LEFT OUTER JOIN SIMCCARDSTOCK SI ON P.CODPRODUCTO = SI.CODPRODUCTO AND S.CODSUCURSAL = SI.CODSUCURSAL " & _
               " WHERE P.PRODUCTOACTIVO = 1 AND P.CODEMPRESA = " & empCodigo & " " & condiciones & _
               "  AND ISNULL(T.ESTADO, 0) = 0 " & _
               " AND ISNULL(Q.ESTADO, 0) = 0 " & _
               " AND ISNULL(SI.ESTADO, 0) = 0 " & _
               " ORDER BY "

        ' Every branch sorts by branch first, then by each level whose cut flag is 1, so the rows
        ' of one group stay together for the report's breaks. tipo 1 uses the ORDEN columns,
        ' padded to five characters, so '3' becomes '00003' and comes before '00012'. Otherwise
        ' the raw numbers sort as text, where '12' comes before '3'. orden follows only the last
        ' grouping column, so ASC or DESC affects that column alone. The eight branches handle
        ' only flag values 0 and 1.
        If cortefamilia = 1 And cortelinea = 1 And corterubro = 1 Then
            If tipo = 1 Then
                sql = sql & " ORDENSUCURSAL, ORDENFAMILIA, ORDENLINEA, ORDENRUBRO " & orden & " "
            Else
                sql = sql & " NUMSUCURSAL,  NUMFAMILIA, NUMLINEA, NUMRUBRO " & orden & " "
            End If

        ElseIf cortefamilia = 1 And cortelinea = 1 And corterubro = 0 Then
            If tipo = 1 Then
                sql = sql & " ORDENSUCURSAL, ORDENFAMILIA, ORDENLINEA " & orden & " "
            Else
                sql = sql & " NUMSUCURSAL, NUMFAMILIA, NUMLINEA " & orden & " "
            End If

        ElseIf cortefamilia = 1 And cortelinea = 0 And corterubro = 0 Then
            If tipo = 1 Then
                sql = sql & " ORDENSUCURSAL, ORDENFAMILIA  " & orden & " "
            Else
                sql = sql & " NUMSUCURSAL, NUMFAMILIA " & orden & " "
            End If

        ElseIf cortefamilia = 1 And cortelinea = 0 And corterubro = 1 Then
            If tipo = 1 Then
                sql = sql & " ORDENSUCURSAL, ORDENFAMILIA, ORDENRUBRO   " & orden & " "
            Else
                sql = sql & " NUMSUCURSAL, NUMFAMILIA, NUMRUBRO " & orden & " "
            End If

        ElseIf cortefamilia = 0 And cortelinea = 1 And corterubro = 1 Then
            If tipo = 1 Then
                sql = sql & " ORDENSUCURSAL, ORDENLINEA, ORDENRUBRO " & orden & " "
            Else
                sql = sql & " NUMSUCURSAL, NUMLINEA, NUMRUBRO " & orden & " "
            End If

        ElseIf cortefamilia = 0 And cortelinea = 1 And corterubro = 0 Then
            If tipo = 1 Then
                sql = sql & " ORDENSUCURSAL, ORDENLINEA " & orden & " "
            Else
                sql = sql & " NUMSUCURSAL, NUMLINEA " & orden & " "
            End If

        ElseIf cortefamilia = 0 And cortelinea = 0 And corterubro = 1 Then
            If tipo = 1 Then
                sql = sql & " ORDENSUCURSAL, ORDENRUBRO " & orden & " "
            Else
                sql = sql & " NUMSUCURSAL, NUMRUBRO " & orden & " "
            End If

        ElseIf cortefamilia = 0 And cortelinea = 0 And corterubro = 0 Then
            If tipo = 1 Then
                sql = sql & " ORDENSUCURSAL " & orden & " "
            Else
                sql = sql & " NUMSUCURSAL " & orden & " "
            End If
        End If
        ' Within a group, rows are further ordered by the TPY, ESN and SIM card dates and numbers.
        ' These dates are dd/mm/yyyy text, so they compare as strings that start with the day. The
        ' leading comma relies on a branch above having already added at least one column.
        sql = sql & ",FECHATPY,NUMTPY, FECHAESN, ESN,FECHASIMCARD, NUMSIMCARD  "
        Try
            ' ReadXml must run before the loop, because the Detalle and Cabecera tables are looked
            ' up by name below.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            ' cmd and sqlc are not local to this method; the command is pointed at the connection
            ' just opened and at the text built above before it runs.
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            ' Each reader row yields one Detalle row. Code, description, branch, currency and
            ' quantity are copied in every case. The grouping fields and the serial column depend
            ' on the cut flags and on which stock data matched.
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                ' A grouping field is filled only when its level's cut flag is 1; otherwise it is
                ' set to '', so a level the report does not break on shows blank. For example,
                ' familia 1, linea 0 and rubro 1 fill Campo3, Campo4, Campo7 and Campo8, and blank
                ' Campo5 and Campo6.
                If cortefamilia = 1 And cortelinea = 1 And corterubro = 1 Then
                    row("Campo3") = dr("NUMFAMILIA")
                    row("Campo4") = dr("DESFAMILIA")
                    row("Campo5") = dr("NUMLINEA")
                    row("Campo6") = dr("DESLINEA")
                    row("Campo7") = dr("NUMRUBRO")
                    row("Campo8") = dr("DESRUBRO")
                ElseIf cortefamilia = 1 And cortelinea = 1 And corterubro = 0 Then
                    row("Campo3") = dr("NUMFAMILIA")
                    row("Campo4") = dr("DESFAMILIA")
                    row("Campo5") = dr("NUMLINEA")
                    row("Campo6") = dr("DESLINEA")
                    row("Campo7") = ""
                    row("Campo8") = ""
                ElseIf cortefamilia = 1 And cortelinea = 0 And corterubro = 0 Then
                    row("Campo3") = dr("NUMFAMILIA")
                    row("Campo4") = dr("DESFAMILIA")
                    row("Campo5") = ""
                    row("Campo6") = ""
                    row("Campo7") = ""
                    row("Campo8") = ""
                ElseIf cortefamilia = 1 And cortelinea = 0 And corterubro = 1 Then
                    row("Campo3") = dr("NUMFAMILIA")
                    row("Campo4") = dr("DESFAMILIA")
                    row("Campo5") = ""
                    row("Campo6") = ""
                    row("Campo7") = dr("NUMRUBRO")
                    row("Campo8") = dr("DESRUBRO")
                ElseIf cortefamilia = 0 And cortelinea = 1 And corterubro = 1 Then
                    row("Campo3") = ""
                    row("Campo4") = ""
                    row("Campo5") = dr("NUMLINEA")
                    row("Campo6") = dr("DESLINEA")
                    row("Campo7") = dr("NUMRUBRO")
                    row("Campo8") = dr("DESRUBRO")
                ElseIf cortefamilia = 0 And cortelinea = 1 And corterubro = 0 Then
                    row("Campo3") = ""
                    row("Campo4") = ""
                    row("Campo5") = dr("NUMLINEA")
                    row("Campo6") = dr("DESLINEA")
                    row("Campo7") = ""
                    row("Campo8") = ""
                ElseIf cortefamilia = 0 And cortelinea = 0 And corterubro = 1 Then
                    row("Campo3") = ""
                    row("Campo4") = ""
                    row("Campo5") = ""
                    row("Campo6") = ""
                    row("Campo7") = dr("NUMRUBRO")
                    row("Campo8") = dr("DESRUBRO")
                ElseIf cortefamilia = 0 And cortelinea = 0 And corterubro = 0 Then
                    row("Campo3") = ""
                    row("Campo4") = ""
                    row("Campo5") = ""
                    row("Campo6") = ""
                    row("Campo7") = ""
                    row("Campo8") = ""
                End If
                row("Campo9") = dr("NUMSUCURSAL")
                row("Campo10") = dr("SUCURSAL")
                row("Campo12") = dr("NUMMONEDA") 'SOLO CUANDO SERA EN UNA MONEDA
                'I. Existencia= tranferencia + Ajuste + Devolucion + Car.Factura + compra - venta - dev crédito
                'AQUI VA LOS DATOS DE STOCK, PRO EL MOMENTO ES DE PTY
                row("Numero1") = dr("CANTIDAD")
                ' Only one serial is shown per row, checked in the order TPY, ESN, then SIM card.
                ' The SELECT turns missing serials into '' with ISNULL, so these comparisons see
                ' an empty string rather than DBNull.
                If dr("NUMTPY") <> "" Then
                    Dim sqlCom, fechaCom As String
                    fechaCom = ""
                    Dim FechaAjuste, FechaTranferencia, FechaDevolucion, FechaVenta, FechaCompra As String
                    ' These five values come from the FECHA...TPY subqueries, each keyed by the
                    ' matching CODAJUSTE, CODTRANSFERENCIA, CODVENTA, CODCOMPRA or CODDEVOLUCION
                    ' of the TPY row. Each is '' when that movement is not linked.
                    FechaAjuste = dr("FECHAAJUSTETPY")
                    FechaTranferencia = dr("FECHATRANSFERENCIATPY")
                    FechaDevolucion = dr("FECHADEVOLUCIONTPY")
                    FechaVenta = dr("FECHAVENTATPY")
                    FechaCompra = dr("FECHACOMPRATPY")
                    ' Empty movement dates become 01/01/1900, so CDate can parse them and they
                    ' lose every later comparison. The other values are dd/mm/yyyy strings, and
                    ' CDate parses with the current culture, so that culture must read the day
                    ' before the month.
                    If FechaCompra.Trim = "" Then
                        FechaCompra = "01/01/1900"
                    End If
                    If FechaVenta.Trim = "" Then
                        FechaVenta = "01/01/1900"
                    End If

                    If FechaAjuste.Trim() = "" Then
                        FechaAjuste = "01/01/1900"
                    End If
                    If FechaDevolucion.Trim() = "" Then
                        FechaDevolucion = "01/01/1900"
                    End If

                    If FechaTranferencia.Trim() = "" Then
                        FechaTranferencia = "01/01/1900"
                    End If
                    ' The most recent movement is found by starting from the purchase date and
                    ' replacing it with each later date in turn, carrying its label along. The
                    ' test is strict, so a tie keeps the earlier label in the sequence Compra,
                    ' Ajuste, Transferencia, Devolucion, Venta. For example, compra on day 10,
                    ' ajuste on day 5 and venta on day 20 of one month ends with the venta date
                    ' and the label Venta. If every date was empty, the result is 01/01/1900
                    ' labelled Compra.
                    sqlCom = FechaCompra
                    fechaCom = "Compra"
                    If (CDate(sqlCom) < CDate(FechaAjuste)) Then
                        sqlCom = FechaAjuste
                        fechaCom = "Ajuste"
                    End If
                    If (CDate(sqlCom) < CDate(FechaTranferencia)) Then
                        sqlCom = FechaTranferencia
                        fechaCom = "Transferencia"
                    End If
                    If (CDate(sqlCom) < CDate(FechaDevolucion)) Then
                        sqlCom = FechaDevolucion
                        fechaCom = "Devolucion"
                    End If
                    If (CDate(sqlCom) < CDate(FechaVenta)) Then
                        sqlCom = FechaVenta
                        fechaCom = "Venta"
                    End If
                    ' Campo13 is built from the serial, a dash, the winning date in the current
                    ' culture's short date format, and the label of the movement that produced it.
                    row("Campo13") = dr("NUMTPY") & " - " & CDate(sqlCom).ToShortDateString() & " " & fechaCom
                ElseIf dr("ESN") <> "" Then
                    Dim sqlCom, fechaCom As String
                    fechaCom = ""
                    Dim FechaAjuste, FechaTranferencia, FechaDevolucion, FechaVenta, FechaCompra As String
                    FechaAjuste = dr("FECHAAJUSTEESN")
                    FechaTranferencia = dr("FECHATRANSFERENCIAESN")
                    FechaDevolucion = dr("FECHADEVOLUCIONESN")
                    FechaVenta = dr("FECHAVENTAESN")
                    FechaCompra = dr("FECHACOMPRAESN")
                    If FechaCompra.Trim = "" Then
                        FechaCompra = "01/01/1900"
                    End If
                    If FechaVenta.Trim = "" Then
                        FechaVenta = "01/01/1900"
                    End If

                    If FechaAjuste.Trim() = "" Then
                        FechaAjuste = "01/01/1900"
                    End If
                    If FechaDevolucion.Trim() = "" Then
                        FechaDevolucion = "01/01/1900"
                    End If

                    If FechaTranferencia.Trim() = "" Then
                        FechaTranferencia = "01/01/1900"
                    End If
                    sqlCom = FechaCompra
                    fechaCom = "Compra"
                    If (CDate(sqlCom) < CDate(FechaAjuste)) Then
                        sqlCom = FechaAjuste
                        fechaCom = "Ajuste"
                    End If
                    If (CDate(sqlCom) < CDate(FechaTranferencia)) Then
                        sqlCom = FechaTranferencia
                        fechaCom = "Transferencia"
                    End If
                    If (CDate(sqlCom) < CDate(FechaDevolucion)) Then
                        sqlCom = FechaDevolucion
                        fechaCom = "Devolucion"
                    End If
                    If (CDate(sqlCom) < CDate(FechaVenta)) Then
                        sqlCom = FechaVenta
                        fechaCom = "Venta"
                    End If
                    row("Campo13") = dr("ESN") & " - " & CDate(sqlCom).ToShortDateString() & " " & fechaCom
                ElseIf dr("NUMSIMCARD") <> "" Then
                    Dim sqlCom, fechaCom As String
                    fechaCom = ""
                    Dim FechaAjuste, FechaTranferencia, FechaDevolucion, FechaVenta, FechaCompra As String
                    FechaAjuste = dr("FECHAAJUSTESIMCARD")
                    FechaTranferencia = dr("FECHATRANSFERENCIASIMCARD")
                    FechaDevolucion = dr("FECHADEVOLUCIONSIMCARD")
                    FechaVenta = dr("FECHAVENTASIMCARD")
                    FechaCompra = dr("FECHACOMPRASIMCARD")
                    If FechaCompra.Trim = "" Then
                        FechaCompra = "01/01/1900"
                    End If
                    If FechaVenta.Trim = "" Then
                        FechaVenta = "01/01/1900"
                    End If

                    If FechaAjuste.Trim() = "" Then
                        FechaAjuste = "01/01/1900"
                    End If
                    If FechaDevolucion.Trim() = "" Then
                        FechaDevolucion = "01/01/1900"
                    End If

                    If FechaTranferencia.Trim() = "" Then
                        FechaTranferencia = "01/01/1900"
                    End If
                    sqlCom = FechaCompra
                    fechaCom = "Compra"
                    If (CDate(sqlCom) < CDate(FechaAjuste)) Then
                        sqlCom = FechaAjuste
                        fechaCom = "Ajuste"
                    End If
                    If (CDate(sqlCom) < CDate(FechaTranferencia)) Then
                        sqlCom = FechaTranferencia
                        fechaCom = "Transferencia"
                    End If
                    If (CDate(sqlCom) < CDate(FechaDevolucion)) Then
                        sqlCom = FechaDevolucion
                        fechaCom = "Devolucion"
                    End If
                    If (CDate(sqlCom) < CDate(FechaVenta)) Then
                        sqlCom = FechaVenta
                        fechaCom = "Venta"
                    End If
                    row("Campo13") = dr("NUMSIMCARD") & " - " & CDate(sqlCom).ToShortDateString() & " " & fechaCom

                Else
                    row("Campo13") = ""
                End If
                ds.Tables("Detalle").Rows.Add(row)
            End While
            ' The single header row records the title, the three cut flags, the company name and
            ' every filter value. The layout can then print the selection and know which group
            ' breaks apply.
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            row("Numero2") = cortefamilia
            row("Numero3") = cortelinea
            row("Numero4") = corterubro
            row("Campo1") = empDescripcion
            row("Campo2") = familia
            row("Campo3") = linea
            row("Campo4") = rubro
            row("Campo5") = desdeproducto
            row("Campo6") = hastaproducto
            row("Campo7") = desdefamilia
            row("Campo8") = hastafamilia
            row("Campo9") = desdelinea
            row("Campo10") = hastalinea
            row("Campo11") = desderubro
            row("Campo12") = hastarubro
            row("Campo25") = desdefechaingreso
            row("Campo26") = hastafechaingreso
            row("Campo27") = desdesucursal
            row("Campo28") = hastasucursal
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' Any failure, including a date string CDate cannot parse, shows the exception and
            ' clears ds. The caller then gets an empty DataSet instead of part of the report.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ' This runs whether or not the query succeeded, so the connection opened by ser.Abrir
            ' is passed to ser.Cerrar.
            ser.Cerrar(sqlc)
        End Try
        ' The caller receives the ds instance this method filled, so the same object is cleared
        ' and refilled on the next call.
        Return ds
    End Function

End Class
