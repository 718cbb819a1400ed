Imports BD
Imports System.Data.SqlClient


Partial Public Class Informes

#Region "Variables"
#End Region

#Region "InfEstadisticoVentas"
    ''' <summary>
    ''' Builds one statistics row per product sold, plus one header row, into the ds it shares with
    ''' the other report methods, then returns that same DataSet. SQL Server returns every money sum
    ''' in main currency, with each document's COTIZACION1 applied, and this method divides those
    ''' sums by CotizacionMonedaInf to express them in the report currency. The Desde/Hasta and Des*
    ''' text parameters only label the header. Rows are filtered only by the condicionesVenta and
    ''' condicionesDevolucion SQL fragments, which are spliced into the query text.
    ''' </summary>
    Public Function InfEstadisticoVentas(ByVal Codempresa As Long, ByVal desempresa As String, _
                                    ByVal DesdeFecha As String, _
                                    ByVal HastaFecha As String, _
                                    ByVal DesdeSucursal As String, _
                                    ByVal HastaSucursal As String, _
                                    ByVal DesdeFamilia As String, ByVal HastaFamilia As String, _
                               ByVal DesdeLinea As String, ByVal HastaLinea As String, _
                               ByVal DesdeRubro As String, ByVal HastaRubro As String, _
                               ByVal DesdeProducto As String, ByVal HastaProducto As String, _
                                    ByVal MonedaInforme As String, _
                                    ByVal CotizacionMonedaInf As Decimal, _
                                    ByVal DesSuc1 As String, ByVal DesSuc2 As String, _
                                    ByVal DesFami1 As String, ByVal DesFami2 As String, _
                                    ByVal DesLin1 As String, ByVal DesLin2 As String, _
                                    ByVal DesRub1 As String, ByVal DesRub2 As String, _
                                    ByVal DesProd1 As String, ByVal DesProd2 As String, _
                                    ByVal DTipoDeVta As Integer, ByVal HTipoDeVta As Integer, _
                                    ByVal Orden As String, ByVal Ascendente As String, ByVal OrdenDelInfor As String, ByVal canDecimales As Integer, _
                                    ByVal condicionesVenta As String, ByVal condicionesDevolucion As String, ByVal tipocosto As Integer) As DataSet

        Dim cantidad As Long = 0

        ' Empties the shared DataSet first so rows from a previous report call do not mix into
        ' this one; a DataSet reference a caller kept from an earlier call is emptied too.
        ds.Clear()

        ' An empty end date becomes today's short date. The same text is sent as @HASTAFECHA and
        ' printed in the header, and the server's CAST turns it into a DATETIME, so its format
        ' must be one the server accepts.
        If HastaFecha = "" Then
            HastaFecha = Now.ToShortDateString
        End If

        ' @EMPRE is declared inside the batch from the numeric company code so the main WHERE and
        ' every return subquery can share it. Rows are grouped per product, so descriptive columns
        ' are wrapped in MAX only to satisfy GROUP BY. Each return subquery is correlated on
        ' P.CODPRODUCTO and splices condicionesDevolucion right before its GROUP BY with no
        ' separating space. A non-empty fragment must therefore begin with a connector such as
        ' AND, end in a space, and use only the aliases D, SU, DD, PR, FA, LI and RU.
        sql = "DECLARE @EMPRE AS NUMERIC(9) SET @EMPRE = " & Codempresa & " " & _
                " SELECT MAX(RTRIM(P.CODIGOBARRA)) AS CODIGOBARRA, " & _
                "MAX(RTRIM(P.DESPRODUCTO)) AS DESPRODUCTO, " & _
                "MAX(V.CODSUCURSAL) AS CODSUCURSAL, " & _
                "MAX(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSAL, " & _
                "MAX(RTRIM(DESSUCURSAL)) AS DESSUCURSAL, " & _
                "ISNULL(MAX(P.CODFAMILIA), 0) AS CODFAMILIA, " & _
                "ISNULL(MAX(P.CODLINEA), 0) AS CODLINEA, " & _
                "ISNULL(MAX(P.CODRUBRO), 0) AS CODRUBRO, " & _
                "ISNULL(MAX(RTRIM(F.NUMFAMILIA)), '') AS NUMFAMILIA, " & _
                "ISNULL(MAX(RTRIM(F.DESFAMILIA)), '') AS DESFAMILIA, " & _
                "ISNULL(MAX(RTRIM(L.NUMLINEA)), '') AS NUMLINEA, " & _
                "ISNULL(MAX(RTRIM(L.DESLINEA)), '') AS DESLINEA, " & _
                "ISNULL(MAX(RTRIM(R.NUMRUBRO)), '') AS NUMRUBRO, " & _
                "ISNULL(MAX(RTRIM(R.DESRUBRO)), '') AS DESRUBRO, " & _
                "MAX(P.CODPRODUCTO) AS CODPRODUCTO, " & _
                "SUM(VD.CANTIDADVENTA) AS CANTIDADVENTA, " & _
                "MAX(V.CODMONEDA) AS CODMONEDA, " & _
                "MAX(V.COTIZACION1) AS COTIZACION1, " & _
                "MAX(V.COTIZACION2) AS COTIZACION2, " & _
                "AVG((VD.PRECIOVENTANETO * V.COTIZACION1)) AS PRECIONETO, " & _
                "MAX(V.CODMONEDA)AS  CODMONEDA, " & _
                "SUM(((VD.PRECIOVENTANETO * V.COTIZACION1) * VD.CANTIDADVENTA)) AS PRECIOMONEDAPRINCIPAL, " & _
                "SUM(((VD.COSTOULTIMO * V.COTIZACION1) * VD.CANTIDADVENTA)) AS ULTIMOCOSTO, " & _
                " (ISNULL(" & _
                        "(SELECT SUM(CD.COSTOPROMEDIO * C.COTIZACION1)  " & _
                        "FROM COMPRASDETALLE CD, COMPRAS C  " & _
                        "WHERE(CD.CODCOMPRA = C.CODCOMPRA)  " & _
                        "AND CD.CODPRODUCTO = P.CODPRODUCTO  " & _
                        "AND CD.CODCOMPRA = (SELECT MAX(CDE.CODCOMPRA) " & _
                                            "FROM COMPRASDETALLE CDE, COMPRAS CO  " & _
                                            "WHERE(CDE.CODCOMPRA = CO.CODCOMPRA)  " & _
                                            "AND CO.FECHACOMPRA <= CAST( @HASTAFECHA  AS DATETIME )  " & _
                                            "AND CDE.CODPRODUCTO = P.CODPRODUCTO)),(ISNULL(" & _
                        "(SELECT SUM(CASE WHEN PP.COSTOPP = 0 THEN PP.ULTIMOCOSTO  " & _
                                        "WHEN PP.COSTOPP IS NULL THEN PP.ULTIMOCOSTO  " & _
                                        "ELSE PP.COSTOPP END * CM.FACTORVENTA)  " & _
                            "FROM  PRODUCTOS PP, MONEDA M, COTIZACION CM  " & _
                            "WHERE(PP.CODMONEDA = M.CODMONEDA)  " & _
                            "AND M.CODMONEDA = CM.CODMONEDA  " & _
                            "AND PP.CODPRODUCTO = P.CODPRODUCTO  " & _
                            "AND CM.FECHAMOVIMIENTO = (SELECT MAX(CO.FECHAMOVIMIENTO) " & _
                                                        "FROM PRODUCTOS PR, MONEDA M, COTIZACION CO " & _
                                                        "WHERE(PR.CODPRODUCTO = PP.CODPRODUCTO)  " & _
                                                        "AND PR.CODMONEDA = M.CODMONEDA  " & _
                                                        "AND M.CODMONEDA = CO.CODMONEDA  " & _
                                                        "AND PR.FECHAPP <= PP.FECHAPP)),0))))  AS COSTOPROMEDIO, " & _
                                                        "ISNULL((SELECT SUM(DD.CANTIDADDEVUELTA) " & _
                                                                    "FROM DEVOLUCION D INNER JOIN SUCURSAL SU ON D.CODSUCURSAL = SU.CODSUCURSAL INNER JOIN DEVOLUCIONDETALLE DD ON D.CODDEVOLUCION = DD.CODDEVOLUCION " & _
                                                                                        "INNER JOIN PRODUCTOS PR ON DD.CODPRODUCTO = P.CODPRODUCTO LEFT OUTER JOIN FAMILIA FA ON " & _
                                                                                         "PR.CODFAMILIA = FA.CODFAMILIA LEFT OUTER JOIN LINEA LI ON PR.CODLINEA = LI.CODLINEA LEFT OUTER JOIN RUBRO RU ON PR.CODRUBRO = RU.CODRUBRO " & _
                                                                    "WHERE D.CODEMPRESA = @EMPRE AND PR.CODPRODUCTO = P.CODPRODUCTO " & condicionesDevolucion & "GROUP BY PR.CODPRODUCTO), 0) AS CANTIDADDEVUELTA, ISNULL(" & _
                        "(SELECT SUM(DD.CANTIDADDEVUELTA) " & _
                                    "FROM DEVOLUCION D INNER JOIN SUCURSAL SU ON D.CODSUCURSAL = SU.CODSUCURSAL INNER JOIN DEVOLUCIONDETALLE DD ON D.CODDEVOLUCION = DD.CODDEVOLUCION " & _
                                                        "INNER JOIN PRODUCTOS PR ON DD.CODPRODUCTO = P.CODPRODUCTO LEFT OUTER JOIN FAMILIA FA ON " & _
                                                         "PR.CODFAMILIA = FA.CODFAMILIA LEFT OUTER JOIN LINEA LI ON PR.CODLINEA = LI.CODLINEA LEFT OUTER JOIN RUBRO RU ON PR.CODRUBRO = RU.CODRUBRO " & _
                        "WHERE D.CODEMPRESA = @EMPRE AND PR.CODPRODUCTO = P.CODPRODUCTO " & condicionesDevolucion & "GROUP BY PR.CODPRODUCTO), 0) AS TOTALCANTDEVO, " & _
                        " (ISNULL((SELECT SUM(CD.COSTOPROMEDIO * C.COTIZACION1)  " & _
                        "FROM COMPRASDETALLE CD, COMPRAS C  " & _
                        "WHERE(CD.CODCOMPRA = C.CODCOMPRA)  " & _
                        "AND CD.CODPRODUCTO = P.CODPRODUCTO  " & _
                        "AND CD.CODCOMPRA = (SELECT MAX(CDE.CODCOMPRA) " & _
                                            "FROM COMPRASDETALLE CDE, COMPRAS CO  " & _
                                            "WHERE(CDE.CODCOMPRA = CO.CODCOMPRA)  " & _
                                            "AND CO.FECHACOMPRA <= CAST( @HASTAFECHA  AS DATETIME )  " & _
                                            "AND CDE.CODPRODUCTO = P.CODPRODUCTO)),(ISNULL(" & _
                        "(SELECT SUM(CASE WHEN PP.COSTOPP = 0 THEN PP.ULTIMOCOSTO  " & _
                                        "WHEN PP.COSTOPP IS NULL THEN PP.ULTIMOCOSTO  " & _
                                        "ELSE PP.COSTOPP END * CM.FACTORVENTA)  " & _
                            "FROM  PRODUCTOS PP, MONEDA M, COTIZACION CM  " & _
                            "WHERE(PP.CODMONEDA = M.CODMONEDA)  " & _
                            "AND M.CODMONEDA = CM.CODMONEDA  " & _
                            "AND PP.CODPRODUCTO = P.CODPRODUCTO  " & _
                            "AND CM.FECHAMOVIMIENTO = (SELECT MAX(CO.FECHAMOVIMIENTO) " & _
                                                        "FROM PRODUCTOS PR, MONEDA M, COTIZACION CO " & _
                                                        "WHERE(PR.CODPRODUCTO = PP.CODPRODUCTO)  " & _
                                                        "AND PR.CODMONEDA = M.CODMONEDA  " & _
                                                        "AND M.CODMONEDA = CO.CODMONEDA  " & _
                                                        "AND PR.FECHAPP <= PP.FECHAPP)),0))))  AS COSTODEVOLUCION, " & _
                        "ISNULL((SELECT SUM(DD.CANTIDADDEVUELTA * (DD.COSTOULTIMO * D.COTIZACION1)) " & _
                                    "FROM DEVOLUCION D INNER JOIN SUCURSAL SU ON D.CODSUCURSAL = SU.CODSUCURSAL INNER JOIN DEVOLUCIONDETALLE DD ON D.CODDEVOLUCION = DD.CODDEVOLUCION " & _
                                                        "INNER JOIN PRODUCTOS PR ON DD.CODPRODUCTO = P.CODPRODUCTO LEFT OUTER JOIN FAMILIA FA ON " & _
                                                         "PR.CODFAMILIA = FA.CODFAMILIA LEFT OUTER JOIN LINEA LI ON PR.CODLINEA = LI.CODLINEA LEFT OUTER JOIN RUBRO RU ON PR.CODRUBRO = RU.CODRUBRO " & _
                                    "WHERE D.CODEMPRESA = @EMPRE AND PR.CODPRODUCTO = P.CODPRODUCTO " & condicionesDevolucion & "GROUP BY PR.CODPRODUCTO), 0) AS TOTALCOSTODEVO, " & _
                        "ISNULL((SELECT SUM(DD.CANTIDADDEVUELTA * DD.PRECIONETO * D.COTIZACION1) " & _
                                    "FROM DEVOLUCION D INNER JOIN SUCURSAL SU ON D.CODSUCURSAL = SU.CODSUCURSAL INNER JOIN DEVOLUCIONDETALLE DD ON D.CODDEVOLUCION = DD.CODDEVOLUCION " & _
                                                        "INNER JOIN PRODUCTOS PR ON DD.CODPRODUCTO = P.CODPRODUCTO LEFT OUTER JOIN FAMILIA FA ON " & _
                                                         "PR.CODFAMILIA = FA.CODFAMILIA LEFT OUTER JOIN LINEA LI ON PR.CODLINEA = LI.CODLINEA LEFT OUTER JOIN RUBRO RU ON PR.CODRUBRO = RU.CODRUBRO " & _
                                    "WHERE D.CODEMPRESA = @EMPRE AND PR.CODPRODUCTO = P.CODPRODUCTO " & condicionesDevolucion & "GROUP BY PR.CODPRODUCTO), 0) AS PRECIODEVOLUCION, " & _
                        "ISNULL((SELECT SUM(DD.CANTIDADDEVUELTA * (DD.PRECIONETO * D.COTIZACION1)) " & _
                                    "FROM DEVOLUCION D INNER JOIN SUCURSAL SU ON D.CODSUCURSAL = SU.CODSUCURSAL INNER JOIN DEVOLUCIONDETALLE DD ON D.CODDEVOLUCION = DD.CODDEVOLUCION " & _
                                                        "INNER JOIN PRODUCTOS PR ON DD.CODPRODUCTO = P.CODPRODUCTO LEFT OUTER JOIN FAMILIA FA ON " & _
                                                         "PR.CODFAMILIA = FA.CODFAMILIA LEFT OUTER JOIN LINEA LI ON PR.CODLINEA = LI.CODLINEA LEFT OUTER JOIN RUBRO RU ON PR.CODRUBRO = RU.CODRUBRO " & _
                                    "WHERE D.CODEMPRESA = @EMPRE AND PR.CODPRODUCTO = P.CODPRODUCTO " & condicionesDevolucion & "GROUP BY PR.CODPRODUCTO), 0) AS TOTALPRECIODEVO, " & _
                        "(SUM(VD.PRECIOVENTANETO * V.COTIZACION1 * VD.CANTIDADVENTA) - " & _
                    "ISNULL((SELECT SUM(DD.CANTIDADDEVUELTA * DD.PRECIONETO * D.COTIZACION1) " & _
                                    "FROM DEVOLUCION D INNER JOIN SUCURSAL SU ON D.CODSUCURSAL = SU.CODSUCURSAL INNER JOIN DEVOLUCIONDETALLE DD ON D.CODDEVOLUCION = DD.CODDEVOLUCION " & _
                                                        "INNER JOIN PRODUCTOS PR ON DD.CODPRODUCTO = P.CODPRODUCTO LEFT OUTER JOIN FAMILIA FA ON " & _
                                                         "PR.CODFAMILIA = FA.CODFAMILIA LEFT OUTER JOIN LINEA LI ON PR.CODLINEA = LI.CODLINEA LEFT OUTER JOIN RUBRO RU ON PR.CODRUBRO = RU.CODRUBRO " & _
                    "WHERE D.CODEMPRESA = @EMPRE AND PR.CODPRODUCTO = P.CODPRODUCTO " & condicionesDevolucion & "GROUP BY PR.CODPRODUCTO), 0)) - " & _
                    " (SUM(VD.COSTOULTIMO * V.COTIZACION1 * VD.CANTIDADVENTA) - " & _
                     " ISNULL((SELECT SUM(DD.CANTIDADDEVUELTA * DD.COSTOULTIMO * D.COTIZACION1) " & _
                                    "FROM DEVOLUCION D INNER JOIN SUCURSAL SU ON D.CODSUCURSAL = SU.CODSUCURSAL INNER JOIN DEVOLUCIONDETALLE DD ON D.CODDEVOLUCION = DD.CODDEVOLUCION " & _
                                                        "INNER JOIN PRODUCTOS PR ON DD.CODPRODUCTO = P.CODPRODUCTO LEFT OUTER JOIN FAMILIA FA ON " & _
                                                         "PR.CODFAMILIA = FA.CODFAMILIA LEFT OUTER JOIN LINEA LI ON PR.CODLINEA = LI.CODLINEA LEFT OUTER JOIN RUBRO RU ON PR.CODRUBRO = RU.CODRUBRO " & _
                     "WHERE D.CODEMPRESA = @EMPRE AND PR.CODPRODUCTO = P.CODPRODUCTO " & condicionesDevolucion & "GROUP BY PR.CODPRODUCTO), 0)) AS UTILIDAD, ((((SUM(VD.PRECIOVENTANETO * V.COTIZACION1 * VD.CANTIDADVENTA) - " & _
                      "ISNULL((SELECT SUM(DD.CANTIDADDEVUELTA * DD.PRECIONETO * D.COTIZACION1) " & _
                                    "FROM DEVOLUCION D INNER JOIN SUCURSAL SU ON D.CODSUCURSAL = SU.CODSUCURSAL INNER JOIN DEVOLUCIONDETALLE DD ON D.CODDEVOLUCION = DD.CODDEVOLUCION " & _
                                                        "INNER JOIN PRODUCTOS PR ON DD.CODPRODUCTO = P.CODPRODUCTO LEFT OUTER JOIN FAMILIA FA ON " & _
                                                         "PR.CODFAMILIA = FA.CODFAMILIA LEFT OUTER JOIN LINEA LI ON PR.CODLINEA = LI.CODLINEA LEFT OUTER JOIN RUBRO RU ON PR.CODRUBRO = RU.CODRUBRO " & _
                                " WHERE D.CODEMPRESA = @EMPRE AND PR.CODPRODUCTO = P.CODPRODUCTO " & condicionesDevolucion & "GROUP BY PR.CODPRODUCTO), 0)) -  " & _
                                "(SUM(VD.COSTOULTIMO * V.COTIZACION1 * VD.CANTIDADVENTA)  -  " & _
                                " ISNULL((SELECT SUM(DD.CANTIDADDEVUELTA * DD.COSTOULTIMO * D.COTIZACION1) " & _
                                    "FROM DEVOLUCION D INNER JOIN SUCURSAL SU ON D.CODSUCURSAL = SU.CODSUCURSAL INNER JOIN DEVOLUCIONDETALLE DD ON D.CODDEVOLUCION = DD.CODDEVOLUCION " & _
                                                        "INNER JOIN PRODUCTOS PR ON DD.CODPRODUCTO = P.CODPRODUCTO LEFT OUTER JOIN FAMILIA FA ON " & _
                                                         "PR.CODFAMILIA = FA.CODFAMILIA LEFT OUTER JOIN LINEA LI ON PR.CODLINEA = LI.CODLINEA LEFT OUTER JOIN RUBRO RU ON PR.CODRUBRO = RU.CODRUBRO " & _
                                "WHERE D.CODEMPRESA = @EMPRE AND PR.CODPRODUCTO = P.CODPRODUCTO " & condicionesDevolucion & "GROUP BY PR.CODPRODUCTO), 0))) * 100) / " & _
                                "CASE (SUM(VD.PRECIOVENTANETO * V.COTIZACION1 * VD.CANTIDADVENTA) - ISNULL((SELECT SUM(DD.CANTIDADDEVUELTA * DD.PRECIONETO * D.COTIZACION1) " & _
                                    "FROM DEVOLUCION D INNER JOIN SUCURSAL SU ON D.CODSUCURSAL = SU.CODSUCURSAL INNER JOIN DEVOLUCIONDETALLE DD ON D.CODDEVOLUCION = DD.CODDEVOLUCION " & _
                                                        "INNER JOIN PRODUCTOS PR ON DD.CODPRODUCTO = P.CODPRODUCTO LEFT OUTER JOIN FAMILIA FA ON " & _
                                                         "PR.CODFAMILIA = FA.CODFAMILIA LEFT OUTER JOIN LINEA LI ON PR.CODLINEA = LI.CODLINEA LEFT OUTER JOIN RUBRO RU ON PR.CODRUBRO = RU.CODRUBRO " & _
                                "WHERE D.CODEMPRESA = @EMPRE AND PR.CODPRODUCTO = P.CODPRODUCTO " & condicionesDevolucion & "GROUP BY PR.CODPRODUCTO), 0)) " & _
                                "WHEN 0 THEN 1 ELSE (SUM(VD.PRECIOVENTANETO * V.COTIZACION1 * VD.CANTIDADVENTA) - ISNULL((SELECT SUM(DD.CANTIDADDEVUELTA * DD.PRECIONETO * D.COTIZACION1) " & _
                                         "FROM DEVOLUCION D INNER JOIN SUCURSAL SU ON D.CODSUCURSAL = SU.CODSUCURSAL INNER JOIN DEVOLUCIONDETALLE DD ON D.CODDEVOLUCION = DD.CODDEVOLUCION " & _
                                                        "INNER JOIN PRODUCTOS PR ON DD.CODPRODUCTO = P.CODPRODUCTO LEFT OUTER JOIN FAMILIA FA ON " & _
                                                         "PR.CODFAMILIA = FA.CODFAMILIA LEFT OUTER JOIN LINEA LI ON PR.CODLINEA = LI.CODLINEA LEFT OUTER JOIN RUBRO RU ON PR.CODRUBRO = RU.CODRUBRO " & _
                                "WHERE D.CODEMPRESA = @EMPRE AND PR.CODPRODUCTO = P.CODPRODUCTO " & condicionesDevolucion & "GROUP BY PR.CODPRODUCTO), 0)) END) AS PORCENUTILI " & _
            "FROM VENTAS V INNER JOIN SUCURSAL S ON V.CODSUCURSAL = S.CODSUCURSAL " & ""
        ' Family, line and rubro are left-joined so products without them still appear, taking the
        ' ISNULL defaults 0 and ''. Only sales with ESTADO 0 or 9 count. condicionesVenta is
        ' spliced before GROUP BY the same way, so it needs a leading connector, a trailing space,
        ' and only the aliases V, S, VD, P, TC, F, L and R. Grouping by product also covers its
        ' family, line and rubro keys, so each product yields one row.
        sql += "INNER JOIN VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA " & _
                "INNER JOIN PRODUCTOS P ON VD.CODPRODUCTO = P.CODPRODUCTO " & _
                "INNER JOIN TIPOCOMPROBANTE TC ON V.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
                "LEFT OUTER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
                "LEFT OUTER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " & _
                "LEFT OUTER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " & _
                "WHERE V.CODEMPRESA = @EMPRE  AND (V.ESTADO = 0 OR V.ESTADO = 9) " & condicionesVenta & _
                "GROUP BY F.CODFAMILIA, L.CODLINEA, R.CODRUBRO, P.CODPRODUCTO " & _
                "ORDER BY NUMFAMILIA, NUMLINEA, NUMRUBRO "
        ' Orden and Ascendente are appended after the fixed family, line and rubro keys, so they
        ' only order products within a rubro. Orden must continue the existing ORDER BY list as
        ' valid SQL, with Ascendente giving the direction.
        sql = sql + Orden + Ascendente

        ' Header totals for returns, summed over all detail rows in main currency and never
        ' divided by the report rate; Decimal locals start at 0.
        Dim acumulaCantDevo As Decimal
        Dim acumulaPrecioDevo As Decimal
        Dim acumulaCostoDevo As Decimal

        Try
            ' Loads the report layout from direccion; the Detalle and Cabecera tables used below
            ' must exist after this load. A failure here is caught by the outer handler before any
            ' connection is opened.
            ds.ReadXml(direccion)

            ' The inner Try exists so that, once the connection is open, the parameters are
            ' cleared and the connection closed whether reading succeeds or fails.
            ser.Abrir(sqlc)
            Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' @HASTAFECHA is the only bound value; every other filter travels as concatenated SQL
            ' text.
            cmd.Parameters.AddWithValue("@HASTAFECHA", HastaFecha)
            dr = cmd.ExecuteReader
                While dr.Read = True
                    row = ds.Tables("Detalle").NewRow
                    row.Item("Campo1") = dr("NUMFAMILIA")
                    row.Item("Campo2") = dr("NUMLINEA")
                    row.Item("Campo3") = dr("NUMRUBRO")
                    row.Item("Campo4") = dr("DESFAMILIA")
                    row.Item("Campo5") = dr("DESLINEA")
                    row.Item("Campo6") = dr("DESRUBRO")
                    row.Item("Campo7") = dr("CODIGOBARRA")
                    row.Item("Campo8") = dr("DESPRODUCTO")
                    row.Item("Numero1") = dr("CANTIDADVENTA")
                    ' Net sales are converted from main to report currency and rounded; for
                    ' example, 12100 in main currency at a rate of 121 gives 100. Numero3 keeps
                    ' the rate that was used.
                    row.Item("Numero2") = Math.Round(dr("PRECIOMONEDAPRINCIPAL") / CotizacionMonedaInf, canDecimales)
                    row.Item("Numero3") = CotizacionMonedaInf

                    ' When tipocosto is 0, the code takes the unit COSTOPROMEDIO and multiplies it
                    ' here by the quantity. SQL picks that unit cost from the product's latest
                    ' purchase on or before @HASTAFECHA. If there is none, it uses COSTOPP (or
                    ' ULTIMOCOSTO when COSTOPP is 0 or NULL) times the latest FACTORVENTA of the
                    ' product's currency, and 0 if that is missing too. Any other tipocosto uses
                    ' ULTIMOCOSTO, which SQL has already multiplied by quantity. Example: unit
                    ' cost 5, quantity 10, rate 1 gives 50.
                    If tipocosto = 0 Then
                        row.Item("Numero4") = Math.Round(dr("COSTOPROMEDIO") * row.Item("Numero1") / CotizacionMonedaInf, canDecimales)
                    Else
                        row.Item("Numero4") = Math.Round(dr("ULTIMOCOSTO") / CotizacionMonedaInf, canDecimales)
                    End If


                    ' CANTIDADDEVUELTA and PRECIODEVOLUCION are the product's returned quantity
                    ' and returned net amount in main currency. They are summed over the company's
                    ' returns that match condicionesDevolucion, and a product with no matching
                    ' return gets 0.
                    row.Item("Numero5") = dr("CANTIDADDEVUELTA")
                    row.Item("Numero6") = Math.Round(dr("PRECIODEVOLUCION") / CotizacionMonedaInf, canDecimales)
                    ' Returned cost always takes the unit COSTODEVOLUCION, which SQL computes
                    ' exactly like COSTOPROMEDIO, times the returned quantity, whatever tipocosto
                    ' is.
                    row.Item("Numero7") = Math.Round(dr("COSTODEVOLUCION") * row.Item("Numero5") / CotizacionMonedaInf, canDecimales)
                    ' Numero8 to Numero10 subtract the returns from quantity, cost and sales,
                    ' using the already rounded report-currency values.
                    row.Item("Numero8") = row.Item("Numero1") - row.Item("Numero5")
                    row.Item("Numero9") = row.Item("Numero4") - row.Item("Numero7")
                    row.Item("Numero10") = row.Item("Numero2") - row.Item("Numero6")
                    ' Numero11 is sales minus cost before any returns, so it can differ from
                    ' Numero12 when the product has returns or when tipocosto is 0.
                    row.Item("Numero11") = row.Item("Numero2") - row.Item("Numero4")
                    ' SQL computes UTILIDAD as (net sales − returned net amount) − (sales at last
                    ' cost − returns at last cost), so it always uses last cost. Example: sales
                    ' 1000, returns 100, cost 600 and returned cost 60 give 900 − 540 = 360.
                    row.Item("Numero12") = Math.Round(dr("UTILIDAD") / CotizacionMonedaInf, canDecimales)
                    ' PORCENUTILI is UTILIDAD × 100 divided by net sales after returns, left
                    ' unconverted and unrounded because it is a ratio. The SQL CASE divides by 1
                    ' when net sales are 0: 360 over 900 gives 40, while a −50 profit on zero net
                    ' sales gives −5000.
                    row.Item("Numero13") = dr("PORCENUTILI")

                    ' TOTALCANTDEVO and TOTALPRECIODEVO repeat the sums of CANTIDADDEVUELTA and
                    ' PRECIODEVOLUCION, while TOTALCOSTODEVO uses each return line's last cost.
                    ' The SQL ISNULL wrappers keep these values non-null, so the additions never
                    ' meet DBNull.
                    acumulaCantDevo += dr("TOTALCANTDEVO")
                    acumulaPrecioDevo += dr("TOTALPRECIODEVO")
                    acumulaCostoDevo += dr("TOTALCOSTODEVO")


                    ds.Tables("Detalle").Rows.Add(row)
                End While
                ' The single header row is built only after the reader is exhausted, so it carries
                ' the final return totals. Each range label is its code, some padding spaces, then
                ' its description.
                row = ds.Tables("Cabecera").NewRow
                row.Item("Campo1") = desempresa
                row.Item("Campo2") = RTrim(DesdeSucursal) & "   " & RTrim(DesSuc1)
                row.Item("Campo3") = RTrim(HastaSucursal) & "   " & RTrim(DesSuc2)
                row.Item("Campo4") = RTrim(DesdeFamilia) & "   " & RTrim(DesFami1)
                row.Item("Campo5") = RTrim(HastaFamilia) & "   " & RTrim(DesFami2)
                row.Item("Campo6") = RTrim(DesdeLinea) & "    " & RTrim(DesLin1)
                row.Item("Campo7") = RTrim(HastaLinea) & "    " & RTrim(DesLin2)
                row.Item("Campo8") = RTrim(DesdeRubro) & "    " & RTrim(DesRub1)
                row.Item("Campo9") = RTrim(HastaRubro) & "    " & RTrim(DesRub2)
                row.Item("Campo10") = DesdeFecha
                ' Campo15 gets the end date after defaulting, so an empty input prints as today's
                ' date.
                row.Item("Campo15") = HastaFecha
                row.Item("Campo11") = DesdeProducto & "   " & RTrim(DesProd1)
                row.Item("Campo12") = HastaProducto & "   " & RTrim(DesProd2)
                row.Item("Campo13") = MonedaInforme
                row.Item("Campo14") = OrdenDelInfor
                row.Item("Numero1") = acumulaCantDevo
                row.Item("Numero2") = acumulaPrecioDevo
                row.Item("Numero3") = acumulaCostoDevo

                ' Rounding decimals and the report rate are stored in the header next to the
                ' main-currency return totals in Numero1 to Numero3.
                row.Item("Numero4") = canDecimales
                row.Item("Numero5") = CotizacionMonedaInf

                ds.Tables("Cabecera").Rows.Add(row)
            Catch ex As System.Exception
                ' A failure while querying or reading is shown in a message box and swallowed;
                ' detail rows already added stay in ds and are returned.
                MsgBox("Error" & vbCrLf & ex.Message)
            Finally
                ' Cleared here so the shared cmd does not carry @HASTAFECHA into the next report
                ' that reuses it.
                cmd.Parameters.Clear()
                ser.Cerrar(sqlc)
            End Try
        Catch ex As System.Exception
            ' Catches failures from ReadXml or from opening the connection; ds is then returned as
            ' far as it was filled.
            MsgBox("Error" & vbCrLf & ex.Message)
        Finally

        End Try
        ' Returns the shared ds itself, so the next report call's ds.Clear() also empties what
        ' this caller holds.
        InfEstadisticoVentas = ds

    End Function
#End Region

End Class
