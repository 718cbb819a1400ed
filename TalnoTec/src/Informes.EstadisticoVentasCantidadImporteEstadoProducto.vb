Imports BD
Imports System.Data.SqlClient

Partial Public Class Informes

    ''' <summary>
    ''' Builds monthly quantity statistics. SQL sums the sold quantity per branch, product and
    ''' calendar month, and each result row becomes one Detalle row whose month column holds that
    ''' sum, so a product sold in three months yields three rows. Grouping by MONTH alone adds the
    ''' same month of different years together. Filtering comes only from condiciones, which is
    ''' spliced after V.ESTADO = 0. It must begin with a connector such as AND and may use the
    ''' aliases V, S, VD, P, F, L, R and TC.
    ''' </summary>
    Public Function infEstadisticoVentasCantidad(ByVal desdesucursal As String, ByVal hastasucursal As String, ByVal familia As String, ByVal desdefamilia As String, ByVal hastafamilia As String, ByVal linea As String, ByVal desdelinea As String, ByVal hastalinea As String, ByVal rubro As String, ByVal desderubro As String, ByVal hastarubro As String, ByVal desdeproducto As String, ByVal hastaproducto As String, ByVal desdeFecha As String, ByVal hastaFecha As String, ByVal canDecimales As Integer, ByVal condiciones As String, ByVal titulo As Byte, ByVal tipo As Byte, ByVal tipoVenta As Integer) As DataSet
        ds.Clear()
        sql = ""
        ' REPLICATE left-pads codes with zeros to 5 characters (25 for barcodes) so text codes
        ' sort numerically: '7' becomes '00007' and sorts before '00012', whereas '7' sorts after
        ' '12'. A code longer than the width makes REPLICATE return NULL, so the sort key becomes
        ' NULL. Family, line and rubro are inner-joined, so products missing any of them are left
        ' out.
        sql = " SELECT REPLICATE('0',5-LEN(MAX(RTRIM(S.NUMSUCURSAL))))+LTRIM(MAX(RTRIM(S.NUMSUCURSAL))) AS SUCURSALORDEN, " & _
                " MAX(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSAL, MAX(RTRIM(S.DESSUCURSAL)) AS DESSUCURSAL, " & _
                " REPLICATE('0',5-LEN(MAX(RTRIM(F.NUMFAMILIA))))+LTRIM(MAX(RTRIM(F.NUMFAMILIA))) AS FAMILIAORDEN, " & _
                " MAX(RTRIM(F.NUMFAMILIA)) AS NUMFAMILIA, MAX(RTRIM(F.DESFAMILIA)) AS DESFAMILIA, " & _
                " REPLICATE('0',5-LEN(MAX(RTRIM(L.NUMLINEA))))+LTRIM(MAX(RTRIM(L.NUMLINEA))) AS LINEAORDEN, " & _
                " MAX(RTRIM(L.NUMLINEA)) AS NUMLINEA, MAX(RTRIM(L.DESLINEA)) AS DESLINEA, " & _
                " REPLICATE('0',5-LEN(MAX(RTRIM(R.NUMRUBRO))))+LTRIM(MAX(RTRIM(R.NUMRUBRO))) AS RUBROORDEN, " & _
                " MAX(RTRIM(R.NUMRUBRO)) AS NUMRUBRO, MAX(RTRIM(R.DESRUBRO)) AS DESRUBRO, " & _
                " REPLICATE('0',25-LEN(MAX(RTRIM(P.CODIGOBARRA))))+LTRIM(MAX(RTRIM(P.CODIGOBARRA))) AS CODIGOBARRAORDEN, " & _
                " MAX(RTRIM(P.CODIGOBARRA)) AS CODIGOBARRA, MAX(RTRIM(P.DESPRODUCTO))AS DESCRIPCION, " & _
                " MAX(MONTH(V.FECHAVENTA)) AS MESFECHAVENTA, " & _
                " SUM(VD.CANTIDADVENTA) AS CANTIDAD " & _
                " FROM VENTAS V INNER JOIN SUCURSAL S ON V.CODSUCURSAL = S.CODSUCURSAL " & _
                " INNER JOIN VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA " & _
                " INNER JOIN PRODUCTOS P ON VD.CODPRODUCTO = P.CODPRODUCTO " & _
                " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
                " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " & _
                " INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " & _
                " INNER JOIN TIPOCOMPROBANTE TC ON V.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
                " WHERE V.ESTADO = 0 " & condiciones & _
                " GROUP BY V.CODSUCURSAL, P.CODPRODUCTO, MONTH(V.FECHAVENTA) "

        ' tipo 0 sorts by branch number text, then product description; any other value sorts by
        ' the zero-padded branch and barcode. Month is always the last key.
        If tipo = 0 Then
            sql = sql & " ORDER BY NUMSUCURSAL, DESCRIPCION, MESFECHAVENTA "
        Else
            sql = sql & " ORDER BY SUCURSALORDEN, CODIGOBARRAORDEN, MESFECHAVENTA "
        End If

        Try
            ' Loads the Detalle and Cabecera layout from direccion before the connection opens;
            ' any failure from here on reaches the Catch.
            ds.ReadXml(Me.direccion)
            ser.Abrir(Me.sqlc)
            ' No parameters are added here; all filters are already inside the SQL text.
            cmd.Connection = Me.sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Dim cantidad As Decimal

            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr.Item("NUMSUCURSAL")
                row.Item("Campo2") = dr.Item("DESSUCURSAL")
                row.Item("Campo3") = dr.Item("NUMFAMILIA")
                row.Item("Campo4") = dr.Item("DESFAMILIA")
                row.Item("Campo5") = dr.Item("NUMLINEA")
                row.Item("Campo6") = dr.Item("DESLINEA")
                row.Item("Campo7") = dr.Item("NUMRUBRO")
                row.Item("Campo8") = dr.Item("DESRUBRO")
                row.Item("Campo9") = dr.Item("CODIGOBARRA")
                row.Item("Campo10") = dr.Item("DESCRIPCION")

                ' Reset for each reader row, so it only ever holds that row's single month
                ' quantity.
                cantidad = 0
                ' Month 1 to 12 selects column Numero1 to Numero12; since each reader row covers
                ' one month, exactly one of them is filled.
                Select Case CInt(dr.Item("MESFECHAVENTA"))
                    Case 1
                        row.Item("Numero1") = dr.Item("CANTIDAD")
                        cantidad += dr.Item("CANTIDAD")
                    Case 2
                        row.Item("Numero2") = dr.Item("CANTIDAD")
                        cantidad += dr.Item("CANTIDAD")
                    Case 3
                        row.Item("Numero3") = dr.Item("CANTIDAD")
                        cantidad += dr.Item("CANTIDAD")
                    Case 4
                        row.Item("Numero4") = dr.Item("CANTIDAD")
                        cantidad += dr.Item("CANTIDAD")
                    Case 5
                        row.Item("Numero5") = dr.Item("CANTIDAD")
                        cantidad += dr.Item("CANTIDAD")
                    Case 6
                        row.Item("Numero6") = dr.Item("CANTIDAD")
                        cantidad += dr.Item("CANTIDAD")
                    Case 7
                        row.Item("Numero7") = dr.Item("CANTIDAD")
                        cantidad += dr.Item("CANTIDAD")
                    Case 8
                        row.Item("Numero8") = dr.Item("CANTIDAD")
                        cantidad += dr.Item("CANTIDAD")
                    Case 9
                        row.Item("Numero9") = dr.Item("CANTIDAD")
                        cantidad += dr.Item("CANTIDAD")
                    Case 10
                        row.Item("Numero10") = dr.Item("CANTIDAD")
                        cantidad += dr.Item("CANTIDAD")
                    Case 11
                        row.Item("Numero11") = dr.Item("CANTIDAD")
                        cantidad += dr.Item("CANTIDAD")
                    Case 12
                        row.Item("Numero12") = dr.Item("CANTIDAD")
                        cantidad += dr.Item("CANTIDAD")
                End Select
                ' Any month column still holding a non-numeric value, such as DBNull, is set to 0
                ' so the row has twelve numeric months.
                For i As Integer = 1 To 12
                    If Not IsNumeric(row("Numero" & i)) Then
                        row("Numero" & i) = 0
                    End If
                Next

                ' Numero13 is the row total spread over twelve months and Numero14 is the row
                ' total. For example, 36 units in March gives Numero3 = 36, Numero13 = 3 and
                ' Numero14 = 36.
                row.Item("Numero13") = Math.Round(CDec(cantidad / 12), canDecimales)
                row.Item("Numero14") = cantidad

                ds.Tables("Detalle").Rows.Add(row)
            End While

            ' One header row follows all detail rows, carrying titulo, empDescripcion and the
            ' label parameters unchanged.
            row = ds.Tables("Cabecera").NewRow
            row.Item("Numero1") = titulo
            row.Item("Campo1") = empDescripcion
            row.Item("Campo2") = familia
            row.Item("Campo3") = linea
            row.Item("Campo4") = rubro
            row.Item("Campo5") = desdesucursal
            row.Item("Campo6") = hastasucursal
            row.Item("Campo7") = desdefamilia
            row.Item("Campo8") = hastafamilia
            row.Item("Campo9") = desdelinea
            row.Item("Campo10") = hastalinea
            row.Item("Campo11") = desderubro
            row.Item("Campo12") = hastarubro
            row.Item("Campo13") = desdeproducto
            row.Item("Campo14") = hastaproducto
            row.Item("Campo15") = desdeFecha
            row.Item("Campo16") = hastaFecha

            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' On failure the message is shown and ds is cleared, so the caller gets an empty
            ' DataSet instead of a partial report.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ' Runs whether or not reading failed, so the shared connection is released through ser
            ' on every path.
            ser.Cerrar(Me.sqlc)
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' Uses the same query shape and row layout as infEstadisticoVentasCantidad, but each month
    ''' holds an amount instead of a quantity. The amount is IMPORTENETO or IMPORTEBRUTO, chosen by
    ''' tipoImporte, summed in main currency with each sale's COTIZACION1 and divided here by
    ''' cotizacion to reach the report currency. cotizacion arrives as text and is converted to a
    ''' number at each division, so it must parse in the current culture. The same text is also
    ''' written to the header.
    ''' </summary>
    Public Function infEstadisticoVentasImporte(ByVal desdesucursal As String, ByVal hastasucursal As String, ByVal familia As String, ByVal desdefamilia As String, ByVal hastafamilia As String, ByVal linea As String, ByVal desdelinea As String, ByVal hastalinea As String, ByVal rubro As String, ByVal desderubro As String, ByVal hastarubro As String, ByVal desdeproducto As String, ByVal hastaproducto As String, ByVal desdeFecha As String, ByVal hastaFecha As String, ByVal moneda As String, ByVal cotizacion As String, ByVal canDecimales As Integer, ByVal condiciones As String, ByVal titulo As Byte, ByVal tipo As Byte, ByVal tipoImporte As Byte) As DataSet
        ds.Clear()
        sql = ""
        sql = " SELECT REPLICATE('0',5-LEN(MAX(RTRIM(S.NUMSUCURSAL))))+LTRIM(MAX(RTRIM(S.NUMSUCURSAL))) AS SUCURSALORDEN, " & _
                " MAX(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSAL, MAX(RTRIM(S.DESSUCURSAL)) AS DESSUCURSAL, " & _
                " REPLICATE('0',5-LEN(MAX(RTRIM(F.NUMFAMILIA))))+LTRIM(MAX(RTRIM(F.NUMFAMILIA))) AS FAMILIAORDEN, " & _
                " MAX(RTRIM(F.NUMFAMILIA)) AS NUMFAMILIA, MAX(RTRIM(F.DESFAMILIA)) AS DESFAMILIA, " & _
                " REPLICATE('0',5-LEN(MAX(RTRIM(L.NUMLINEA))))+LTRIM(MAX(RTRIM(L.NUMLINEA))) AS LINEAORDEN, " & _
                " MAX(RTRIM(L.NUMLINEA)) AS NUMLINEA, MAX(RTRIM(L.DESLINEA)) AS DESLINEA, " & _
                " REPLICATE('0',5-LEN(MAX(RTRIM(R.NUMRUBRO))))+LTRIM(MAX(RTRIM(R.NUMRUBRO))) AS RUBROORDEN, " & _
                " MAX(RTRIM(R.NUMRUBRO)) AS NUMRUBRO, MAX(RTRIM(R.DESRUBRO)) AS DESRUBRO, " & _
                " REPLICATE('0',25-LEN(MAX(RTRIM(P.CODIGOBARRA))))+LTRIM(MAX(RTRIM(P.CODIGOBARRA))) AS CODIGOBARRAORDEN, " & _
                " MAX(RTRIM(P.CODIGOBARRA)) AS CODIGOBARRA, MAX(RTRIM(P.DESPRODUCTO))AS DESCRIPCION, " & _
                " MAX(MONTH(V.FECHAVENTA)) AS MESFECHAVENTA, " & _
                " SUM(VD.CANTIDADVENTA * VD.PRECIOVENTANETO * V.COTIZACION1) AS IMPORTENETO, " & _
                " SUM(VD.CANTIDADVENTA * VD.PRECIOVENTABRUTO * V.COTIZACION1) AS IMPORTEBRUTO " & _
                " FROM VENTAS V INNER JOIN SUCURSAL S ON V.CODSUCURSAL = S.CODSUCURSAL " & _
                " INNER JOIN VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA " & _
                " INNER JOIN PRODUCTOS P ON VD.CODPRODUCTO = P.CODPRODUCTO " & _
                " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
                " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " & _
                " INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " & _
                " INNER JOIN TIPOCOMPROBANTE TC ON V.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
                " WHERE V.ESTADO = 0 " & condiciones & _
                " GROUP BY V.CODSUCURSAL, P.CODPRODUCTO, MONTH(V.FECHAVENTA) "

        ' Same ordering choice as the quantity report: tipo 0 orders by branch text and
        ' description, otherwise by padded branch and barcode.
        If tipo = 0 Then
            sql = sql & " ORDER BY NUMSUCURSAL, DESCRIPCION, MESFECHAVENTA "
        Else
            sql = sql & " ORDER BY SUCURSALORDEN, CODIGOBARRAORDEN, MESFECHAVENTA "
        End If

        Try
            ds.ReadXml(Me.direccion)
            ser.Abrir(Me.sqlc)
            cmd.Connection = Me.sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Dim importe As Decimal
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr.Item("NUMSUCURSAL")
                row.Item("Campo2") = dr.Item("DESSUCURSAL")
                row.Item("Campo3") = dr.Item("NUMFAMILIA")
                row.Item("Campo4") = dr.Item("DESFAMILIA")
                row.Item("Campo5") = dr.Item("NUMLINEA")
                row.Item("Campo6") = dr.Item("DESLINEA")
                row.Item("Campo7") = dr.Item("NUMRUBRO")
                row.Item("Campo8") = dr.Item("DESRUBRO")
                row.Item("Campo9") = dr.Item("CODIGOBARRA")
                row.Item("Campo10") = dr.Item("DESCRIPCION")

                ' Reset for each reader row; since each row covers one month, it ends up equal to
                ' that month's rounded amount.
                importe = 0
                Dim imp As Decimal = 0
                ' tipoImporte 0 takes the net amount and any other value takes the gross one,
                ' matching the Neto or Bruto label written to Campo19.
                If tipoImporte = 0 Then
                    imp = CDec(dr.Item("IMPORTENETO"))
                Else
                    imp = CDec(dr.Item("IMPORTEBRUTO"))
                End If

                Select Case CInt(dr.Item("MESFECHAVENTA"))
                    Case 1
                        row.Item("Numero1") = Math.Round(imp / cotizacion, canDecimales)
                        ' The total accumulates the rounded month value, so Numero14 equals the
                        ' filled month column exactly. For example, 1000 at cotizacion "3" with 2
                        ' decimals gives 333.33, and Numero13 = 27.78.
                        importe += Math.Round(imp / cotizacion, canDecimales)
                    Case 2
                        row.Item("Numero2") = Math.Round(imp / cotizacion, canDecimales)
                        importe += Math.Round(imp / cotizacion, canDecimales)
                    Case 3
                        row.Item("Numero3") = Math.Round(imp / cotizacion, canDecimales)
                        importe += Math.Round(imp / cotizacion, canDecimales)
                    Case 4
                        row.Item("Numero4") = Math.Round(imp / cotizacion, canDecimales)
                        importe += Math.Round(imp / cotizacion, canDecimales)
                    Case 5
                        row.Item("Numero5") = Math.Round(imp / cotizacion, canDecimales)
                        importe += Math.Round(imp / cotizacion, canDecimales)
                    Case 6
                        row.Item("Numero6") = Math.Round(imp / cotizacion, canDecimales)
                        importe += Math.Round(imp / cotizacion, canDecimales)
                    Case 7
                        row.Item("Numero7") = Math.Round(imp / cotizacion, canDecimales)
                        importe += Math.Round(imp / cotizacion, canDecimales)
                    Case 8
                        row.Item("Numero8") = Math.Round(imp / cotizacion, canDecimales)
                        importe += Math.Round(imp / cotizacion, canDecimales)
                    Case 9
                        row.Item("Numero9") = Math.Round(imp / cotizacion, canDecimales)
                        importe += Math.Round(imp / cotizacion, canDecimales)
                    Case 10
                        row.Item("Numero10") = Math.Round(imp / cotizacion, canDecimales)
                        importe += Math.Round(imp / cotizacion, canDecimales)
                    Case 11
                        row.Item("Numero11") = Math.Round(imp / cotizacion, canDecimales)
                        importe += Math.Round(imp / cotizacion, canDecimales)
                    Case 12
                        row.Item("Numero12") = Math.Round(imp / cotizacion, canDecimales)
                        importe += Math.Round(imp / cotizacion, canDecimales)
                End Select
                ' Any month column left non-numeric, such as DBNull, becomes 0 so the row has
                ' twelve numeric months.
                For i As Integer = 1 To 12
                    If Not IsNumeric(row("Numero" & i)) Then
                        row("Numero" & i) = 0
                    End If
                Next
                row.Item("Numero13") = Math.Round(CDec(importe / 12), canDecimales)
                row.Item("Numero14") = importe

                ds.Tables("Detalle").Rows.Add(row)
            End While

            ' The header mirrors the quantity report and adds the currency name, the cotizacion
            ' text and the Neto or Bruto label.
            row = ds.Tables("Cabecera").NewRow
            row.Item("Numero1") = titulo
            row.Item("Campo1") = empDescripcion
            row.Item("Campo2") = familia
            row.Item("Campo3") = linea
            row.Item("Campo4") = rubro
            row.Item("Campo5") = desdesucursal
            row.Item("Campo6") = hastasucursal
            row.Item("Campo7") = desdefamilia
            row.Item("Campo8") = hastafamilia
            row.Item("Campo9") = desdelinea
            row.Item("Campo10") = hastalinea
            row.Item("Campo11") = desderubro
            row.Item("Campo12") = hastarubro
            row.Item("Campo13") = desdeproducto
            row.Item("Campo14") = hastaproducto
            row.Item("Campo15") = desdeFecha
            row.Item("Campo16") = hastaFecha
            row.Item("Campo17") = moneda
            row.Item("Campo18") = cotizacion

            ' The label records which amount column fed the months; its leading space is part of
            ' the text.
            If tipoImporte = 0 Then
                row.Item("Campo19") = " Neto"
            Else
                row.Item("Campo19") = " Bruto"
            End If

            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
            ' As in the quantity report, an error empties ds so no partial report is returned.
            ds.Clear()
        Finally
            ser.Cerrar(Me.sqlc)
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' Lists the product states of company empCodigo, with code and description, into Detalle, plus
    ''' a header holding empDescripcion. tipo 1 orders by the zero-padded NUMERO, so '7' precedes
    ''' '12'. Any other value orders by the trimmed code text, where '12' precedes '7'.
    ''' </summary>
    Public Function infEstadoProducto(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""

        sql = "SELECT REPLICATE('0',5-LEN(RTRIM(NUMESTADOPRODUCTO)))+LTRIM(RTRIM(NUMESTADOPRODUCTO)) AS NUMERO, RTRIM(NUMESTADOPRODUCTO) AS CODIGO, " & _
              "RTRIM(DESESTADOPRODUCTO) AS DESCRIPCION FROM ESTADOPRODUCTO WHERE CODEMPRESA = " & empCodigo & " ORDER BY "
        If tipo = 1 Then
            sql += " NUMERO"
        Else
            sql += " CODIGO"
        End If

        Try
            ds.ReadXml(Me.direccion)
            ser.Abrir(Me.sqlc)
            cmd.Connection = Me.sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr.Item("CODIGO")
                row.Item("Campo2") = dr.Item("DESCRIPCION")

                ds.Tables("Detalle").Rows.Add(row)
            End While

            row = ds.Tables("Cabecera").NewRow
            row.Item("Campo1") = empDescripcion

            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
            ' An error empties ds, so the caller receives no partial list.
            ds.Clear()
        Finally
            ser.Cerrar(Me.sqlc)
        End Try

        Return ds
    End Function

End Class
