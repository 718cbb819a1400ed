' Records stock adjustments against a SQL Server database, and reads them back. Insertar, Eliminar
' and Modificar each open the shared connection, start a named ReadCommitted transaction and bind
' the shared command to it. They then write the AJUSTE header, its AJUSTEDETALLE lines and the
' matching PRODUCTOSUCURSAL quantity changes, and commit only after the last write, which is also
' the only point where they report success. A failure rolls everything back and returns 0 or
' False. The read methods refill class-level DataTables through the same connection and command,
' so calls on one instance must not overlap.
Imports System.Data.SqlClient

Public Class Ajustes
    Dim funcion As New Funcion.Funcion
    Dim auditoria As New VelneLin.Auditoria
    Dim ser As New BD.ABD
    ''' <summary>
    ''' A single connection, command, transaction and reader serve every method; each call rebinds
    ''' Connection, Transaction and CommandText before it runs SQL.
    ''' </summary>
    Dim sqlc As SqlConnection
    Dim cmd As SqlCommand
    Dim myTrans As SqlTransaction
    Dim sql As String
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    ''' <summary>
    ''' Decimal values go into SQL text as strings: CDec formats with the current culture, then "."
    ''' is stripped and "," becomes ".", so with comma decimals 12,5 turns into the literal 12.5.
    ''' </summary>
    Dim cantidad As String
    Dim costopromedio As String
    Dim costo As String
    ''' <summary>
    ''' These tables are reused across calls: each read clears their rows and refills them, so a
    ''' caller always gets back the same instance.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtProducto As New DataTable("PRODUCTO")
    Dim dtDetalle As New DataTable("DETALLE")

    ''' <summary>
    ''' Creates the command and connection objects once; every method reuses them.
    ''' </summary>
    Sub New()
        cmd = New SqlCommand
        sqlc = New SqlConnection
    End Sub

    ''' <summary>
    ''' Saves a new adjustment and returns its CODAJUSTE, or 0 on failure. A real code starts at 1
    ''' because it is MAX+1, so 0 can only mean failure. The steps are: header with a free number,
    ''' detail lines, stock per product, optionally the open chick-production batch, then the audit
    ''' row, all in one transaction.
    ''' </summary>
    Public Function Insertar(ByVal codSucursalPertenece As Long, ByVal codigoMoneda As Long, ByVal codigoUsuario As Long, _
                             ByVal codigoEmpresa As Long, ByVal codigoSucursal As Integer, _
                             ByVal codigoComprobante As Integer, ByVal numeroAjuste As String, _
                             ByVal fechaAjuste As String, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal codConcepto As Integer, _
                             ByVal tipoAjuste As Integer, ByVal totalCosto As String, ByVal detalles As DataTable, ByVal codigo_ip As String, ByVal actualizarProduccion As Boolean, ByVal CODPOLLITO As Long) As Long

        Dim codigo As Long
        Dim accion As String
        Dim numeroultimo As String


        ' BeginTransaction needs an open connection, so ser.Abrir must run first; the transaction
        ' name is used again in the rollback below.
        ser.Abrir(sqlc)
        'Iniciando la transacción
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarAjustes")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            ' These parameters stay on cmd for the rest of the method; the later production
            ' statements refer to @PFECHA, @PCOT1 and @PCOT2 without adding them again.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@PNUMERO", If(numeroAjuste, String.Empty))
            cmd.Parameters.AddWithValue("@PFECHA", If(fechaAjuste, String.Empty))
            cmd.Parameters.AddWithValue("@PIP", If(codigo_ip, String.Empty))
            cmd.Parameters.AddWithValue("@PCOT1", If(cotizacion1, String.Empty))
            cmd.Parameters.AddWithValue("@PCOT2", If(cotizacion2, String.Empty))
            cmd.Parameters.AddWithValue("@PTOTAL", If(totalCosto, String.Empty))

            sql = ""

            ' The batch takes MAX(CODAJUSTE)+1 under UPDLOCK, HOLDLOCK, which holds the range
            ' until commit so two concurrent inserts cannot get the same code. The number starts
            ' at @PNUMERO and goes up until no AJUSTE of this voucher type uses it: asking for 100
            ' when 100 and 101 exist gives 102. The batch then inserts the header, stores the
            ' number in DETPC.ULTIMO for this IP, company, branch and voucher type, and returns
            ' both values.
            sql = "DECLARE @EXISTE INTEGER, @CONDICION INTEGER, @NUMEROCOMPROBANTE INTEGER, @NUMORDEN INTEGER, " & _
                  "@CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODAJUSTE), 0) + 1 FROM AJUSTE WITH (UPDLOCK, HOLDLOCK)) " & _
                  "SET @CONDICION = 10 " & _
                  "SET @NUMORDEN = @PNUMERO /* " & _
                  "(SELECT ISNULL(D.ULTIMO+1,1) AS ULTIMO FROM DETPC D WHERE D.CODEMPRESA = " & codigoEmpresa & " AND D.CODSUCURSAL = " & codSucursalPertenece & " AND D.IP = @PIP AND D.CODCOMPROBANTE = " & codigoComprobante & ")*/ " & _
                  "WHILE @CONDICION = 10 " & _
                  "	BEGIN " & _
                  "		SELECT @EXISTE=ISNULL(MAX(CODAJUSTE),0) FROM AJUSTE " & _
                  "       WHERE NUMAJUSTE = @NUMORDEN AND CODCOMPROBANTE = " & codigoComprobante & " " & _
                  "		IF @EXISTE = 0 " & _
                  "			BEGIN " & _
                  "				SET @NUMEROCOMPROBANTE = @NUMORDEN " & _
                  "				SET @CONDICION=20 " & _
                  "			END " & _
                  "		ELSE " & _
                  "			BEGIN " & _
                  "				SET @NUMORDEN=@NUMORDEN + 1 " & _
                  "			END " & _
                  "		END " & _
                  "INSERT INTO AJUSTE(CODAJUSTE, CODMONEDA, CODUSUARIO, CODEMPRESA, CODSUCURSAL, CODCOMPROBANTE, " & _
                  "NUMAJUSTE, FECHAAJUSTE, CODCONCEPTO, TIPOAJUSTE, COTIZACION1, COTIZACION2, TOTALCOSTOAJUSTE, FECGRA) " & _
                  " VALUES (@CODIGO," & codigoMoneda & ", " & codigoUsuario & ", " & codigoEmpresa & ", " & codigoSucursal & _
                  ", " & codigoComprobante & ",  @NUMEROCOMPROBANTE, @PFECHA, " & codConcepto & ", " & tipoAjuste & _
                  ", @PCOT1, @PCOT2, @PTOTAL, GETDATE()) " & _
                  "UPDATE DETPC SET ULTIMO =  @NUMEROCOMPROBANTE WHERE IP = @PIP AND CODEMPRESA = " & codigoEmpresa & " AND CODSUCURSAL = " & codSucursalPertenece & " AND CODCOMPROBANTE = " & codigoComprobante & " " & _
                  "SELECT @CODIGO AS CODIGO, @NUMEROCOMPROBANTE AS NUMERO "
            cmd.CommandText = sql


            ' The reader must be closed before cmd can run another statement on this connection;
            ' if no row came back, codigo stays 0 and the detail lines are written with that code.
            dr = cmd.ExecuteReader
            If dr.HasRows Then
                dr.Read()
                codigo = dr.Item("CODIGO")
                numeroultimo = dr.Item("NUMERO")
                dr.Close()
            End If

            sql = ""
            ' All detail inserts are joined into one batch and sent with a single ExecuteNonQuery;
            ' LINEANUMERO is the row index from 0, and DsRecorrerDetalle later sorts by it.
            For i As Integer = 0 To detalles.Rows.Count - 1
                cantidad = CDec(detalles.Rows(i).Item("Cantidad"))
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                costopromedio = CDec(detalles.Rows(i).Item("costopromedio"))
                costopromedio = costopromedio.Replace(".", "")
                costopromedio = costopromedio.Replace(",", ".")

                costo = CDec(detalles.Rows(i).Item("Costo"))
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                ' Codproducto goes through CLng, so a non-numeric or empty cell throws and rolls
                ' back the whole adjustment.
                sql = sql & "INSERT INTO AJUSTEDETALLE(CODPRODUCTO, CODAJUSTE, CANTIDADAJUSTE, " & _
                                                     "COSTOPROMEDIO, COSTOULTIMO, LINEANUMERO) " & _
                            "VALUES (" & CLng(detalles.Rows(i).Item("Codproducto")) & ", " & codigo & ", " & _
                            "" & cantidad & ", " & costopromedio & ", " & costo & ", " & i & ") "
            Next


            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' New stock rows get ULTIMOINVENTARIO set to 31 December of the year before the
            ' adjustment date; CDate reads fechaAjuste with the current culture.
            Dim fechaProducto As String = "31/12/" & CDate(fechaAjuste).Year - 1

            ' Sends one stock statement per product, so a product that appears on two lines is
            ' applied twice.
            For i As Long = 0 To detalles.Rows.Count - 1
                cantidad = CDec(detalles.Rows(i).Item("Cantidad"))
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                sql = ""

                ' Type 1 adds the quantity and any other type subtracts it. If the product has no
                ' row for this branch yet, a row is created with the signed quantity and zero
                ' opening stock; otherwise CANTIDAD is changed in place.
                sql = "DECLARE @CODPRODUCTO NUMERIC(18) " & _
                      "DECLARE @CODSUCURSAL NUMERIC(18) " & _
                      "DECLARE @TIPOAJUSTE INTEGER " & _
                      "SET @TIPOAJUSTE = " & tipoAjuste & " " & _
                      "SET @CODPRODUCTO = " & CLng(detalles.Rows(i).Item("CODPRODUCTO")) & " " & _
                      "SET @CODSUCURSAL = " & codigoSucursal & " " & _
                      "IF NOT EXISTS(SELECT CODPRODUCTO FROM PRODUCTOSUCURSAL " & _
                      "WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL ) " & _
                      "BEGIN " & _
                      "     IF @TIPOAJUSTE = 1 " & _
                      "         BEGIN " & _
                      "             INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO,CODSUCURSAL,CANTIDAD,STOCKINICIAL, ULTIMOINVENTARIO, FECGRA )" & _
                      "             VALUES(@CODPRODUCTO,@CODSUCURSAL," & cantidad & ",0, CAST('" & fechaProducto & "' AS DATETIME), GETDATE() ) " & _
                      "         END " & _
                      "     ELSE " & _
                      "         BEGIN " & _
                      "             INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO,CODSUCURSAL,CANTIDAD,STOCKINICIAL, ULTIMOINVENTARIO, FECGRA )" & _
                      "             VALUES(@CODPRODUCTO,@CODSUCURSAL,-" & cantidad & ",0, CAST('" & fechaProducto & "' AS DATETIME), GETDATE() ) " & _
                      "         END " & _
                      "END " & _
                      "ELSE " & _
                      "BEGIN " & _
                      "     IF @TIPOAJUSTE = 1 " & _
                      "         BEGIN " & _
                      "             UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + " & cantidad & " " & _
                      "             WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL " & _
                      "         END " & _
                      "     ELSE " & _
                      "         BEGIN " & _
                      "              UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - " & cantidad & " " & _
                      "              WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL " & _
                      "         END " & _
                      "END "

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next

            ' Only rows whose product equals CODPOLLITO touch production; their quantity is booked
            ' against the branch's production batch that has no FECHAFIN.
            If actualizarProduccion = True Then
                Dim codProduccion As Long
                ' The batch code and the next line number come through funcion.Validar_Tabla;
                ' lineaNumero is read once, before the loop.
                codProduccion = funcion.Validar_Tabla("CODPRODUCCION", "PRODUCCIONPOLLO", "FECHAFIN IS NULL AND CODSUCURSAL", codigoSucursal, codigoEmpresa)
                Dim lineaNumero As Integer = funcion.Validar_Tabla("LINEANUMERO + 1", "PRODUCCIONPOLLODETALLE", "CODPRODUCCION = " & codProduccion & " ---", codProduccion, codigoEmpresa)
                Dim total As Decimal
                Dim totalMuerto As Decimal
                Dim cantidadActual As String
                ' total holds the batch's CANTIDADACTUAL as it was before this adjustment; both
                ' the finish check and the new unit cost use it.
                total = funcion.Descripcion_Tabla("''), (CANTIDADACTUAL", "PRODUCCIONPOLLO", "CODPRODUCCION", codProduccion, codigoEmpresa)
                Dim precioMuerto As String
                Dim cantidadAbsoluta As Decimal
                Dim cantidadHumeta As String
                For i As Integer = 0 To detalles.Rows.Count - 1
                    If detalles.Rows(i).Item("CodProducto") = CODPOLLITO Then
                        totalMuerto = CDec(detalles.Rows(i).Item("Cantidad"))
                        ' Despite its name, precioMuerto holds the adjusted quantity rounded to 5
                        ' decimals and rewritten with a "." decimal point.
                        precioMuerto = Math.Round(totalMuerto, 5).ToString
                        precioMuerto = precioMuerto.Replace(".", "")
                        precioMuerto = precioMuerto.Replace(",", ".")
                        'COSTO EN RS. EL PRECIO DEL POLLITO MUERTO
                        cantidadAbsoluta = CDec(detalles.Rows(i).Item("CostoPromedio"))
                        ' cantidadHumeta holds the row's average cost, written into the production
                        ' line's COSTO column.
                        cantidadHumeta = (Math.Round(cantidadAbsoluta, 5).ToString)
                        cantidadHumeta = cantidadHumeta.Replace(".", "")
                        cantidadHumeta = cantidadHumeta.Replace(",", ".")
                        ' cantidadActual records the batch quantity before this line and is stored
                        ' in CANTIDADFECHA.
                        cantidadActual = Math.Round(total, 5).ToString
                        cantidadActual = cantidadActual.Replace(".", "")
                        cantidadActual = cantidadActual.Replace(",", ".")

                        sql = ""
                        ' The production line points back to the new adjustment through CODAJUSTE,
                        ' with NULL purchase and transfer codes, and uses the date and rates bound
                        ' as parameters at the start.
                        sql = " INSERT INTO PRODUCCIONPOLLODETALLE(CODPRODUCCION, LINEANUMERO, CODCOMPRA," & _
                        "        CODTRANSFERENCIA, CODAJUSTE, " & vbCrLf & _
                        "       FECHA, CANTIDAD, COSTO, CODMONEDA, COTIZACION1, COTIZACION2, CODPRODUCTO, CANTIDADFECHA) " & vbCrLf & _
                        "       VALUES(" & codProduccion & ", " & lineaNumero & ", NULL, NULL, " & codigo & ", " & vbCrLf & _
                        "       @PFECHA, " & precioMuerto & ", " & cantidadHumeta & ", " & vbCrLf & _
                        "       " & codigoMoneda & ", @PCOT1, @PCOT2,        " & CODPOLLITO & ", " & cantidadActual & ") "
                        cmd.CommandText = sql
                        cmd.ExecuteNonQuery()

                        ' When the adjusted quantity equals everything left in the batch, the
                        ' batch is closed by setting FECHAFIN to the adjustment date. The message
                        ' box appears while the transaction is still open.
                        If total = totalMuerto Then
                            MsgBox("Esta producción será finalizada", MsgBoxStyle.Information, "Producción Actual")
                            sql = ""
                            sql = " UPDATE PRODUCCIONPOLLO SET FECHAFIN = @PFECHA " & _
                                  "      WHERE CODPRODUCCION = " & codProduccion
                            cmd.CommandText = sql
                            cmd.ExecuteNonQuery()

                            sql = ""
                            ' The adjusted quantity moves from CANTIDADACTUAL to CANTIDADMUERTA
                            ' whether or not the batch is finished.
                            sql = " UPDATE PRODUCCIONPOLLO SET CANTIDADMUERTA = CANTIDADMUERTA + " & precioMuerto & ", " & _
                                  " CANTIDADACTUAL = CANTIDADACTUAL - " & precioMuerto & " WHERE CODPRODUCCION = " & codProduccion & vbCrLf
                            cmd.CommandText = sql
                            cmd.ExecuteNonQuery()
                        Else
                            Dim precionuevo As Decimal
                            Dim costoActualHumeta As String

                            ' The new unit cost spreads the remaining stock value, minus this
                            ' adjustment's total cost, over the units left: 1000 units at cost 2
                            ' give 2000; with totalCosto 100 and 50 units adjusted, (2000-100)/950
                            ' = 2.
                            precionuevo = funcion.Descripcion_Tabla("''), (CANTIDADACTUAL * COSTOACTUAL", "PRODUCCIONPOLLO", "CODPRODUCCION", codProduccion, codigoEmpresa)
                            ' totalCosto is a String here and is converted implicitly with the
                            ' current culture.
                            precionuevo = precionuevo - totalCosto
                            precionuevo = precionuevo / (total - totalMuerto)
                            costoActualHumeta = Math.Round(precionuevo, 5).ToString
                            costoActualHumeta = costoActualHumeta.Replace(".", "")
                            costoActualHumeta = costoActualHumeta.Replace(",", ".")

                            sql = ""
                            ' Both the batch cost and the branch's COSTOPPALCIERRE for CODPOLLITO
                            ' receive the same rounded value, sent in one batch.
                            sql = " UPDATE PRODUCCIONPOLLO SET COSTOACTUAL = " & costoActualHumeta & ", CANTIDADMUERTA = CANTIDADMUERTA + " & precioMuerto & ", " & _
                                  " CANTIDADACTUAL = CANTIDADACTUAL - " & precioMuerto & " WHERE CODPRODUCCION = " & codProduccion & vbCrLf & _
                                  " UPDATE PRODUCTOSUCURSAL SET COSTOPPALCIERRE = " & costoActualHumeta & " WHERE CODPRODUCTO = " & CODPOLLITO & " AND CODSUCURSAL = " & codigoSucursal
                            cmd.CommandText = sql
                            cmd.ExecuteNonQuery()
                        End If
                    End If
                Next
            End If

            If tipoAjuste = 1 Then
                accion = "AJUSTE EN MAS"
            Else
                accion = "AJUSTE EN MENOS"
            End If

            ' The audit row is written through the same cmd, so it runs inside this transaction
            ' and is rolled back along with everything else if a later step fails.
            auditoria.InsertarMovimiento("Ajustes", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codigoSucursal, codigoEmpresa), _
                  funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codigoComprobante, codigoEmpresa) & " " & accion & " ", numeroultimo & " ", _
                  funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codigoMoneda, codigoEmpresa), cotizacion1, cotizacion2, fechaAjuste, Now.ToShortDateString, System.String.Empty, _
                  totalCosto, detalles.Rows.Count, 1, 0, 0, codigoUsuario, codigoEmpresa, cmd)
            ' Commit comes only after the last write; reaching it is the only path that returns a
            ' real code.
            myTrans.Commit()
            Return codigo

        Catch e As Exception
            ' Any exception rolls back the whole named transaction; the connection is closed in
            ' Finally on every path.
            Try
                myTrans.Rollback("InsertarAjustes")
            Catch ex As SqlException
                MsgBox(ex.ToString)
                If Not myTrans.Connection Is Nothing Then
                    Return 0
                End If
            End Try
            ' Every failure ends here with 0, which callers can tell apart from a real code.
            Return 0
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function

    ''' <summary>
    ''' Deletes an adjustment and undoes its stock effect, using the lines and type passed in by the
    ''' caller rather than the stored ones. Type 1 lines are subtracted, others added back. Then the
    ''' details, the header and an audit row follow, in one transaction; returns True only on
    ''' commit.
    ''' </summary>
    Public Function Eliminar(ByVal codigoAjuste As Long, ByVal codigoSucursal As Long, _
                             ByVal detalles As DataTable, ByVal tipoAjuste As Integer, ByVal codEmpresa As Long, _
                             ByVal codigoComprobante As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, _
                             ByVal totalcosto As String, ByVal fechaAjuste As String, _
                             ByVal codigoMoneda As Long, ByVal codigoUsuario As Long, ByVal numero As String) As Boolean

        Dim accion As String


        ser.Abrir(sqlc)
        'Iniciando la transacción
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarAjustes")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            ' An undo is sent for each passed row; a product with no PRODUCTOSUCURSAL row for the
            ' branch updates nothing.
            For i As Long = 0 To detalles.Rows.Count - 1
                cantidad = CDec(detalles.Rows(i).Item("Cantidad"))
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                If tipoAjuste = 1 Then
                    sql = ""
                    sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - " & cantidad & " " & _
                          "WHERE CODSUCURSAL = " & codigoSucursal & " AND CODPRODUCTO = " & CLng(detalles.Rows(i).Item("Codproducto")) & ""
                Else
                    sql = ""
                    sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + " & cantidad & " " & _
                          "WHERE CODSUCURSAL = " & codigoSucursal & " AND CODPRODUCTO = " & CLng(detalles.Rows(i).Item("Codproducto")) & ""
                End If
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

            Next

            ' Detail rows are deleted before the header row whose CODAJUSTE they carry.
            sql = ""
            sql = "DELETE FROM AJUSTEDETALLE WHERE CODAJUSTE = " & codigoAjuste & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM AJUSTE WHERE CODAJUSTE = " & codigoAjuste & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()


            If tipoAjuste = 1 Then
                accion = "AJUSTE EN MAS"
            Else
                accion = "AJUSTE EN MENOS"
            End If

            ' The audit row goes through cmd and so shares the transaction; it uses the number the
            ' caller passes in.
            auditoria.InsertarMovimiento("Ajustes", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codigoSucursal, codEmpresa), _
                funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codigoComprobante, codEmpresa) & " " & accion & " ", numero & " ", _
                funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codigoMoneda, codEmpresa), cotizacion1, cotizacion2, fechaAjuste, Now.ToShortDateString, System.String.Empty, _
                totalcosto, detalles.Rows.Count, 0, 0, 1, codigoUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch e As Exception
            Try
                myTrans.Rollback("EliminarAjustes")
            Catch ex As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function


    ''' <summary>
    ''' Rewrites an adjustment in place, keeping its code. It first undoes the stored lines' stock
    ''' effect, then replaces the detail rows and header fields, and finally applies the new lines'
    ''' stock effect. Everything runs in one transaction and returns True only on commit.
    ''' </summary>
    Public Function Modificar(ByVal cod_Ajuste As Long, _
                              ByVal codigo_moneda As Long, ByVal codigo_usuario As Long, _
                              ByVal codigo_empresa As Long, ByVal codigo_sucursal As Long, _
                             ByVal codigo_comprobante As Long, ByVal numero_AJUSTE As String, _
                             ByVal fecha_AJUSTE As String, _
                             ByVal cotizacion1 As String, ByVal cotizacion2 As String, _
                             ByVal codconcepto As Long, ByVal tipoAJUSTE As Integer, _
                             ByVal totalcosto As String, ByVal detalles As DataTable) As Boolean

        ser.Abrir(sqlc)
        'Iniciando la transacción
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarAjuste")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            ' The adjustment number is bound as a parameter and stored as given; unlike Insertar,
            ' no search is made for a free number.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@PNUMERO", If(numero_AJUSTE, String.Empty))
            cmd.Parameters.AddWithValue("@PFECHA", If(fecha_AJUSTE, String.Empty))
            cmd.Parameters.AddWithValue("@PCOT1", If(cotizacion1, String.Empty))
            cmd.Parameters.AddWithValue("@PCOT2", If(cotizacion2, String.Empty))
            cmd.Parameters.AddWithValue("@PTOTAL", If(totalcosto, String.Empty))

            Dim indice As Integer
            sql = ""
            ' A server-side cursor walks the stored lines joined to their header and undoes each
            ' one with the stored TIPOAJUSTE. FETCH also overwrites @CODSUCURSAL with the stored
            ' branch, so the undo hits the branch the stock was first moved in, even when the
            ' branch is being changed.
            sql = "DECLARE @CODAJUSTE NUMERIC(18) " & _
                  "DECLARE @CODPRODUCTO NUMERIC(18) " & _
                  "DECLARE @CODSUCURSAL NUMERIC(18) " & _
                  "DECLARE @CANTIDAD NUMERIC(18,5) " & _
                  "DECLARE @TIPOAJUSTE INTEGER " & _
                  "SET @CODSUCURSAL = " & codigo_sucursal & " " & _
                  "SET @CODAJUSTE = " & cod_Ajuste & " " & _
                  "DECLARE CURSOR_DETALLE CURSOR FOR " & _
                  "SELECT AD.CODPRODUCTO,AD.CANTIDADAJUSTE,A.TIPOAJUSTE,A.CODSUCURSAL " & _
                  "FROM AJUSTEDETALLE AD, AJUSTE A " & _
                  "WHERE AD.CODAJUSTE = @CODAJUSTE AND AD.CODAJUSTE = A.CODAJUSTE " & _
                  "OPEN CURSOR_DETALLE " & _
                  "FETCH NEXT FROM CURSOR_DETALLE " & _
                  "INTO @CODPRODUCTO,@CANTIDAD,@TIPOAJUSTE,@CODSUCURSAL " & _
                  "WHILE @@FETCH_STATUS = 0 " & _
                  "BEGIN " & _
                  "        IF @TIPOAJUSTE = 1 " & _
                  "		BEGIN " & _
                  "			UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDAD " & _
                  "			WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL" & _
                  "       END " & _
                  "	ELSE " & _
                  "		BEGIN " & _
                  "			UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDAD " & _
                  "			WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL" & _
                  "		        END " & _
                  "	FETCH NEXT FROM CURSOR_DETALLE " & _
                  "	INTO @CODPRODUCTO,@CANTIDAD,@TIPOAJUSTE,@CODSUCURSAL " & _
                  "END " & _
                  "DEALLOCATE CURSOR_DETALLE "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()


            ' Old detail rows are removed only after their stock effect has been undone from them.
            sql = ""
            sql = "DELETE FROM AJUSTEDETALLE WHERE CODAJUSTE = " & cod_Ajuste & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            ' The header keeps its CODAJUSTE and CODEMPRESA; every other editable field, plus
            ' FECGRA, is overwritten.
            sql = "UPDATE AJUSTE SET CODMONEDA = " & codigo_moneda & ", " & _
                  "CODUSUARIO = " & codigo_usuario & ", " & _
                  "CODSUCURSAL = " & codigo_sucursal & ", " & _
                  "CODCONCEPTO = " & codconcepto & ", " & _
                  "CODCOMPROBANTE = " & codigo_comprobante & ", " & _
                  "NUMAJUSTE = @PNUMERO, " & _
                  "FECHAAJUSTE = @PFECHA, " & _
                  "TIPOAJUSTE = " & tipoAJUSTE & ", " & _
                  "COTIZACION1 = @PCOT1, " & _
                  "COTIZACION2 = @PCOT2, " & _
                  "TOTALCOSTOAJUSTE = @PTOTAL, " & _
                  "FECGRA = GETDATE() " & _
                  "WHERE CODAJUSTE = " & cod_Ajuste & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            sql = ""

            ' Same batching and line numbering as in Insertar, with a line break after each
            ' INSERT.
            For indice = 0 To detalles.Rows.Count - 1
                cantidad = CDec(detalles.Rows(indice).Item("Cantidad"))
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                costopromedio = CDec(detalles.Rows(indice).Item("costopromedio"))
                costopromedio = costopromedio.Replace(".", "")
                costopromedio = costopromedio.Replace(",", ".")

                costo = CDec(detalles.Rows(indice).Item("Costo"))
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")


                sql = sql & "INSERT INTO AJUSTEDETALLE(CODPRODUCTO, CODAJUSTE, CANTIDADAJUSTE, " & _
                                                     "COSTOPROMEDIO, COSTOULTIMO, LINEANUMERO) " & _
                        "VALUES (" & CLng(detalles.Rows(indice).Item("Codproducto")) & ", " & cod_Ajuste & ", " & _
                            "" & cantidad & ", " & costopromedio & ", " & costo & ", " & indice & ") " & vbCrLf
            Next
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()


            ' Applies the new lines to the new branch; same rules as in Insertar, except that
            ' newly created stock rows take the adjustment date itself as ULTIMOINVENTARIO.
            For i As Long = 0 To detalles.Rows.Count - 1
                cantidad = CDec(detalles.Rows(i).Item("Cantidad"))
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                sql = ""
                sql = "DECLARE @CODPRODUCTO NUMERIC(18) " & _
                      "DECLARE @CODSUCURSAL NUMERIC(18) " & _
                      "DECLARE @TIPOAJUSTE INTEGER " & _
                      "SET @TIPOAJUSTE = " & tipoAJUSTE & " " & _
                      "SET @CODPRODUCTO = " & CLng(detalles.Rows(i).Item("CODPRODUCTO")) & " " & _
                      "SET @CODSUCURSAL = " & codigo_sucursal & " " & _
                      "IF NOT EXISTS(SELECT CODPRODUCTO FROM PRODUCTOSUCURSAL " & _
                      "WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL ) " & _
                      "BEGIN " & _
                      "     IF @TIPOAJUSTE = 1 " & _
                      "         BEGIN " & _
                      "             INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO,CODSUCURSAL,CANTIDAD,STOCKINICIAL, ULTIMOINVENTARIO,FECGRA )" & _
                      "             VALUES(@CODPRODUCTO,@CODSUCURSAL," & cantidad & ",0,@PFECHA,GETDATE() ) " & _
                      "         END " & _
                      "     ELSE " & _
                      "         BEGIN " & _
                      "             INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO,CODSUCURSAL,CANTIDAD,STOCKINICIAL, ULTIMOINVENTARIO,FECGRA )" & _
                      "             VALUES(@CODPRODUCTO,@CODSUCURSAL,-" & cantidad & ",0,@PFECHA,GETDATE() ) " & _
                      "         END " & _
                      "END " & _
                      "ELSE " & _
                      "BEGIN " & _
                      "     IF @TIPOAJUSTE = 1 " & _
                      "         BEGIN " & _
                      "             UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + " & cantidad & " " & _
                      "             WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL " & _
                      "         END " & _
                      "     ELSE " & _
                      "         BEGIN " & _
                      "              UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - " & cantidad & " " & _
                      "              WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL " & _
                      "         END " & _
                      "END "

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
            myTrans.Commit()

            Return True

        Catch e As Exception
            ' Unlike Insertar and Eliminar, this method shows the exception text before rolling
            ' back.
            MsgBox(e.ToString)

            Try
                myTrans.Rollback("ModificarAjuste")
            Catch ex As SqlException
                MsgBox(ex.ToString)
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            'Finalizando la transacción
            sqlc.Close()
            ' The connection is closed directly and then passed to ser.Cerrar as well.
            ser.Cerrar(sqlc)
        End Try

    End Function


    ''' <summary>
    ''' Returns every adjustment code for a company. Errors are swallowed, so a failure yields an
    ''' empty table, not an exception.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataTable
        ser.Abrir(sqlc)

        ' Only rows are cleared, so the columns created by the first Fill remain for later fills.
        dtCodigo.Rows.Clear()


        sql = ""
        sql = "SELECT CODAJUSTE FROM AJUSTE WHERE CODEMPRESA = " & codigo_empresa & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)

        Catch ex As Exception

        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function

    ''' <summary>
    ''' Returns the header of one adjustment with branch, voucher type, concept and currency
    ''' details. Because of the inner joins, a header whose related row is missing gives no result.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigoAjuste As Long) As DataTable
        ser.Abrir(sqlc)

        dtDescripcion.Rows.Clear()

        sql = ""
        ' Style 103 formats FECHAAJUSTE as dd/mm/yyyy text, and the RTRIM calls drop the padding
        ' of fixed-width columns.
        sql = " SELECT S.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
              " TC.CODCOMPROBANTE, RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
              " A.NUMAJUSTE, CONVERT(VARCHAR(10), A.FECHAAJUSTE, 103) AS FECHAAJUSTE, " & _
              " C.CODCONCEPTO, RTRIM(C.NUMCONCEPTO) AS NUMCONCEPTO, RTRIM(C.DESCONCEPTO) AS DESCONCEPTO, " & _
              " A.TIPOAJUSTE, A.COTIZACION1, A.COTIZACION2, " & _
              " M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA " & _
              " FROM AJUSTE A INNER JOIN SUCURSAL S ON A.CODSUCURSAL = S.CODSUCURSAL " & _
              " INNER JOIN TIPOCOMPROBANTE TC ON A.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
              " INNER JOIN CONCEPTO C ON A.CODCONCEPTO = C.CODCONCEPTO " & _
              " INNER JOIN MONEDA M ON A.CODMONEDA = M.CODMONEDA " & _
              " WHERE CODAJUSTE = " & codigoAjuste & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)

        Catch ex As Exception

        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function

    ''' <summary>
    ''' Returns the lines of one adjustment in LINEANUMERO order, that is, in the order they were
    ''' saved; errors leave the table empty.
    ''' </summary>
    Public Function DsRecorrerDetalle(ByVal codigoAjuste As Long) As DataTable
        ser.Abrir(sqlc)

        dtDetalle.Rows.Clear()

        sql = ""
        ' A missing COSTOPROMEDIO reads as 0 and a missing description as an empty string; lines
        ' whose product is not in PRODUCTOS are left out by the join.
        sql = "SELECT V.CODAJUSTE, V.CODPRODUCTO, V.CANTIDADAJUSTE, ISNULL(V.COSTOPROMEDIO,0) AS COSTOPROMEDIO, " & _
            "V.COSTOULTIMO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO, " & _
            "P.CODMONEDA, P.CODIVA,P.CODLINEA AS CODLINEA " & _
            "FROM AJUSTEDETALLE V, PRODUCTOS P " & _
            "WHERE V.CODAJUSTE = " & codigoAjuste & " AND V.CODPRODUCTO = P.CODPRODUCTO ORDER BY LINEANUMERO"

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDetalle)

        Catch ex As Exception

        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDetalle
    End Function

    ''' <summary>
    ''' Returns one product's description, currency and costs; a missing COSTOPP reads as 0. An
    ''' unknown code or an error gives an empty table.
    ''' </summary>
    Public Function ProductoDatos(ByVal codigoProducto As Long) As DataTable
        ser.Abrir(sqlc)

        dtProducto.Rows.Clear()

        sql = ""
        sql = "SELECT RTRIM(DESPRODUCTO) AS DESPRODUCTO, " & _
            "CODMONEDA, COSTOANTERIOR, ULTIMOCOSTO, ISNULL(COSTOPP, 0) AS COSTOPP " & _
            "FROM PRODUCTOS WHERE CODPRODUCTO = " & codigoProducto & " "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtProducto)

        Catch ex As Exception

        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtProducto
    End Function

    ''' <summary>
    ''' Returns the product's stock in the branch. The result is 0 when no row exists and also when
    ''' the query fails, so those cases look the same as real zero stock.
    ''' </summary>
    Public Function ProductoSucursal(ByVal codigoProducto As Long, ByVal codigoSucursal As Long) As Decimal
        ser.Abrir(sqlc)

        sql = ""
        sql = "SELECT PS.CANTIDAD FROM PRODUCTOSUCURSAL PS WHERE PS.CODPRODUCTO = " & codigoProducto & _
            " AND PS.CODSUCURSAL = " & codigoSucursal & " "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            ' Only the first row is read; one row per product and branch is expected.
            If dr.HasRows Then
                dr.Read()
                Return dr.Item("CANTIDAD")
            Else
                Return 0
            End If

        Catch
            Return 0
        Finally
            ' Finally also runs after the Return statements above, so the reader and the
            ' connection are closed on every path.
            If dr IsNot Nothing Then dr.Close()
            ser.Cerrar(sqlc)
        End Try
    End Function

End Class
