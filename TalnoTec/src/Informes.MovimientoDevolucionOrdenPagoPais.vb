Imports System.Data.SqlClient
Imports BD
Partial Public Class Informes

    Function InfMovimientoDevolucion(ByVal codMoneda As Long, ByVal moneda_informe As String, ByVal cotizacion As String, ByVal canDecimales As Integer, ByVal sucursal_desde As String, ByVal suc_descripcion_desde As String, ByVal sucursal_hasta As String, ByVal suc_descripcion_hasta As String, ByVal cliente_desde As String, ByVal cli_descripcion_desde As String, ByVal cliente_hasta As String, ByVal cli_descripcion_hasta As String, ByVal vendedor_desde As String, ByVal vend_descripcion_desde As String, ByVal vendedor_hastas As String, ByVal vend_descripcion_hasta As String, ByVal producto_desde As String, ByVal producto_descripcion_desde As String, ByVal producto_hasta As String, ByVal producto_descripcion_hasta As String, ByVal fecha_desde As String, ByVal fecha_hasta As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet
        Dim tit As Byte
        ' ds is a class-level DataSet that each report method here clears, fills and returns by
        ' reference. It is emptied first, so a caller still holding an earlier result sees that
        ' result cleared too.
        ds.Clear()
        sql = ""
        ' Totals are derived per detail line. TOTALBRUTO is CANTIDADDEVUELTA × PRECIOBRUTO, and
        ' each *INFORME column multiplies once more by the return's own rate COTIZACION1.
        ' MONTODESCUENTO treats [DESC] as a percentage: bruto 10, quantity 3 and DESC 15 give 10 ×
        ' 3 × 15 / 100 = 4.5. condiciones is appended right after the company filter, so it must
        ' be empty or begin with AND. Style 103 renders the date as dd/mm/yyyy, and the ORDER BY
        ' groups rows by branch, product code and currency number.
        sql = " SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
               " CONVERT(VARCHAR(10),D.FECHADEVOLUCION,103) AS FECHADEVOLUCION, " & _
               " RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE, RTRIM (D.NUMDEVOLUCION) AS NROCOMPROBANTE, " & _
               " RTRIM(RTRIM(CL.APELLIDO)+' '+RTRIM(CL.NOMBRE))AS CLIENTE, RTRIM(VE.DESVENDEDOR) AS VENDEDOR, " & _
               " D.COTIZACION1 AS COTIZACION, RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
               " DD.CANTIDADDEVUELTA AS CANTIDAD, DD.PRECIOBRUTO AS PRECIOBRUTO, " & _
               " DD.PRECIONETO AS PRECIONETO, (DD.CANTIDADDEVUELTA * DD.PRECIONETO) AS TOTALNETO, " & _
               " DD.PRECIOBRUTO AS PRECIOBRUTO, (DD.CANTIDADDEVUELTA * DD.PRECIOBRUTO) AS TOTALBRUTO, " & _
               " (DD.CANTIDADDEVUELTA * DD.PRECIONETO * D.COTIZACION1) AS TOTALNETOINFORME, " & _
               " (DD.CANTIDADDEVUELTA * DD.PRECIOBRUTO * D.COTIZACION1) AS TOTALBRUTOINFORME, " & _
               " ((DD.PRECIOBRUTO * DD.CANTIDADDEVUELTA * DD.[DESC]) / 100) AS MONTODESCUENTO, " & _
               " ((DD.PRECIOBRUTO * DD.CANTIDADDEVUELTA * DD.[DESC] * D.COTIZACION1) / 100) AS MONTODESCUENTOINFORME, " & _
               " RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, M.CODMONEDA AS CODMONEDA " & _
               " FROM DEVOLUCION D " & _
               " INNER JOIN CLIENTES CL ON D.CODCLIENTE = CL.CODCLIENTE " & _
               " INNER JOIN MONEDA M ON D.CODMONEDA = M.CODMONEDA " & _
               " INNER JOIN TIPOCOMPROBANTE T ON D.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
               " INNER JOIN SUCURSAL S ON D.CODSUCURSAL = S.CODSUCURSAL " & _
               " INNER JOIN VENDEDOR VE ON D.CODVENDEDOR = VE.CODVENDEDOR " & _
               " INNER JOIN DEVOLUCIONDETALLE DD ON D.CODDEVOLUCION = DD.CODDEVOLUCION " & _
               " INNER JOIN PRODUCTOS P ON DD.CODPRODUCTO = P.CODPRODUCTO " & _
               " WHERE D.CODEMPRESA = " & empCodigo & " " & condiciones & " " & _
               " ORDER BY NUMSUCURSAL, CODIGO, NUMMONEDA "
        Try
            ' ReadXml fills ds from the file at direccion, and the Detalle and Cabecera tables
            ' used below must come from it. A missing table yields Nothing, so the first NewRow
            ' call on it throws into the Catch.
            ds.ReadXml(direccion)
            ' ser.Cerrar in the Finally runs whether the query and row mapping succeed or fail.
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            ' Comparison binds tighter than Not, so this reads Not (dr.Read = 0). A True result
            ' converts to -1, which is not 0, so the loop runs exactly while Read returns a row.
            Do While Not dr.Read = 0
                row = ds.Tables("Detalle").NewRow
                ' Query aliases map to the generic Campo/Numero slots only through these lookups,
                ' so renaming an alias in the SELECT means changing the matching dr(...) here.
                row("Campo1") = dr("NUMSUCURSAL")
                row("Campo11") = dr("SUCURSAL")
                row("Campo10") = dr("CODIGO")
                row("Campo6") = dr("DESCRIPCION")
                row("Campo8") = dr("NUMMONEDA")
                row("Campo9") = dr("MONEDA")
                row("Campo4") = dr("NROCOMPROBANTE")
                row("Campo3") = dr("TIPOCOMPROBANTE")
                row("Campo5") = dr("CLIENTE")
                row("Campo7") = dr("VENDEDOR")
                row("Campo2") = dr("FECHADEVOLUCION")
                row("Numero1") = dr("CANTIDAD")
                row("Numero2") = dr("PRECIOBRUTO")
                row("Numero3") = dr("PRECIONETO")
                row("Numero4") = dr("TOTALNETO")
                ' Numero5 keeps the discount in the return's own currency. Numero6 and Numero7
                ' below hold values in the report currency.
                row("Numero5") = dr("MONTODESCUENTO")
                ' When the return is already in the report currency codMoneda, its totals are
                ' copied unrounded. Otherwise the amount already multiplied by the return's rate
                ' is divided by the report rate and rounded to canDecimales. For example, 2 units
                ' at bruto 50 with COTIZACION1 7000 and cotizacion "7000" give 2 × 50 × 7000 /
                ' 7000 = 100.
                If codMoneda = dr("CODMONEDA") Then
                    row("Numero6") = dr("TOTALBRUTO")
                    row("Numero7") = dr("MONTODESCUENTO")
                Else
                    ' cotizacion is a String that is converted to a number at run time for the
                    ' division. A value that is not numeric throws, and the Catch then empties ds.
                    row("Numero6") = Math.Round(dr("TOTALBRUTOINFORME") / cotizacion, canDecimales)
                    row("Numero7") = Math.Round(dr("MONTODESCUENTOINFORME") / cotizacion, canDecimales)
                End If
                ds.Tables("Detalle").Rows.Add(row)
            Loop
            ' A single header row carries the title value in Numero1, the company name, the
            ' descriptions of each filter range, the report currency name and its rate.
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            tit = row("Numero1")
            row("Campo1") = empDescripcion
            row("Campo16") = suc_descripcion_desde
            row("Campo17") = suc_descripcion_hasta
            row("Campo18") = cli_descripcion_desde
            row("Campo19") = cli_descripcion_hasta
            row("Campo20") = vend_descripcion_desde
            row("Campo21") = vend_descripcion_hasta
            row("Campo22") = producto_descripcion_desde
            row("Campo23") = producto_descripcion_hasta
            row("Campo24") = fecha_desde
            row("Campo25") = fecha_hasta
            row("Campo14") = moneda_informe
            row("Numero2") = cotizacion
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' Any failure is shown in a message box and is not rethrown. ds is cleared, so the
            ' caller receives empty tables rather than a partly filled report.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return (ds)
    End Function

    ''' <summary>
    ''' Purchase-return counterpart of InfMovimientoDevolucion, with the same flow, slot layout and
    ''' currency rule. It reads DEVOLUCIONCOMPRA with its supplier instead of a customer and seller.
    ''' The detail costs COSTOBRUTO and COSTONETO are exposed under the PRECIO* aliases, so the
    ''' mapping matches the sales version.
    ''' </summary>
    Function InfMovimientoDevolucionCompra(ByVal codMoneda As Long, ByVal moneda_informe As String, ByVal cotizacion As String, ByVal canDecimales As Integer, ByVal sucursal_desde As String, ByVal suc_descripcion_desde As String, ByVal sucursal_hasta As String, ByVal suc_descripcion_hasta As String, ByVal proveedor_desde As String, ByVal cli_descripcion_desde As String, ByVal proveedor_hasta As String, ByVal cli_descripcion_hasta As String, ByVal producto_desde As String, ByVal producto_descripcion_desde As String, ByVal producto_hasta As String, ByVal producto_descripcion_hasta As String, ByVal fecha_desde As String, ByVal fecha_hasta As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet
        Dim tit As Byte
        ds.Clear()
        sql = ""
        ' Totals follow the same arithmetic as the sales return. For example, cost 20, quantity 4
        ' and DESC 10 give a MONTODESCUENTO of 20 × 4 × 10 / 100 = 8. condiciones is again
        ' appended after the company filter and must be empty or begin with AND.
        sql = " SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
               " CONVERT(VARCHAR(10),D.FECHADEVOLUCION,103) AS FECHADEVOLUCION, " & _
               " RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE, RTRIM (D.NUMDEVOLUCION) AS NROCOMPROBANTE, " & _
               " RTRIM(RTRIM(PR.APELLIDO)+' '+RTRIM(PR.NOMBRE))AS PROVEEDOR, " & _
               " D.COTIZACION1 AS COTIZACION, RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
               " DD.CANTIDADDEVUELTA AS CANTIDAD, DD.COSTOBRUTO AS PRECIOBRUTO, " & _
               " DD.COSTONETO AS PRECIONETO, (DD.CANTIDADDEVUELTA * DD.COSTONETO) AS TOTALNETO, " & _
               " DD.COSTOBRUTO AS PRECIOBRUTO, (DD.CANTIDADDEVUELTA * DD.COSTOBRUTO) AS TOTALBRUTO, " & _
               " (DD.CANTIDADDEVUELTA * DD.COSTONETO * D.COTIZACION1) AS TOTALNETOINFORME, " & _
               " (DD.CANTIDADDEVUELTA * DD.COSTOBRUTO * D.COTIZACION1) AS TOTALBRUTOINFORME, " & _
               " ((DD.COSTOBRUTO * DD.CANTIDADDEVUELTA * DD.[DESC]) / 100) AS MONTODESCUENTO, " & _
               " ((DD.COSTOBRUTO * DD.CANTIDADDEVUELTA * DD.[DESC] * D.COTIZACION1) / 100) AS MONTODESCUENTOINFORME, " & _
               " RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, M.CODMONEDA AS CODMONEDA " & _
               " FROM DEVOLUCIONCOMPRA D " & _
               " INNER JOIN PROVEEDOR PR ON D.CODPROVEEDOR = PR.CODPROVEEDOR " & _
               " INNER JOIN MONEDA M ON D.CODMONEDA = M.CODMONEDA " & _
               " INNER JOIN TIPOCOMPROBANTE T ON D.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
               " INNER JOIN SUCURSAL S ON D.CODSUCURSAL = S.CODSUCURSAL " & _
               " INNER JOIN DEVOLUCIONCOMPRADETALLE DD ON D.CODDEVOLUCION = DD.CODDEVOLUCION " & _
               " INNER JOIN PRODUCTOS P ON DD.CODPRODUCTO = P.CODPRODUCTO " & _
               " WHERE D.CODEMPRESA = " & empCodigo & " " & condiciones & " " & _
               " ORDER BY NUMSUCURSAL, CODIGO, NUMMONEDA "
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            ' Same loop idiom as the sales return: Not (dr.Read = 0) holds while Read returns a
            ' row.
            Do While Not dr.Read = 0
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("NUMSUCURSAL")
                row("Campo11") = dr("SUCURSAL")
                row("Campo10") = dr("CODIGO")
                row("Campo6") = dr("DESCRIPCION")
                row("Campo8") = dr("NUMMONEDA")
                row("Campo9") = dr("MONEDA")
                row("Campo4") = dr("NROCOMPROBANTE")
                row("Campo3") = dr("TIPOCOMPROBANTE")
                ' The supplier name goes into Campo5, the slot the customer uses in the sales
                ' version. Campo7 is not set because this query has no seller.
                row("Campo5") = dr("PROVEEDOR")
                row("Campo2") = dr("FECHADEVOLUCION")
                row("Numero1") = dr("CANTIDAD")
                row("Numero2") = dr("PRECIOBRUTO")
                row("Numero3") = dr("PRECIONETO")
                row("Numero4") = dr("TOTALNETO")
                row("Numero5") = dr("MONTODESCUENTO")
                ' The totals are copied unrounded when the return's currency equals codMoneda.
                ' Otherwise the rate-multiplied amount is divided by cotizacion and rounded to
                ' canDecimales.
                If codMoneda = dr("CODMONEDA") Then
                    row("Numero6") = dr("TOTALBRUTO")
                    row("Numero7") = dr("MONTODESCUENTO")
                Else
                    row("Numero6") = Math.Round(dr("TOTALBRUTOINFORME") / cotizacion, canDecimales)
                    row("Numero7") = Math.Round(dr("MONTODESCUENTOINFORME") / cotizacion, canDecimales)
                End If
                ds.Tables("Detalle").Rows.Add(row)
            Loop
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            tit = row("Numero1")
            row("Campo1") = empDescripcion
            row("Campo16") = suc_descripcion_desde
            row("Campo17") = suc_descripcion_hasta
            ' The supplier range descriptions arrive through the cli_* parameters and fill the
            ' same header slots as the customer range. Campo20 and Campo21 are not set here.
            row("Campo18") = cli_descripcion_desde
            row("Campo19") = cli_descripcion_hasta
            row("Campo22") = producto_descripcion_desde
            row("Campo23") = producto_descripcion_hasta
            row("Campo24") = fecha_desde
            row("Campo25") = fecha_hasta
            row("Campo14") = moneda_informe
            row("Numero2") = cotizacion
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return (ds)
    End Function

    ''' <summary>
    ''' Lists the payment orders tied to the purchase code compra. Each ORDENPAGO row yields one
    ''' Detalle row with branch, supplier, tax number, currency, rate, amount, concept and the
    ''' linked cheque's bank, account and date. A Cabecera row holds the company name.
    ''' </summary>
    Function InfOrdenPago(ByVal compra As Long) As DataSet
        ds.Clear()
        sql = ""
        ' Each cheque field comes from its own scalar subquery on ORDENPAGOCHEQUE joined to
        ' DEBITOS. ISNULL turns an order without a cheque into an empty string. An order linked to
        ' more than one cheque row makes SQL Server raise an error, because each subquery must
        ' return a single value. The only filter is the purchase code, with no company condition.
        sql = " SELECT S.CODSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
              " O.NROORDEN, CONVERT(VARCHAR(10), O.FECORDEN, 103)AS FECORDEN, " & _
              " P.CODPROVEEDOR, RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, " & _
              " LTRIM(RTRIM(P.APELLIDO)+' '+RTRIM(P.NOMBRE)) AS PROVEEDOR, RTRIM(RUC) AS RUC, " & _
              " M.CODMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, " & _
              " O.COTIZACION1 AS COTIZACION, O.IMPORTE, O.CONCEPTO, " & _
              " RTRIM(TC.DESCOMPROBANTE) AS COMPROBANTE, RTRIM(C.NUMCOMPRA) AS COMPRA, " & _
              " ISNULL((SELECT RTRIM(B.DESBANCO) AS BANCO " & _
              " FROM ORDENPAGOCHEQUE OPC INNER JOIN DEBITOS DC ON OPC.CODDEBITO = DC.CODDEBITO " & _
              " INNER JOIN BANCO B ON DC.CODBANCO = B.CODBANCO " & _
              " WHERE OPC.CODEMPRESA = O.CODEMPRESA " & _
              " AND OPC.NROORDEN = O.NROORDEN), '') AS BANCO, " & _
              " ISNULL((SELECT RTRIM(CB.NUMCUENTA) AS CUENTA " & _
              " FROM ORDENPAGOCHEQUE OPC INNER JOIN DEBITOS DC ON OPC.CODDEBITO = DC.CODDEBITO " & _
              " INNER JOIN CUENTABANCARIA CB ON DC.CODBANCO = CB.CODBANCO AND DC.NUMCUENTA = CB.NUMCUENTA " & _
              " WHERE OPC.CODEMPRESA = O.CODEMPRESA " & _
              " AND OPC.NROORDEN = O.NROORDEN), '') AS CUENTA, " & _
              " ISNULL((SELECT CONVERT(VARCHAR, DC.FECHA, 103) AS FECHA " & _
              " FROM ORDENPAGOCHEQUE OPC INNER JOIN DEBITOS DC ON OPC.CODDEBITO = DC.CODDEBITO " & _
              " WHERE OPC.CODEMPRESA = O.CODEMPRESA " & _
              " AND OPC.NROORDEN = O.NROORDEN), '') AS FECHACHEQUE, " & _
              " ISNULL((SELECT CONVERT(VARCHAR, DC.NUMBOLETA, 103) AS CHEQUE " & _
              " FROM ORDENPAGOCHEQUE OPC INNER JOIN DEBITOS DC ON OPC.CODDEBITO = DC.CODDEBITO " & _
              " WHERE OPC.CODEMPRESA = O.CODEMPRESA " & _
              " AND OPC.NROORDEN = O.NROORDEN), '') AS NUMCHEQUE " & _
              " FROM ORDENPAGO O INNER JOIN SUCURSAL S ON O.CODSUCURSAL = S.CODSUCURSAL " & _
              " INNER JOIN MONEDA M ON O.CODMONEDA = M.CODMONEDA " & _
              " INNER JOIN PROVEEDOR P ON O.CODPROVEEDOR = P.CODPROVEEDOR " & _
              " INNER JOIN COMPRAS C ON O.CODCOMPRA = C.CODCOMPRA " & _
              " INNER JOIN TIPOCOMPROBANTE TC ON C.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
              " WHERE O.CODCOMPRA = " & compra & " "
        Try
            ' ReadXml, opening the connection and ExecuteReader sit outside the inner Try, so
            ' their exceptions are not caught here. The outer Finally closes the connection and
            ' the exception reaches the caller.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            ' The inner Try covers only reading the rows and building the tables. A failure there
            ' is shown in a message box and clears ds.
            Try
                Do While Not dr.Read = 0
                    row = ds.Tables("Detalle").NewRow
                    row("Campo1") = dr("NROORDEN")
                    row("Campo2") = dr("DESSUCURSAL")
                    row("Campo3") = dr("NUMPROVEEDOR")
                    row("Campo4") = dr("PROVEEDOR")
                    row("Campo5") = dr("RUC")
                    row("Campo6") = dr("COMPROBANTE")
                    row("Campo7") = dr("COMPRA")
                    row("Campo8") = dr("MONEDA")
                    row("Numero1") = dr("COTIZACION")
                    row("Numero2") = dr("IMPORTE")
                    row("Campo9") = dr("CONCEPTO")
                    ' BANCO, CUENTA and FECHACHEQUE hold empty strings for orders with no cheque
                    ' row, because of the ISNULL wrappers.
                    row("Campo10") = dr("BANCO")
                    row("Campo11") = dr("CUENTA")
                    row("Campo12") = dr("FECHACHEQUE")
                    row("Campo13") = dr("FECORDEN")
                    ds.Tables("Detalle").Rows.Add(row)
                Loop
                row = ds.Tables("Cabecera").NewRow
                row("Campo1") = empDescripcion
                ds.Tables("Cabecera").Rows.Add(row)
            Catch ex As Exception
                MsgBox(ex.ToString)
                ds.Clear()
            Finally
                ser.Cerrar(sqlc)
            End Try
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return (ds)
    End Function

    ''' <summary>
    ''' Lists the company's countries. Each PAIS entry gives one Detalle row with its code and
    ''' description, and a Cabecera row holds the company name.
    ''' </summary>
    Function infPais(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        ' REPLICATE left-pads the trimmed number with zeros to five characters, so '42' becomes
        ' '00042'. For a number longer than five characters the count is negative and REPLICATE
        ' returns NULL, so NUMERO is NULL. Sorting by CAST(NUMPAIS AS NUMERIC) puts 9 before 10,
        ' unlike a text sort. A non-numeric NUMPAIS makes the cast fail, and the Catch then
        ' empties ds.
        sql = " SELECT " & vbCrLf & _
              " REPLICATE('0',5-LEN(RTRIM(NUMPAIS)))+LTRIM(RTRIM(NUMPAIS)) AS NUMERO, " & vbCrLf & _
              " RTRIM(NUMPAIS) AS CODIGO, RTRIM(DESPAIS) AS DESCRIPCION " & vbCrLf & _
              " FROM PAIS " & vbCrLf & _
              " WHERE CODEMPRESA = " & empCodigo & " " & vbCrLf & _
              " ORDER BY CAST(NUMPAIS AS NUMERIC) "
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            ' Same loop idiom: Not (dr.Read = 0) holds while Read returns a row.
            Do While Not dr.Read = 0
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            Loop
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return (ds)
    End Function
End Class
