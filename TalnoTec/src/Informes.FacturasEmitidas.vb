Imports BD.ABD
Imports Ticket
Imports TxtMoneda
Imports System.Data.SqlClient
Imports Funcion.Funcion
Partial Public Class Informes
    'todos los formularios tienen esta variable publica los siguientes datos del
    'sistema
    Public Function InfFacturasEmitidas(ByVal DesdeFecha As String, ByVal HastaFecha As String, ByVal DesdeSucursal As String, ByVal HastaSucursal As String, ByVal DesdeNumero As String, ByVal HastaNumero As String,
                                        ByVal MonedaInforme As Long, ByVal desmoneda As String, ByVal DesdeComprobante As String, ByVal HastaComprobante As String,
                                         ByVal CotizacionMonedaInf As Decimal, ByVal DesSuc1 As String, ByVal DesSuc2 As String, ByVal DesComprobante1 As String,
                                         ByVal DesComprobante2 As String, ByVal candecimales As Integer, ByVal condiciones As String, ByVal titulo As Byte) As DataSet

        ds.Clear()
        sql = ""
        ' The GROUP BY on sale and product gives one row per product line of each invoice, so
        ' invoice fields repeat on every line of that invoice. MAX just picks their single value
        ' within the group, while SUM adds the line quantities and the cost (COSTOPROMEDIO times
        ' quantity, a missing cost counting as 0). NUMFACTURAORDEN left-pads the number with zeros
        ' to 10 characters, so 123 becomes 0000000123 and sorts as text in numeric order.
        ' ULTIMACOTIZACION is the FACTORVENTA of the product's currency on its latest COTIZACION
        ' date not after @HastaFecha, or 0 if there is none. condiciones is pasted in as raw SQL
        ' after ESTADO = 0, so it has to begin with AND.
        sql = " Select MAX(V.NUMVENTA) AS NUMFACTURA, MAX(RTRIM(TC.NUMTIPOCOMPRO))AS NUMCOMPROBANTE, " & _
        " MAX(RTRIM(TC.DESCOMPROBANTE))AS TIPOCOMPROBANTE," & _
        "MAX(V.PORCENTAJEDESCUENTO) AS PORCENTAJEDESCUENTO, " & _
         " replicate('0',10-len(MAX(V.NUMVENTA)))+ltrim(rtrim(MAX(V.NUMVENTA))) as NUMFACTURAORDEN,  " & _
        " MAX(RTRIM(S.NUMSUCURSAL))AS NUMSUCURSAL, MAX(RTRIM(S.DESSUCURSAL)) AS SUCURSAL, " & _
        " MAX(CONVERT(VARCHAR(10),V.FECHAVENTA,103)) AS FECHAVENTA, " & _
        " MAX(CAST(V.FECHAVENTA AS DATETIME)) AS FECHAVENTAORDEN," & _
        " MAX(RTRIM(CL.NUMCLIENTE)) AS CODIGO, " & _
        " MAX((RTRIM(CL.APELLIDO)+', '+RTRIM(CL.NOMBRE)))AS CLIENTE," & _
        "MAX(V.COTIZACION1) AS COTIZACION1, " & _
        " MAX(V.COTIZACION2) AS COTIZACION2, MAX(V.TOTALEXENTA)AS TOTALEXENTA, " & _
        " MAX(V.TOTALGRAVADA) AS TOTALGRAVADAS, MAX(V.TOTALIVA) AS TOTALIVA,  " & _
        " MAX(V.TOTALDESCUENTO) AS IMPORTEDESCUENTO," & _
        " MAX(V.TOTALEXENTA  + V.TOTALGRAVADA) AS TOTALBRUTO,  " & _
        " MAX(V.TOTALEXENTA  + (V.TOTALGRAVADA) - (V.TOTALDESCUENTO)) AS TOTALNETO, " & _
        " MAX((V.TOTALEXENTA + V.TOTALGRAVADA + V.TOTALIVA)- (V.TOTALDESCUENTO)) AS IMPORTETOTALFACTURA,  " & _
        " MAX(V.CODMONEDA) AS CODMONEDA, " & _
        "ISNULL(MAX(P.COSTOPP), 0) AS COSTOPP, MAX(P.CODMONEDA) AS CODMONEDAPRO,  " & _
        " ISNULL((SELECT CT.FACTORVENTA FROM COTIZACION CT, MONEDA M WHERE CT.FECHAMOVIMIENTO = (SELECT " & _
        " MAX(CT.FECHAMOVIMIENTO) AS MAXIMO FROM COTIZACION CT, MONEDA M WHERE CT.CODEMPRESA = " & empCodigo & " " & _
        " AND M.CODMONEDA = MAX(P.CODMONEDA) AND CT.CODMONEDA=M.CODMONEDA AND CT.FECHAMOVIMIENTO <= @HastaFecha) " & _
        " AND CT.CODEMPRESA =" & empCodigo & " AND M.CODMONEDA=CT.CODMONEDA AND M.CODMONEDA = MAX(P.CODMONEDA)), 0) AS ULTIMACOTIZACION,  " & _
        " MAX(P.CODPRODUCTO) AS CODPRODUCTO, " & _
        " SUM(VD.CANTIDADVENTA) AS CANTIDAD,  " & _
        " SUM((ISNULL(VD.COSTOPROMEDIO, 0) * VD.CANTIDADVENTA)) AS COSTOPPPORCANTIDAD  " & _
        " FROM VENTAS V, SUCURSAL S, TIPOCOMPROBANTE TC, CLIENTES CL, VENTASDETALLE VD, PRODUCTOS P  " & _
        " WHERE V.CODSUCURSAL = S.CODSUCURSAL And V.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
        " AND V.CODCLIENTE = CL.CODCLIENTE AND V.CODVENTA = VD.CODVENTA  " & _
        " AND VD.CODPRODUCTO = P.CODPRODUCTO " & _
        " AND V.CODEMPRESA = " & empCodigo & " " & _
        " AND V.ESTADO = 0 " & condiciones & " " & _
        " GROUP BY V.CODVENTA,P.CODPRODUCTO " & _
         " ORDER BY NUMSUCURSAL,FECHAVENTAORDEN,NUMCOMPROBANTE,NUMFACTURA"


        'TotalEx, TotalGravado, TotalIva, TotalNeto
        Dim ImporteTotalFact, CtoPromGs, CtoPromDs As Decimal
        Dim CodMonedaPro2 As String
        Dim TotalEx, TotalGravado, TotalIva, TotalNeto As Decimal
        Dim FechaVentaxD, CodMonedaPro As String
        Dim CtoPromPV, ImporteTotalPV, ImporteBruto, ImporteNeto, ImporteTotalPPV As Decimal
        ' The outer Try covers loading the schema, opening the connection and running the query,
        ' and the inner Try covers reading the rows. Either Catch shows the message and clears ds,
        ' so the caller gets back an empty DataSet instead of an exception.
        Try
            ' The tables Detalle and Cabecera filled below have to be defined in this schema file,
            ' or NewRow fails and the error goes to the Catch.
            ds.ReadXml(direccion) ' este es el esquema de las tablas
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' cmd is declared outside this method and reused by the other reports, so old
            ' parameters are cleared before @HastaFecha is added.
            cmd.Parameters.Clear()
            ' @HastaFecha is used only inside the ULTIMACOTIZACION subquery. If() turns Nothing
            ' into an empty string, so the parameter always has a value.
            cmd.Parameters.AddWithValue("@HastaFecha", If(HastaFecha, ""))
            dr = cmd.ExecuteReader
            Try
                TotalEx = 0
                CodMonedaPro2 = "0"
                While dr.Read
                    CtoPromGs = 0 : CtoPromDs = 0
                    row = ds.Tables("Detalle").NewRow
                    ' The schema's columns have generic names, with Campo holding texts and Numero
                    ' holding amounts. The report layout decides what each one means, so changing
                    ' a column here means changing the report too.
                    row.Item("Campo6") = dr.Item("NUMFACTURA")
                    row.Item("Campo1") = dr.Item("NUMSUCURSAL")
                    row.Item("Campo5") = dr.Item("CLIENTE")
                    row.Item("Campo3") = dr.Item("NUMCOMPROBANTE")
                    row.Item("Campo4") = dr.Item("TIPOCOMPROBANTE")
                    row.Item("Campo7") = dr.Item("SUCURSAL")
                    row.Item("Campo8") = dr.Item("CODIGO")
                    row.Item("Campo2") = dr.Item("FECHAVENTA")
                    FechaVentaxD = dr.Item("FECHAVENTA")
                    row.Item("Numero7") = dr.Item("PORCENTAJEDESCUENTO")
                    ' If the sale is already in the report currency, the amounts are copied
                    ' unchanged. If not, each one is turned into local value with the sale's own
                    ' rate COTIZACION1, divided by the report rate and rounded to candecimales.
                    ' For example 100 at COTIZACION1 7000 with a report rate of 1 and 0 decimals
                    ' gives 700000, and 700000 at COTIZACION1 1 with a report rate of 7000 gives
                    ' 100.
                    If MonedaInforme = dr.Item("CODMONEDA") Then
                        row.Item("Numero1") = dr.Item("TOTALEXENTA")
                        row.Item("Numero2") = dr.Item("TOTALGRAVADAS")
                        row.Item("Numero3") = dr.Item("TOTALIVA")
                        row.Item("Numero4") = dr.Item("IMPORTETOTALFACTURA")
                        row.Item("Numero9") = dr.Item("IMPORTEDESCUENTO")
                        row.Item("Numero13") = dr.Item("TOTALBRUTO")
                        row.Item("Numero14") = dr.Item("TOTALNETO")
                        ' This is the summed cost of the line (average cost times quantity) from
                        ' the query, not a unit cost.
                        CtoPromPV = CDec(dr.Item("COSTOPPPORCANTIDAD"))
                    Else
                        row.Item("Numero1") = Math.Round((dr.Item("TOTALEXENTA") * dr.Item("COTIZACION1")) / CotizacionMonedaInf, candecimales)
                        row.Item("Numero2") = Math.Round((dr.Item("TOTALGRAVADAS") * dr.Item("COTIZACION1")) / CotizacionMonedaInf, candecimales)
                        row.Item("Numero3") = Math.Round((dr.Item("TOTALIVA") * dr.Item("COTIZACION1")) / CotizacionMonedaInf, candecimales)
                        row.Item("Numero4") = Math.Round((dr.Item("IMPORTETOTALFACTURA") * dr.Item("COTIZACION1")) / CotizacionMonedaInf, candecimales)
                        row.Item("Numero9") = Math.Round((dr.Item("IMPORTEDESCUENTO") * dr.Item("COTIZACION1")) / CotizacionMonedaInf, candecimales)
                        row.Item("Numero13") = Math.Round((dr.Item("TOTALBRUTO") * dr.Item("COTIZACION1")) / CotizacionMonedaInf, candecimales)
                        row.Item("Numero14") = Math.Round((dr.Item("TOTALNETO") * dr.Item("COTIZACION1")) / CotizacionMonedaInf, candecimales)
                        ' The cost goes through the same conversion as the amounts, so it can be
                        ' compared with Numero4 in the report currency.
                        CtoPromPV = CDec(Math.Round((dr.Item("COSTOPPPORCANTIDAD") * dr.Item("COTIZACION1")) / CotizacionMonedaInf, candecimales))
                    End If
                    row.Item("Numero16") = CtoPromPV
                    ds.Tables("Detalle").Rows.Add(row)
                End While
                '*******************************************************************************
                '*******************************************************************************
                row = ds.Tables("Cabecera").NewRow
                ' One header row is added after all detail rows. It carries the title, the company
                ' and the filter ranges for display only, with nothing in it computed from the
                ' details.
                row.Item("Numero1") = titulo
                row.Item("Campo1") = empDescripcion
                ' Trailing blanks are trimmed from the code and the description before they are
                ' joined with a space, so a code "01  " and the description "Central" show as "01
                ' Central".
                row.Item("Campo2") = RTrim(DesdeSucursal) & " " & RTrim(DesSuc1)
                row.Item("Campo3") = RTrim(HastaSucursal) & " " & RTrim(DesSuc2)
                row.Item("Campo4") = DesdeNumero
                row.Item("Campo5") = HastaNumero
                row.Item("Campo6") = RTrim(DesdeComprobante) & " " & RTrim(DesComprobante1)
                row.Item("Campo7") = RTrim(HastaComprobante) & " " & RTrim(DesComprobante2)
                row.Item("Campo8") = DesdeFecha
                row.Item("Campo9") = desmoneda
                row.Item("Campo11") = HastaFecha
                ds.Tables("Cabecera").Rows.Add(row)
            Catch ex As Exception
                MsgBox("Error" & vbCrLf & ex.Message)
                ds.Clear()
            Finally
                ' The Finally runs even when reading fails, so the reader is closed and the
                ' connection is released before the outer handler runs.
                dr.Close()
                ser.Cerrar(sqlc)
            End Try
        Catch ex As Exception
            MsgBox("Error" & vbCrLf & ex.Message)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        ' After an error, Clear removes the rows but keeps the schema's tables, so callers still
        ' find Detalle and Cabecera, only with no rows in them.
        Return (ds)
    End Function

    ''' <summary>
    ''' Lists one row per sale with its seller and only the invoice total, for reports grouped by
    ''' seller or client type. It filters by the codigoempresa argument rather than empCodigo, and
    ''' condiciones defaults to an empty string, so with no conditions every active sale of that
    ''' company is listed.
    ''' </summary>
    Public Function InfFacturasEmitidasPorTipo(ByVal DesdeFecha As String, ByVal HastaFecha As String, ByVal DesdeSucursal As String, ByVal HastaSucursal As String, ByVal DesdeNumero As String, ByVal HastaNumero As String,
                                      ByVal MonedaInforme As Long, ByVal desmoneda As String, ByVal DesdeComprobante As String, ByVal HastaComprobante As String,
                                       ByVal CotizacionMonedaInf As Decimal, ByVal DesSuc1 As String, ByVal DesSuc2 As String, ByVal DesComprobante1 As String,
                                       ByVal DesComprobante2 As String, ByVal desdeVendedor As String, ByVal hastaVendedor As String, ByVal desdeTipoCliente As String,
                                       ByVal hastaTipoCliente As String, ByVal candecimales As Integer, ByVal Orden As String, ByVal codigoempresa As Long, ByVal titulo As Byte, Optional ByVal condiciones As String = "") As DataSet

        ds.Clear()
        ds.Dispose()
        sql = ""
        ' There is no join to the detail or product tables, so each sale gives exactly one row.
        ' The INNER JOIN on VENDEDOR leaves out any sale whose seller code has no match. The LEFT
        ' JOIN on TIPOCLIENTE keeps clients without a type, and it only makes TCL columns
        ' available to condiciones for filtering. The client name here uses a space as separator,
        ' not the comma used in InfFacturasEmitidas.
        sql = "Select V.CODVENTA AS CODIGOVENTA, (V.NUMVENTA) AS NUMFACTURA, RTRIM(TC.NUMTIPOCOMPRO)AS NUMCOMPROBANTE," & _
        " RTRIM(TC.DESCOMPROBANTE)AS TIPOCOMPROBANTE," & _
        " V.PORCENTAJEDESCUENTO AS PORCENTAJEDESCUENTO," & _
        " VD.CODVENDEDOR, VD.NUMVENDEDOR, VD.DESVENDEDOR," & _
         " replicate('0',10-len(V.NUMVENTA))+ltrim(rtrim(V.NUMVENTA)) as NUMFACTURAORDEN," & _
        " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL," & _
        " CONVERT(VARCHAR(10),V.FECHAVENTA,103) AS FECHAVENTA," & _
        " CAST(V.FECHAVENTA AS DATETIME) AS FECHAVENTAORDEN," & _
        " RTRIM(CL.NUMCLIENTE) AS CODIGO," & _
        " (RTRIM(CL.APELLIDO)+' '+RTRIM(CL.NOMBRE))AS CLIENTE," & _
        " V.COTIZACION1 AS COTIZACION1," & _
        " V.COTIZACION2 AS COTIZACION2, V.TOTALEXENTA AS TOTALEXENTA," & _
        " V.TOTALGRAVADA AS TOTALGRAVADAS, V.TOTALIVA AS TOTALIVA," & _
        " V.TOTALDESCUENTO AS IMPORTEDESCUENTO," & _
        " (V.TOTALEXENTA + V.TOTALGRAVADA) AS TOTALBRUTO," & _
        " (V.TOTALEXENTA + V.TOTALGRAVADA) - (V.TOTALDESCUENTO) AS TOTALNETO," & _
        " (V.TOTALEXENTA + V.TOTALGRAVADA + V.TOTALIVA)- (V.TOTALDESCUENTO) AS IMPORTETOTALFACTURA," & _
        " V.CODMONEDA AS CODMONEDA" & _
        " FROM VENTAS V INNER JOIN  SUCURSAL S ON V.CODSUCURSAL = S.CODSUCURSAL INNER JOIN TIPOCOMPROBANTE TC ON  V.CODCOMPROBANTE = TC.CODCOMPROBANTE" & _
        " INNER JOIN CLIENTES CL ON V.CODCLIENTE = CL.CODCLIENTE INNER JOIN VENDEDOR VD ON V.CODVENDEDOR = VD.CODVENDEDOR " & _
        " LEFT OUTER JOIN TIPOCLIENTE TCL ON CL.CODTIPOCLIENTE = TCL.CODTIPOCLIENTE" & _
        " WHERE V.CODEMPRESA = " & codigoempresa & " AND V.ESTADO = 0 " & condiciones & _
         " ORDER BY NUMSUCURSAL, FECHAVENTAORDEN, NUMCOMPROBANTE, NUMFACTURA"

        Dim ImporteTotalFact, CtoPromGs, CtoPromDs As Decimal
        Dim CodMonedaPro2 As String
        Dim TotalEx, TotalGravado, TotalIva, TotalNeto As Decimal
        Dim FechaVentaxD As String
        Dim Generar As Boolean
        Try
            ds.ReadXml(direccion) ' este es el esquema de las tablas
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            ' The SQL has no parameters of its own. Every value, condiciones included, is built
            ' into the text.
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Try
                TotalEx = 0
                CodMonedaPro2 = "0"
                While dr.Read
                    CtoPromGs = 0 : CtoPromDs = 0
                    row = ds.Tables("Detalle").NewRow
                    row.Item("Campo6") = dr.Item("NUMFACTURA")
                    row.Item("Campo1") = dr.Item("NUMSUCURSAL")
                    row.Item("Campo5") = dr.Item("CLIENTE")
                    row.Item("Campo3") = dr.Item("NUMCOMPROBANTE")
                    row.Item("Campo4") = dr.Item("TIPOCOMPROBANTE")
                    row.Item("Campo7") = dr.Item("SUCURSAL")
                    row.Item("Campo8") = dr.Item("CODIGO")
                    row.Item("Campo2") = dr.Item("FECHAVENTA")

                    ' The seller number and name fill Campo9 and Campo10, which the first report
                    ' leaves empty here, so the layout can group by seller.
                    row.Item("Campo9") = dr.Item("NUMVENDEDOR")
                    row.Item("Campo10") = dr.Item("DESVENDEDOR")

                    FechaVentaxD = dr.Item("FECHAVENTA")
                    ' Only the invoice total is converted here, with the same rule as in
                    ' InfFacturasEmitidas: unchanged in the same currency, otherwise times
                    ' COTIZACION1, divided by CotizacionMonedaInf and rounded to candecimales.
                    If MonedaInforme = dr.Item("CODMONEDA") Then
                        row.Item("Numero4") = dr.Item("IMPORTETOTALFACTURA")
                    Else
                        row.Item("Numero4") = Math.Round((dr.Item("IMPORTETOTALFACTURA") * dr.Item("COTIZACION1")) / CotizacionMonedaInf, candecimales)
                    End If
                    ds.Tables("Detalle").Rows.Add(row)
                End While
                '*******************************************************************************
                '*******************************************************************************
                row = ds.Tables("Cabecera").NewRow
                row.Item("Numero1") = titulo
                row.Item("Campo1") = empDescripcion
                row.Item("Campo2") = RTrim(DesdeSucursal) & " " & RTrim(DesSuc1)
                row.Item("Campo3") = RTrim(HastaSucursal) & " " & RTrim(DesSuc2)
                row.Item("Campo4") = DesdeNumero
                row.Item("Campo5") = HastaNumero
                row.Item("Campo6") = RTrim(DesdeComprobante) & " " & RTrim(DesComprobante1)
                row.Item("Campo7") = RTrim(HastaComprobante) & " " & RTrim(DesComprobante2)
                row.Item("Campo8") = DesdeFecha
                row.Item("Campo9") = desmoneda
                row.Item("Campo11") = HastaFecha
                ' On top of the header fields of InfFacturasEmitidas, the seller and client type
                ' ranges go into Campo13 to Campo16 so the report can print the filters.
                row.Item("Campo13") = desdeVendedor
                row.Item("Campo14") = hastaVendedor
                row.Item("Campo15") = desdeTipoCliente
                row.Item("Campo16") = hastaTipoCliente

                ds.Tables("Cabecera").Rows.Add(row)
            Catch ex As Exception
                MsgBox("Error" & vbCrLf & ex.Message)
                ds.Clear()
            Finally
                dr.Close()
                sqlc.Close()
                ser.Cerrar(sqlc)
            End Try
        Catch ex As Exception
            MsgBox("Error" & vbCrLf & ex.Message)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return (ds)
    End Function

End Class
