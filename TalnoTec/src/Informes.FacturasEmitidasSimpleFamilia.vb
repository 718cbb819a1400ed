Imports System.Data.SqlClient
Imports BD
Imports Funcion.CFuncion
Partial Public Class Informes

    ''' <summary>
    ''' One row per sale, grouped by branch in the layout. Here the query does the multiplication by
    ''' COTIZACION1 and this method divides by the report rate, while InfFacturasEmitidas does both
    ''' steps in code.
    ''' </summary>
    Public Function infFacturasEmitidasSimple(ByVal codMoneda As Long, ByVal moneda_informe As String, ByVal cotizacion As String, ByVal candecimales As Integer, ByVal sucursal_Desde As String, ByVal sucursal_Descripcion_Desde As String, _
                    ByVal sucursal_Hasta As String, ByVal sucursal_Descripcion_Hasta As String, ByVal cliente_desde As String, ByVal cli_descripcion_desde As String, ByVal cliente_hasta As String, ByVal cli_descripcion_hasta As String, _
                    ByVal comprobanteDesde As String, ByVal comprobanteDescripcionDesde As String, ByVal comprobanteHasta As String, ByVal comprobanteDescripcionHasta As String, ByVal numeroDesde As String, ByVal numeroHasta As String, ByVal monedaDesde As String, _
                    ByVal monedaDescripciondesde As String, ByVal monedaHasta As String, ByVal monedaDescripcionHasta As String, ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet
        'Informe de Facturas Emitidas SIMPLE POR SUCURSAL


        ds.Clear()
        sql = ""
        ' @CODEMPRESA is set from empCodigo inside the same batch, so the WHERE clause can use a
        ' variable. ISNULL turns a missing total into 0, and a missing COTIZACION1 also gives 0
        ' for the matching *INFORME column, because the product is NULL. TOTALFACTURA is gravada
        ' plus exenta plus IVA minus discount. The INNER JOIN on MONEDA leaves out sales whose
        ' currency code is not in MONEDA, and condiciones is added as raw SQL that starts with
        ' AND.
        sql = " DECLARE @CODEMPRESA NUMERIC(18) " &
              " SET @CODEMPRESA = " & empCodigo & " " &
              " SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, " &
              " RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " &
              " CONVERT(VARCHAR(10),V.FECHAVENTA,103) AS FECHAVENTA, " &
              " RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " &
              " RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " &
              " V.NUMVENTA AS NUMVENTA, " &
              " RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, " &
              " RTRIM(CL.APELLIDO) + ' ' + RTRIM(CL.NOMBRE) AS CLIENTE, " &
              " ISNULL(V.TOTALGRAVADA,0) AS TOTALGRAVADA, " &
              " ISNULL(V.TOTALGRAVADA*V.COTIZACION1,0) AS TOTALGRAVADAINFORME, " &
              " ISNULL(V.TOTALEXENTA,0) AS TOTALEXENTA, " &
              " ISNULL(V.TOTALEXENTA*V.COTIZACION1,0) AS TOTALEXENTAINFORME, " &
              " ISNULL(V.TOTALDESCUENTO,0) AS TOTALDESCUENTO, " &
              " ISNULL(V.TOTALDESCUENTO*V.COTIZACION1,0) AS TOTALDESCUENTOINFORME, " &
              " ISNULL(V.TOTALIVA,0) AS TOTALIVA, " &
              " ISNULL(V.TOTALIVA*V.COTIZACION1,0) AS TOTALIVAINFORME, " &
              " ISNULL(V.TOTALGRAVADA,0) + ISNULL(V.TOTALEXENTA,0)+ ISNULL(V.TOTALIVA,0) - ISNULL(V.TOTALDESCUENTO,0) AS TOTALFACTURA, " &
              " ISNULL(V.TOTALGRAVADA*V.COTIZACION1,0) + ISNULL(V.TOTALEXENTA*V.COTIZACION1,0)+ ISNULL(V.TOTALIVA*V.COTIZACION1,0) - ISNULL(V.TOTALDESCUENTO*V.COTIZACION1,0) AS TOTALFACTURAINFORME, " &
              " V.CODMONEDA AS CODMONEDA " &
              " FROM VENTAS V INNER JOIN SUCURSAL S ON V.CODSUCURSAL = S.CODSUCURSAL " &
              " INNER JOIN TIPOCOMPROBANTE TC ON " &
              " V.CODCOMPROBANTE = TC.CODCOMPROBANTE " &
              " INNER JOIN CLIENTES CL ON V.CODCLIENTE = CL.CODCLIENTE " &
              " INNER JOIN MONEDA M ON V.CODMONEDA = M.CODMONEDA " &
              " WHERE V.ESTADO = 0 " &
              " AND V.CODEMPRESA = @CODEMPRESA " & condiciones &
              "  ORDER BY NUMSUCURSAL,V.FECHAVENTA,NUMTIPOCOMPRO,NUMVENTA "

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            Try
                While dr.Read
                    row = ds.Tables("Detalle").NewRow

                    row.Item("Campo1") = dr.Item("NUMSUCURSAL")
                    row.Item("Campo15") = dr.Item("DESSUCURSAL")
                    row.Item("Campo2") = dr.Item("FECHAVENTA")
                    row.Item("Campo3") = dr.Item("NUMTIPOCOMPRO")
                    row.Item("Campo17") = dr.Item("DESCOMPROBANTE")
                    row.Item("Campo18") = dr.Item("NUMVENTA")
                    row.Item("Campo8") = dr.Item("NUMCLIENTE")
                    row.Item("Campo9") = dr.Item("CLIENTE")

                    ' The comparison converts the reader's value at run time. When the currencies
                    ' differ, the converted column is divided by cotizacion, a String that is also
                    ' turned into a number at run time, so it has to parse as one. For example
                    ' TOTALGRAVADAINFORME 700000 with cotizacion "7000" and 0 decimals gives 100.
                    If codMoneda = dr.Item("CODMONEDA") Then
                        row.Item("Numero2") = dr.Item("TOTALGRAVADA")
                        row.Item("Numero3") = dr.Item("TOTALEXENTA")
                        row.Item("Numero4") = dr.Item("TOTALDESCUENTO")
                        row.Item("Numero6") = dr.Item("TOTALIVA")
                        row.Item("Numero5") = dr.Item("TOTALFACTURA")
                    Else
                        row.Item("Numero2") = Math.Round(dr.Item("TOTALGRAVADAINFORME") / cotizacion, candecimales)
                        row.Item("Numero3") = Math.Round(dr.Item("TOTALEXENTAINFORME") / cotizacion, candecimales)
                        row.Item("Numero4") = Math.Round(dr.Item("TOTALDESCUENTOINFORME") / cotizacion, candecimales)
                        row.Item("Numero6") = Math.Round(dr.Item("TOTALIVAINFORME") / cotizacion, candecimales)
                        row.Item("Numero5") = Math.Round(dr.Item("TOTALFACTURAINFORME") / cotizacion, candecimales)
                    End If

                    ds.Tables("Detalle").Rows.Add(row)

                End While

                ' The header keeps only the descriptions of the branch, client and voucher ranges,
                ' plus the raw number, currency and date bounds. Numero2 gets the report rate as
                ' text, which is converted to the column's type.
                row = ds.Tables("Cabecera").NewRow

                row.Item("Numero1") = titulo
                row.Item("Campo1") = empDescripcion
                row.Item("Campo16") = sucursal_Descripcion_Desde
                row.Item("Campo17") = sucursal_Descripcion_Hasta
                row.Item("Campo18") = cli_descripcion_desde
                row.Item("Campo19") = cli_descripcion_hasta
                row.Item("Campo22") = comprobanteDescripcionDesde
                row.Item("Campo23") = comprobanteDescripcionHasta
                row.Item("Campo24") = numeroDesde
                row.Item("Campo25") = numeroHasta
                row.Item("Campo31") = monedaDesde
                row.Item("Campo32") = monedaHasta
                row.Item("Campo14") = fechaDesde
                ' DataColumnCollection looks up names without regard to case when there is no
                ' exact match, so "campo15" reaches the Campo15 column.
                row.Item("campo15") = fechaHasta
                row.Item("Campo2") = moneda_informe
                row.Item("Numero2") = cotizacion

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


    ''' <summary>
    ''' Lists the company's families. With tipo 1 the rows are sorted by the code padded with zeros
    ''' to 5 characters, and with any other value by the code as plain text. So codes "2" and "10"
    ''' sort as 00002, 00010 in the first case and as "10", "2" in the second.
    ''' </summary>
    Public Function infFamilia(ByVal tipo As Byte, Optional TITULO As String = "") As DataSet
        'Informe de Familia
        ds.Clear()
        sql = ""
        ' REPLICATE with a negative count returns NULL, so a code longer than 5 characters gives a
        ' NULL NUMERO and sorts first under tipo 1.
        sql = "SELECT REPLICATE('0',5-LEN(RTRIM(NUMFAMILIA)))+LTRIM(RTRIM(NUMFAMILIA)) AS NUMERO, RTRIM(NUMFAMILIA) AS CODIGO, " &
              "RTRIM(DESFAMILIA) AS DESCRIPCION FROM FAMILIA WHERE CODEMPRESA = " & empCodigo & " ORDER BY "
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

            ' There is no inner Try here, so if reading fails the single Catch clears ds and the
            ' Finally only releases the connection.
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr.Item("CODIGO")
                row.Item("Campo2") = dr.Item("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            End While

            row = ds.Tables("Cabecera").NewRow
            row.Item("Campo1") = empDescripcion
            ' The title adds an "s" to TITULO, so "Familia" becomes "Listado de Familias". Left at
            ' its default, the title reads "Listado de s".
            row.Item("Campo2") = "Listado de " & TITULO & "s"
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
