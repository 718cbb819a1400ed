Imports System.Data.SqlClient
Imports System

Partial Public Class Informes

#Region "INFORME DE ANTIGUEDAD DE STOCK"

    ''' <summary>
    ''' Builds one SQL text over every product that has a purchase under the branch and purchase
    ''' filters. The text gives each product its stock, cost, wholesale and retail price with their
    ''' currencies and rates, and its last sale and last purchase. The rows are then read, the money
    ''' columns are converted into the report currency, one Detalle row is written per product with
    ''' nonzero stock, and one Cabecera row follows. The three condition strings are pasted into the
    ''' SQL as they are, so each must be empty or begin with AND. condiciones_sucursal must refer to
    ''' alias S.
    ''' </summary>
    Public Function InfAntiguedadStock(ByVal desdeFecha As String, ByVal HastaFecha As String, ByVal DesdeSucursal As String, ByVal HastaSucursal As String, ByVal DesdeFamilia As String, ByVal HastaFamilia As String, ByVal DesdeLinea As String, ByVal HastaLinea As String, ByVal DesdeRubro As String, ByVal HastaRubro As String, ByVal DesdeProducto As String, ByVal HastaProducto As String, ByVal MonedaInforme As String, ByVal CotizacionMonedaInf As String, ByVal codMoneda As Long, ByVal canDecimales As Integer, ByVal DesSuc1 As String, ByVal DesSuc2 As String, ByVal DesFami1 As String, ByVal DesFami2 As String, ByVal DesLin1 As String, ByVal DesLin2 As String, ByVal DesRub1 As String, ByVal DesRub2 As String, ByVal DesProd1 As String, ByVal DesProd2 As String, ByVal PRODUCTO1 As String, ByVal PRODUCTO2 As String, ByVal PRODUCTO3 As String, ByVal condiciones As String, ByVal condiciones_sucursal As String, ByVal condiciones_compra As String, ByVal titulo As Byte, ByVal tipo As Byte, ByVal tipoPrecio As Byte) As DataSet
        ds.Clear()

        ' desdeFecha only reaches the header Campo10, since the query is bounded by HastaFecha
        ' alone.
        If desdeFecha.Trim.Length = 0 Then
            desdeFecha = "01/01/1900"
        End If

        ' A correlated subquery that gives the highest currency code among product P's wholesale
        ' prices, where the client type number is '1' or 'MAY'. It is embedded three times: once
        ' as a column and twice inside the wholesale rate lookup.
        Dim monedaMayorista As String = "(SELECT MAX(PR.CODMONEDA) FROM PRECIO PR, TIPOCLIENTE T, SUCURSAL S WHERE PR.CODSUCURSAL = S.CODSUCURSAL AND PR.CODTIPOCLIENTE = T.CODTIPOCLIENTE AND PR.CODPRODUCTO = P.CODPRODUCTO AND PR.CODEMPRESA =" & empCodigo & " AND (T.NUMTIPOCLIENTE = '1' OR UPPER(T.NUMTIPOCLIENTE) = UPPER('MAY'))" & condiciones_sucursal & " GROUP BY P.CODPRODUCTO)"
        ' The same subquery for retail prices, where the client type number is '2', 'MIN' or
        ' 'DET'.
        Dim monedaMinorista As String = "(SELECT MAX(PR.CODMONEDA) FROM PRECIO PR, TIPOCLIENTE T, SUCURSAL S WHERE PR.CODSUCURSAL = S.CODSUCURSAL AND PR.CODTIPOCLIENTE = T.CODTIPOCLIENTE AND PR.CODPRODUCTO = P.CODPRODUCTO AND PR.CODEMPRESA =" & empCodigo & " AND (T.NUMTIPOCLIENTE = '2' OR UPPER(T.NUMTIPOCLIENTE) = UPPER('MIN') OR UPPER(T.NUMTIPOCLIENTE) = UPPER('DET'))" & condiciones_sucursal & " GROUP BY P.CODPRODUCTO)"

        sql = ""
        ' Each rate takes FACTORVENTA on the latest movement date on or before @HastaFecha, or 0
        ' when there is none. The ORDEN columns left-pad codes with zeros so that text order
        ' matches numeric order, for example '7' becomes '00007' and sorts before '00012'. The
        ' last sale counts states 0 and 9, and its quantity is the largest line on the newest
        ' FECHAVENTA and FECGRA. Style 103 formats dates as dd/mm/yyyy, and '' is used when there
        ' is none.
        sql = "SELECT " & _
              "RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
              "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
              "ISNULL(P.COSTOPP,0) AS COSTOPP, " & _
              "P.CODMONEDA AS CODMONEDAPRODUCTO, " & _
              "ISNULL((SELECT C.FACTORVENTA FROM COTIZACION C WHERE C.FECHAMOVIMIENTO = (SELECT MAX(C.FECHAMOVIMIENTO) FROM COTIZACION C WHERE C.CODEMPRESA =" & empCodigo & "AND C.CODMONEDA = P.CODMONEDA AND C.FECHAMOVIMIENTO <= CAST(@HastaFecha AS DATETIME)) AND C.CODEMPRESA =" & empCodigo & "AND C.CODMONEDA = P.CODMONEDA), 0) AS ULTIMACOTIZACION, " & _
              "RTRIM(F.NUMFAMILIA) AS NUMFAMILIA, " & _
              "RTRIM(F.DESFAMILIA) AS DESFAMILIA, " & _
              " RTRIM(L.NUMLINEA) AS NUMLINEA, " & _
              "RTRIM(L.DESLINEA)AS DESLINEA, " & _
              "RTRIM(R.NUMRUBRO) AS NUMRUBRO, " & _
              "RTRIM(R.DESRUBRO) AS DESRUBRO, " & _
              "REPLICATE('0',5-LEN(F.NUMFAMILIA))+LTRIM(RTRIM(F.NUMFAMILIA)) AS NUMFAMILIAORDEN, " & _
              "REPLICATE('0',5-LEN(L.NUMLINEA))+LTRIM(RTRIM(L.NUMLINEA)) AS NUMLINEAORDEN, " & _
              "REPLICATE('0',5-LEN(R.NUMRUBRO))+LTRIM(RTRIM(R.NUMRUBRO)) AS NUMRUBROORDEN, " & _
              "REPLICATE('0',15-LEN(P.CODIGOBARRA))+LTRIM(RTRIM(P.CODIGOBARRA)) AS CODIGOBARRAORDEN, " & _
              "ISNULL((SELECT SUM(PS.CANTIDAD) FROM PRODUCTOSUCURSAL PS, SUCURSAL S WHERE PS.CODSUCURSAL = S.CODSUCURSAL AND P.CODPRODUCTO = PS.CODPRODUCTO " & condiciones_sucursal & ") ,0) AS STOCKACTUAL, " & _
              "P.COSTOPP AS COSTOPPRECALCULADO, " & _
              "ISNULL((SELECT MAX(PR.PRECIOVENTA) FROM PRECIO PR, TIPOCLIENTE T, SUCURSAL S WHERE PR.CODSUCURSAL = S.CODSUCURSAL AND PR.CODTIPOCLIENTE = T.CODTIPOCLIENTE AND PR.CODPRODUCTO = P.CODPRODUCTO AND PR.CODEMPRESA =" & empCodigo & " AND (T.NUMTIPOCLIENTE = '1' OR UPPER(T.NUMTIPOCLIENTE) = UPPER('MAY'))" & condiciones_sucursal & " GROUP BY P.CODPRODUCTO),0) AS PRECIOMAYORISTA, " & _
              "ISNULL(" & monedaMayorista & ",0) AS CODMONEDAMAYORISTA, " & _
              "ISNULL((SELECT MAX(PR.PRECIOVENTA) FROM PRECIO PR, TIPOCLIENTE T, SUCURSAL S WHERE PR.CODSUCURSAL = S.CODSUCURSAL AND PR.CODTIPOCLIENTE = T.CODTIPOCLIENTE AND PR.CODPRODUCTO = P.CODPRODUCTO AND PR.CODEMPRESA =" & empCodigo & " AND (T.NUMTIPOCLIENTE = '2' OR UPPER(T.NUMTIPOCLIENTE) = UPPER('MIN') OR UPPER(T.NUMTIPOCLIENTE) = UPPER('DET'))" & condiciones_sucursal & " GROUP BY P.CODPRODUCTO),0) AS PRECIOMINORISTA, " & _
              "ISNULL(" & monedaMinorista & ",0) AS CODMONEDAMINORISTA, " & _
              "ISNULL((SELECT C.FACTORVENTA FROM COTIZACION C WHERE C.FECHAMOVIMIENTO = (SELECT MAX(C.FECHAMOVIMIENTO) FROM COTIZACION C WHERE C.CODEMPRESA = @CODEMPRESA AND C.CODMONEDA = " & monedaMayorista & " AND C.FECHAMOVIMIENTO <= CAST(@HastaFecha AS DATETIME)) AND C.CODEMPRESA = @CODEMPRESA AND C.CODMONEDA = " & monedaMayorista & "), 0) AS COTIZACIONMAYORISTA, " & _
              "ISNULL((SELECT C.FACTORVENTA FROM COTIZACION C WHERE C.FECHAMOVIMIENTO = (SELECT MAX(C.FECHAMOVIMIENTO) FROM COTIZACION C WHERE C.CODEMPRESA = @CODEMPRESA AND C.CODMONEDA = " & monedaMinorista & " AND C.FECHAMOVIMIENTO <= CAST(@HastaFecha AS DATETIME)) AND C.CODEMPRESA = @CODEMPRESA AND C.CODMONEDA = " & monedaMinorista & "), 0) AS COTIZACIONMINORISTA, " & _
              "ISNULL(CONVERT(VARCHAR(10),(SELECT MAX(V.FECHAVENTA) FROM VENTASDETALLE VD, VENTAS V, PRODUCTOSUCURSAL PS, SUCURSAL S WHERE (V.ESTADO = 0 OR V.ESTADO = 9) AND V.CODEMPRESA =" & empCodigo & " AND V.CODVENTA = VD.CODVENTA AND P.CODPRODUCTO = VD.CODPRODUCTO AND P.CODPRODUCTO = PS.CODPRODUCTO AND S.CODSUCURSAL=PS.CODSUCURSAL AND PS.CODSUCURSAL = V.CODSUCURSAL " & condiciones_sucursal & "), 103), '')  AS FECHAULTIMAVENTA, " & _
              "ISNULL((SELECT MAX(VD.CANTIDADVENTA) FROM VENTASDETALLE VD, VENTAS V, PRODUCTOSUCURSAL PS, SUCURSAL S WHERE (V.ESTADO = 0 OR V.ESTADO = 9) AND V.CODEMPRESA =" & empCodigo & " AND V.CODVENTA = VD.CODVENTA AND P.CODPRODUCTO = VD.CODPRODUCTO AND P.CODPRODUCTO = PS.CODPRODUCTO AND S.CODSUCURSAL=PS.CODSUCURSAL AND PS.CODSUCURSAL = V.CODSUCURSAL AND V.FECHAVENTA = (SELECT MAX(V.FECHAVENTA) FROM VENTASDETALLE VD, VENTAS V, PRODUCTOSUCURSAL PS, SUCURSAL S WHERE (V.ESTADO = 0 OR V.ESTADO = 9) AND V.CODEMPRESA =" & empCodigo & " AND V.CODVENTA = VD.CODVENTA AND P.CODPRODUCTO = VD.CODPRODUCTO AND P.CODPRODUCTO = PS.CODPRODUCTO AND S.CODSUCURSAL=PS.CODSUCURSAL AND PS.CODSUCURSAL = V.CODSUCURSAL " & condiciones_sucursal & ")AND V.FECGRA = (SELECT MAX(V.FECGRA) FROM VENTASDETALLE VD, VENTAS V, PRODUCTOSUCURSAL PS, SUCURSAL S WHERE (V.ESTADO = 0 OR V.ESTADO = 9) AND V.CODEMPRESA =" & empCodigo & " AND V.CODVENTA = VD.CODVENTA AND P.CODPRODUCTO = VD.CODPRODUCTO AND P.CODPRODUCTO = PS.CODPRODUCTO AND S.CODSUCURSAL=PS.CODSUCURSAL AND PS.CODSUCURSAL = V.CODSUCURSAL " & condiciones_sucursal & ")" & condiciones_sucursal & ") , 0) AS CANTIDADULTIMAVENTA, " & _
              "ISNULL((SELECT MAX(CD.CANTIDADCOMPRA) FROM COMPRASDETALLE CD, COMPRAS C, PRODUCTOSUCURSAL PS, SUCURSAL S WHERE C.CODEMPRESA =" & empCodigo & " AND C.CODCOMPRA = CD.CODCOMPRA AND P.CODPRODUCTO = CD.CODPRODUCTO AND P.CODPRODUCTO = PS.CODPRODUCTO AND S.CODSUCURSAL=PS.CODSUCURSAL AND PS.CODSUCURSAL = C.CODSUCURSAL AND C.FECHACOMPRA = (SELECT MAX(C.FECHACOMPRA) FROM COMPRASDETALLE CD, COMPRAS C, PRODUCTOSUCURSAL PS, SUCURSAL S WHERE C.CODEMPRESA =" & empCodigo & " AND C.CODCOMPRA = CD.CODCOMPRA AND P.CODPRODUCTO = CD.CODPRODUCTO AND P.CODPRODUCTO = PS.CODPRODUCTO AND S.CODSUCURSAL=PS.CODSUCURSAL AND PS.CODSUCURSAL = C.CODSUCURSAL " & condiciones_compra & " " & condiciones_sucursal & ")AND C.FECGRA = (SELECT MAX(C.FECGRA) FROM COMPRASDETALLE CD, COMPRAS C, PRODUCTOSUCURSAL PS, SUCURSAL S WHERE C.CODEMPRESA =" & empCodigo & " AND C.CODCOMPRA = CD.CODCOMPRA AND P.CODPRODUCTO = CD.CODPRODUCTO AND P.CODPRODUCTO = PS.CODPRODUCTO AND S.CODSUCURSAL=PS.CODSUCURSAL AND PS.CODSUCURSAL = C.CODSUCURSAL " & condiciones_compra & " " & condiciones_sucursal & ")" & condiciones_sucursal & " " & condiciones_compra & ") , 0) AS CANTIDADULTIMACOMPRA, " & _
              "ISNULL(CONVERT(VARCHAR(10),(SELECT MAX(C.FECHACOMPRA) FROM COMPRASDETALLE CD, COMPRAS C, PRODUCTOSUCURSAL PS, SUCURSAL S WHERE C.CODEMPRESA =" & empCodigo & " AND C.CODCOMPRA = CD.CODCOMPRA AND P.CODPRODUCTO = CD.CODPRODUCTO AND P.CODPRODUCTO = PS.CODPRODUCTO AND S.CODSUCURSAL=PS.CODSUCURSAL AND PS.CODSUCURSAL = C.CODSUCURSAL " & condiciones_compra & " " & condiciones_sucursal & "),103) , '') AS FECHAULTIMACOMPRA " & _
              "FROM PRODUCTOS P, FAMILIA F, LINEA L, RUBRO R " & _
              " WHERE P.CODEMPRESA =" & empCodigo & " AND P.CODFAMILIA = F.CODFAMILIA And P.CODLINEA = L.CODLINEA And P.CODRUBRO = R.CODRUBRO " & _
              "AND (P.CODPRODUCTO IN(SELECT CD.CODPRODUCTO FROM COMPRASDETALLE CD, COMPRAS C, SUCURSAL S WHERE C.CODCOMPRA = CD.CODCOMPRA AND C.CODSUCURSAL = S.CODSUCURSAL AND C.CODEMPRESA = " & empCodigo & " " & condiciones_sucursal & " " & condiciones_compra & ")) " & condiciones & " "

        ' With tipo 0, numbers sort as raw text, so '10' comes before '9'. Any other value uses
        ' the padded columns. The barcode sorts raw in both cases.
        If tipo = 0 Then
            sql = sql & " ORDER BY NUMFAMILIA, NUMLINEA, NUMRUBRO, CODIGOBARRA "
        Else
            sql = sql & " ORDER BY NUMFAMILIAORDEN, NUMLINEAORDEN, NUMRUBROORDEN, CODIGOBARRA "
        End If

        Try
            ' Reading the XML at direccion is what creates the Cabecera and Detalle tables the
            ' loop adds rows to.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' The value is cast to DATETIME on the server, so its text must follow the server's
            ' date format. An empty string casts to 1900-01-01, which leaves every rate at 0.
            cmd.Parameters.AddWithValue("@HastaFecha", If(HastaFecha, ""))
            ' Only the wholesale and retail rate subqueries use this parameter. The rest of the
            ' text embeds empCodigo directly.
            cmd.Parameters.AddWithValue("@CODEMPRESA", empCodigo)
            dr = cmd.ExecuteReader

            While dr.Read
                ' Products whose summed stock is zero are skipped, while negative stock is kept.
                If dr.Item("STOCKACTUAL") <> 0 Then
                    row = ds.Tables("Detalle").NewRow
                    row.Item("Campo1") = dr.Item("NUMFAMILIA")
                    row.Item("Campo4") = dr.Item("DESFAMILIA")
                    row.Item("Campo2") = dr.Item("NUMLINEA")
                    row.Item("Campo5") = dr.Item("DESLINEA")
                    row.Item("Campo3") = dr.Item("NUMRUBRO")
                    row.Item("Campo6") = dr.Item("DESRUBRO")
                    row.Item("Campo7") = dr.Item("CODIGOBARRA")
                    row.Item("Campo8") = dr.Item("DESPRODUCTO")
                    row.Item("Numero1") = dr.Item("STOCKACTUAL")
                    If dr.Item("CODMONEDAPRODUCTO") = codMoneda Then
                        row.Item("Numero2") = dr.Item("COSTOPP")
                    Else
                        ' A cost in another currency is converted through its latest rate and the
                        ' report rate. For example, 10 × 7000 / 1 = 70000, rounded to
                        ' canDecimales. A missing rate gives 0, and a report rate of "0" or
                        ' non-numeric text throws and empties the result.
                        row.Item("Numero2") = Math.Round(((dr.Item("COSTOPP") * dr.Item("ULTIMACOTIZACION")) / CotizacionMonedaInf), canDecimales)
                    End If

                    ' A tipoPrecio of 0 picks the retail price and any other value picks the
                    ' wholesale price, which matches the label set in Campo17 below.
                    If tipoPrecio = 0 Then
                        If dr.Item("CODMONEDAMINORISTA") = codMoneda Then
                            row.Item("Numero3") = dr.Item("PRECIOMINORISTA")
                        Else
                            row.Item("Numero3") = Math.Round(((dr.Item("PRECIOMINORISTA") * dr.Item("COTIZACIONMINORISTA")) / CotizacionMonedaInf), canDecimales)
                        End If
                    Else
                        If dr.Item("CODMONEDAMAYORISTA") = codMoneda Then
                            row.Item("Numero3") = dr.Item("PRECIOMAYORISTA")
                        Else
                            row.Item("Numero3") = Math.Round(((dr.Item("PRECIOMAYORISTA") * dr.Item("COTIZACIONMAYORISTA")) / CotizacionMonedaInf), canDecimales)
                        End If
                    End If

                    row.Item("Numero4") = dr.Item("CANTIDADULTIMAVENTA")
                    row.Item("Campo9") = dr.Item("FECHAULTIMAVENTA")
                    row.Item("Numero5") = dr.Item("CANTIDADULTIMACOMPRA")
                    row.Item("Campo10") = dr.Item("FECHAULTIMACOMPRA")
                    ' The stock value uses the already converted cost and is not rounded. For
                    ' example, 3 × 70000 = 210000.
                    row.Item("Numero6") = CDec(dr.Item("STOCKACTUAL")) * CDec(row.Item("Numero2"))
                    ds.Tables("Detalle").Rows.Add(row)
                End If
            End While

            ' The single header row is added only after all detail rows have been read.
            row = ds.Tables("Cabecera").NewRow
            row.Item("Numero1") = titulo
            row.Item("Campo1") = empDescripcion
            row.Item("Campo2") = DesSuc1
            row.Item("Campo3") = DesSuc2
            row.Item("Campo4") = DesFami1
            row.Item("Campo5") = DesFami2
            row.Item("Campo6") = DesLin1
            row.Item("Campo7") = DesLin2
            row.Item("Campo8") = DesRub1
            row.Item("Campo9") = DesRub2
            row.Item("Campo10") = desdeFecha
            row.Item("Campo18") = HastaFecha
            row.Item("Campo11") = DesProd1
            row.Item("Campo12") = DesProd2
            row.Item("Campo13") = MonedaInforme
            row.Item("Campo14") = PRODUCTO1
            row.Item("Campo15") = PRODUCTO2
            row.Item("Campo16") = PRODUCTO3
            If tipoPrecio = 0 Then
                row.Item("Campo17") = "DETALLE"
            Else
                row.Item("Campo17") = "MAYORISTA"
            End If
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            ' Any failure shows the full exception and clears every table, so the caller receives
            ' an empty DataSet, not Nothing.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

#End Region

#Region "INFORME DE CIUDAD"

    ''' <summary>
    ''' Lists the company's cities with their department, one Detalle row each, plus a header
    ''' holding the company description.
    ''' </summary>
    Public Function infCiudad(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        ' A code longer than five characters makes REPLICATE's count negative, which SQL Server
        ' answers with NULL, so NUMERO or DEPARTAMENTO is NULL for that row.
        sql = "SELECT " & _
              "REPLICATE('0',5-LEN(RTRIM(C.NUMCIUDAD)))+LTRIM(RTRIM(C.NUMCIUDAD)) AS NUMERO, " & _
              "RTRIM(C.NUMCIUDAD) AS CODIGO, " & _
              "RTRIM(C.DESCIUDAD) AS DESCRIPCION, " & _
              "REPLICATE('0',5-LEN(RTRIM(D.NUMDEPARTAMENTO)))+LTRIM(RTRIM(D.NUMDEPARTAMENTO)) AS DEPARTAMENTO, " & _
              "RTRIM(D.NUMDEPARTAMENTO) AS CODIGODEPARTAMENTO, " & _
              "RTRIM(D.DESDEPARTAMENTO) AS DESDEPARTAMENTO " & _
            "FROM CIUDAD C INNER JOIN DEPARTAMENTO D ON C.CODDEPARTAMENTO = D.CODDEPARTAMENTO " & _
            "WHERE D.CODEMPRESA = " & empCodigo & " " & _
            "ORDER BY "

        ' A tipo of 1 orders by the padded numbers, and any other value orders by the raw text
        ' codes.
        If tipo = 1 Then
            sql = sql & " DEPARTAMENTO, NUMERO"
        Else
            sql = sql & " CODIGODEPARTAMENTO, CODIGO"
        End If

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr.Item("CODIGO")
                row.Item("Campo3") = dr.Item("DESDEPARTAMENTO")
                row.Item("Campo2") = dr.Item("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            End While

            row = ds.Tables("Cabecera").NewRow
            row.Item("Campo1") = empDescripcion
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

#End Region

#Region "INFORME DE COBRADORES"

    ''' <summary>
    ''' Lists the company's collectors with the name of their linked user, or '' when the LEFT JOIN
    ''' finds none.
    ''' </summary>
    Public Function infCobrador(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        sql = " SELECT " & _
            "REPLICATE('0',5-LEN(RTRIM(C.NUMCOBRADOR)))+LTRIM(RTRIM(NUMCOBRADOR)) AS NUMERO, " & _
            " RTRIM(C.NUMCOBRADOR) AS CODIGO, " & _
            "RTRIM(C.DESCOBRADOR) AS DESCRIPCION, " & _
            " ISNULL(RTRIM(U.DESUSUARIO), '') AS DESUSUARIO " & _
            " FROM COBRADOR C " & _
            " LEFT OUTER JOIN USUARIO U ON  C.USUARIO = U.CODUSUARIO " & _
            " WHERE C.CODEMPRESA = " & empCodigo & " " & _
            " ORDER BY "

        ' A tipo of 1 orders by the padded number, and any other value orders by the raw code.
        If tipo = 1 Then
            sql = sql & " NUMERO"
        Else
            sql = sql & " CODIGO"
        End If

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr.Item("CODIGO")
                row.Item("Campo2") = dr.Item("DESCRIPCION")
                row.Item("Campo3") = dr.Item("DESUSUARIO")
                ds.Tables("Detalle").Rows.Add(row)
            End While

            row = ds.Tables("Cabecera").NewRow
            row.Item("Campo1") = empDescripcion
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

#End Region

#Region "INFORME DE COLOR"

    ''' <summary>
    ''' Lists the company's colors, always ordered by NUMCOLOR cast to a number. If any code is not
    ''' numeric, the cast fails, the message is shown and an empty DataSet is returned.
    ''' </summary>
    Public Function infColor(ByVal tipo As Byte, Optional ByVal titulo As String = "") As DataSet
        ds.Clear()
        sql = ""
        sql = " SELECT " & vbCrLf & _
              " REPLICATE('0',5-LEN(RTRIM(NUMCOLOR)))+LTRIM(RTRIM(NUMCOLOR)) AS NUMERO, " & vbCrLf & _
              " RTRIM(NUMCOLOR) AS CODIGO, RTRIM(DESCOLOR) AS DESCRIPCION " & vbCrLf & _
              " FROM COLOR " & vbCrLf & _
              " WHERE CODEMPRESA = " & empCodigo & " " & vbCrLf & _
              " ORDER BY CAST(NUMCOLOR AS NUMERIC) "

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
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
            ' The header title is the plural formed by appending "s", so "Talle" gives "Listado de
            ' Talles", and the default empty titulo gives "Listado de s".
            row.Item("Campo2") = "Listado de " + titulo + "s"
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

#End Region


#Region "INFORME DE CONCEPTO"

    ''' <summary>
    ''' Lists the company's concepts ordered by their numeric code. Unlike the other lists, CODIGO
    ''' and DESCRIPCION are not trimmed, so trailing spaces reach the report.
    ''' </summary>
    Public Function infConcepto(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        sql = " SELECT " & vbCrLf & _
              " REPLICATE('0',5-LEN(RTRIM(NUMCONCEPTO)))+LTRIM(RTRIM(NUMCONCEPTO)) AS NUMERO, " & vbCrLf & _
              " NUMCONCEPTO AS CODIGO, DESCONCEPTO AS DESCRIPCION " & vbCrLf & _
              " FROM CONCEPTO " & vbCrLf & _
              " WHERE CODEMPRESA = " & empCodigo & " " & vbCrLf & _
              " ORDER BY CAST(NUMCONCEPTO AS NUMERIC) "

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr.Item("CODIGO")
                row.Item("Campo2") = dr.Item("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            End While

            row = ds.Tables("Cabecera").NewRow
            ' The header carries only the company description.
            row.Item("Campo1") = empDescripcion
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

#End Region

End Class
