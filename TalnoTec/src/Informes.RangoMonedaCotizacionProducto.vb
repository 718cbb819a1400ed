Imports System.Data.SqlClient
Imports BD.ABD
Imports Ticket.Ticket
Imports TxtMoneda.TxtMoneda
Imports Funcion.Funcion

Partial Public Class Informes

#Region "COTIZACIONES POR RANGOS"

    ''' <summary>
    ''' Lists the cotizaciones of empCodigo, one Detalle row each, followed by a single Cabecera row
    ''' with the company name and the four range values. Those range values are only displayed;
    ''' which rows appear depends solely on condicion. All state lives in the class's shared ds,
    ''' sql, cmd, dr, row and sqlc fields, and the returned DataSet is ds itself, not a copy.
    ''' </summary>
    Public Function InfRangoMonedaCotizacion(ByVal desdeMoneda As String, _
            ByVal hastaMoneda As String, ByVal desdeFecha As String, ByVal hastaFecha As String, ByVal condicion As String) As DataSet

        ' Empties every table of the shared ds so rows from an earlier report do not mix in; the
        ' schema is kept.
        ds.Clear()

        ' condicion is pasted between the join's ON clause and ORDER BY with no space before
        ' ORDER, so it must be empty or begin with WHERE or AND and end in a space. The company
        ' test is in the ON clause through empCodigo.
        sql = ""
        ' NUMERO zero-pads the moneda number to five characters so text order matches numeric
        ' order: '7' becomes '00007' and sorts before '00012'. A number longer than five makes
        ' REPLICATE's count negative, and REPLICATE then yields NULL. Sorting by the raw
        ' FECHAMOVIMIENTO rather than FECHA, which is style 103 dd/mm/yyyy text, keeps the dates
        ' in time order.
        sql = "SELECT REPLICATE('0',5-LEN(RTRIM(M.NUMMONEDA)))+LTRIM(RTRIM(M.NUMMONEDA)) AS NUMERO, " & _
                    "RTRIM(M.NUMMONEDA)AS CODIGO, " & _
                    "RTRIM(M.DESMONEDA) AS DESCRIPCION, " & _
                    "C.FACTORCOBRO AS COMPRA, " & _
                    "C.FACTORVENTA AS VENTA, " & _
                    "CONVERT(VARCHAR (10), C.FECHAMOVIMIENTO, 103) AS FECHA " & _
                    "FROM MONEDA M INNER JOIN COTIZACION C ON C.CODMONEDA = M.CODMONEDA AND C.CODEMPRESA = " & empCodigo & " " & _
                    condicion & _
                    "ORDER BY NUMERO, C.FECHAMOVIMIENTO"

        Try
            ' Detalle and Cabecera must exist after loading direccion; a missing table makes
            ' Tables(...) return Nothing, NewRow throws, and the Catch returns an empty ds.
            ds.ReadXml(direccion)
            ' ExecuteReader needs sqlc open, so ser.Abrir comes first; Finally passes sqlc to
            ' ser.Cerrar on every path.
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            ' Campo1 to Campo3 take code, description and date text; Numero1 takes FACTORCOBRO and
            ' Numero2 takes FACTORVENTA. If nothing matches, Detalle stays empty but the Cabecera
            ' row is still added.
            Do While dr.Read()
                row = ds.Tables("Detalle").NewRow

                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                row("Campo3") = dr("FECHA")
                row("Numero1") = dr("COMPRA")
                row("Numero2") = dr("VENTA")

                ds.Tables("Detalle").Rows.Add(row)
            Loop

            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion
            row("Campo2") = desdeMoneda
            row("Campo3") = hastaMoneda
            row("Campo4") = desdeFecha
            row("Campo5") = hastaFecha

            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' On any error the full exception text is shown and every table is cleared, so the
            ' caller gets an empty DataSet rather than partial rows.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return ds
    End Function

#End Region

#Region "INTERVALO DE PRODUCTOS"
    ''' <summary>
    ''' Lists the products of empCodigo. Only condiciones filters the rows and orden extends the
    ''' sort; every other String argument, and titulo in Numero1, is copied into the Cabecera row
    ''' for display. tipo chooses between padded and raw sort keys.
    ''' </summary>
    Public Function infRangoProducto(ByVal desdeproducto As String, ByVal hastaproducto As String, _
                                     ByVal familia As String, _
                                     ByVal desdefamilia As String, ByVal hastafamilia As String, _
                                     ByVal linea As String, _
                                     ByVal desdelinea As String, ByVal hastalinea As String, _
                                     ByVal rubro As String, _
                                     ByVal desderubro As String, ByVal hastarubro As String, _
                                     ByVal color As String, ByVal desdecolor As String, ByVal hastacolor As String, _
                                     ByVal talle As String, ByVal desdetalle As String, ByVal hastatalle As String, _
                                     ByVal desdeiva As String, ByVal hastaiva As String, _
                                     ByVal desdemoneda As String, ByVal hastamoneda As String, _
                                     ByVal desdeestado As String, ByVal hastaestado As String, _
                                     ByVal desdedescuento As String, ByVal hastadescuento As String, _
                                     ByVal desdefechaingreso As String, ByVal hastafechaingreso As String, _
                                     ByVal titulo As Byte, ByVal condiciones As String, _
                                     ByVal orden As String, ByVal tipo As Byte) As DataSet

        ds.Clear()
        sql = ""
        sql = " SELECT REPLICATE('0',25-LEN(RTRIM(P.CODIGOBARRA)))+LTRIM(RTRIM(P.CODIGOBARRA)) AS ORDENCODIGO, " & _
                        " REPLICATE('0',5-LEN(RTRIM(F.NUMFAMILIA)))+LTRIM(RTRIM(F.NUMFAMILIA)) AS ORDENFAMILIA, " & _
                        " REPLICATE('0',5-LEN(RTRIM(L.NUMLINEA)))+LTRIM(RTRIM(L.NUMLINEA)) AS ORDENLINEA, " & _
                        " REPLICATE('0',5-LEN(RTRIM(R.NUMRUBRO)))+LTRIM(RTRIM(R.NUMRUBRO)) AS ORDENRUBRO, " & _
                        " REPLICATE('0',5-LEN(RTRIM(C.NUMCOLOR)))+LTRIM(RTRIM(C.NUMCOLOR)) AS ORDENCOLOR, " & _
                        " REPLICATE('0',5-LEN(RTRIM(T.NUMTALLE)))+LTRIM(RTRIM(T.NUMTALLE)) AS ORDENTALLE, " & _
                        " REPLICATE('0',5-LEN(RTRIM(E.NUMESTADOPRODUCTO)))+LTRIM(RTRIM(E.NUMESTADOPRODUCTO)) AS ORDENESTADO, " & _
                        " /*REPLICATE('0',5-LEN(RTRIM(D.NUMDESCUENTO)))+LTRIM(RTRIM(D.NUMDESCUENTO)) AS ORDENDESCUENTO,*/ " & _
                        " REPLICATE('0',30-LEN(RTRIM(D.NUMPROVEEDOR)))+LTRIM(RTRIM(D.NUMPROVEEDOR)) AS ORDENPROVEEDOR, " & _
                        " REPLICATE('0',5-LEN(RTRIM(I.NUMIVA)))+LTRIM(RTRIM(I.NUMIVA)) AS ORDENIVA, " & _
                        " REPLICATE('0',5-LEN(RTRIM(M.NUMMONEDA)))+LTRIM(RTRIM(M.NUMMONEDA)) AS ORDENMONEDA, " & _
                        " CONVERT(DATETIME, P.FECHAINGRESO) AS ORDENFECHAINGRESO, " & _
                        " RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
                        " RTRIM(F.NUMFAMILIA) AS NUMFAMILIA, ISNULL(RTRIM(F.DESFAMILIA), '') AS DESFAMILIA, " & _
                        " RTRIM(L.NUMLINEA) AS NUMLINEA, ISNULL(RTRIM(L.DESLINEA), '') AS DESLINEA, " & _
                        " RTRIM(R.NUMRUBRO) AS NUMRUBRO, ISNULL(RTRIM(R.DESRUBRO),'') AS DESRUBRO, " & _
                        " RTRIM(C.NUMCOLOR) AS NUMCOLOR, RTRIM(T.NUMTALLE) AS NUMTALLE, RTRIM(I.NUMIVA) AS NUMIVA, " & _
                        " ISNULL(RTRIM(C.DESCOLOR),'') AS COLOR, ISNULL(RTRIM(T.DESTALLE), '') AS TALLE, " & _
                        " ISNULL(I.PORCENTAJEIVA, 0) AS IVA, " & _
                        " RTRIM(M.NUMMONEDA) AS MONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
                        " CASE P.PRODUCTOACTIVO WHEN 1 THEN 'Si' ELSE 'No' END AS ACTIVO, " & _
                        " RTRIM(E.NUMESTADOPRODUCTO) AS NUMESTADO , RTRIM(E.DESESTADOPRODUCTO) AS DESESTADO, " & _
                        " /*ISNULL(D.PORCENTAJEDESCUENTO, 0) AS DESCUENTO, RTRIM(D.NUMDESCUENTO) AS NUMDESCUENTO,*/ " & _
                        " (RTRIM(D.APELLIDO) + ' ' + RTRIM(D.NOMBRE)) AS NOMBREPROVEEDOR, RTRIM(D.NUMPROVEEDOR) AS NUMPROVEEDOR, " & _
                        " CONVERT(VARCHAR(10), P.FECHAINGRESO, 103) AS FECHAINGRESO, " & _
                        " RTRIM(P.CODIGOORIGINAL) AS ORIGINAL, " & _
                        " LTRIM(RTRIM(PRO.APELLIDO)+' '+RTRIM(PRO.NOMBRE)) AS PROVEEDOR " & _
                        " FROM PRODUCTOS P INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
                        " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " & _
                        " INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " & _
                        " INNER JOIN PROVEEDOR PRO ON P.CODPROVEEDOR = PRO.CODPROVEEDOR " & _
                        " INNER JOIN MONEDA M ON P.CODMONEDA = M.CODMONEDA " & _
                        " INNER JOIN IVA I ON P.CODIVA = I.CODIVA " & _
                        " LEFT OUTER JOIN COLOR C ON P.NUMCOLOR = C.NUMCOLOR AND P.COL_CODEMPRESA = C.CODEMPRESA " & _
                        " LEFT OUTER JOIN TALLE T ON P.NUMTALLE = T.NUMTALLE AND P.TAL_CODEMPRESA = T.CODEMPRESA " & _
                        " /*LEFT OUTER JOIN DESCUENTOPRODUCTO D ON  P.CODDESCUENTO = D.CODDESCUENTO*/ " & _
                        " LEFT OUTER JOIN PROVEEDOR D ON  P.CODPROVEEDOR = D.CODPROVEEDOR " & _
                        " LEFT OUTER JOIN ESTADOPRODUCTO E ON P.CODESTADOPRODUCTO = E.CODESTADOPRODUCTO " & _
                        " WHERE P.CODEMPRESA =  " & empCodigo & "  " & condiciones & "  ORDER BY  "

        ' tipo 1 sorts by the zero-padded ORDEN* keys, so familia '2' comes before '10'; any other
        ' value sorts by the raw NUM* text, where '10' comes before '2'. orden follows the third
        ' key, so a non-empty value must start with a comma or a direction. condiciones follows
        ' the company test in WHERE, so it must be empty or start with AND.
        If tipo = 1 Then
            sql = sql + " ORDENFAMILIA, ORDENLINEA, ORDENRUBRO " & orden & " "
        Else
            sql = sql + " NUMFAMILIA, NUMLINEA, NUMRUBRO " & orden & " "
        End If

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            Do While dr.Read()
                row = ds.Tables("Detalle").NewRow

                ' ISNULL turns missing familia, linea, rubro, color and talle descriptions into
                ' '', but DESESTADO comes from an optional join and is not wrapped, so a product
                ' with no estado puts DBNull in Campo9.
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                row("Campo3") = dr("NUMFAMILIA")
                row("Campo4") = dr("DESFAMILIA")
                row("Campo5") = dr("NUMLINEA")
                row("Campo6") = dr("DESLINEA")
                row("Campo7") = dr("NUMRUBRO")
                row("Campo8") = dr("DESRUBRO")
                row("Campo9") = dr("DESESTADO")
                row("Campo10") = dr("ORIGINAL")
                row("Campo11") = dr("FECHAINGRESO")
                row("Campo12") = dr("PROVEEDOR")
                row("Campo13") = dr("DESMONEDA")
                row("Campo14") = dr("COLOR")
                row("Campo15") = dr("TALLE")
                row("Campo16") = dr("ACTIVO")
                row("Numero2") = dr("IVA")

                ds.Tables("Detalle").Rows.Add(row)
            Loop

            ' Cabecera puts familia, linea and rubro in Campo2 to Campo4. The desde/hasta pairs go
            ' in Campo5 to Campo26 in the order producto, familia, linea, rubro, color, talle,
            ' iva, moneda, estado, descuento, fecha. color and talle go again in Campo27 and
            ' Campo28.
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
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
            row("Campo13") = desdecolor
            row("Campo14") = hastacolor
            row("Campo15") = desdetalle
            row("Campo16") = hastatalle
            row("Campo17") = desdeiva
            row("Campo18") = hastaiva
            row("Campo19") = desdemoneda
            row("Campo20") = hastamoneda
            row("Campo21") = desdeestado
            row("Campo22") = hastaestado
            row("Campo23") = desdedescuento
            row("Campo24") = hastadescuento
            row("Campo25") = desdefechaingreso
            row("Campo26") = hastafechaingreso
            row("Campo27") = color
            row("Campo28") = talle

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
