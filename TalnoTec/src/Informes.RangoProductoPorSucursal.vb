Imports System.Data.SqlClient
Imports System.Windows.Forms
Partial Public Class Informes

    ''' <summary>
    ''' Builds a costed stock listing: one Detalle row per active product of empCodigo and per
    ''' sucursal where it has a PRODUCTOSUCURSAL row, with quantity, unit cost and total in the
    ''' report currency monedainforme. cortefamilia, cortelinea and corterubro (0 or 1) decide both
    ''' which grouping keys follow the sucursal in ORDER BY and which of Detalle Campo3 to Campo8
    ''' are filled. tipocosto 1 reports the average cost COSTOPP; any other value reports
    ''' ULTIMOCOSTO. cotizacion is a string turned into a number at run time when dividing, so a
    ''' non-numeric value throws and the report comes back empty.
    ''' </summary>
    Public Function infRangoProductoPorSucursal(ByVal desdesucursal As String, ByVal hastasucursal As String, ByVal desdeproducto As String, ByVal hastaproducto As String,
                                     ByVal familia As String, ByVal desdefamilia As String, ByVal hastafamilia As String, ByVal linea As String, ByVal desdelinea As String,
                                     ByVal hastalinea As String, ByVal rubro As String, ByVal desderubro As String, ByVal hastarubro As String, ByVal desdefechaingreso As String,
                                     ByVal hastafechaingreso As String, ByVal monedainforme As Int64, ByVal monedadescripcion As String, ByVal cotizacion As String,
                                     ByVal canDecimales As Integer, ByVal tipocosto As Byte, ByVal titulo As Byte, ByVal condiciones As String, ByVal orden As String, ByVal tipo As Byte, cortefamilia As Byte, cortelinea As Byte, corterubro As Byte) As DataSet

        ds.Clear()
        ' Only products with PRODUCTOACTIVO = 1 are listed. The inner joins with PRODUCTOSUCURSAL
        ' and SUCURSAL drop products with no sucursal row and repeat a product once per sucursal.
        ' condiciones follows the company test, so it must be empty or begin with AND.
        sql = ""

        ' Each *INFORME column multiplies a cost by the FACTORVENTA of the latest cotización of
        ' the product's own currency, found by MAX(FECHAMOVIMIENTO) over all companies' rows. A
        ' currency with no cotización makes the subquery NULL, so those columns come back DBNull.
        ' Two cotizaciones on that latest date make the scalar subquery raise an error, and the
        ' whole report returns empty. COSTOPP is wrapped in ISNULL(…,0) in the totals and
        ' converted columns but not in COSTOPROMEDIO, so Numero2 can be DBNull while Numero3 is 0.
        sql = " SELECT REPLICATE('0',25-LEN(RTRIM(P.CODIGOBARRA)))+LTRIM(RTRIM(P.CODIGOBARRA)) AS ORDENCODIGO, " &
            " REPLICATE('0',5-LEN(RTRIM(F.NUMFAMILIA)))+LTRIM(RTRIM(F.NUMFAMILIA)) AS ORDENFAMILIA, " &
            " REPLICATE('0',5-LEN(RTRIM(L.NUMLINEA)))+LTRIM(RTRIM(L.NUMLINEA)) AS ORDENLINEA, " &
            " REPLICATE('0',5-LEN(RTRIM(R.NUMRUBRO)))+LTRIM(RTRIM(R.NUMRUBRO)) AS ORDENRUBRO, " &
            " REPLICATE('0',5-LEN(RTRIM(S.NUMSUCURSAL)))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS ORDENSUCURSAL, " &
            " CONVERT(DATETIME, P.FECHAINGRESO) AS ORDENFECHAINGRESO, " &
            " RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " &
            " RTRIM(F.NUMFAMILIA) AS NUMFAMILIA, ISNULL(RTRIM(F.DESFAMILIA), '') AS DESFAMILIA, " &
            " RTRIM(L.NUMLINEA) AS NUMLINEA, ISNULL(RTRIM(L.DESLINEA), '') AS DESLINEA, " &
            " RTRIM(R.NUMRUBRO) AS NUMRUBRO, ISNULL(RTRIM(R.DESRUBRO),'') AS DESRUBRO, " &
            " CONVERT(VARCHAR(10), P.FECHAINGRESO, 103) AS FECHAINGRESO, " &
            " RTRIM(P.CODIGOORIGINAL) AS ORIGINAL, " &
            " RTRIM(E.NUMESTADOPRODUCTO) AS NUMESTADO, " &
            " RTRIM(E.DESESTADOPRODUCTO) AS DESESTADO, " &
            " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " &
            " PS.CANTIDAD AS CANTIDAD, P.CODMONEDA AS CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, " &
            " RTRIM(M.DESMONEDA) AS MONEDA, P.ULTIMOCOSTO AS ULTIMOCOSTO, " &
            " (P.ULTIMOCOSTO * PS.CANTIDAD) AS TOTALULTIMOCOSTO, " &
            " P.ULTIMOCOSTO * (SELECT ISNULL(FACTORVENTA,0) FROM COTIZACION WHERE CODMONEDA =   P.CODMONEDA  " &
            " AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO) FROM COTIZACION WHERE CODMONEDA =   P.CODMONEDA  )) AS ULTIMOCOSTOINFORME, " &
            " (P.ULTIMOCOSTO * PS.CANTIDAD) * (SELECT ISNULL(FACTORVENTA,0) FROM COTIZACION WHERE CODMONEDA =   P.CODMONEDA " &
            " AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO) FROM COTIZACION WHERE CODMONEDA = P.CODMONEDA )) AS TOTALULTIMOCOSTOINFORME, " &
            " P.COSTOPP AS COSTOPROMEDIO, " &
            " (ISNULL(P.COSTOPP,0) * PS.CANTIDAD) AS TOTALCOSTOPROMEDIO, " &
            " ISNULL(P.COSTOPP,0) * (SELECT ISNULL(FACTORVENTA,0) FROM COTIZACION WHERE CODMONEDA = " &
            " P.CODMONEDA  AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO) FROM COTIZACION WHERE CODMONEDA = " &
            " P.CODMONEDA )) AS COSTOPROMEDIOINFORME, " &
            " (ISNULL(P.COSTOPP,0) * PS.CANTIDAD) * (SELECT ISNULL(FACTORVENTA,0) FROM COTIZACION WHERE CODMONEDA =   P.CODMONEDA " &
            " AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO) FROM COTIZACION WHERE CODMONEDA = " &
            " P.CODMONEDA )) AS TOTALCOSTOPROMEDIOINFORME " &
            " FROM PRODUCTOS P " &
            " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " &
            " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " &
            " INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " &
            " INNER JOIN MONEDA M ON P.CODMONEDA = M.CODMONEDA " &
            " INNER JOIN PRODUCTOSUCURSAL PS ON P.CODPRODUCTO = PS.CODPRODUCTO " &
            " INNER JOIN SUCURSAL S ON PS.CODSUCURSAL = S.CODSUCURSAL " &
            " LEFT OUTER JOIN ESTADOPRODUCTO E ON P.CODESTADOPRODUCTO = E.CODESTADOPRODUCTO " &
            " WHERE P.PRODUCTOACTIVO = 1 AND P.CODEMPRESA = " & empCodigo & " " & condiciones & "  ORDER BY "

        ' The three corte flags choose one of eight key lists, each led by the sucursal. For
        ' example, cortefamilia 1, cortelinea 0 and corterubro 1 with tipo 1 give ORDER BY
        ' ORDENSUCURSAL, ORDENFAMILIA, ORDENRUBRO followed by orden. tipo 1 uses the zero-padded
        ' ORDEN* keys and any other tipo the raw NUM* text. A flag other than 0 or 1 matches no
        ' branch, the statement ends in a bare ORDER BY, the server rejects it, and the Catch
        ' returns an empty ds.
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

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader()
            While dr.Read
                row = ds.Tables("Detalle").NewRow()
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                ' The same flag combination that set the sort fills Campo3 to Campo8: a level that
                ' is switched off gets '' in both its number and description columns, so each row
                ' carries only the levels it is sorted by. With out-of-range flags this block is
                ' never reached, because the query has already failed.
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
                ' These fields are set whatever the flags: sucursal number and name, entry date
                ' text, currency number and the PRODUCTOSUCURSAL quantity.
                row("Campo9") = dr("NUMSUCURSAL")
                row("Campo10") = dr("SUCURSAL")
                row("Campo11") = dr("FECHAINGRESO")
                row("Campo12") = dr("NUMMONEDA")
                row("Numero1") = dr("CANTIDAD")
                ' monedainforme is compared with the currency key CODMONEDA, not with NUMMONEDA.
                ' When they match, the native cost is used unchanged and only the total is rounded
                ' to canDecimales.
                If monedainforme = dr("CODMONEDA") Then
                    If tipocosto = 1 Then
                        row("Numero2") = dr("COSTOPROMEDIO")
                        row("Numero3") = Math.Round(dr("TOTALCOSTOPROMEDIO"), canDecimales)
                    Else
                        row("Numero2") = dr("ULTIMOCOSTO")
                        row("Numero3") = Math.Round(dr("TOTALULTIMOCOSTO"), canDecimales)
                    End If
                Else
                    If tipocosto = 1 Then
                        ' The converted cost is divided by cotizacion. With ULTIMOCOSTO 10,
                        ' CANTIDAD 3, latest FACTORVENTA 40, cotizacion "20" and canDecimales 2,
                        ' the last-cost branch gives Numero2 = 10×40/20 = 20 and Numero3 =
                        ' 30×40/20 = 60. IsDBNull is tested first so that a currency without
                        ' cotización leaves the cell DBNull; CObj gives both If branches the type
                        ' Object.
                        row("Numero2") = If(IsDBNull(dr("COSTOPROMEDIOINFORME")), CObj(DBNull.Value), Math.Round((dr("COSTOPROMEDIOINFORME") / cotizacion), canDecimales))
                        row("Numero3") = If(IsDBNull(dr("TOTALCOSTOPROMEDIOINFORME")), CObj(DBNull.Value), Math.Round((dr("TOTALCOSTOPROMEDIOINFORME") / cotizacion), canDecimales))
                    Else
                        row("Numero2") = If(IsDBNull(dr("ULTIMOCOSTOINFORME")), CObj(DBNull.Value), Math.Round((dr("ULTIMOCOSTOINFORME") / cotizacion), canDecimales))
                        row("Numero3") = If(IsDBNull(dr("TOTALULTIMOCOSTOINFORME")), CObj(DBNull.Value), Math.Round((dr("TOTALULTIMOCOSTOINFORME") / cotizacion), canDecimales))
                    End If
                End If
                ds.Tables("Detalle").Rows.Add(row)
            End While

            ' The single Cabecera row stores titulo and the three corte flags in Numero1 to
            ' Numero4 next to the filter texts. Campo13 to Campo24 are not set here, while Campo27
            ' to Campo30 carry the sucursal range, the currency description and the cotizacion
            ' string as passed.
            row = ds.Tables("Cabecera").NewRow()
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
            row("Campo29") = monedadescripcion
            row("Campo30") = cotizacion
            ' The captions in Campo31 and Campo32 use the same tipocosto test as the amounts, so
            ' the caption always matches the figures.
            If tipocosto = 1 Then
                row("Campo31") = "Costo Promedio"
                row("Campo32") = "Total"
            Else
                row("Campo31") = "Costo Unitario"
                row("Campo32") = "Total"
            End If
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            ' Any failure, including a rejected ORDER BY or a non-numeric cotizacion, shows the
            ' exception and empties ds.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return ds

    End Function

End Class
