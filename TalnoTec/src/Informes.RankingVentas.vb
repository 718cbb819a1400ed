Imports BD.ABD
Imports System.Data.SqlClient

Partial Public Class Informes
    '/*LISTADO DE RANKING (MÁS VENDIDOS/MENOS VENDIDOS) EN CANTIDAD*/
    Public Function infRankingVentaCantidad(ByVal desdeSucursal As String, ByVal hastaSucursal As String, ByVal desdeFamilia As String, ByVal hastaFamilia As String, ByVal desdeLinea As String, ByVal hastaLinea As String, ByVal desdeRubro As String, ByVal hastaRubro As String, ByVal desdeProducto As String, ByVal hastaProducto As String, ByVal desdeFecha As String, ByVal hastaFecha As String, ByVal codMoneda As Long, ByVal moneda As String, ByVal canDecimales As Integer, ByVal cotizacion As Decimal, ByVal cantidad As Integer, ByVal orden As String, ByVal PRODUCTO1 As String, ByVal PRODUCTO2 As String, ByVal PRODUCTO3 As String, ByVal condiciones As String) As DataSet


        ' The returned dataset is not declared in this method, so it is cleared first. Without
        ' this, rows from an earlier report would carry over into this one.
        ds.Clear()

        sql = ""
        ' condiciones is appended directly after the company code, so it must be empty or begin
        ' with " AND ...". It can filter on the aliases S, F, L, R, P and U joined here. The inner
        ' joins drop any product that lacks a family, line, category or unit. Grouping is by
        ' product code, so MAX only picks the one description and unit of each group. cantidad
        ' sets TOP, so 0 returns no rows. orden is pasted after ORDER BY CANTIDAD, where "ASC"
        ' gives the least sold first.
        sql = " SELECT TOP " & cantidad & " MAX(DESPRODUCTO) AS PRODUCTO, " & _
              " SUM(VD.CANTIDADVENTA) AS CANTIDAD, MAX(RTRIM(U.NUMMEDIDA)) AS UNIDAD, " & _
              " SUM(VD.PRECIOVENTANETO * VD.CANTIDADVENTA * V.COTIZACION1) AS IMPORTENETO, " & _
              " SUM(VD.PRECIOVENTABRUTO * VD.CANTIDADVENTA * V.COTIZACION1) AS IMPORTEBRUTO " & _
              " FROM VENTAS V INNER JOIN SUCURSAL S ON V.CODSUCURSAL = S.CODSUCURSAL " & _
              " INNER JOIN VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA " & _
              " INNER JOIN PRODUCTOS P ON VD.CODPRODUCTO = P.CODPRODUCTO " & _
              " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
              " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " & _
              " INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " & _
              " INNER JOIN UNIDADMEDIDA U ON P.CODMEDIDA = U.CODMEDIDA " & _
              " WHERE V.CODEMPRESA = " & empCodigo & condiciones & _
              " AND V.ESTADO = 0 " & _
              " GROUP BY P.CODPRODUCTO " & _
              " ORDER BY CANTIDAD " & orden

        ' A Decimal starts at 0, so an empty result leaves the header total at 0.
        Dim totalGeneralCantidades As Decimal

        Try
            ' The layout file supplies the Detalle and Cabecera tables, so it must be read before
            ' any NewRow call on them.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            Try
                ' Rows arrive in ranking order and are added in that order, so the report keeps
                ' the ranking.
                Do While dr.Read()
                    row = ds.Tables("Detalle").NewRow
                    row.Item("Campo1") = dr("PRODUCTO")
                    row.Item("Campo2") = dr("UNIDAD")
                    row.Item("Numero1") = dr("CANTIDAD")
                    ' The total adds the raw summed quantities, which are not converted by
                    ' cotizacion.
                    totalGeneralCantidades += CDec(dr("CANTIDAD"))
                    ' Amounts are summed in base currency, because each sale is multiplied by its
                    ' own COTIZACION1. Dividing by cotizacion gives the chosen currency. For
                    ' example, 150000 / 7500 = 20, rounded to canDecimales places. Math.Round on
                    ' Decimal rounds halves to even, so 2.345 becomes 2.34 with 2 decimals.
                    row.Item("Numero2") = Math.Round(dr("IMPORTENETO") / cotizacion, canDecimales)
                    row.Item("Numero3") = Math.Round(dr("IMPORTEBRUTO") / cotizacion, canDecimales)
                    ds.Tables("Detalle").Rows.Add(row)

                Loop

                ' Exactly one header row is written after the loop, even when no detail rows
                ' matched. It repeats the filter values so the report can print them.
                row = ds.Tables("Cabecera").NewRow
                row.Item("Campo1") = empDescripcion
                row.Item("Campo2") = PRODUCTO1
                row.Item("Campo3") = PRODUCTO2
                row.Item("Campo4") = PRODUCTO3
                row.Item("Campo5") = desdeSucursal
                row.Item("Campo6") = hastaSucursal
                row.Item("Campo7") = desdeFamilia
                row.Item("Campo8") = hastaFamilia
                row.Item("Campo9") = desdeLinea
                row.Item("Campo10") = hastaLinea
                row.Item("Campo11") = desdeRubro
                row.Item("Campo12") = hastaRubro
                row.Item("Campo13") = desdeProducto
                row.Item("Campo14") = hastaProducto
                row.Item("Campo15") = desdeFecha
                row.Item("Campo16") = hastaFecha
                row.Item("campo17") = moneda
                ' Only the exact value "ASC" gets the "menos vendidos" label. Any other orden
                ' value is labelled "más vendidos".
                If orden = "ASC" Then
                    row.Item("campo18") = "Los " & cantidad.ToString & " menos vendidos"
                Else
                    row.Item("campo18") = "Los " & cantidad.ToString & " más vendidos"
                End If
                ' This header total is the sum of the quantities on the listed rows only, not of
                ' all sales.
                row.Item("Numero1") = totalGeneralCantidades
                ds.Tables("Cabecera").Rows.Add(row)

            Catch ex As SqlException
                ' This inner handler catches only SqlException. Other failures inside the loop
                ' pass to the outer handler. Either way the dataset is emptied, and the caller
                ' receives it with no rows.
                MsgBox(ex.ToString)
                ds.Clear()
            Finally

                ' This closes the connection once the rows are read or the query fails, before
                ' control leaves the inner block.
                ser.Cerrar(sqlc)

            End Try


        Catch ex As Exception
            ' This also catches failures from ReadXml, the open step or the query start, which
            ' happen before the inner Try.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ' This runs on every path, including when the failure came before the inner Try, so
            ' the close is reached even then.
            ser.Cerrar(sqlc)
        End Try

        ' The same dataset object is cleared at the start of the next call to any of these
        ' reports. A caller that needs the rows afterwards must use them, or copy them, before
        ' that call.
        Return ds
    End Function
    '/************************************************************************************/
    '/*LISTADO DE RANKING (MÁS VENDIOS/MENOS VENDIOS) EN IMPORTE*/
    Public Function infRankingVentaImporte(ByVal desdeSucursal As String, ByVal hastaSucursal As String, ByVal desdeFamilia As String, ByVal hastaFamilia As String, ByVal desdeLinea As String, ByVal hastaLinea As String, ByVal desdeRubro As String, ByVal hastaRubro As String, ByVal desdeProducto As String, ByVal hastaProducto As String, ByVal desdeFecha As String, ByVal hastaFecha As String, ByVal codMoneda As Long, ByVal moneda As String, ByVal canDecimales As Integer, ByVal cotizacion As Decimal, ByVal cantidad As Integer, ByVal orden As String, ByVal PRODUCTO1 As String, ByVal PRODUCTO2 As String, ByVal PRODUCTO3 As String, ByVal condiciones As String) As DataSet

        ' The dataset is emptied here for the same reason as in the quantity ranking.
        ds.Clear()

        sql = ""
        ' The query is the same as the quantity ranking except for ORDER BY. Here products are
        ' ranked by IMPORTEBRUTO, the gross amount summed in base currency, so TOP keeps the
        ' highest or lowest earners depending on orden.
        sql = " SELECT TOP " & cantidad & " MAX(DESPRODUCTO) AS PRODUCTO, " & _
              " SUM(VD.CANTIDADVENTA) AS CANTIDAD, MAX(RTRIM(U.NUMMEDIDA)) AS UNIDAD, " & _
              " SUM(VD.PRECIOVENTANETO * VD.CANTIDADVENTA * V.COTIZACION1) AS IMPORTENETO, " & _
              " SUM(VD.PRECIOVENTABRUTO * VD.CANTIDADVENTA * V.COTIZACION1) AS IMPORTEBRUTO " & _
              " FROM VENTAS V INNER JOIN SUCURSAL S ON V.CODSUCURSAL = S.CODSUCURSAL " & _
              " INNER JOIN VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA " & _
              " INNER JOIN PRODUCTOS P ON VD.CODPRODUCTO = P.CODPRODUCTO " & _
              " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
              " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " & _
              " INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " & _
              " INNER JOIN UNIDADMEDIDA U ON P.CODMEDIDA = U.CODMEDIDA " & _
              " WHERE V.CODEMPRESA = " & empCodigo & condiciones & _
              " AND V.ESTADO = 0 " & _
              " GROUP BY P.CODPRODUCTO " & _
              " ORDER BY IMPORTEBRUTO " & orden


        ' This accumulates the unrounded converted gross amounts and is rounded once at the end.
        Dim totalGeneralImporte As Decimal

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Try
                Do While dr.Read()
                    row = ds.Tables("Detalle").NewRow
                    row.Item("Campo1") = dr("PRODUCTO")
                    row.Item("Campo2") = dr("UNIDAD")
                    row.Item("Numero1") = dr("CANTIDAD")
                    ' The net and gross columns are each rounded on their own for display, in the
                    ' same way as in the quantity ranking.
                    row.Item("Numero2") = Math.Round(dr("IMPORTENETO") / cotizacion, canDecimales)
                    row.Item("Numero3") = Math.Round(dr("IMPORTEBRUTO") / cotizacion, canDecimales)
                    ' The unrounded value is added here, not the rounded one, so the header total
                    ' may differ from the sum of the printed rows. For example, two rows of 10.004
                    ' each print as 10.00, but the total 20.008 prints as 20.01.
                    totalGeneralImporte += (dr("IMPORTEBRUTO") / cotizacion)
                    ds.Tables("Detalle").Rows.Add(row)

                Loop

                ' The header fields match the quantity ranking, so one report layout can serve
                ' both rankings.
                row = ds.Tables("Cabecera").NewRow
                row.Item("Campo1") = empDescripcion
                row.Item("Campo2") = PRODUCTO1
                row.Item("Campo3") = PRODUCTO2
                row.Item("Campo4") = PRODUCTO3
                row.Item("Campo5") = desdeSucursal
                row.Item("Campo6") = hastaSucursal
                row.Item("Campo7") = desdeFamilia
                row.Item("Campo8") = hastaFamilia
                row.Item("Campo9") = desdeLinea
                row.Item("Campo10") = hastaLinea
                row.Item("Campo11") = desdeRubro
                row.Item("Campo12") = hastaRubro
                row.Item("Campo13") = desdeProducto
                row.Item("Campo14") = hastaProducto
                row.Item("Campo15") = desdeFecha
                row.Item("Campo16") = hastaFecha
                row.Item("campo17") = moneda
                If orden = "ASC" Then
                    row.Item("campo18") = "Los " & cantidad.ToString & " menos vendidos"
                Else
                    row.Item("campo18") = "Los " & cantidad.ToString & " más vendidos"
                End If
                ' Rounding happens only here, after all rows are added, which is why the header
                ' can differ from the sum of the printed rows.
                row.Item("Numero1") = Math.Round(totalGeneralImporte, canDecimales)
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

        Return ds

    End Function
    '/************************************************************************************/
    '/*MEJOR HORA DE VENTA*/
    Public Function infRankingMejorHoraVenta(ByVal desdeSucursal As String, ByVal hastaSucursal As String, ByVal desdeFamilia As String, ByVal hastaFamilia As String, ByVal desdeLinea As String, ByVal hastaLinea As String, ByVal desdeRubro As String, ByVal hastaRubro As String, ByVal desdeProducto As String, ByVal hastaProducto As String, ByVal desdeFecha As String, ByVal hastaFecha As String, ByVal codMoneda As Long, ByVal moneda As String, ByVal canDecimales As Integer, ByVal cotizacion As Decimal, ByVal PRODUCTO1 As String, ByVal PRODUCTO2 As String, ByVal PRODUCTO3 As String, ByVal condiciones As String) As DataSet

        ' The dataset is cleared so earlier report rows do not remain.
        ds.Clear()

        sql = ""
        ' CONVERT style 108 gives hh:mi:ss, and SUBSTRING 1,2 keeps the two-digit hour, such as
        ' "09". HORAORDEN is the same hour as a number, 9, and the grouping uses it, so each hour
        ' of the day forms one group. No unit join is needed here, because only amounts are
        ' summed. Results are sorted by total, highest first, so the best hour comes first.
        sql = " SELECT MAX(SUBSTRING(CONVERT(VARCHAR, V.FECGRA, 108), 1, 2)) AS HORA, " & _
              " MAX(CAST(SUBSTRING(CONVERT(VARCHAR, V.FECGRA, 108), 1, 2) AS NUMERIC(2))) AS HORAORDEN, " & _
              " SUM(VD.PRECIOVENTABRUTO * VD.CANTIDADVENTA * V.COTIZACION1) AS TOTALHORA " & _
              " FROM VENTAS V INNER JOIN SUCURSAL S ON V.CODSUCURSAL = S.CODSUCURSAL " & _
              " INNER JOIN VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA " & _
              " INNER JOIN PRODUCTOS P ON VD.CODPRODUCTO = P.CODPRODUCTO " & _
              " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
              " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " & _
              " INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " & _
              " WHERE V.CODEMPRESA = " & empCodigo & condiciones & _
              " AND V.ESTADO = 0 " & _
              " GROUP BY CAST(SUBSTRING(CONVERT(VARCHAR, V.FECGRA, 108), 1, 2) AS NUMERIC(2)) " & _
              " ORDER BY TOTALHORA DESC "


        ' The running total of all hours, in the chosen currency and unrounded until the header.
        Dim totalHora As Decimal

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Try
                ' Each result row becomes one detail row, in order of total amount rather than by
                ' clock hour.
                Do While dr.Read()
                    row = ds.Tables("Detalle").NewRow
                    ' The + binds before &, so the string "09" plus 1 is added numerically to give
                    ' 10. The numeric HORAORDEN 9 prints as "9", so the label reads "De 9 a 10".
                    ' Hour 23 gives "De 23 a 24".
                    row.Item("Campo1") = "De " & dr("HORAORDEN") & " a " & dr("HORA") + 1
                    row.Item("Numero1") = Math.Round(dr("TOTALHORA") / cotizacion, canDecimales)
                    ' The unrounded converted amount is added, so the header total is rounded only
                    ' once.
                    totalHora += (dr("TOTALHORA") / cotizacion)
                    ds.Tables("Detalle").Rows.Add(row)
                Loop

                row = ds.Tables("Cabecera").NewRow
                row.Item("Campo1") = empDescripcion
                row.Item("Campo2") = PRODUCTO1
                row.Item("Campo3") = PRODUCTO2
                row.Item("Campo4") = PRODUCTO3
                row.Item("Campo5") = desdeSucursal
                row.Item("Campo6") = hastaSucursal
                row.Item("Campo7") = desdeFamilia
                row.Item("Campo8") = hastaFamilia
                row.Item("Campo9") = desdeLinea
                row.Item("Campo10") = hastaLinea
                row.Item("Campo11") = desdeRubro
                row.Item("Campo12") = hastaRubro
                row.Item("Campo13") = desdeProducto
                row.Item("Campo14") = hastaProducto
                row.Item("Campo15") = desdeFecha
                row.Item("Campo16") = hastaFecha
                row.Item("campo17") = moneda
                ' The header total covers every hour returned by the query.
                row.Item("Numero1") = Math.Round(totalHora, canDecimales)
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

        Return ds

    End Function
    '/************************************************************************************/
    '/*MEJOR DÍA DE VENTA*/
    Public Function infRankingMejorDiaVenta(ByVal desdeSucursal As String, ByVal hastaSucursal As String, ByVal desdeFamilia As String, ByVal hastaFamilia As String, ByVal desdeLinea As String, ByVal hastaLinea As String, ByVal desdeRubro As String, ByVal hastaRubro As String, ByVal desdeProducto As String, ByVal hastaProducto As String, ByVal desdeFecha As String, ByVal hastaFecha As String, ByVal codMoneda As Long, ByVal moneda As String, ByVal canDecimales As Integer, ByVal cotizacion As Decimal, ByVal PRODUCTO1 As String, ByVal PRODUCTO2 As String, ByVal PRODUCTO3 As String, ByVal condiciones As String) As DataSet

        ' The dataset is cleared so earlier report rows do not remain.
        ds.Clear()

        sql = ""
        ' Grouping is by the full FECHAVENTA value, so each distinct stored value forms its own
        ' group. The loop below then folds all groups into weekday totals, so ORDER BY does not
        ' affect the output. FECHA is written as dd/mm/yyyy by style 103.
        sql = " SELECT CONVERT(VARCHAR(10), V.FECHAVENTA, 103) AS FECHA, " & _
              " V.FECHAVENTA AS FECHAORDEN, " & _
              " SUM(VD.PRECIOVENTABRUTO * VD.CANTIDADVENTA * V.COTIZACION1) AS TOTALFECHA " & _
              " FROM VENTAS V INNER JOIN SUCURSAL S ON V.CODSUCURSAL = S.CODSUCURSAL " & _
              " INNER JOIN VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA " & _
              " INNER JOIN PRODUCTOS P ON VD.CODPRODUCTO = P.CODPRODUCTO " & _
              " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
              " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " & _
              " INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " & _
              " WHERE V.CODEMPRESA = " & empCodigo & condiciones & _
              " AND V.ESTADO = 0 " & _
              " GROUP BY V.FECHAVENTA " & _
              " ORDER BY FECHAORDEN ASC "
        'ACA DEBO OBTENER EL DÍA DE LA SEMANA EN FUNCIÓN DE LA FECHA DE VENTA
        Dim totalFechaDomingo, totalFechaLunes, totalFechaMartes, totalFechaMiercoles, totalFechaJueves, totalFechaViernes, totalFechaSabado, totalDia As Decimal

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Try
                ' Each result row adds its converted total to exactly one of the seven weekday
                ' accumulators.
                Do While dr.Read()
                    ' CDate reads the dd/mm/yyyy text using the current culture. The weekday is
                    ' correct only when that culture reads the day before the month.
                    If CDate(dr("FECHA")).DayOfWeek = DayOfWeek.Sunday Then
                        totalFechaDomingo += CDec(dr("TOTALFECHA")) / cotizacion
                    End If
                    If CDate(dr("FECHA")).DayOfWeek = DayOfWeek.Monday Then
                        totalFechaLunes += CDec(dr("TOTALFECHA")) / cotizacion
                    End If
                    If CDate(dr("FECHA")).DayOfWeek = DayOfWeek.Tuesday Then
                        totalFechaMartes += CDec(dr("TOTALFECHA")) / cotizacion
                    End If
                    If CDate(dr("FECHA")).DayOfWeek = DayOfWeek.Wednesday Then
                        totalFechaMiercoles += CDec(dr("TOTALFECHA")) / cotizacion
                    End If
                    If CDate(dr("FECHA")).DayOfWeek = DayOfWeek.Thursday Then
                        totalFechaJueves += CDec(dr("TOTALFECHA")) / cotizacion
                    End If
                    If CDate(dr("FECHA")).DayOfWeek = DayOfWeek.Friday Then
                        totalFechaViernes += CDec(dr("TOTALFECHA")) / cotizacion
                    End If
                    If CDate(dr("FECHA")).DayOfWeek = DayOfWeek.Saturday Then
                        totalFechaSabado += CDec(dr("TOTALFECHA")) / cotizacion
                    End If
                Loop

                ' All seven weekday rows are written in a fixed order, Sunday to Saturday, even
                ' when a day has no sales. A day with no sales shows 0.
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = "Domingo"
                row.Item("Numero1") = Math.Round(totalFechaDomingo, canDecimales)
                ' totalDia sums the unrounded weekday totals, so it can differ slightly from the
                ' sum of the rounded day rows.
                totalDia += totalFechaDomingo
                ds.Tables("Detalle").Rows.Add(row)

                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = "Lunes"
                row.Item("Numero1") = Math.Round(totalFechaLunes, canDecimales)
                totalDia += totalFechaLunes
                ds.Tables("Detalle").Rows.Add(row)

                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = "Martes"
                row.Item("Numero1") = Math.Round(totalFechaMartes, canDecimales)
                totalDia += totalFechaMartes
                ds.Tables("Detalle").Rows.Add(row)

                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = "Miércoles"
                row.Item("Numero1") = Math.Round(totalFechaMiercoles, canDecimales)
                totalDia += totalFechaMiercoles
                ds.Tables("Detalle").Rows.Add(row)

                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = "Jueves"
                row.Item("Numero1") = Math.Round(totalFechaJueves, canDecimales)
                totalDia += totalFechaJueves
                ds.Tables("Detalle").Rows.Add(row)

                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = "Viernes"
                row.Item("Numero1") = Math.Round(totalFechaViernes, canDecimales)
                totalDia += totalFechaViernes
                ds.Tables("Detalle").Rows.Add(row)

                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = "Sabado"
                row.Item("Numero1") = Math.Round(totalFechaSabado, canDecimales)
                totalDia += totalFechaSabado
                ds.Tables("Detalle").Rows.Add(row)

                ' One header row holds the filter values and the grand total for the day-of-week
                ' report.
                row = ds.Tables("Cabecera").NewRow
                row.Item("Campo1") = empDescripcion
                row.Item("Campo2") = PRODUCTO1
                row.Item("Campo3") = PRODUCTO2
                row.Item("Campo4") = PRODUCTO3
                row.Item("Campo5") = desdeSucursal
                row.Item("Campo6") = hastaSucursal
                row.Item("Campo7") = desdeFamilia
                row.Item("Campo8") = hastaFamilia
                row.Item("Campo9") = desdeLinea
                row.Item("Campo10") = hastaLinea
                row.Item("Campo11") = desdeRubro
                row.Item("Campo12") = hastaRubro
                row.Item("Campo13") = desdeProducto
                row.Item("Campo14") = hastaProducto
                row.Item("Campo15") = desdeFecha
                row.Item("Campo16") = hastaFecha
                row.Item("campo17") = moneda
                ' The grand total equals the total of all sales returned by the query, rounded
                ' once.
                row.Item("Numero1") = Math.Round(totalDia, canDecimales)
                ds.Tables("Cabecera").Rows.Add(row)

            Catch ex As SqlException
                ' As in the other reports, only SqlException is caught here. Any other exception
                ' reaches the outer handler, which also empties the dataset.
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

        ' After a failure the dataset comes back with no rows, so callers must check for empty
        ' tables rather than expect an exception.
        Return ds

    End Function

End Class
