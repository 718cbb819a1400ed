' Turns two kinds of stored documents into report data: ImpNotaRemisión builds a delivery note for
' a stock transfer, and ImpOrdenCompra builds a purchase order. Both clear ds, call
' ds.ReadXml(direccion), run one joined query read through dr, add one Detalle row per result row
' plus a single Cabecera row, and then return ds. The transfer note also opens a second connection
' so it can query ranges or serial numbers for each product while dr is still being read. Both
' methods fill the same ds, sql, cmd, dr and row, so a later call clears and refills the DataSet
' that an earlier call returned.
Imports System.Data.SqlClient
Imports Ticket

Partial Public Class Informes

    '//SERVCIOS    

    '//CONEXION 

    'COMANDO

    'QUERY

    'DATASET

    'DATAREADER

    'FILA

    'PATH

    Public Function ImpNotaRemisión(ByVal codtransferencia As Long, ByVal TARJETA As Long, ByVal ESN As Long, ByVal SIMCARD As Long, ByVal CARGAEXPRES As Long) As DataSet
        ' Rows from an earlier report are removed first. aux and aux2 start empty, so the first
        ' result row counts as a new product unless its barcode and transfer number are both
        ' empty.
        ds.Clear()
        Dim aux As String = ""
        Dim aux2 As String = ""
        Dim sql2 As String
        Dim sqlc1 As SqlConnection
        Dim CMD1 As SqlCommand
        Dim DR1 As SqlDataReader
        Dim series As String
        sqlc1 = New SqlConnection()
        CMD1 = New SqlCommand()
        series = ""
        sql = ""
        ' Joins the transfer to its origin branch S and its destination branch SU (SUCURSAL is
        ' joined twice), to the voucher type, the detail lines and the products, limited to this
        ' transfer and to empCodigo. TOTALCOSTO is last cost times quantity, with nulls read as 0;
        ' for example, 4 units at 12.50 give 50. Ordering by CODIGOBARRA keeps the lines of one
        ' product together, and the change test in the loop depends on that.
        sql = " SELECT T.CODTRANSFERENCIA AS CODTRANSFERENCIA, " &
              " CONVERT(VARCHAR(10),T.FECHATRANSFERENCIA,103) AS FECHATRANSFERENCIA, " &
              " RTRIM(T.NUMTRANSFERENCIA) AS NUMTRANSFERENCIA, " &
              " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSALORIGEN, " &
              " RTRIM(S.DESSUCURSAL) + ' ' + RTRIM(S.DIRECCION) AS DESSUCURSALORIGEN, " &
              " RTRIM(SU.NUMSUCURSAL) AS NUMSUCURSALDESTINO, " &
              " RTRIM(SU.DESSUCURSAL)  AS DESTINO , " &
              " RTRIM(SU.DIRECCION) AS DESSUCURSALDESTINO, " &
              " RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " &
              " RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " &
              " ISNULL(TD.CANTIDADTRANFERENCIA ,0) AS CANTIDADTRANFERENCIA, " &
              " ISNULL(TD.COSTOPROMEDIO,0) AS COSTOPROMEDIO, " &
              " ISNULL(TD.COSTOULTIMO,0), " &
              " P.CODPRODUCTO AS CODPRODUCTO , " &
              " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " &
              " RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " &
              " P.CODLINEA AS CODLINEA, " &
              " ISNULL(TD.COSTOULTIMO,0) AS COSTOULTIMO, " &
              " (ISNULL(TD.COSTOULTIMO,0) * ISNULL(TD.CANTIDADTRANFERENCIA,0)) AS TOTALCOSTO " &
              " FROM TRANFERENCIA T INNER JOIN SUCURSAL S ON T.CODSUCURSAL = S.CODSUCURSAL " &
              " INNER JOIN SUCURSAL SU ON T.SUCURSALDESTINO = SU.CODSUCURSAL " &
              " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = T.CODCOMPROBANTE " &
              " INNER JOIN TRANSFERENCIASDETALLE TD ON TD.CODTRANSFERENCIA=T.CODTRANSFERENCIA " &
              " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO=TD.CODPRODUCTO " &
              " WHERE T.CODTRANSFERENCIA = " & codtransferencia &
              " AND T.CODEMPRESA = " & empCodigo & " " &
              " ORDER BY P.CODIGOBARRA, TD.LINEANUMERO "


        ' Failures in ReadXml, in opening either connection or in starting the main query are not
        ' caught here. The outer Try has only an empty Finally, so these failures reach the
        ' caller.
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            ' A second connection is needed because dr keeps sqlc busy for the whole loop, and
            ' SqlClient allows one open reader per connection unless multiple active result sets
            ' are enabled. CMD1 runs the per-product queries on sqlc1.
            ser.Abrir(sqlc1)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            CMD1.Connection = sqlc1
            dr = cmd.ExecuteReader()

            Dim fecha As String
            Dim nroTrans As String
            Dim tipoTrans As String
            Dim sucDesPh As String
            Dim sucDesSmp As String
            Dim destino As String
            Dim costo As String
            Try
                ' cont is declared once, outside the loop, and is not reset when a new product
                ' starts. The point where a serial list wraps therefore carries over from the
                ' previous product's list.
                Dim cont As Integer = 0
                Do While dr.Read()
                    row = ds.Tables("Detalle").NewRow
                    ' These header values are overwritten on every row, so the Cabecera row
                    ' written after the loop takes them from the last result row. They match on
                    ' every row because all rows belong to one transfer.
                    fecha = CStr(dr.Item("FECHATRANSFERENCIA"))
                    nroTrans = CStr(dr.Item("NUMTRANSFERENCIA"))
                    tipoTrans = CStr(dr.Item("DESCOMPROBANTE"))
                    sucDesPh = CStr(dr.Item("DESSUCURSALORIGEN"))
                    sucDesSmp = CStr(dr.Item("DESSUCURSALDESTINO"))
                    destino = CStr(dr.Item("DESTINO"))
                    costo = CStr(dr.Item("COSTOULTIMO"))
                    row.Item("Campo8") = dr.Item("CODIGOBARRA")
                    row.Item("Campo9") = dr.Item("DESPRODUCTO")
                    row.Item("Numero2") = dr.Item("CANTIDADTRANFERENCIA")
                    row.Item("Numero1") = dr.Item("COSTOULTIMO")
                    row.Item("Numero5") = dr.Item("TOTALCOSTO")

                    ' Serial text is built only when the barcode or transfer number differs from
                    ' the previous row. With the query's ordering, only the first detail row of
                    ' each product gets Campo1, and its repeated rows are added with Campo1 left
                    ' unset.
                    If aux <> dr.Item("CODIGOBARRA") Or aux2 <> dr.Item("NUMTRANSFERENCIA") Then
                        ' Branch order matters: a card-line product equal to CARGAEXPRES skips the
                        ' range branch and is then checked against ESN and SIMCARD. For example,
                        ' with CODLINEA = TARJETA and CODPRODUCTO = CARGAEXPRES, and TARJETA
                        ' different from ESN and SIMCARD, Campo1 ends up as "0".
                        If (dr.Item("CODLINEA") = TARJETA) And (dr.Item("CODPRODUCTO") <> CARGAEXPRES) Then
                            sql2 = ""
                            sql2 = "SELECT RANGO1 AS RANGO1, RANGO2 AS RANGO2, CANTIDAD FROM TRANSFERENCIASDETALLERANGOS WHERE CODTRANSFERENCIA = " & dr.Item("CODTRANSFERENCIA") & " AND CODPRODUCTO = " & dr.Item("CODPRODUCTO") & " "
                            series = ""
                            Try
                                CMD1.CommandText = sql2
                                DR1 = CMD1.ExecuteReader()
                                While DR1.Read()
                                    ' Each range becomes one line "RANGO1 - RANGO2 - (n.00)",
                                    ' where n is CANTIDAD rounded to a whole number; a CANTIDAD of
                                    ' 10.4 reads (10.00). Math.Round uses banker's rounding, so
                                    ' 2.5 gives (2.00).
                                    series = series & " " & DR1.Item("RANGO1") & "    -    " & DR1.Item("RANGO2") & "        -          (" & Math.Round(DR1.Item("CANTIDAD"), 0) & ".00) " & vbCrLf
                                End While
                                ' A line break, then spaces and another line break, end the block
                                ' and leave blank lines after the list of ranges.
                                series = series & vbCrLf
                                series = series + "         " + vbCrLf
                                row.Item("Campo1") = series

                            Catch ex As Exception
                                ' An error here clears ds, but the loop continues, so rows of
                                ' later products are still added to the cleared tables.
                                MsgBox(ex.ToString)
                                ds.Clear()
                            Finally
                                ' DR1 has to be closed before CMD1 runs the next product's query,
                                ' because sqlc1 can hold only one open reader.
                                If DR1 IsNot Nothing Then DR1.Close()

                            End Try
                        ElseIf dr.Item("CODLINEA") = ESN Then
                            sql2 = ""
                            ' Equipment serials come from joining TRANSFERENCIASUBDETALLE to
                            ' EQUIPOSSTOCK on the equipment code, for this transfer and product.
                            sql2 = "SELECT E.ESN AS ESN FROM EQUIPOSSTOCK E, TRANSFERENCIASUBDETALLE TS WHERE TS.CODEQUIPO = E.CODEQUIPO AND TS.CODTRANSFERENCIA = " & dr.Item("CODTRANSFERENCIA") & " AND TS.CODPRODUCTO = " & dr.Item("CODPRODUCTO") & " "
                            series = ""

                            Try
                                CMD1.CommandText = sql2
                                DR1 = CMD1.ExecuteReader()
                                Dim series2 As String
                                series2 = ""
                                series = ""
                                While DR1.Read()
                                    cont = cont + 1
                                    ' A line break follows every fifth ESN. With cont starting at
                                    ' 0 and seven ESNs A to G, the text is "A/B/C/D/E/", then a
                                    ' new line, then "F/G/".
                                    If cont = 5 Then
                                        cont = 0
                                        series = series & DR1.Item("ESN") & "/" & vbCrLf
                                        series = series & ""
                                    Else
                                        series = series & DR1.Item("ESN") & "/"
                                    End If

                                End While

                                series = series & vbCrLf
                                series = series & "         " & vbCrLf
                                row.Item("Campo1") = series

                            Catch ex As Exception
                                MsgBox(ex.ToString)
                                ds.Clear()
                            Finally
                                If DR1 IsNot Nothing Then DR1.Close()

                            End Try
                        ElseIf dr.Item("CODLINEA") = SIMCARD Then
                            sql2 = ""
                            ' SIM numbers are read the same way through TRANSFERENCIASUBDETALLE,
                            ' matched on CODSIMCARD, and wrap after every sixth number instead of
                            ' every fifth.
                            sql2 = "SELECT S.NUMSINCARD AS NUMSIMCARD FROM SIMCCARDSTOCK S, TRANSFERENCIASUBDETALLE TS  WHERE S.CODSIMCARD = TS.CODSIMCARD AND TS.CODTRANSFERENCIA = " & dr.Item("CODTRANSFERENCIA") & " AND TS.CODPRODUCTO = " & dr.Item("CODPRODUCTO") & " "
                            series = ""
                            Try
                                CMD1.CommandText = sql2
                                DR1 = CMD1.ExecuteReader()
                                series = ""
                                While DR1.Read()
                                    cont = cont + 1
                                    If cont = 6 Then
                                        cont = 0
                                        series = series & DR1.Item("NUMSIMCARD") & "/" & vbCrLf
                                        series = series & ""
                                    Else
                                        series = series & DR1.Item("NUMSIMCARD") & "/"
                                    End If
                                End While
                                series = series & vbCrLf
                                series = series & "         " & vbCrLf
                                row.Item("Campo1") = series
                            Catch ex As Exception
                                MsgBox(ex.ToString)
                                ds.Clear()
                            Finally
                                If DR1 IsNot Nothing Then DR1.Close()
                            End Try
                        Else

                            ' Products outside the three serial-bearing lines get the literal "0"
                            ' in Campo1.
                            row.Item("Campo1") = "0"
                        End If
                        ' Barcode and transfer number are stored after handling, so the following
                        ' rows of the same product skip the serial lookup.
                        aux = dr.Item("CODIGOBARRA")
                        aux2 = dr.Item("NUMTRANSFERENCIA")
                    End If
                    ' Every result row becomes a Detalle row, whether or not Campo1 was filled.
                    ds.Tables("Detalle").Rows.Add(row)

                Loop
                ' The header is written once, after the loop. nroTrans goes to both Numero7 and
                ' Campo6, and Campo4 holds the fixed "X".
                row = ds.Tables("Cabecera").NewRow

                row.Item("Campo1") = sucDesPh
                row.Item("Campo2") = sucDesSmp
                row.Item("Numero7") = nroTrans
                row.Item("Campo3") = destino
                row.Item("Campo4") = "X"
                row.Item("Campo5") = fecha
                row.Item("Campo6") = nroTrans

                ds.Tables("Cabecera").Rows.Add(row)

            Catch ex As Exception
                MsgBox(ex.ToString)
                ds.Clear()
            Finally
                ' Runs on success and after a caught error. sqlc is closed directly and also
                ' passed to ser.Cerrar, and sqlc1 is closed last.
                dr.Close()
                sqlc.Close()
                ser.Cerrar(sqlc)
                If sqlc1 IsNot Nothing Then sqlc1.Close()
            End Try

        Finally

        End Try
        ' After a handled error, the caller receives ds with its rows cleared instead of an
        ' exception.
        Return ds


    End Function

    ''' <summary>
    ''' canDecimales sets how many decimals the line total keeps; quantity and cost are copied
    ''' unrounded.
    ''' </summary>
    Public Function ImpOrdenCompra(ByVal codOrden As Long, ByVal canDecimales As Integer) As DataSet


        ds.Clear()
        sql = ""
        ' Joins the order with its voucher type, branch, currency, transport, supplier, detail
        ' lines, products and units, in line order. The filter is codOrden alone, with no
        ' empCodigo condition. The supplier name is the trimmed "APELLIDO, NOMBRE", and TOTAL is
        ' CANTIDAD times COSTO for each line.
        sql = "SELECT RTRIM(O.NUMORDENCOMPRA) AS NUMORDENCOMPRA, " &
              "RTRIM(O.PLAZOENTREGA) AS PLAZO, " &
              "O.COTIZACION1 AS COTIZACION, " &
              "RTRIM(TC.NUMTIPOCOMPRO) AS TIPOCOMPROBANTE, " &
              "RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " &
              "RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, " &
              "RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " &
              "RTRIM(M.NUMMONEDA) AS NUMMONEDA, " &
              "RTRIM(M.DESMONEDA) AS DESMONEDA, " &
              "RTRIM(T.NUMTRANSPORTE) AS NUMTRANSPORTE, " &
              "RTRIM(T.DESTRANSPORTE) AS DESTRANSPORTE, " &
              "RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, " &
              "(RTRIM(P.APELLIDO) + ', ' + RTRIM(P.NOMBRE)) AS PROVEEDOR, " &
              "CONVERT(VARCHAR(10), O.FECHAORDEN, 103) AS FECHAORDEN, " &
              "RTRIM(PR.CODIGOBARRA) AS CODIGOBARRA, " &
              "RTRIM(PR.DESPRODUCTO) AS PRODUCTO, " &
              "OD.CANTIDAD AS CANTIDAD, " &
              "RTRIM(U.NUMMEDIDA) AS NUMMEDIDA, " &
              "RTRIM(U.DESMEDIDA) AS DESMEDIDA, " &
              "OD.COSTO AS COSTO, " &
              "(OD.CANTIDAD * OD.COSTO) AS TOTAL " &
              "FROM ORDENCOMPRA O INNER JOIN TIPOCOMPROBANTE TC ON O.CODCOMPROBANTE = TC.CODCOMPROBANTE " &
              "INNER JOIN SUCURSAL S ON O.CODSUCURSAL = S.CODSUCURSAL " &
              "INNER JOIN MONEDA M ON O.CODMONEDA = M.CODMONEDA " &
              "INNER JOIN TIPOTRANSPORTE T ON O.CODTRANSPORTE = T.CODTRANSPORTE " &
              "INNER JOIN PROVEEDOR P ON O.CODPROVEEDOR = P.CODPROVEEDOR " &
              "INNER JOIN ORDENCOMPRADETALLE OD ON O.CODORDENCOMPRA = OD.CODORDENCOMPRA " &
              "INNER JOIN PRODUCTOS PR ON OD.CODPRODUCTO = PR.CODPRODUCTO " &
              "INNER JOIN UNIDADMEDIDA U ON PR.CODMEDIDA = U.CODMEDIDA " &
              "WHERE O.CODORDENCOMPRA = " & codOrden & " " &
              "ORDER BY OD.LINEANUMERO "

        ' Errors from ReadXml, from opening sqlc or from starting the query go to the outer Catch,
        ' which also clears ds.
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader()


            Try


                ' inicio switches to 1 after the first row, so Cabecera gets one row, taken from
                ' the first result row. An order with no lines yields no Cabecera row.
                Dim inicio As Integer = 0
                Do While dr.Read()

                    If inicio = 0 Then

                        row = ds.Tables("Cabecera").NewRow

                        row.Item("Campo1") = empDescripcion
                        row.Item("Campo2") = dr.Item("FECHAORDEN")
                        row.Item("Campo3") = dr.Item("NUMSUCURSAL")
                        row.Item("Campo4") = dr.Item("DESSUCURSAL")
                        row.Item("Campo5") = dr.Item("NUMPROVEEDOR")
                        row.Item("Campo6") = dr.Item("PROVEEDOR")
                        row.Item("Campo7") = dr.Item("PLAZO")
                        row.Item("Campo8") = dr.Item("NUMTRANSPORTE")
                        row.Item("Campo9") = dr.Item("DESTRANSPORTE")
                        row.Item("Campo10") = dr.Item("NUMMONEDA")
                        row.Item("Campo11") = dr.Item("DESMONEDA")
                        row.Item("Campo12") = dr.Item("TIPOCOMPROBANTE")
                        row.Item("Campo13") = dr.Item("DESCOMPROBANTE")
                        row.Item("Numero1") = dr.Item("NUMORDENCOMPRA")
                        row.Item("Numero2") = dr.Item("COTIZACION")

                        ds.Tables("Cabecera").Rows.Add(row)

                        inicio = 1

                    End If

                    row = ds.Tables("Detalle").NewRow

                    row.Item("Campo1") = dr.Item("CODIGOBARRA")
                    row.Item("Campo2") = dr.Item("NUMMEDIDA")
                    row.Item("Campo3") = dr.Item("DESMEDIDA")
                    row.Item("Campo4") = dr.Item("PRODUCTO")
                    row.Item("Numero1") = dr.Item("CANTIDAD")
                    row.Item("Numero2") = dr.Item("COSTO")
                    ' Only TOTAL is rounded to canDecimales; for example, 3 × 1.2345 = 3.7035
                    ' becomes 3.7 with canDecimales = 2.
                    row.Item("Numero3") = Math.Round(dr.Item("TOTAL"), canDecimales)

                    ds.Tables("Detalle").Rows.Add(row)

                Loop

            Catch ex As Exception
                ' After an error the message is shown, and the rows added so far are cleared.
                MsgBox(ex.ToString)
                ds.Clear()
            Finally
                ' dr is closed here, before the outer Finally passes sqlc to ser.Cerrar.
                dr.Close()
            End Try

        Catch ex As Exception
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return ds


    End Function


End Class
