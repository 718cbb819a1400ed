Imports System.Data
Imports System.Data.SqlClient
Imports BD.ABD
Imports Funcion
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Strings
Imports TxtMoneda

Partial Public Class Informes

#Region "Descuentos"
    ''' <summary>
    ''' Builds the discount list report in the shared ds: one Detalle row per DESCUENTOPRODUCTO row
    ''' whose CODEMPRESA equals empCodigo, plus one Cabecera row with the company name. The dataset
    ''' is returned even when an error occurs, and it is then empty.
    ''' </summary>
    Public Function infDescuentoProducto(ByVal tipo As Byte) As DataSet
        '0-> Ordernado por Numero
        '1-> Ordenados por Codigo
        ds.Clear()
        sql = ""
        ' NUMERO left-pads the trimmed number with zeros to five characters, so text order follows
        ' numeric order. For example, '12' becomes '00012' and sorts before '00100', while plain
        ' text would put '100' before '12'. Longer values make REPLICATE's count negative, and SQL
        ' Server then yields NULL for the whole expression.
        sql = " SELECT REPLICATE('0',5-LEN(RTRIM(NUMDESCUENTO)))+LTRIM(RTRIM(NUMDESCUENTO)) AS NUMERO," & _
                " RTRIM(NUMDESCUENTO) AS CODIGO, PORCENTAJEDESCUENTO AS DESCRIPCION" & _
                " FROM DESCUENTOPRODUCTO WHERE CODEMPRESA = " & empCodigo & _
                " ORDER BY "
        ' Only tipo 1 sorts by the padded NUMERO. Every other value, 0 included, sorts by the
        ' trimmed CODIGO text.
        If tipo = 1 Then
            sql &= " NUMERO"
        Else
            sql &= " CODIGO"
        End If
        Try
            ' The XML read from direccion must define the Detalle and Cabecera tables with the
            ' Campo and Numero columns filled below. The ds.Clear above keeps rows from an earlier
            ' report from mixing in.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' ser.Abrir has to open sqlc before the command runs. ser.Cerrar in Finally closes it
            ' whether or not the read succeeds.
            dr = cmd.ExecuteReader()
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                ' Campo1 gets the unpadded code and Campo2 gets the discount percentage. NUMERO is
                ' used only for sorting and is never copied.
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            End While

            'Titulo
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            ' Any failure, including a table or column missing from the XML, shows the message and
            ' clears the dataset, so callers get an empty dataset instead of an exception.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function
#End Region

#Region "Estadistico de Compras en Cantidad"
    ''' <summary>
    ''' Builds a purchase quantity statistic per branch, product and month. Filtering comes only
    ''' from condiciones. The range and group arguments are just copied into the Cabecera row as
    ''' display text.
    ''' </summary>
    Public Function infEstadisticoComprasCantidad(ByVal desdesucursal As String, ByVal hastasucursal As String, ByVal familia As String, ByVal desdefamilia As String, ByVal hastafamilia As String, ByVal linea As String, ByVal desdelinea As String, ByVal hastalinea As String, ByVal rubro As String, ByVal desderubro As String, ByVal hastarubro As String, ByVal desdeproducto As String, ByVal hastaproducto As String, ByVal desdeFecha As String, ByVal hastaFecha As String, ByVal canDecimales As Integer, ByVal condiciones As String, ByVal titulo As Byte, ByVal tipo As Byte) As DataSet
        'tipo 0 -> Ordenado por numero
        'tipo 1 -> Ordenado por codigo

        ds.Clear()
        sql = ""
        ' The GROUP BY keys fix each descriptive column to one value per group, so MAX only picks
        ' that value. Grouping by MONTH alone means purchases from the same month of different
        ' years land in one group. condiciones follows "C.ESTADO IS NULL" with no connector, so it
        ' must be empty or start with its own AND.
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
                " MAX(MONTH(C.FECHACOMPRA)) AS MESFECHACOMPRA, " & _
                " SUM(CD.CANTIDADCOMPRA) AS CANTIDAD " & _
                " FROM COMPRAS C INNER JOIN SUCURSAL S ON C.CODSUCURSAL = S.CODSUCURSAL " & _
                " INNER JOIN COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA " & _
                " INNER JOIN PRODUCTOS P ON CD.CODPRODUCTO = P.CODPRODUCTO " & _
                " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
                " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " & _
                " INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " & _
                " WHERE C.ESTADO IS NULL " & condiciones & _
                " GROUP BY C.CODSUCURSAL, P.CODPRODUCTO, MONTH(C.FECHACOMPRA) "
        ' tipo 0 sorts by the branch number text and the product description. Any other value
        ' sorts by the zero-padded branch number and the barcode padded to 25 characters. Month is
        ' the last key in both.
        If tipo = 0 Then
            sql &= " ORDER BY NUMSUCURSAL, DESCRIPCION, MESFECHACOMPRA "
        Else
            sql &= " ORDER BY SUCURSALORDEN, CODIGOBARRAORDEN, MESFECHACOMPRA "
        End If
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader()

            ' Each reader row is one branch-product-month group. A product bought in three months
            ' therefore yields three Detalle rows, each with a single month column filled.
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("NUMSUCURSAL")
                row("Campo2") = dr("DESSUCURSAL")
                row("Campo3") = dr("NUMFAMILIA")
                row("Campo4") = dr("DESFAMILIA")
                row("Campo5") = dr("NUMLINEA")
                row("Campo6") = dr("DESLINEA")
                row("Campo7") = dr("NUMRUBRO")
                row("Campo8") = dr("DESRUBRO")
                row("Campo9") = dr("CODIGOBARRA")
                row("Campo10") = dr("DESCRIPCION")

                ' acumulaFila restarts at zero for each row and gets at most one month's quantity,
                ' because MONTH returns 1 to 12 and exactly one case matches.
                Dim acumulaFila As Decimal = 0.00
                Select Case CInt(dr("MESFECHACOMPRA"))
                    Case 1
                        row("Numero1") = dr("CANTIDAD")
                        acumulaFila += dr("CANTIDAD")
                    Case 2
                        row("Numero2") = dr("CANTIDAD")
                        acumulaFila += dr("CANTIDAD")
                    Case 3
                        row("Numero3") = dr("CANTIDAD")
                        acumulaFila += dr("CANTIDAD")
                    Case 4
                        row("Numero4") = dr("CANTIDAD")
                        acumulaFila += dr("CANTIDAD")
                    Case 5
                        row("Numero5") = dr("CANTIDAD")
                        acumulaFila += dr("CANTIDAD")
                    Case 6
                        row("Numero6") = dr("CANTIDAD")
                        acumulaFila += dr("CANTIDAD")
                    Case 7
                        row("Numero7") = dr("CANTIDAD")
                        acumulaFila += dr("CANTIDAD")
                    Case 8
                        row("Numero8") = dr("CANTIDAD")
                        acumulaFila += dr("CANTIDAD")
                    Case 9
                        row("Numero9") = dr("CANTIDAD")
                        acumulaFila += dr("CANTIDAD")
                    Case 10
                        row("Numero10") = dr("CANTIDAD")
                        acumulaFila += dr("CANTIDAD")
                    Case 11
                        row("Numero11") = dr("CANTIDAD")
                        acumulaFila += dr("CANTIDAD")
                    Case 12
                        row("Numero12") = dr("CANTIDAD")
                        acumulaFila += dr("CANTIDAD")
                End Select

                ' A new row's columns start as DBNull, which IsNumeric rejects. The eleven
                ' unfilled months therefore become 0 and no month is left blank.
                For a As Integer = 1 To 12
                    If Not IsNumeric(row("Numero" & a)) Then row("Numero" & a) = 0
                Next a

                ' Numero13 spreads the row total over twelve months and Numero14 keeps it whole.
                ' For example, 30 units in March give Numero3 = 30, Numero14 = 30 and Numero13 =
                ' 2.5. With canDecimales 0, Math.Round's default banker's rounding turns 2.5 into
                ' 2.
                row("Numero13") = Math.Round(acumulaFila / 12, canDecimales)
                row("Numero14") = acumulaFila
                ds.Tables("Detalle").Rows.Add(row)
            End While
            'Titulo
            row = ds.Tables("Cabecera").NewRow
            ' Numero1 carries titulo unchanged. Campo1 holds the company name, and the later
            ' fields echo the filter texts exactly as the caller passed them.
            row("Numero1") = titulo
            row("Campo1") = empDescripcion
            row("Campo2") = familia
            row("Campo3") = linea
            row("Campo4") = rubro
            row("Campo5") = desdesucursal
            row("Campo6") = hastasucursal
            row("Campo7") = desdefamilia
            row("Campo8") = hastafamilia
            row("Campo9") = desdelinea
            row("Campo10") = hastalinea
            row("Campo11") = desderubro
            row("Campo12") = hastarubro
            row("Campo13") = desdeproducto
            row("Campo14") = hastaproducto
            row("Campo15") = desdeFecha
            row("Campo16") = hastaFecha
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            ' The full exception text is shown and ds is cleared, so a partly filled Detalle table
            ' is never returned.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function
#End Region

#Region "Estadistico de Compras en Importe"
    ''' <summary>
    ''' Uses the same grouping and ordering as the quantity statistic, but each month cell holds a
    ''' money amount instead of a quantity. The amount is the net or gross cost, scaled by each
    ''' purchase's COTIZACION1 and then divided by cotizacion. Cabecera additionally records the
    ''' currency, the rate and the amount type.
    ''' </summary>
    Public Function infEstadisticoComprasImporte(ByVal desdesucursal As String, ByVal hastasucursal As String, ByVal familia As String, ByVal desdefamilia As String, ByVal hastafamilia As String, ByVal linea As String, ByVal desdelinea As String, ByVal hastalinea As String, ByVal rubro As String, ByVal desderubro As String, ByVal hastarubro As String, ByVal desdeproducto As String, ByVal hastaproducto As String, ByVal desdeFecha As String, ByVal hastaFecha As String, ByVal moneda As String, ByVal cotizacion As String, ByVal canDecimales As Integer, ByVal condiciones As String, ByVal titulo As Byte, ByVal tipo As Byte, ByVal tipoImporte As Byte) As DataSet
        'tipo 0 -> Ordenado por numero
        'tipo 1 -> Ordenado por codigo
        'tipoImporte 0 -> Neto
        'tipoImporte 1 -> Bruto
        ds.Clear()
        sql = ""
        ' Both sums multiply each line's quantity and cost by the rate stored on its own purchase
        ' before adding. IMPORTENETO uses COSTOUNITARIO and IMPORTEBRUTO uses COSTOBRUTO. Both are
        ' always computed, and tipoImporte only chooses which one is read.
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
                " MAX(MONTH(C.FECHACOMPRA)) AS MESFECHACOMPRA, " & _
                " SUM(CD.CANTIDADCOMPRA * CD.COSTOUNITARIO * C.COTIZACION1) AS IMPORTENETO, " & _
                " SUM(CD.CANTIDADCOMPRA * CD.COSTOBRUTO * C.COTIZACION1) AS IMPORTEBRUTO " & _
                " FROM COMPRAS C INNER JOIN SUCURSAL S ON C.CODSUCURSAL = S.CODSUCURSAL " & _
                " INNER JOIN COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA " & _
                " INNER JOIN PRODUCTOS P ON CD.CODPRODUCTO = P.CODPRODUCTO " & _
                " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
                " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " & _
                " INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " & _
                " WHERE C.ESTADO IS NULL " & condiciones & _
                " GROUP BY C.CODSUCURSAL, P.CODPRODUCTO, MONTH(C.FECHACOMPRA) "
        If tipo = 0 Then
            sql &= " ORDER BY NUMSUCURSAL, DESCRIPCION, MESFECHACOMPRA "
        Else
            sql &= " ORDER BY SUCURSALORDEN, CODIGOBARRAORDEN, MESFECHACOMPRA "
        End If
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader()
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("NUMSUCURSAL")
                row("Campo2") = dr("DESSUCURSAL")
                row("Campo3") = dr("NUMFAMILIA")
                row("Campo4") = dr("DESFAMILIA")
                row("Campo5") = dr("NUMLINEA")
                row("Campo6") = dr("DESLINEA")
                row("Campo7") = dr("NUMRUBRO")
                row("Campo8") = dr("DESRUBRO")
                row("Campo9") = dr("CODIGOBARRA")
                row("Campo10") = dr("DESCRIPCION")

                Dim acumulaFila As Decimal = 0.00
                Dim importe As Decimal = 0.00

                ' tipoImporte 0 takes the net sum and any other value takes the gross one. This
                ' matches the " Neto" or " Bruto" label set in the header.
                If tipoImporte = 0 Then
                    importe = dr("IMPORTENETO")
                Else
                    importe = dr("IMPORTEBRUTO")
                End If

                ' cotizacion is a string that is converted implicitly for the division, so it must
                ' be numeric text in the current culture. For example, an importe of 1500000 with
                ' cotizacion "7500" puts 200 in the month cell.
                Select Case CInt(dr("MESFECHACOMPRA"))
                    Case 1
                        ' The cell and acumulaFila get the same rounded value, so Numero14 matches
                        ' the displayed cell rather than the unrounded amount.
                        row("Numero1") = Math.Round(importe / cotizacion, canDecimales)
                        acumulaFila += Math.Round(importe / cotizacion, canDecimales)
                    Case 2
                        row("Numero2") = Math.Round(importe / cotizacion, canDecimales)
                        acumulaFila += Math.Round(importe / cotizacion, canDecimales)
                    Case 3
                        row("Numero3") = Math.Round(importe / cotizacion, canDecimales)
                        acumulaFila += Math.Round(importe / cotizacion, canDecimales)
                    Case 4
                        row("Numero4") = Math.Round(importe / cotizacion, canDecimales)
                        acumulaFila += Math.Round(importe / cotizacion, canDecimales)
                    Case 5
                        row("Numero5") = Math.Round(importe / cotizacion, canDecimales)
                        acumulaFila += Math.Round(importe / cotizacion, canDecimales)
                    Case 6
                        row("Numero6") = Math.Round(importe / cotizacion, canDecimales)
                        acumulaFila += Math.Round(importe / cotizacion, canDecimales)
                    Case 7
                        row("Numero7") = Math.Round(importe / cotizacion, canDecimales)
                        acumulaFila += Math.Round(importe / cotizacion, canDecimales)
                    Case 8
                        row("Numero8") = Math.Round(importe / cotizacion, canDecimales)
                        acumulaFila += Math.Round(importe / cotizacion, canDecimales)
                    Case 9
                        row("Numero9") = Math.Round(importe / cotizacion, canDecimales)
                        acumulaFila += Math.Round(importe / cotizacion, canDecimales)
                    Case 10
                        row("Numero10") = Math.Round(importe / cotizacion, canDecimales)
                        acumulaFila += Math.Round(importe / cotizacion, canDecimales)
                    Case 11
                        row("Numero11") = Math.Round(importe / cotizacion, canDecimales)
                        acumulaFila += Math.Round(importe / cotizacion, canDecimales)
                    Case 12
                        row("Numero12") = Math.Round(importe / cotizacion, canDecimales)
                        acumulaFila += Math.Round(importe / cotizacion, canDecimales)
                End Select

                For a As Integer = 1 To 12
                    If Not IsNumeric(row("Numero" & a)) Then row("Numero" & a) = 0
                Next a

                ' As in the quantity report, Numero13 is the row amount divided by 12 and rounded.
                ' With canDecimales 2, an amount of 200 gives 16.67.
                row("Numero13") = Math.Round(acumulaFila / 12, canDecimales)
                row("Numero14") = acumulaFila
                ds.Tables("Detalle").Rows.Add(row)
            End While
            'Titulo
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            row("Campo1") = empDescripcion
            row("Campo2") = familia
            row("Campo3") = linea
            row("Campo4") = rubro
            row("Campo5") = desdesucursal
            row("Campo6") = hastasucursal
            row("Campo7") = desdefamilia
            row("Campo8") = hastafamilia
            row("Campo9") = desdelinea
            row("Campo10") = hastalinea
            row("Campo11") = desderubro
            row("Campo12") = hastarubro
            row("Campo13") = desdeproducto
            row("Campo14") = hastaproducto
            row("Campo15") = desdeFecha
            row("Campo16") = hastaFecha
            ' Campo17 and Campo18 repeat the currency label and the rate text exactly as received,
            ' not the parsed number.
            row("Campo17") = moneda
            row("Campo18") = cotizacion
            ' Campo19 names the amount type, and the leading space is part of the stored text.
            If tipoImporte = 0 Then
                row("Campo19") = " Neto"
            Else
                row("Campo19") = " Bruto"
            End If
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' The message is shown and ds is cleared before it is returned, so the caller sees no
            ' partial rows.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

#End Region

End Class
