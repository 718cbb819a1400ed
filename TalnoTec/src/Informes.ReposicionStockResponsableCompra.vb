Imports System.Data.SqlClient


Partial Public Class Informes

    ''' <summary>
    ''' Runs one query over active products in each branch, copies every result row into Detalle
    ''' with its cost converted to the report currency, then adds a single Cabecera row built from
    ''' the descriptions passed in. The rows are narrowed by the condiciones text, which is appended
    ''' right after the company filter, so it must be empty or begin with a connector such as AND.
    ''' </summary>
    Public Function InfReposicionStock(ByVal HastaFecha As String, _
                                       ByVal DesdeSucursal As String, _
                                       ByVal HastaSucursal As String, _
                                       ByVal DesdeFamilia As String, _
                                       ByVal HastaFamilia As String, _
                                       ByVal DesdeLinea As String, _
                                       ByVal HastaLinea As String, _
                                       ByVal DesdeRubro As String, _
                                       ByVal HastaRubro As String, _
                                       ByVal DesdeProducto As String, _
                                       ByVal HastaProducto As String, _
                                       ByVal MonedaInforme As String, _
                                       ByVal CotizacionMonedaInf As String, _
                                       ByVal codMoneda As Long, _
                                       ByVal canDecimales As Integer, _
                                       ByVal DesSuc1 As String, _
                                       ByVal DesSuc2 As String, _
                                       ByVal DesFami1 As String, _
                                       ByVal DesFami2 As String, _
                                       ByVal DesLin1 As String, _
                                       ByVal DesLin2 As String, _
                                       ByVal DesRub1 As String, _
                                       ByVal DesRub2 As String, _
                                       ByVal DesProd1 As String, _
                                       ByVal DesProd2 As String, _
                                       ByVal PRODUCTO1 As String, _
                                       ByVal PRODUCTO2 As String, _
                                       ByVal PRODUCTO3 As String, _
                                       ByVal condiciones As String, _
                                       ByVal titulo As Byte, _
                                       ByVal tipo As Byte) As DataSet

        ' Clearing first removes rows left by an earlier report built on the same dataset, so
        ' repeated calls do not pile up rows.
        ds.Clear()
        sql = ""
        ' The *ORDEN columns left-pad each code with zeros to 5 characters (25 for the barcode) so
        ' text order follows numeric order: '42' becomes '00042'. FALTA and SOBRA split the gap to
        ' the maximum: maximum 100 with stock 70 gives FALTA 30 and SOBRA 0, while stock 120 gives
        ' FALTA 0 and SOBRA 20. COTIZACION is the sale factor of the product's currency on its
        ' latest rate date at or before @HASTAFECHA, or 0 if there is none. COMPRA is the
        ' product's latest purchase date in that branch as dd/mm/yyyy text, or empty.
        sql = " DECLARE @HASTAFECHA AS DATETIME " & _
              " SET @HASTAFECHA = CAST(@HASTAFECHATEXTO AS DATETIME) " & _
              " SELECT REPLICATE('0',5-LEN(RTRIM(S.NUMSUCURSAL)))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS SUCURSALORDEN, " & _
              " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
              " REPLICATE('0',5-LEN(RTRIM(F.NUMFAMILIA)))+LTRIM(RTRIM(F.NUMFAMILIA)) AS FAMILIAORDEN, " & _
              " RTRIM(F.NUMFAMILIA) AS NUMFAMILIA, RTRIM(F.DESFAMILIA) AS DESFAMILIA, " & _
              " REPLICATE('0',5-LEN(RTRIM(L.NUMLINEA)))+LTRIM(RTRIM(L.NUMLINEA)) AS LINEAORDEN, " & _
              " RTRIM(L.NUMLINEA) AS NUMLINEA, RTRIM(L.DESLINEA) AS DESLINEA, " & _
              " REPLICATE('0',5-LEN(RTRIM(R.NUMRUBRO)))+LTRIM(RTRIM(R.NUMRUBRO)) AS RUBROORDEN, " & _
              " RTRIM(R.NUMRUBRO) AS NUMRUBRO, RTRIM(R.DESRUBRO) AS DESRUBRO, " & _
              " REPLICATE('0',25-LEN(RTRIM(P.CODIGOBARRA)))+LTRIM(RTRIM(P.CODIGOBARRA)) AS CODIGOBARRAORDEN, " & _
              " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
              " PS.CANTIDAD AS ACTUAL, P.STOCKMINIMO AS MINIMO, P.STOCKMAXIMO AS MAXIMO, " & _
              " CASE " & _
              " WHEN (P.STOCKMAXIMO - PS.CANTIDAD) > 0 THEN (P.STOCKMAXIMO - PS.CANTIDAD) " & _
              " ELSE 0 END AS FALTA, " & _
              " CASE " & _
              " WHEN (P.STOCKMAXIMO - PS.CANTIDAD) < 0 THEN (PS.CANTIDAD - P.STOCKMAXIMO) " & _
              " ELSE 0 END AS SOBRA, " & _
              " P.CODMONEDA, P.ULTIMOCOSTO, " & _
              " /*COTIZACION*/ " & _
              " ISNULL((SELECT CT.FACTORVENTA FROM COTIZACION CT INNER JOIN MONEDA MO ON CT.CODMONEDA = MO.CODMONEDA " & _
              " WHERE CT.FECHAMOVIMIENTO = (SELECT MAX(COTI.FECHAMOVIMIENTO) AS MAXIMO " & _
              " FROM COTIZACION COTI INNER JOIN " & _
              " MONEDA MON ON COTI.CODMONEDA = MON.CODMONEDA " & _
              " WHERE MON.CODMONEDA = MO.CODMONEDA " & _
              " AND COTI.CODEMPRESA = @CODEMPRESA " & _
              " AND COTI.FECHAMOVIMIENTO <= @HASTAFECHA) " & _
              " AND MO.CODMONEDA = P.CODMONEDA " & _
              " AND CT.CODEMPRESA = " & empCodigo & "), 0) AS COTIZACION, " & _
              " /*COTIZACION*/ " & _
              " ISNULL((SELECT CONVERT(VARCHAR(10), MAX(C.FECHACOMPRA), 103) FROM COMPRAS C INNER JOIN COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA " & _
              " WHERE C.CODSUCURSAL = S.CODSUCURSAL " & _
              " AND CD.CODPRODUCTO = P.CODPRODUCTO),'') AS COMPRA " & _
              " FROM PRODUCTOSUCURSAL PS INNER JOIN SUCURSAL S ON S.CODSUCURSAL = PS.CODSUCURSAL " & _
              " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PS.CODPRODUCTO " & _
              " INNER JOIN FAMILIA F ON F.CODFAMILIA = P.CODFAMILIA " & _
              " INNER JOIN LINEA L ON L.CODLINEA = P.CODLINEA " & _
              " INNER JOIN RUBRO R ON R.CODRUBRO = P.CODRUBRO " & _
              " WHERE P.PRODUCTOACTIVO = 1 AND P.CODEMPRESA = " & empCodigo & " " & condiciones

        ' tipo 0 sorts by the raw trimmed codes, where '10' comes before '9'. Any other value
        ' sorts by the zero-padded columns, giving numeric order. A code longer than the pad width
        ' makes REPLICATE return NULL, and so its ORDEN value is NULL.
        If tipo = 0 Then
            sql += " ORDER BY NUMSUCURSAL, NUMFAMILIA, NUMLINEA, NUMRUBRO, CODIGOBARRA "
        Else
            sql += " ORDER BY SUCURSALORDEN, FAMILIAORDEN, LINEAORDEN, RUBROORDEN, CODIGOBARRAORDEN "
        End If

        Try

            ' ReadXml loads the report layout from direccion so the Detalle and Cabecera tables
            ' exist before rows are created. It runs inside the Try, so a missing or bad file ends
            ' in the catch below.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' A Nothing date is sent as empty text so the parameter is always supplied. The SQL
            ' then casts this text to DATETIME.
            cmd.Parameters.AddWithValue("@HASTAFECHATEXTO", If(HastaFecha, ""))
            ' @CODEMPRESA is read only by the inner MAX subquery of COTIZACION. The other company
            ' filters take empCodigo as literal text.
            cmd.Parameters.AddWithValue("@CODEMPRESA", empCodigo)
            dr = cmd.ExecuteReader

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
                row("Campo10") = dr("DESPRODUCTO")
                row("Campo11") = dr("COMPRA")
                row("Numero1") = dr("ACTUAL")
                row("Numero2") = dr("MINIMO")
                row("Numero3") = dr("MAXIMO")
                row("Numero4") = dr("FALTA")
                row("Numero5") = dr("SOBRA")

                ' When the product is priced in the report currency, the cost is copied unrounded
                ' and only the replenishment value is rounded. For example, FALTA 30 times cost
                ' 2.5 gives 75.
                If codMoneda = dr("CODMONEDA") Then
                    row("Numero6") = dr("ULTIMOCOSTO")
                    row("Numero7") = Math.Round((dr("FALTA") * dr("ULTIMOCOSTO")), canDecimales)
                Else
                    ' Otherwise both values pass through the product's rate and the report rate.
                    ' Cost 5 with COTIZACION 7000 and CotizacionMonedaInf "1" gives 35000. When no
                    ' rate was found, COTIZACION is 0, so both values become 0.
                    row("Numero6") = Math.Round(((dr("ULTIMOCOSTO") * dr("COTIZACION")) / CotizacionMonedaInf), canDecimales)
                    row("Numero7") = Math.Round((((dr("FALTA") * dr("ULTIMOCOSTO")) * dr("COTIZACION")) / CotizacionMonedaInf), canDecimales)
                End If

                ds.Tables("Detalle").Rows.Add(row)
            End While

            ' One header row per call holds the title flag, the company name and the filter
            ' descriptions that the report prints.
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            row("Campo1") = empDescripcion
            row("Campo2") = DesSuc1
            row("Campo3") = DesSuc2
            row("Campo4") = DesFami1
            row("Campo5") = DesFami2
            row("Campo6") = DesLin1
            row("Campo7") = DesLin2
            row("Campo8") = DesRub1
            row("Campo9") = DesRub2
            row("Campo10") = HastaFecha
            row("Campo11") = DesProd1
            row("Campo12") = DesProd2
            row("Campo13") = MonedaInforme
            row("Campo14") = PRODUCTO1
            row("Campo15") = PRODUCTO2
            row("Campo16") = PRODUCTO3
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            ' On any failure the error text is shown and the dataset is emptied, so the caller
            ' gets no partial report.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ' Runs whether or not the query failed, so the connection opened above is always
            ' handed back to Cerrar.
            ser.Cerrar(sqlc)
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' Lists the purchase responsibles of the current company into Detalle and adds one Cabecera
    ''' row with the company name. tipo 1 sorts by the zero-padded number, so '9' comes before '10'.
    ''' Any other value sorts by the trimmed code as text.
    ''' </summary>
    Public Function infResponsableCompra(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        sql = "SELECT REPLICATE('0',5-LEN(RTRIM(NUMRESPONSABLE)))+LTRIM(RTRIM(NUMRESPONSABLE)) AS NUMERO, RTRIM(NUMRESPONSABLE) AS CODIGO, RTRIM(DESRESPONSABLE) AS DESCRIPCION FROM RESPONSABLE WHERE CODEMPRESA = " & empCodigo & " ORDER BY  "
        If tipo = 1 Then
            sql += " NUMERO"
        Else
            sql += " CODIGO"
        End If

        Try
            ' The order matches the stock report: layout first, then connection and reader. Any
            ' failure empties the dataset, and the Finally closes the connection.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            End While

            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return ds
    End Function


End Class
