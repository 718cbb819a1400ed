Imports System.Data.SqlClient
Imports System.Math


''' <summary>
''' Records sales, their receivable instalments, receipts, the invoices those receipts settle,
''' received cheques and credit-note payments in SQL Server tables (VENTAS, FACTURACOBRAR,
''' COBRANZAS, FACTURAAFECTADA, CHEQUERECIBIDO, NOTACREDITO). Every public method opens the shared
''' connection through ser and runs its statements on the shared cmd. On any exception it shows the
''' error in a MsgBox and returns False, and it closes the connection in Finally. All but
''' InsertarVenta work inside a named transaction. Amounts arrive as text with "." for thousands and
''' "," for decimals, and are rewritten with "." as the decimal point before being sent.
''' </summary>
Public Class Cobranzas

    ''' <summary>
    ''' Helper whose Validar_Tabla, Descripcion_Tabla, Descripcion_TablaOtro and Maximo calls supply
    ''' the lookup values that the methods below test against zero or paste into their SQL text.
    ''' </summary>
    Private funcion As Funcion.Funcion = New Funcion.Funcion()
    ''' <summary>
    ''' Opens and closes sqlc: each public method calls Abrir before touching the connection and
    ''' Cerrar in its Finally block, so the connection is open only for the length of one call.
    ''' </summary>
    Private ser As BD.ABD = New BD.ABD()

    ''' <summary>
    ''' One connection object, created in New and reused by every call. It, cmd, myTrans and sql are
    ''' instance fields shared by all methods, so calls on one instance must run one at a time.
    ''' </summary>
    Private sqlc As SqlConnection
    ''' <summary>
    ''' Single command shared by all methods. Each method reassigns Connection and, where it opens
    ''' one, Transaction. Parameters are cleared before new ones are added, because parameters left
    ''' from an earlier statement would otherwise be sent again with the next one.
    ''' </summary>
    Private cmd As SqlCommand = New SqlCommand()
    ''' <summary>
    ''' Transaction of the current call; it is begun, committed or rolled back within the same
    ''' method.
    ''' </summary>
    Private myTrans As SqlTransaction

    ''' <summary>
    ''' Text of the statement or multi-statement batch being built; each method starts it afresh.
    ''' </summary>
    Private sql As String
    ''' <summary>
    ''' Holds the cobro of the last InsertarRecibo call made with ii = 0. Later calls with another
    ''' ii compare their cobro against it to choose a branch.
    ''' </summary>
    Private Nrocobro As String
    Dim dr As SqlDataReader
    Private da As SqlDataAdapter

    ''' <summary>
    ''' Only the connection object is created here; it stays closed until a method passes it to
    ''' ser.Abrir.
    ''' </summary>
    Public Sub New()
        sqlc = New SqlConnection()
    End Sub

#Region "CRUD"

    ''' <summary>
    ''' Inserts one VENTAS row and one FACTURACOBRAR instalment for each row of detcobranza whose
    ''' document is not already found by the ESTADO 5 lookup. No SqlTransaction is begun here, so
    ''' the Catch block has nothing to roll back. Returns True when the loop completes, and also
    ''' when detcobranza is Nothing. Returns False after any exception.
    ''' </summary>
    Public Function InsertarVenta(ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal porcendescuento As String, ByVal estado As String, ByVal tipoVenta As String, ByVal detcobranza As DataTable, ByVal modalidad As String, ByVal DirEnvio As String) As Boolean
        ser.Abrir(sqlc)
        cmd.Connection = sqlc

        ' Val turns the text into a number, so "0", "00" or text that does not start with digits
        ' all compare equal to 0. The "NULL" marker set here is later turned into DBNull by
        ' ValorSql, so TIPOVENTA is stored as NULL.
        If Val(tipoVenta) = "0" Then
            tipoVenta = "NULL"
        End If

        ' Key returned by the VENTAS insert of the current row; it becomes CODVENTA of that row's
        ' instalment.
        Dim codigoven As Long
        Dim numventa As String
        Dim numCobro As String
        Dim codCliente As Long
        Dim codMoneda As Long
        Dim codVendedor As Long
        Dim fechaVcto As String
        Dim codProducto As Long
        Dim codSucursal As Long
        Dim total_exenta As String
        Dim total_iva As String
        Dim total_gravada As String
        Dim total_descuento As String
        Dim codcondicion As String

        Try
            If detcobranza IsNot Nothing Then

                ' This separator rewrite is used for every amount in the file. For example,
                ' "1.234,5" loses its dot to become "1234,5", and its comma then becomes a dot,
                ' giving "1234.5". SQL Server accepts that form when it converts the string
                ' parameter to a number.
                porcendescuento = porcendescuento.Replace(".", "")
                porcendescuento = porcendescuento.Replace(",", ".")

                cotizacion1 = cotizacion1.Replace(".", "")
                cotizacion1 = cotizacion1.Replace(",", ".")

                cotizacion2 = cotizacion2.Replace(".", "")
                cotizacion2 = cotizacion2.Replace(",", ".")

                ' Each detail row becomes its own sale with a single instalment. User, company,
                ' discount, exchange rates, state, sale type, modality and delivery address come
                ' from the arguments and are the same for every row.
                For i As Integer = 0 To detcobranza.Rows.Count - 1

                    codProducto = detcobranza.Rows(i)("CODCOMPROBANTE")
                    numventa = detcobranza.Rows(i)("NRO")

                    ' The row is inserted only when the lookup for a sale in ESTADO 5 with this
                    ' CODCOMPROBANTE and NUMVENTA yields zero or less. Any positive result skips
                    ' the row, including its FACTURACOBRAR instalment.
                    If funcion.Validar_Tabla("ISNULL(CODVENTA,0)", "VENTAS", "ESTADO = 5 AND CODCOMPROBANTE = " & codProducto & " AND NUMVENTA", numventa, codEmpresa) <= 0 Then
                        codCliente = detcobranza.Rows(i)("CODCLIENTE")
                        ' A client code of 0 falls back to 1; the next lines apply the same
                        ' default to the seller.
                        If codCliente = 0 Then codCliente = 1
                        codVendedor = detcobranza.Rows(i)("CODVENDEDOR")
                        If codVendedor = 0 Then codVendedor = 1
                        codcondicion = detcobranza.Rows(i)("CODCONDICION")


                        ' Same rule as tipoVenta: a zero or non-numeric condition becomes the
                        ' "NULL" marker and is stored as NULL.
                        If Val(codcondicion) = "0" Then
                            codcondicion = "NULL"
                        End If


                        codMoneda = detcobranza.Rows(i)("CODMONEDA")
                        fechaVcto = detcobranza.Rows(i)("FECHAVENTA")
                        numventa = detcobranza.Rows(i)("NRO")
                        codSucursal = detcobranza.Rows(i)("CODSUCURSAL")

                        total_exenta = detcobranza.Rows(i)("TOTALEXENTO")
                        total_exenta = total_exenta.Replace(".", "")
                        total_exenta = total_exenta.Replace(",", ".")

                        ' VAT is taken as one eleventh of IMPORTE, rounded to a whole number. For
                        ' example, IMPORTE 110000 gives total_iva 10000, and the next lines then
                        ' give total_gravada 100000. Math.Round rounds an exact half to the even
                        ' neighbour.
                        total_iva = Round(detcobranza.Rows(i)("IMPORTE") / 11)
                        total_iva = total_iva.Replace(".", "")
                        total_iva = total_iva.Replace(",", ".")

                        ' IMPORTE minus the VAT string (converted back to a number) gives the
                        ' taxed base. Both totals are rewritten with "." decimals and pasted
                        ' straight into the SQL text instead of being passed as parameters.
                        total_gravada = detcobranza.Rows(i)("IMPORTE") - total_iva
                        total_gravada = total_gravada.Replace(".", "")
                        total_gravada = total_gravada.Replace(",", ".")

                        total_descuento = detcobranza.Rows(i)("DESCUENTO")
                        total_descuento = total_descuento.Replace(".", "")
                        total_descuento = total_descuento.Replace(",", ".")

                        Dim Importe_ventaDet As Decimal
                        ' The expression passed asks for ISNULL(SUM(PORC_COMIS_PROD),0) over the
                        ' VENTAS_DET lines whose NRO_REG equals the row's CODIGO. The next call
                        ' asks for the count of the same lines. Together they give the average
                        ' stored as PROMEDIOCOMISION.
                        Importe_ventaDet = funcion.Descripcion_TablaOtro("'') AS NADA, ISNULL(SUM(PORC_COMIS_PROD),0", "GS2.DBO.VENTAS_DET", "NRO_REG = " & detcobranza.Rows(i)("CODIGO") & " --------", "PEDRO(", 1)

                        Dim Mientras As Decimal
                        Mientras = funcion.Descripcion_TablaOtro("'') AS NADA, ISNULL(COUNT(NRO_REG),0", "GS2.DBO.VENTAS_DET", "NRO_REG = " & detcobranza.Rows(i)("CODIGO") & " --------", "PEDRO(", 1)

                        Dim Promedio As Decimal
                        ' The average is rounded to two places; for example, a sum of 15 over 4
                        ' lines gives 3.75. A count of zero makes the Decimal division throw.
                        ' Control then goes to the Catch block, which stops the loop with False
                        ' while earlier rows stay inserted.
                        Promedio = Round(Importe_ventaDet / Mientras, 2)

                        Dim porc_comis_promedio As String

                        ' Assigning the Decimal to a String formats it with the current culture,
                        ' so the dot/comma rewrite follows. In a comma-decimal culture "3,75"
                        ' becomes "3.75" before it is pasted into the SQL.
                        porc_comis_promedio = Promedio
                        porc_comis_promedio = porc_comis_promedio.Replace(".", "")
                        porc_comis_promedio = porc_comis_promedio.Replace(",", ".")

                        sql = ""
                        ' The next VENTAS key is computed inside the batch as MAX(CODVENTA) + 1: 1
                        ' on an empty table, 42 when the maximum is 41. The read uses UPDLOCK and
                        ' HOLDLOCK hints, and the final SELECT hands the new key back to the
                        ' reader below.
                        sql = "DECLARE @CODIGO AS NUMERIC(18) " & vbCrLf &
                              "SET @CODIGO = (SELECT ISNULL(MAX(CODVENTA), 0) + 1 FROM VENTAS WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf &
                              "INSERT INTO VENTAS(CODVENTA, CODMONEDA, CODUSUARIO, CODEMPRESA, CODSUCURSAL, " & vbCrLf &
                              "CODCLIENTE, CODCOMPROBANTE, NUMVENTA, NUMVENTATIMBRADO, FECHAVENTA, PORCENTAJEDESCUENTO, CODVENDEDOR, TIPOVENTA, " & vbCrLf &
                              "COTIZACION1, COTIZACION2, MODALIDADPAGO, " & vbCrLf &
                              "TOTALEXENTA, TOTALGRAVADA, TOTALIVA, TOTALDESCUENTO, ESTADO, FECGRA, DIRENVIO, TIPOPRECIO, CODCONDICION, PROMEDIOCOMISION) " & vbCrLf &
                              "VALUES (@CODIGO," & codMoneda & ", " & codUsuario & ", " & vbCrLf &
                              "" & codEmpresa & ", " & codSucursal & ", " & codCliente & ", " & vbCrLf &
                              "" & codProducto & ", @NUMVENTA, " &
                              "@NUMVENTA, @FECHAVENTA, " & vbCrLf &
                              "@PORCENDESCUENTO, " & codVendedor & ", @TIPOVENTA, " & vbCrLf &
                              "@COTIZACION1, @COTIZACION2, @MODALIDAD, " & vbCrLf &
                              "@TOTALEXENTA, " & total_gravada & ", " & total_iva & ", " & vbCrLf &
                              "@TOTALDESCUENTO, @ESTADO, GETDATE(), @DIRENVIO, NULL, @CODCONDICION, " & porc_comis_promedio & " ) " & vbCrLf &
                              "SELECT @CODIGO AS CODIGO "


                        cmd.CommandText = sql
                        ' Clearing comes first because cmd still carries the parameters of the
                        ' previous row's FACTURACOBRAR insert.
                        cmd.Parameters.Clear()
                        ' Modality and address are sent as text; Nothing becomes an empty string
                        ' rather than NULL. Only values passed through ValorSql can become NULL.
                        cmd.Parameters.AddWithValue("@MODALIDAD", If(modalidad, ""))
                        cmd.Parameters.AddWithValue("@DIRENVIO", If(DirEnvio, ""))
                        ' Trailing spaces are stripped from the number, which is stored in both
                        ' NUMVENTA and NUMVENTATIMBRADO.
                        cmd.Parameters.AddWithValue("@NUMVENTA", numventa.TrimEnd(" "c))
                        cmd.Parameters.AddWithValue("@FECHAVENTA", If(fechaVcto, ""))
                        cmd.Parameters.AddWithValue("@PORCENDESCUENTO", ValorSql(porcendescuento))
                        cmd.Parameters.AddWithValue("@TIPOVENTA", ValorSql(tipoVenta))
                        cmd.Parameters.AddWithValue("@COTIZACION1", ValorSql(cotizacion1))
                        cmd.Parameters.AddWithValue("@COTIZACION2", ValorSql(cotizacion2))
                        cmd.Parameters.AddWithValue("@TOTALEXENTA", ValorSql(total_exenta))
                        cmd.Parameters.AddWithValue("@TOTALDESCUENTO", ValorSql(total_descuento))
                        cmd.Parameters.AddWithValue("@ESTADO", ValorSql(estado))
                        cmd.Parameters.AddWithValue("@CODCONDICION", ValorSql(codcondicion))
                        ' The batch's last statement returns the generated CODVENTA. It is read
                        ' here and becomes the link of the instalment row inserted next.
                        dr = cmd.ExecuteReader()
                        If dr.HasRows = True Then
                            dr.Read()
                            codigoven = dr("CODIGO")
                            numCobro = numventa.TrimEnd(" "c)
                            dr.Close()
                        End If

                        Dim cuota As String
                        Dim importe As String
                        Dim saldocuota As String

                        ' Instalment number, amount and balance get the same separator rewrite
                        ' before going through ValorSql.
                        cuota = detcobranza.Rows(i)("CODNUMEROCUOTA")
                        cuota = cuota.Replace(".", "")
                        cuota = cuota.Replace(",", ".")

                        importe = detcobranza.Rows(i)("IMPORTE")
                        importe = importe.Replace(".", "")
                        importe = importe.Replace(",", ".")


                        saldocuota = detcobranza.Rows(i)("SALDOCUOTA")
                        saldocuota = saldocuota.Replace(".", "")
                        saldocuota = saldocuota.Replace(",", ".")

                        sql = ""

                        ' One instalment per sale: CODVENTA is the key just returned, IMPORTECUOTA
                        ' is the row's IMPORTE and SALDOCUOTA its SALDOCUOTA column as given.
                        sql = "INSERT INTO FACTURACOBRAR(CODVENTA, CODNUMEROCUOTA, CODUSUARIO, CODEMPRESA, FECHAVCTO, IMPORTECUOTA, SALDOCUOTA, FECGRA) VALUES (" & codigoven & ", @CUOTA, " & codUsuario & ", " & codEmpresa & ", @FECHAVCTO, @IMPORTE, @SALDOCUOTA, GETDATE()) "

                        cmd.CommandText = sql
                        cmd.Parameters.Clear()
                        cmd.Parameters.AddWithValue("@CUOTA", ValorSql(cuota))
                        ' The due date is sent as the cell's ToString text, without conversion.
                        cmd.Parameters.AddWithValue("@FECHAVCTO", detcobranza.Rows(i)("FECHAVCTO").ToString())
                        cmd.Parameters.AddWithValue("@IMPORTE", ValorSql(importe))
                        cmd.Parameters.AddWithValue("@SALDOCUOTA", ValorSql(saldocuota))
                        cmd.ExecuteNonQuery()

                    End If

                Next

            End If

        Catch ex As Exception
            ' The error is shown to the user and the method reports False; the loop stops at the
            ' failing row.
            MsgBox(ex.ToString)
            Try
            Catch ex2 As SqlException
                Return False
            End Try
            Return False
        Finally
            ' Runs on success and on failure alike, so the connection is released even when False
            ' is returned.
            ser.Cerrar(sqlc)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Creates a receipt in COBRANZAS and, in the same batch, one FACTURAAFECTADA row for each
    ''' detail line whose invoice is found as an ESTADO 5 sale. Callers tag their calls with cobro
    ''' and number them with ii. When ii is 0, cobro is stored in Nrocobro, and MONEDARECIBO and the
    ''' MR rates are recorded as given. Other calls store codMoneda as MONEDARECIBO and reuse
    ''' cotizacion1/2 in place of the MR rates. Everything runs in one transaction that is rolled
    ''' back on error.
    ''' </summary>
    Public Function InsertarRecibo(ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Long, ByVal codMoneda As Long, ByVal monedarecibo As Long, ByVal codComprobante As Long, ByVal codCobrador As Long, ByVal codCliente As String, ByVal codForCobro As Long, ByVal numComprobante As String, ByVal tipcobro As Long, ByVal importeCobro As String, ByVal saldoCobro As String, ByVal fechaCobro As String, ByVal totalDescuento As String, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal cotizacion1mr As String, ByVal cotizacion2mr As String, ByVal vueltomr As String, ByVal fechaProceso As String, ByVal importeRecibo As String, ByVal saldoRecibo As String, ByVal importeRetencion As String, ByVal dtdetalle As DataTable, ByVal cobro As String, ByVal ii As Integer) As Boolean
        Dim importeResto As String
        Dim codigo As Long
        ser.Abrir(sqlc)
        ' The same name is given to Rollback in the Catch block. Every statement of this call runs
        ' in this transaction through cmd.Transaction.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "insertarcobros")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        ' Row index of the detail loops; it also becomes the suffix of the per-row parameter
        ' names.
        Dim i As Integer
        Dim importe As String = ""
        Dim factura As String

        Try
            importeResto = Decimal.Subtract(CDec(importeRecibo), CDec(importeCobro))
            importeResto = importeResto.Replace(".", "")
            importeResto = importeResto.Replace(",", ".")

            'coloco signos para que lo trate como numeric porque si viene vacio no lo trata como tal
            importeCobro = importeCobro.Replace(".", "")
            importeCobro = importeCobro.Replace(",", ".")

            saldoCobro = saldoCobro.Replace(".", "")
            saldoCobro = saldoCobro.Replace(",", ".")

            totalDescuento = totalDescuento.Replace(".", "")
            totalDescuento = totalDescuento.Replace(",", ".")

            cotizacion1 = cotizacion1.Replace(".", "")
            cotizacion1 = cotizacion1.Replace(",", ".")

            cotizacion2 = cotizacion2.Replace(".", "")
            cotizacion2 = cotizacion2.Replace(",", ".")

            cotizacion1mr = cotizacion1mr.Replace(".", "")
            cotizacion1mr = cotizacion1mr.Replace(",", ".")

            cotizacion2mr = cotizacion2mr.Replace(".", "")
            cotizacion2mr = cotizacion2mr.Replace(",", ".")

            vueltomr = vueltomr.Replace(".", "")
            vueltomr = vueltomr.Replace(",", ".")

            importeRecibo = importeRecibo.Replace(".", "")
            importeRecibo = importeRecibo.Replace(",", ".")

            saldoRecibo = saldoRecibo.Replace(".", "")
            saldoRecibo = saldoRecibo.Replace(",", ".")

            ' A call with ii = 0 starts a new receipt group. Nrocobro is updated only here, so
            ' later calls compare against the cobro of the latest call made with ii = 0.
            If ii = 0 Then
                Nrocobro = cobro
                sql = ""
                ' @CODIGO is MAX(CODCOBRANZA) + 1. Inside this transaction, HOLDLOCK keeps the
                ' read range locked until Commit, so another caller making the same read waits.
                ' The FACTURAAFECTADA inserts appended below reuse @CODIGO, which is why they must
                ' be part of this same batch.
                sql = " DECLARE @CODIGO AS NUMERIC(18) " & vbCrLf &
                      " SET @CODIGO = (SELECT ISNULL(MAX(CODCOBRANZA), 0) + 1 FROM COBRANZAS WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf &
                      " INSERT INTO COBRANZAS (CODCOBRANZA, CODUSUARIO, CODEMPRESA, CODSUCURSAL, CODMONEDA, MON_CODMONEDA, " &
                         " MONEDARECIBO, CODCOMPROBANTE, CODCOBRADOR, CODCLIENTE, CODFORCOBRO, NUMCOMPROBANTE, TIPCOBRO, IMPORTECOBRO, " &
                         " SALDOCOBRO, FECHACOBRO, TOTALDESCUENTO, COTIZACION1, COTIZACION2, COTIZACION1MR, COTIZACION2MR, " &
                         " FECGRA, VUELTOMR, FECHAPROCESO, IMPORTERECIBO, SALDORECIBO) " & vbCrLf &
                         " VALUES(@CODIGO, " & codUsuario & ", " & codEmpresa & ", " & codSucursal & ", " &
                         codMoneda & ", " & codMoneda & ", " & monedarecibo & ", " & codComprobante & ", " &
                         codCobrador & ", @CODCLIENTE, " & codForCobro & ", @NUMCOMPROBANTE, " & tipcobro & ", @IMPORTECOBRO, " &
                         "@SALDOCOBRO, @FECHACOBRO, @TOTALDESCUENTO, @COTIZACION1" &
                         ", @COTIZACION2, @COTIZACION1MR, @COTIZACION2MR, GETDATE(), @VUELTOMR, @FECHAPROCESO, " &
                         "@IMPORTERECIBO, @SALDORECIBO) "
                ' This must come before the detail loop. It clears cmd.Parameters, which would
                ' otherwise drop the @CUOTA and @IMPORTEFA parameters added below.
                AgregarParametrosCobranza(codCliente, numComprobante, importeCobro, saldoCobro, fechaCobro, totalDescuento, cotizacion1, cotizacion2, cotizacion1mr, cotizacion2mr, vueltomr, fechaProceso, importeRecibo, saldoRecibo)

                ' The DECLARE for @CODIGOAFECTADA is appended only when there are detail rows,
                ' since only the loop's inserts refer to it.
                If dtdetalle.Rows.Count > 0 Then
                    sql = sql & " DECLARE @CODIGOAFECTADA AS NUMERIC(18) "
                    For i = 0 To dtdetalle.Rows.Count - 1

                        ' Each line makes two lookups. The first decides whether the line is
                        ' applied at all; the second supplies the CODVENTA written literally into
                        ' the insert. Lines whose invoice isn't found are skipped without error.
                        If funcion.Validar_Tabla("CODVENTA", "VENTAS", "ESTADO = 5 AND CODCOMPROBANTE = " & dtdetalle.Rows(i)("CODCOMPROBANTE") & " AND NUMVENTA", dtdetalle.Rows(i)("NRO"), codEmpresa) > 0 Then
                            factura = funcion.Validar_Tabla("ISNULL(CODVENTA,0)", "VENTAS", "ESTADO = 5 AND CODCOMPROBANTE = " & dtdetalle.Rows(i)("CODCOMPROBANTE") & "  AND NUMVENTA", dtdetalle.Rows(i)("NRO"), codEmpresa)
                            importe = dtdetalle.Rows(i)("IMPORTE")
                            importe = importe.Replace(".", "")
                            importe = importe.Replace(",", ".")
                            ' Each appended insert recomputes MAX(CODAFECTADA) + 1 and so sees the
                            ' rows inserted earlier in the same batch. With a current maximum of
                            ' 10, three lines get 11, 12 and 13.
                            sql = sql & " SET @CODIGOAFECTADA = (SELECT ISNULL(MAX(CODAFECTADA), 0) + 1 FROM FACTURAAFECTADA WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf &
                            " INSERT INTO FACTURAAFECTADA(CODAFECTADA, CODUSUARIO, CODEMPRESA, " & vbCrLf &
                            " CODCOBRANZA, CODMONEDA, CODFORCOBRO, CODNUMEROCUOTA, CODVENTA, IMPORTE, FECGRA) " & vbCrLf &
                            " VALUES(@CODIGOAFECTADA, " & codUsuario & ", " & codEmpresa & ", @CODIGO, " & vbCrLf &
                            "" & codMoneda & ", " & codForCobro & ", @CUOTA" & i & ", " & factura & ", @IMPORTEFA" & i & ", GETDATE())"
                            ' Parameter names carry the row index so they stay distinct within one
                            ' batch. If row 1 is skipped, only @CUOTA0/@IMPORTEFA0 and
                            ' @CUOTA2/@IMPORTEFA2 exist, matching the text appended above.
                            cmd.Parameters.AddWithValue("@CUOTA" & i, ValorSql(dtdetalle.Rows(i)("CODNUMEROCUOTA").ToString()))
                            cmd.Parameters.AddWithValue("@IMPORTEFA" & i, ValorSql(importe))
                        Else

                        End If
                    Next
                End If
                ' The receipt and all its applications are sent as one batch with a single
                ' ExecuteNonQuery.
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Else
                ' Handles a later call whose cobro equals the stored one. This branch and the Else
                ' below build their detail rows the same way as the ii = 0 branch.
                If Nrocobro = cobro Then
                    sql = ""
                    sql = " DECLARE @CODIGO AS NUMERIC(18) " & vbCrLf &
                    " SET @CODIGO = (SELECT ISNULL(MAX(CODCOBRANZA), 0) + 1 FROM COBRANZAS WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf &
                    " INSERT INTO COBRANZAS (CODCOBRANZA, CODUSUARIO, CODEMPRESA, CODSUCURSAL, CODMONEDA, MON_CODMONEDA, " &
                      " MONEDARECIBO, CODCOMPROBANTE, CODCOBRADOR, CODCLIENTE, CODFORCOBRO, NUMCOMPROBANTE, TIPCOBRO, IMPORTECOBRO, " &
                      " SALDOCOBRO, FECHACOBRO, TOTALDESCUENTO, COTIZACION1, COTIZACION2, COTIZACION1MR, COTIZACION2MR, " &
                      " FECGRA, VUELTOMR, FECHAPROCESO, IMPORTERECIBO, SALDORECIBO) " & vbCrLf &
                      " VALUES(" & codigo & ", " & codUsuario & ", " & codEmpresa & ", " & codSucursal & ", " &
                      codMoneda & ", " & codMoneda & ", " & codMoneda & ", " & codComprobante & ", " &
                      codCobrador & ", @CODCLIENTE, " & codForCobro & ", @NUMCOMPROBANTE, " & tipcobro & ", @IMPORTECOBRO, " &
                      "@SALDOCOBRO, @FECHACOBRO, @TOTALDESCUENTO, @COTIZACION1" &
                      ", @COTIZACION2, @COTIZACION1MR, @COTIZACION2MR, GETDATE(), @VUELTOMR, @FECHAPROCESO, " &
                      "@IMPORTERECIBO, @SALDORECIBO)"
                    ' cotizacion1 and cotizacion2 are passed twice, so COTIZACION1MR and
                    ' COTIZACION2MR repeat the plain rates on these rows.
                    AgregarParametrosCobranza(codCliente, numComprobante, importeCobro, saldoCobro, fechaCobro, totalDescuento, cotizacion1, cotizacion2, cotizacion1, cotizacion2, vueltomr, fechaProceso, importeRecibo, saldoRecibo)

                    If dtdetalle.Rows.Count > 0 Then
                        sql = sql & " DECLARE @CODIGOAFECTADA AS NUMERIC(18) "
                        ' Same per-line rule as above: only lines found as ESTADO 5 sales get a
                        ' FACTURAAFECTADA row and their indexed parameters.
                        For i = 0 To dtdetalle.Rows.Count - 1

                            If funcion.Validar_Tabla("CODVENTA", "VENTAS", "ESTADO = 5 AND CODCOMPROBANTE = " & dtdetalle.Rows(i)("CODCOMPROBANTE") & " AND NUMVENTA", dtdetalle.Rows(i)("NRO"), codEmpresa) > 0 Then
                                factura = funcion.Validar_Tabla("ISNULL(CODVENTA,0)", "VENTAS", "ESTADO = 5 AND CODCOMPROBANTE = " & dtdetalle.Rows(i)("CODCOMPROBANTE") & "  AND NUMVENTA", dtdetalle.Rows(i)("NRO"), codEmpresa)
                                importe = dtdetalle.Rows(i)("IMPORTE")
                                importe = importe.Replace(".", "")
                                importe = importe.Replace(",", ".")
                                sql = sql & " SET @CODIGOAFECTADA = (SELECT ISNULL(MAX(CODAFECTADA), 0) + 1 FROM FACTURAAFECTADA WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf &
                                " INSERT INTO FACTURAAFECTADA(CODAFECTADA, CODUSUARIO, CODEMPRESA, " & vbCrLf &
                                " CODCOBRANZA, CODMONEDA, CODFORCOBRO, CODNUMEROCUOTA, CODVENTA, IMPORTE, FECGRA) " & vbCrLf &
                               " VALUES(@CODIGOAFECTADA, " & codUsuario & ", " & codEmpresa & ", @CODIGO, " & vbCrLf &
                                "" & codMoneda & ", " & codForCobro & ", @CUOTA" & i & ", " & factura & ", @IMPORTEFA" & i & ", GETDATE())"
                                cmd.Parameters.AddWithValue("@CUOTA" & i, ValorSql(dtdetalle.Rows(i)("CODNUMEROCUOTA").ToString()))
                                cmd.Parameters.AddWithValue("@IMPORTEFA" & i, ValorSql(importe))
                            End If
                        Next
                    End If
                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()

                Else

                    ' A cobro that differs from the stored one still inserts a new receipt keyed
                    ' MAX + 1, but Nrocobro is left unchanged here.
                    sql = ""
                    sql = " DECLARE @CODIGO AS NUMERIC(18) " & vbCrLf &
                          " SET @CODIGO = (SELECT ISNULL(MAX(CODCOBRANZA), 0) + 1 FROM COBRANZAS WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf &
                          " INSERT INTO COBRANZAS (CODCOBRANZA, CODUSUARIO, CODEMPRESA, CODSUCURSAL, CODMONEDA, MON_CODMONEDA, " &
                          " MONEDARECIBO, CODCOMPROBANTE, CODCOBRADOR, CODCLIENTE, CODFORCOBRO, NUMCOMPROBANTE, TIPCOBRO, IMPORTECOBRO, " &
                          " SALDOCOBRO, FECHACOBRO, TOTALDESCUENTO, COTIZACION1, COTIZACION2, COTIZACION1MR, COTIZACION2MR, " &
                          " FECGRA, VUELTOMR, FECHAPROCESO, IMPORTERECIBO, SALDORECIBO) " & vbCrLf &
                          " VALUES(@CODIGO, " & codUsuario & ", " & codEmpresa & ", " & codSucursal & ", " &
                          codMoneda & ", " & codMoneda & ", " & codMoneda & ", " & codComprobante & ", " &
                          codCobrador & ", @CODCLIENTE, " & codForCobro & ", @NUMCOMPROBANTE, " & tipcobro & ", @IMPORTECOBRO, " &
                          "@SALDOCOBRO, @FECHACOBRO, @TOTALDESCUENTO, @COTIZACION1" &
                          ", @COTIZACION2, @COTIZACION1MR, @COTIZACION2MR, GETDATE(), @VUELTOMR, @FECHAPROCESO, " &
                          "@IMPORTERECIBO, @SALDORECIBO)"
                    ' Same parameter set as the branch above, again with the plain rates standing
                    ' in for the MR rates.
                    AgregarParametrosCobranza(codCliente, numComprobante, importeCobro, saldoCobro, fechaCobro, totalDescuento, cotizacion1, cotizacion2, cotizacion1, cotizacion2, vueltomr, fechaProceso, importeRecibo, saldoRecibo)

                    If dtdetalle.Rows.Count > 0 Then
                        sql = sql & " DECLARE @CODIGOAFECTADA AS NUMERIC(18) "
                        For i = 0 To dtdetalle.Rows.Count - 1

                            If funcion.Validar_Tabla("CODVENTA", "VENTAS", "ESTADO = 5 AND CODCOMPROBANTE = " & dtdetalle.Rows(i)("CODCOMPROBANTE") & " AND NUMVENTA", dtdetalle.Rows(i)("NRO"), codEmpresa) > 0 Then
                                factura = funcion.Validar_Tabla("ISNULL(CODVENTA,0)", "VENTAS", "ESTADO = 5 AND CODCOMPROBANTE = " & dtdetalle.Rows(i)("CODCOMPROBANTE") & "  AND NUMVENTA", dtdetalle.Rows(i)("NRO"), codEmpresa)
                                importe = dtdetalle.Rows(i)("IMPORTE")
                                importe = importe.Replace(".", "")
                                importe = importe.Replace(",", ".")
                                sql = sql & " SET @CODIGOAFECTADA = (SELECT ISNULL(MAX(CODAFECTADA), 0) + 1 FROM FACTURAAFECTADA WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf &
                                " INSERT INTO FACTURAAFECTADA(CODAFECTADA, CODUSUARIO, CODEMPRESA, " & vbCrLf &
                                " CODCOBRANZA, CODMONEDA, CODFORCOBRO, CODNUMEROCUOTA, CODVENTA, IMPORTE, FECGRA) " & vbCrLf &
                               " VALUES(@CODIGOAFECTADA, " & codUsuario & ", " & codEmpresa & ", @CODIGO, " & vbCrLf &
                                "" & codMoneda & ", " & codForCobro & ", @CUOTA" & i & ", " & factura & ", @IMPORTEFA" & i & ", GETDATE())"
                                cmd.Parameters.AddWithValue("@CUOTA" & i, ValorSql(dtdetalle.Rows(i)("CODNUMEROCUOTA").ToString()))
                                cmd.Parameters.AddWithValue("@IMPORTEFA" & i, ValorSql(importe))
                            End If
                        Next
                    End If
                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()

                End If
            End If
            ' Commit is reached only after the batch has run, so the receipt and its applications
            ' are stored together or not at all.
            myTrans.Commit()
        Catch ex As Exception
            ' Rollback is attempted with the transaction's name. If that itself throws a
            ' SqlException, the method still returns False.
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("insertarcobros")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Adds another payment to an existing receipt as a new COBRANZAS row reusing codCobranza.
    ''' Afterwards every row of that receipt gets the recomputed IMPORTERECIBO. Both statements
    ''' share one transaction.
    ''' </summary>
    Public Function ActualizarRecibo(ByVal codCobranza As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Long, ByVal codMoneda As Long, ByVal codComprobante As Long, ByVal codCobrador As Long, ByVal codCliente As String, ByVal codForCobro As Long, ByVal numComprobante As String, ByVal tipcobro As Long, ByVal importeCobro As String, ByVal saldoCobro As String, ByVal fechaCobro As String, ByVal totalDescuento As String, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal vueltomr As String, ByVal fechaProceso As String, ByVal importeRecibo As String, ByVal saldoRecibo As String) As Boolean

        ' The connection is opened and the transaction begun before the Try, so a failure here is
        ' not handled by the Catch below.
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "insertarcobros")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            ' The passed codCliente and codCobrador are replaced with what the lookups return for
            ' the stored receipt, so the new row carries the same client and collector as the
            ' existing ones.
            codCliente = funcion.Validar_Tabla("CODCLIENTE", "COBRANZAS", "CODCOBRANZA", codCobranza, codEmpresa)
            codCobrador = funcion.Validar_Tabla("CODCOBRADOR", "COBRANZAS", "CODCOBRANZA", codCobranza, codEmpresa)

            importeCobro = importeCobro.Replace(".", "")
            importeCobro = importeCobro.Replace(",", ".")

            saldoCobro = saldoCobro.Replace(".", "")
            saldoCobro = saldoCobro.Replace(",", ".")

            totalDescuento = totalDescuento.Replace(".", "")
            totalDescuento = totalDescuento.Replace(",", ".")

            cotizacion1 = cotizacion1.Replace(".", "")
            cotizacion1 = cotizacion1.Replace(",", ".")

            cotizacion2 = cotizacion2.Replace(".", "")
            cotizacion2 = cotizacion2.Replace(",", ".")

            vueltomr = vueltomr.Replace(".", "")
            vueltomr = vueltomr.Replace(",", ".")


            ' The new total is the amount passed in plus the current SUM(IMPORTECOBRO) of this
            ' receipt's rows with the same CODFORCOBRO. For example, 20000 passed with 30000
            ' already stored gives 50000. CDec reads the text with the current culture, so it must
            ' still be unconverted at this point; the separator rewrite follows.
            importeRecibo = Convert.ToDouble(CDec(importeRecibo)) + CDbl(funcion.Descripcion_Tabla("''), SUM(IMPORTECOBRO", "COBRANZAS", "CODFORCOBRO = " & codForCobro & " AND CODCOBRANZA", codCobranza, codEmpresa))

            importeRecibo = importeRecibo.Replace(".", "")
            importeRecibo = importeRecibo.Replace(",", ".")

            saldoRecibo = saldoRecibo.Replace(".", "")
            saldoRecibo = saldoRecibo.Replace(",", ".")

            sql = ""
            ' No new key is made here. The row takes codCobranza, so the receipt gains an
            ' additional COBRANZAS row under the same CODCOBRANZA.
            sql = " INSERT INTO COBRANZAS (CODCOBRANZA, CODUSUARIO, CODEMPRESA, CODSUCURSAL, CODMONEDA, MON_CODMONEDA, " &
                  " MONEDARECIBO, CODCOMPROBANTE, CODCOBRADOR, CODCLIENTE, CODFORCOBRO, NUMCOMPROBANTE, TIPCOBRO, IMPORTECOBRO, " &
                  " SALDOCOBRO, FECHACOBRO, TOTALDESCUENTO, COTIZACION1, COTIZACION2, COTIZACION1MR, COTIZACION2MR, " &
                  " FECGRA, VUELTOMR, FECHAPROCESO, IMPORTERECIBO, SALDORECIBO) " & vbCrLf &
                  " VALUES(" & codCobranza & ", " & codUsuario & ", " & codEmpresa & ", " & codSucursal & ", " & codMoneda & ", " & codMoneda & ", " & codMoneda & ", " & codComprobante & ", " &
                  codCobrador & ", @CODCLIENTE, " & codForCobro & ", @NUMCOMPROBANTE, " & tipcobro & ", @IMPORTECOBRO, " &
                  "@SALDOCOBRO, @FECHACOBRO, @TOTALDESCUENTO, @COTIZACION1" &
                  ", @COTIZACION2, @COTIZACION1MR, @COTIZACION2MR, GETDATE(), @VUELTOMR, @FECHAPROCESO, " &
                  "@IMPORTERECIBO, @SALDORECIBO)"
            AgregarParametrosCobranza(codCliente, numComprobante, importeCobro, saldoCobro, fechaCobro, totalDescuento, cotizacion1, cotizacion2, cotizacion1, cotizacion2, vueltomr, fechaProceso, importeRecibo, saldoRecibo)

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            ' This runs after the insert and touches every row with this CODCOBRANZA, so the older
            ' rows end up with the same IMPORTERECIBO as the row just added.
            sql = "UPDATE COBRANZAS SET IMPORTERECIBO = " & importeRecibo & " WHERE CODCOBRANZA = " & codCobranza

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' Both statements become permanent together; a failure in the UPDATE also undoes the
            ' INSERT.
            myTrans.Commit()
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("insertarcobros")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Adds to a payment form already on the receipt instead of inserting a row. The rows with this
    ''' CODCOBRANZA and CODFORCOBRO get an IMPORTECOBRO increased by the amount passed. Their
    ''' IMPORTERECIBO becomes the passed receipt amount plus the receipt's current total over all
    ''' forms.
    ''' </summary>
    Public Function ActualizarMismoRecibo(ByVal codCobranza As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Long, ByVal codMoneda As Long, ByVal codComprobante As Long, ByVal codCobrador As Long, ByVal codCliente As String, ByVal codForCobro As Long, ByVal numComprobante As String, ByVal tipcobro As Long, ByVal importeCobro As String, ByVal saldoCobro As String, ByVal fechaCobro As String, ByVal totalDescuento As String, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal vueltomr As String, ByVal fechaProceso As String, ByVal importeRecibo As String, ByVal saldoRecibo As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "insertarcobros")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            codCliente = funcion.Validar_Tabla("CODCLIENTE", "COBRANZAS", "CODCOBRANZA", codCobranza, codEmpresa)
            codCobrador = funcion.Validar_Tabla("CODCOBRADOR", "COBRANZAS", "CODCOBRANZA", codCobranza, codEmpresa)

            ' Example: this form already sums 10000 and 2000 is passed, giving 12000. The sum is
            ' read before the UPDATE runs, so it does not yet include the amount being added.
            importeCobro = Convert.ToDouble(CDec(importeCobro)) + CDbl(funcion.Descripcion_Tabla("''), SUM(IMPORTECOBRO", "COBRANZAS", "CODFORCOBRO = " & codForCobro & " AND CODCOBRANZA", codCobranza, codEmpresa))

            importeCobro = importeCobro.Replace(".", "")
            importeCobro = importeCobro.Replace(",", ".")

            saldoCobro = saldoCobro.Replace(".", "")
            saldoCobro = saldoCobro.Replace(",", ".")

            totalDescuento = totalDescuento.Replace(".", "")
            totalDescuento = totalDescuento.Replace(",", ".")

            cotizacion1 = cotizacion1.Replace(".", "")
            cotizacion1 = cotizacion1.Replace(",", ".")

            cotizacion2 = cotizacion2.Replace(".", "")
            cotizacion2 = cotizacion2.Replace(",", ".")

            vueltomr = vueltomr.Replace(".", "")
            vueltomr = vueltomr.Replace(",", ".")

            ' Here the sum has no CODFORCOBRO filter. With forms at 10000 and 5000 and 2000
            ' passed, IMPORTERECIBO becomes 17000. Only this form's rows are updated, so rows of
            ' other forms keep their previous IMPORTERECIBO.
            importeRecibo = Convert.ToDouble(CDec(importeRecibo)) + CDbl(funcion.Descripcion_Tabla("''), SUM(IMPORTECOBRO", "COBRANZAS", "CODCOBRANZA", codCobranza, codEmpresa))

            importeRecibo = importeRecibo.Replace(".", "")
            importeRecibo = importeRecibo.Replace(",", ".")

            saldoRecibo = saldoRecibo.Replace(".", "")
            saldoRecibo = saldoRecibo.Replace(",", ".")

            sql = ""
            ' Both totals are pasted into the SQL text after the "." decimal rewrite, since this
            ' statement uses no parameters.
            sql = " UPDATE COBRANZAS SET IMPORTECOBRO = " & importeCobro & ", " & vbCrLf &
                  " IMPORTERECIBO = " & importeRecibo & " " & vbCrLf &
                  " WHERE CODCOBRANZA = " & codCobranza & vbCrLf &
                  " AND CODFORCOBRO = " & codForCobro

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("insertarcobros")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Links a sale instalment to a receipt with one FACTURAAFECTADA row, in its own transaction. A
    ''' codCobranza of 0 is replaced with what funcion.Maximo returns for COBRANZAS.CODCOBRANZA, and
    ''' a codForCobro of 0 with 1. The sale is looked up by comprobante and number among ESTADO 5
    ''' sales.
    ''' </summary>
    Public Function InsertarFacturaAfectada(ByVal codCobranza As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codMoneda As Long, ByVal codForCobro As Long, ByVal codNumeroCuota As Long, ByVal comprobante As String, ByVal nro As String, ByVal importe As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "insertarcobros")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            If codCobranza = 0 Then codCobranza = funcion.Maximo("CODCOBRANZA", "COBRANZAS")
            If codForCobro = 0 Then codForCobro = 1
            ' The looked-up code is placed in the SQL text as is, so the statement needs the
            ' lookup to yield a numeric value.
            Dim codventa As String = funcion.Validar_Tabla("ISNULL(CODVENTA,0)", "VENTAS", "ESTADO = 5 AND CODCOMPROBANTE = " & comprobante & "  AND NUMVENTA", nro, codEmpresa)

            importe = importe.Replace(".", "")
            importe = importe.Replace(",", ".")

            sql = ""
            ' The key is MAX(CODAFECTADA) + 1, with the update locks held until Commit; on an
            ' empty table it is 1.
            sql = " DECLARE @CODIGO AS NUMERIC(18) " & vbCrLf &
                  " SET @CODIGO = (SELECT ISNULL(MAX(CODAFECTADA), 0) + 1 FROM FACTURAAFECTADA WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf &
                  " INSERT INTO FACTURAAFECTADA(CODAFECTADA, CODUSUARIO, CODEMPRESA, " & vbCrLf &
                  " CODCOBRANZA, CODMONEDA, CODFORCOBRO, CODNUMEROCUOTA, CODVENTA, IMPORTE, FECGRA) " & vbCrLf &
                  " VALUES(@CODIGO, " & codUsuario & ", " & codEmpresa & ", " & codCobranza & ", " & vbCrLf &
                  "" & codMoneda & ", " & codForCobro & ", " & codNumeroCuota & ", " & codventa & ", @IMPORTE, GETDATE())"

            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@IMPORTE", ValorSql(importe))
            cmd.ExecuteNonQuery()
            ' Cleared again after execution so the next method using the shared cmd does not
            ' inherit @IMPORTE.
            cmd.Parameters.Clear()

            myTrans.Commit()
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("insertarcobros")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Records one received cheque against a receipt, in its own transaction. The cheque is
    ''' inserted only when two conditions hold: no stored cheque of the same client and bank
    ''' contains this number, and the receipt has a CODFORCOBRO 2 row. Otherwise nothing is written,
    ''' yet the method still commits and returns True.
    ''' </summary>
    Public Function InsertarChequeRecibido(ByVal codCobranza As Long, ByVal numCheque As String, ByVal codMoneda As Long, ByVal codSucursal As Long, ByVal codBanco As Long, ByVal codEstado As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal fechavcto As String, ByVal importe As String, ByVal librador As String, ByVal codcliente As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "insertarcobros")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            ' A codCobranza of 0 is replaced with funcion.Maximo's result for
            ' COBRANZAS.CODCOBRANZA.
            If codCobranza = 0 Then codCobranza = funcion.Maximo("CODCOBRANZA", "COBRANZAS")

            importe = importe.Replace(".", "")
            importe = importe.Replace(",", ".")

            Dim cantidadcheques As Integer
            ' Counts cheques of this client and bank, joined through their receipt, whose number
            ' contains numCheque anywhere. Because LIKE has % on both sides, a stored 12345/2 is
            ' counted together with 12345.
            cmd.CommandText = "SELECT COUNT(*) FROM CHEQUERECIBIDO C INNER JOIN COBRANZAS Z ON C.CODCOBRANZA = Z.CODCOBRANZA " &
                              "WHERE Z.CODCLIENTE = @CODCLIENTE AND C.CODBANCO = " & codBanco & " AND C.NUMCHEQUE LIKE '%' + @NUMCHEQUE + '%'"
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CODCLIENTE", ValorSql(codcliente))
            cmd.Parameters.AddWithValue("@NUMCHEQUE", If(numCheque, ""))
            ' ExecuteScalar returns the single COUNT value, converted to an Integer for the tests
            ' below.
            cantidadcheques = Convert.ToInt32(cmd.ExecuteScalar())
            cmd.Parameters.Clear()

            If cantidadcheques > 0 Then
                numCheque = numCheque & "/" & cantidadcheques + 1
            End If

            ' Only a zero count leads to an insert, so a number already matching this client and
            ' bank is not stored again.
            If cantidadcheques <= 0 Then

                ' The lookup must find a row of this receipt with CODFORCOBRO 2 before the cheque
                ' is inserted.
                If funcion.Validar_Tabla("CODCOBRANZA", "COBRANZAS", "CODCOBRANZA = " & codCobranza & " AND CODFORCOBRO", 2, codEmpresa) > 0 Then
                    sql = ""
                    ' Fixed values: COB_CODMONEDA 1, CODFORCOBRO 2, COTIZACION1 1, COTIZACION2 0
                    ' and CODCREDITO NULL. Everything else comes from the arguments.
                    sql = " INSERT INTO CHEQUERECIBIDO(NUMCHEQUE, CODMONEDA, CODSUCURSAL, CODBANCO, CODCOBRANZA, COB_CODMONEDA, " & vbCrLf &
                          " CODFORCOBRO, CODESTADO, CODUSUARIO, CODEMPRESA, FECHAVCTO, IMPORTE, COTIZACION1, COTIZACION2, FECGRA, " & vbCrLf &
                          " LIBRADOR, CODCREDITO) " & vbCrLf &
                          " VALUES(@NUMCHEQUE, " & codMoneda & ", " & codSucursal & ", " & codBanco & ", " &
                          codCobranza & ", " & 1 & ", " & vbCrLf &
                          " " & 2 & ", " & codEstado & ", " & codUsuario & ", " & codEmpresa & ", @FECHAVCTO, @IMPORTE, " & vbCrLf &
                          " " & 1 & ", " & 0 & ", GETDATE(), @LIBRADOR, NULL)"

                    cmd.CommandText = sql
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@NUMCHEQUE", If(numCheque, ""))
                    cmd.Parameters.AddWithValue("@LIBRADOR", If(librador, ""))
                    cmd.Parameters.AddWithValue("@FECHAVCTO", If(fechavcto, ""))
                    cmd.Parameters.AddWithValue("@IMPORTE", ValorSql(importe))
                    cmd.ExecuteNonQuery()
                    cmd.Parameters.Clear()

                End If

            End If

            ' Commits even when the insert was skipped; the result is True in both cases.
            myTrans.Commit()
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("insertarcobros")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Records a cheque that arrives without a receipt by first creating one. It inserts a
    ''' COBRANZAS row for the whole cheque amount with CODFORCOBRO 2, then the CHEQUERECIBIDO row
    ''' linked to it. Both inserts share one transaction, so a failure in the second also removes
    ''' the first.
    ''' </summary>
    Public Function InsertarChequeSinRecibo(ByVal numCheque As String, ByVal codMoneda As Long, ByVal codSucursal As Long, ByVal codBanco As Long, ByVal codEstado As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal fechavcto As String, ByVal importe As String, ByVal librador As String, ByVal codCobrador As Long, ByVal codCliente As Long, ByVal fechaCobro As String) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "insertarcobros")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            importe = importe.Replace(".", "")
            importe = importe.Replace(",", ".")

            ' IMPORTE fills both IMPORTECOBRO and IMPORTERECIBO. Comprobante and its number are
            ' NULL, TIPCOBRO is 1, balances, discount and change are 0, and the rates are 1 and 0.
            ' FECHAPROCESO is today's date as written by Now.ToShortDateString in the local date
            ' format.
            sql = " DECLARE @CODIGO AS NUMERIC(18) " & vbCrLf &
                  " SET @CODIGO = (SELECT ISNULL(MAX(CODCOBRANZA), 0) + 1 FROM COBRANZAS WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf &
                  " INSERT INTO COBRANZAS (CODCOBRANZA, CODUSUARIO, CODEMPRESA, CODSUCURSAL, CODMONEDA, MON_CODMONEDA, " &
                     " MONEDARECIBO, CODCOMPROBANTE, CODCOBRADOR, CODCLIENTE, CODFORCOBRO, NUMCOMPROBANTE, TIPCOBRO, IMPORTECOBRO, " &
                     " SALDOCOBRO, FECHACOBRO, TOTALDESCUENTO, COTIZACION1, COTIZACION2, COTIZACION1MR, COTIZACION2MR, " &
                     " FECGRA, VUELTOMR, FECHAPROCESO, IMPORTERECIBO, SALDORECIBO) " & vbCrLf &
                     " VALUES(@CODIGO, " & codUsuario & ", " & codEmpresa & ", " & codSucursal & ", " & codMoneda & ", " &
                     codMoneda & ", " & codMoneda & ", " & "NULL" & ", " & codCobrador & ", " & codCliente & ", " &
                     2 & ", " & "NULL" & ", " & 1 & ", @IMPORTE, " & 0 & ", @FECHACOBRO, " & 0 & ", " &
                     1 & ", " & 0 & ", " & 1 & ", " & 0 & ", GETDATE(), " & 0 & ", " & "'" & Now.ToShortDateString & "', @IMPORTE" &
                     ", " & 0 & ")"

            ' Only @IMPORTE and @FECHACOBRO are parameters here; all other values are literals in
            ' the text.
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@IMPORTE", ValorSql(importe))
            cmd.Parameters.AddWithValue("@FECHACOBRO", If(fechaCobro, ""))
            cmd.ExecuteNonQuery()

            ' Unlike InsertarChequeRecibido, this count covers every cheque of the bank, whatever
            ' its client.
            cmd.CommandText = "SELECT COUNT(*) FROM CHEQUERECIBIDO WHERE CODBANCO = " & codBanco & " AND NUMCHEQUE LIKE '%' + @NUMCHEQUE + '%'"
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@NUMCHEQUE", If(numCheque, ""))
            Dim rowid As Integer = Convert.ToInt32(cmd.ExecuteScalar())
            cmd.Parameters.Clear()

            ' A repeated number gets a suffix. With 2 matching cheques, 12345 becomes 12345/3,
            ' because the addition is evaluated before the string concatenation.
            If rowid > 0 Then
                numCheque = numCheque & "/" & rowid + 1
            End If
            sql = ""
            ' Plain MAX without + 1 finds the receipt inserted above, since its key was MAX + 1
            ' and this read runs after it in the same transaction.
            sql = " DECLARE @CODIGO AS NUMERIC(18) " & vbCrLf &
            " SET @CODIGO = (SELECT ISNULL(MAX(CODCOBRANZA), 0) FROM COBRANZAS) " & vbCrLf &
            " INSERT INTO CHEQUERECIBIDO(NUMCHEQUE, CODMONEDA, CODSUCURSAL, CODBANCO, CODCOBRANZA, COB_CODMONEDA, " & vbCrLf &
            " CODFORCOBRO, CODESTADO, CODUSUARIO, CODEMPRESA, FECHAVCTO, IMPORTE, COTIZACION1, COTIZACION2, FECGRA, " & vbCrLf &
            " LIBRADOR, CODCREDITO) " & vbCrLf &
            " VALUES(@NUMCHEQUE, " & codMoneda & ", " & codSucursal & ", " & codBanco & ", @CODIGO, " & 1 & ", " & vbCrLf &
            " " & 2 & ", " & codEstado & ", " & codUsuario & ", " & codEmpresa & ", @FECHAVCTO, @IMPORTE, " & vbCrLf &
            " " & 1 & ", " & 0 & ", GETDATE(), @LIBRADOR, NULL)"

            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@NUMCHEQUE", If(numCheque, ""))
            cmd.Parameters.AddWithValue("@LIBRADOR", If(librador, ""))
            cmd.Parameters.AddWithValue("@FECHAVCTO", If(fechavcto, ""))
            cmd.Parameters.AddWithValue("@IMPORTE", ValorSql(importe))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            ' Commit covers both the receipt and the cheque.
            myTrans.Commit()
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("insertarcobros")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Recalculates each instalment's SALDOCUOTA, then each receipt's TIPCOBRO from its
    ''' applications, in one transaction. None of the three statements filters by company, so every
    ''' row of these tables is recalculated.
    ''' </summary>
    Public Function ActualizarSaldoClientes() As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "actualizarcobros")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            ' SALDOCUOTA becomes IMPORTECUOTA minus everything applied to that sale and
            ' instalment. For example, 100000 with applications of 30000 and 20000 leaves 50000.
            ' Through ISNULL, an instalment with no applications gets back its full amount.
            sql = " UPDATE FACTURACOBRAR SET SALDOCUOTA = IMPORTECUOTA - " &
                  " ISNULL((SELECT SUM(IMPORTE) FROM FACTURAAFECTADA FA WHERE FA.CODVENTA = FACTURACOBRAR.CODVENTA AND FA.CODNUMEROCUOTA = FACTURACOBRAR.CODNUMEROCUOTA), 0)"
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' Receipts without any FACTURAAFECTADA row get TIPCOBRO 0.
            sql = " UPDATE COBRANZAS SET TIPCOBRO = 0 " & vbCrLf &
                  "WHERE (SELECT COUNT(*) FROM FACTURAAFECTADA FA WHERE FA.CODCOBRANZA = COBRANZAS.CODCOBRANZA) = 0"
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' Receipts with applications get TIPCOBRO 1 only when IMPORTERECIBO equals the applied
            ' total exactly. A receipt of 50000 with 40000 applied keeps whatever TIPCOBRO it
            ' already had.
            sql = " UPDATE COBRANZAS SET TIPCOBRO = 1 " & vbCrLf &
                  "WHERE (SELECT COUNT(*) FROM FACTURAAFECTADA FA WHERE FA.CODCOBRANZA = COBRANZAS.CODCOBRANZA) > 0 AND IMPORTERECIBO = " &
                  "(SELECT SUM(IMPORTE) FROM FACTURAAFECTADA FA WHERE FA.CODCOBRANZA = COBRANZAS.CODCOBRANZA)"
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' The three updates become permanent together, or all are rolled back by name in the
            ' Catch block.
            myTrans.Commit()
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("actualizarcobros")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return True
    End Function

    Public Function InsertarReciboDesdeNc(ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Long, ByVal codMoneda As Long, ByVal monedarecibo As Long, ByVal codComprobante As Long, ByVal codCobrador As Long, ByVal codCliente As String, ByVal codForCobro As Long, ByVal numComprobante As String, ByVal tipcobro As Long, ByVal importeCobro As String, ByVal saldoCobro As String, ByVal fechaCobro As String, ByVal totalDescuento As String, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal cotizacion1mr As String, ByVal cotizacion2mr As String, ByVal vueltomr As String, ByVal fechaProceso As String, ByVal importeRecibo As String, ByVal saldoRecibo As String, ByVal importeRetencion As String, ByVal dtdetalle As DataTable, ByVal cobro As String, ByVal ii As Integer, ByVal codnumerocuota As String, ByVal n1 As String, ByVal n2 As String, ByVal codcompronc As String) As Boolean
        Dim importeResto As String
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "insertarcobros")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Dim importe As String = ""

        Try
            importeResto = Decimal.Subtract(CDec(importeRecibo), CDec(importeCobro))
            importeResto = importeResto.Replace(".", "")
            importeResto = importeResto.Replace(",", ".")

            'coloco signos para que lo trate como numeric porque si viene vacio no lo trata como tal
            importeCobro = importeCobro.Replace(".", "")
            importeCobro = importeCobro.Replace(",", ".")

            saldoCobro = saldoCobro.Replace(".", "")
            saldoCobro = saldoCobro.Replace(",", ".")

            totalDescuento = totalDescuento.Replace(".", "")
            totalDescuento = totalDescuento.Replace(",", ".")

            cotizacion1 = cotizacion1.Replace(".", "")
            cotizacion1 = cotizacion1.Replace(",", ".")

            cotizacion2 = cotizacion2.Replace(".", "")
            cotizacion2 = cotizacion2.Replace(",", ".")

            cotizacion1mr = cotizacion1mr.Replace(".", "")
            cotizacion1mr = cotizacion1mr.Replace(",", ".")

            cotizacion2mr = cotizacion2mr.Replace(".", "")
            cotizacion2mr = cotizacion2mr.Replace(",", ".")

            vueltomr = vueltomr.Replace(".", "")
            vueltomr = vueltomr.Replace(",", ".")

            importeRecibo = importeRecibo.Replace(".", "")
            importeRecibo = importeRecibo.Replace(",", ".")

            saldoRecibo = saldoRecibo.Replace(".", "")
            saldoRecibo = saldoRecibo.Replace(",", ".")

            sql = ""
            ' The common parameters are set before the conditional text is built. The two
            ' parameters added later go on top of them without another Clear.
            AgregarParametrosCobranza(codCliente, numComprobante, importeCobro, saldoCobro, fechaCobro, totalDescuento, cotizacion1, cotizacion2, cotizacion1mr, cotizacion2mr, vueltomr, fechaProceso, importeRecibo, saldoRecibo)
            ' The same lookup is repeated below. The second block uses the @CODIGO declared in
            ' this one, so both must take the same branch for the batch to run.
            If funcion.Validar_Tabla("CODVENTA", "VENTAS", "ESTADO = 5 AND CODCOMPROBANTE = " & n2 & " AND NUMVENTA", n1, codEmpresa) > 0 Then

                sql = " DECLARE @CODIGO AS NUMERIC(18) " & vbCrLf &
                      " SET @CODIGO = (SELECT ISNULL(MAX(CODCOBRANZA), 0) + 1 FROM COBRANZAS WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf &
                      " INSERT INTO COBRANZAS (CODCOBRANZA, CODUSUARIO, CODEMPRESA, CODSUCURSAL, CODMONEDA, MON_CODMONEDA, " &
                      " MONEDARECIBO, CODCOMPROBANTE, CODCOBRADOR, CODCLIENTE, CODFORCOBRO, NUMCOMPROBANTE, TIPCOBRO, IMPORTECOBRO, " &
                      " SALDOCOBRO, FECHACOBRO, TOTALDESCUENTO, COTIZACION1, COTIZACION2, COTIZACION1MR, COTIZACION2MR, " &
                      " FECGRA, VUELTOMR, FECHAPROCESO, IMPORTERECIBO, SALDORECIBO) " & vbCrLf &
                      " VALUES(@CODIGO, " & codUsuario & ", " & codEmpresa & ", " & codSucursal & ", " &
                      codMoneda & ", " & codMoneda & ", " & monedarecibo & ", " & codComprobante & ", " &
                      codCobrador & ", @CODCLIENTE, " & codForCobro & ", @NUMCOMPROBANTE, " & tipcobro & ", @IMPORTECOBRO, " &
                      "@SALDOCOBRO, @FECHACOBRO, @TOTALDESCUENTO, @COTIZACION1" &
                      ", @COTIZACION2, @COTIZACION1MR, @COTIZACION2MR, GETDATE(), @VUELTOMR, @FECHAPROCESO, " &
                      "@IMPORTERECIBO, @SALDORECIBO) " & vbCrLf

            End If

            sql = sql & " DECLARE @CODIGOAFECTADA AS NUMERIC(18) "

            If funcion.Validar_Tabla("CODVENTA", "VENTAS", "ESTADO = 5 AND CODCOMPROBANTE = " & n2 & " AND NUMVENTA", n1, codEmpresa) > 0 Then

                ' fact is the sale's code, written literally into the insert.
                Dim fact As String = funcion.Validar_Tabla("ISNULL(CODVENTA,0)", "VENTAS", "ESTADO = 5 AND CODCOMPROBANTE = " & n2 & "  AND NUMVENTA", n1, codEmpresa)

                ' The applied amount is @IMPORTECOBRO, the same value stored as the receipt's
                ' IMPORTECOBRO and the credit note's IMPORTE.
                sql = sql & " SET @CODIGOAFECTADA = (SELECT ISNULL(MAX(CODAFECTADA), 0) + 1 FROM FACTURAAFECTADA WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf &
                "" &
                " INSERT INTO FACTURAAFECTADA(CODAFECTADA, CODUSUARIO, CODEMPRESA, " &
                " CODCOBRANZA, CODMONEDA, CODFORCOBRO, CODNUMEROCUOTA, CODVENTA, IMPORTE, FECGRA) " & vbCrLf &
                " VALUES(@CODIGOAFECTADA, " & codUsuario & ", " & codEmpresa & ", @CODIGO, " & vbCrLf &
                "" & codMoneda & ", " & codForCobro & ", @CODNUMEROCUOTA, " & fact & ", @IMPORTECOBRO, GETDATE())" & vbCrLf
                cmd.Parameters.AddWithValue("@CODNUMEROCUOTA", ValorSql(codnumerocuota))

                ' The credit note stores the receipt's comprobante number as NUMNOTACREDITO,
                ' codcompronc as its comprobante, ESTADO 0, and codMoneda as both CODMONEDA and
                ' CODMONEDANC.
                sql = sql & " INSERT INTO NOTACREDITO(CODCOBRANZA, CODMONEDA, CODFORCOBRO, " & vbCrLf &
                " CODCOMPROBANTE, NUMNOTACREDITO, IMPORTE, ESTADO, CODMONEDANC, COTIZACION1, COTIZACION2) " & vbCrLf &
                " VALUES(@CODIGO, " & codMoneda & ", " & codForCobro & ", @CODCOMPRONC, @NUMCOMPROBANTE, @IMPORTECOBRO, " &
                " " & 0 & "," & codMoneda & ", @COTIZACION1, @COTIZACION2 )"
                cmd.Parameters.AddWithValue("@CODCOMPRONC", ValorSql(codcompronc))

            Else

            End If

            ' Receipt, application and credit note go in a single ExecuteNonQuery, so they share
            ' @CODIGO.
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            myTrans.Commit()
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("insertarcobros")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Adds the fourteen parameters shared by the COBRANZAS inserts, after clearing cmd.Parameters.
    ''' It must therefore be called before any statement-specific parameters are added. Amounts are
    ''' expected to be rewritten with "." decimals already. All values go as strings for SQL Server
    ''' to convert to the column types. The two dates are sent as given, with Nothing becoming an
    ''' empty string.
    ''' </summary>
    Private Sub AgregarParametrosCobranza(ByVal codCliente As String, ByVal numComprobante As String, ByVal importeCobro As String, ByVal saldoCobro As String, ByVal fechaCobro As String, ByVal totalDescuento As String, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal cotizacion1mr As String, ByVal cotizacion2mr As String, ByVal vueltomr As String, ByVal fechaProceso As String, ByVal importeRecibo As String, ByVal saldoRecibo As String)
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@CODCLIENTE", ValorSql(codCliente))
        cmd.Parameters.AddWithValue("@NUMCOMPROBANTE", ValorSql(numComprobante))
        cmd.Parameters.AddWithValue("@IMPORTECOBRO", ValorSql(importeCobro))
        cmd.Parameters.AddWithValue("@SALDOCOBRO", ValorSql(saldoCobro))
        cmd.Parameters.AddWithValue("@FECHACOBRO", If(fechaCobro, ""))
        cmd.Parameters.AddWithValue("@TOTALDESCUENTO", ValorSql(totalDescuento))
        cmd.Parameters.AddWithValue("@COTIZACION1", ValorSql(cotizacion1))
        cmd.Parameters.AddWithValue("@COTIZACION2", ValorSql(cotizacion2))
        cmd.Parameters.AddWithValue("@COTIZACION1MR", ValorSql(cotizacion1mr))
        cmd.Parameters.AddWithValue("@COTIZACION2MR", ValorSql(cotizacion2mr))
        cmd.Parameters.AddWithValue("@VUELTOMR", ValorSql(vueltomr))
        cmd.Parameters.AddWithValue("@FECHAPROCESO", If(fechaProceso, ""))
        cmd.Parameters.AddWithValue("@IMPORTERECIBO", ValorSql(importeRecibo))
        cmd.Parameters.AddWithValue("@SALDORECIBO", ValorSql(saldoRecibo))
    End Sub

    ''' <summary>
    ''' Maps Nothing, and the text NULL in any letter case with or without surrounding spaces ("
    ''' null "), to DBNull.Value, so the column receives SQL NULL. Any other text is returned
    ''' unchanged and is not trimmed.
    ''' </summary>
    Private Shared Function ValorSql(ByVal valor As String) As Object
        If valor Is Nothing OrElse String.Equals(valor.Trim(), "NULL", StringComparison.OrdinalIgnoreCase) Then
            Return DBNull.Value
        End If
        Return valor
    End Function

#End Region

End Class
