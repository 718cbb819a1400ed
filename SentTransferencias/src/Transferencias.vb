Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Funcion
''' <summary>
''' Every method of this class shares sqlc, cmd, myTrans, dr, da and sql, so calls must not overlap.
''' Each public method opens sqlc through ser, rebinds cmd and closes sqlc in its Finally block. The
''' write methods run all of their statements inside one named transaction and roll it back by that
''' same name.
''' </summary>
Public Class Transferencias

    ''' <summary>
    ''' Provides Validar_Tabla and Descripcion_Tabla, which the methods use for single-value lookups
    ''' such as the open production, its currency and the names of branches and currencies written
    ''' to the audit.
    ''' </summary>
    Dim funcion As New Funcion.Funcion
    Dim auditoria As New VelneLin.Auditoria()
    ''' <summary>
    ''' Abrir must leave sqlc open, because BeginTransaction and ExecuteReader are called on it
    ''' right away, and Cerrar runs in every Finally block.
    ''' </summary>
    Dim ser As New BD.ABD
    'Conexion a la Base de Datos
    Private sqlc As New SqlConnection
    Dim cmd As New SqlCommand
    ''' <summary>
    ''' Holds the transaction of whichever write method is running. Each Catch block rolls it back
    ''' by the same name that was given to BeginTransaction.
    ''' </summary>
    Dim myTrans As SqlTransaction
    Dim sql As String
    Dim dr As SqlDataReader
    ''' <summary>
    ''' Recreated around cmd before each Fill. It therefore runs with whatever Transaction cmd
    ''' carries at that moment.
    ''' </summary>
    Dim da As SqlDataAdapter
    ''' <summary>
    ''' These scratch strings hold numbers that have been turned into SQL literals. Inside Modificar
    ''' a local named cantidad hides the field, so that method reaches the field through
    ''' Me.cantidad.
    ''' </summary>
    Dim costo_promedio, cantidad, cantidadBruta, cantidadMinima, cantidadEnvase, peso, costo, poriva, ultimocosto As String
    'Dataset para utilizar en las tablas
    Dim dtCodigo As New DataTable("CODIGO")
    ''' <summary>
    ''' Each DataTable here is a single shared instance. A DsRecorrer method clears its rows,
    ''' refills it and returns the same object, so a table that a caller received earlier is emptied
    ''' and refilled by the next call.
    ''' </summary>
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtProducto As New DataTable("PRODUCTO")
    ''' <summary>
    ''' Both DsRecorrerDetalle and DsRecorrerBascula fill this table. Rows.Clear keeps the columns,
    ''' and Fill adds any missing ones, so after both have run the table carries the union of both
    ''' column sets.
    ''' </summary>
    Dim dtDetalle As New DataTable("DETALLE")
    ''' <summary>
    ''' DsRecorrerEnvase fills this field. Inside Insertar a parameter with the same name hides it,
    ''' so the container rows written there come from the caller and not from this table.
    ''' </summary>
    Dim dtEnvase As New DataTable("ENVASE")

    ''' <summary>
    ''' Records a transfer between two branches inside one transaction. The steps run in this order:
    ''' the header row, the detail rows with their stock moves, the container rows, then up to four
    ''' production updates chosen by the flags, the optional balance ticket stamp, the audit row and
    ''' the commit. The return is the new CODTRANSFERENCIA, which is at least 1, or 0 after any
    ''' failure and rollback.
    ''' </summary>
    Public Function Insertar(ByVal codSucursalPertenece As Long, ByVal SucursalOrigen As Long, ByVal SucursalDestino As Long, ByVal TipoComprobante As Long, _
                             ByVal NumeroComprobante As String, ByVal Fecha As String, ByVal CodMoneda As Long, ByVal Cotizacion1 As String, _
                             ByVal Cotizacion2 As String, ByVal CodEmpresa As Long, ByVal CodUsuario As Long, ByVal detalles As DataTable, _
                             ByVal ip As String, ByVal importe As String, ByVal dtEnvase As DataTable, _
                             ByVal actualizarProduccionBalanceado As Boolean, ByVal actualizarProduccionProducto As Boolean, _
                             ByVal CODPOLLITO As Long, ByVal CODPOLLO As Long, ByVal iniciarProduccionPollo As Boolean, _
                             ByVal actualizarProduccionPollo As Boolean, Optional ByVal CodTicketBal As String = "") As Long

        ' The transaction is opened before any statement runs, so a failure at any later step
        ' undoes the header, the stock moves and the production rows together.
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarTransferencias")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Dim codTransferencia As Long, numComprobante As String
        Dim i As Integer
        Try
            Dim catidad As String
            ' These parameters are added once and reused by the header batch, every production
            ' insert and the ticket updates. They are cleared only just before the audit call.
            ' If(x, "") sends an empty string in place of Nothing.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@pNUMCOMPROBANTE", If(NumeroComprobante, ""))
            cmd.Parameters.AddWithValue("@pFECHA", If(Fecha, ""))
            cmd.Parameters.AddWithValue("@pIP", If(ip, ""))
            cmd.Parameters.AddWithValue("@pCOTIZACION1", If(Cotizacion1, ""))
            cmd.Parameters.AddWithValue("@pCOTIZACION2", If(Cotizacion2, ""))
            cmd.Parameters.AddWithValue("@pCODTICKETBAL", If(CodTicketBal, ""))
            sql = ""
            ' Takes the next CODTRANSFERENCIA as MAX plus 1 under UPDLOCK and HOLDLOCK, so a
            ' concurrent insert waits until this transaction ends. The WHILE loop starts at the
            ' requested number and steps up past every number already used for this comprobante
            ' type. For example, a request for 15 when 15 and 16 exist ends at 17.
            ' ISNULL(MAX(...), 0) gives 0 exactly when no row uses the number. The number actually
            ' used is then stored in DETPC.ULTIMO for this IP, company, branch and type.
            sql = "DECLARE @EXISTE INTEGER, @CONDICION INTEGER, @NUMEROCOMPROBANTE INTEGER, @NUMORDEN INTEGER, " & _
                "@CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODTRANSFERENCIA), 0) + 1 FROM TRANFERENCIA WITH (UPDLOCK, HOLDLOCK)) " & _
                "SET @CONDICION = 10 SET @NUMORDEN = @pNUMCOMPROBANTE" & _
                " /*(SELECT ISNULL(D.ULTIMO+1,1) AS ULTIMO FROM DETPC D WHERE D.CODEMPRESA = " & CodEmpresa & _
                " AND D.CODSUCURSAL = " & codSucursalPertenece & " AND D.IP = @pIP AND D.CODCOMPROBANTE = " & TipoComprobante & ")*/ " & _
                "WHILE @CONDICION = 10 " & _
                "	BEGIN " & _
                "		SELECT @EXISTE=ISNULL(MAX(CODTRANSFERENCIA),0) FROM TRANFERENCIA " & _
                "       WHERE NUMTRANSFERENCIA = @NUMORDEN AND CODCOMPROBANTE = " & TipoComprobante & _
                " 		IF @EXISTE = 0 " & _
                "			BEGIN " & _
                "				SET @NUMEROCOMPROBANTE = @NUMORDEN " & _
                "				SET @CONDICION=20 " & _
                "			END " & _
                "		ELSE " & _
                "			BEGIN " & _
                "				SET @NUMORDEN=@NUMORDEN + 1 " & _
                "			END " & _
                "		END " & _
                "INSERT INTO TRANFERENCIA(CODTRANSFERENCIA, CODUSUARIO, " & _
                "CODEMPRESA, " & _
                "CODSUCURSAL, " & _
                "NUMTRANSFERENCIA, " & _
                "FECHATRANSFERENCIA, " & _
                "SUCURSALDESTINO," & _
                "COTIZACION1," & _
                "COTIZACION2, " & _
                "FECGRA," & _
                "CODCOMPROBANTE," & _
                "CODMONEDA) " & _
                "VALUES (" & _
                "@CODIGO," & _
                CodUsuario & ", " & CodEmpresa & _
                ", " & SucursalOrigen & _
                ", @NUMEROCOMPROBANTE, @pFECHA, " & SucursalDestino & _
                ", @pCOTIZACION1" & _
                ", @pCOTIZACION2" & _
                ",GETDATE(), " & TipoComprobante & _
                ", " & CodMoneda & _
                ") " & _
                "UPDATE DETPC SET ULTIMO =  @NUMEROCOMPROBANTE WHERE IP = @pIP AND CODEMPRESA = " & CodEmpresa & _
                " AND CODSUCURSAL = " & codSucursalPertenece & " AND CODCOMPROBANTE = " & TipoComprobante & _
                " SELECT @CODIGO AS CODTRANSFERENCIAS, @NUMEROCOMPROBANTE AS NUMERO "
            cmd.CommandText = sql
            ' The batch ends with one SELECT, so one row is read. numComprobante can differ from
            ' NumeroComprobante when the requested number was already taken.
            dr = cmd.ExecuteReader
            While dr.Read
                codTransferencia = dr.Item("CODTRANSFERENCIAS")
                numComprobante = dr.Item("NUMERO")
            End While
            ' The reader must be closed before cmd runs its next statement on this connection,
            ' because the connection allows only one open reader.
            dr.Close()

            ' This becomes the ULTIMOINVENTARIO of any stock row created below. A Fecha in year N
            ' gives 31/12 of year N-1. CType to Date parses Fecha with the current culture.
            Dim buscaFecha As String = "31/12/" & CStr(CType(Fecha, Date).Year - 1)

            For i = 0 To (detalles.Rows.Count - 1)

                ' Each value passes through Decimal and then String under the current culture. The
                ' two Replace calls then turn a comma-decimal text into an SQL literal. For
                ' example, "1234,5" becomes "1234.5". This assumes the culture writes decimals
                ' with a comma.
                cantidadBruta = CType(detalles.Rows(i).Item("CantidadBruta"), Decimal)
                cantidadBruta = cantidadBruta.Replace(".", "")
                cantidadBruta = cantidadBruta.Replace(",", ".")

                cantidadMinima = CType(detalles.Rows(i).Item("CantidadMinima"), Decimal)
                cantidadMinima = cantidadMinima.Replace(".", "")
                cantidadMinima = cantidadMinima.Replace(",", ".")

                cantidadEnvase = CType(detalles.Rows(i).Item("CantidadEnvase"), Decimal)
                cantidadEnvase = cantidadEnvase.Replace(".", "")
                cantidadEnvase = cantidadEnvase.Replace(",", ".")

                cantidad = CType(detalles.Rows(i).Item("Cantidad"), Decimal)
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                costo = CType(detalles.Rows(i).Item("CostoUltimo"), Decimal)
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                costo_promedio = CType(detalles.Rows(i).Item("CostoPromedio"), Decimal)
                costo_promedio = costo_promedio.Replace(".", "")
                costo_promedio = costo_promedio.Replace(",", ".")

                ' catidad gets the same Cantidad value as cantidad. The batch below uses it for
                ' both stock moves.
                catidad = CType(detalles.Rows(i).Item("Cantidad"), Decimal)
                catidad = catidad.Replace(".", "")
                catidad = catidad.Replace(",", ".")
                ' One batch per detail row. It inserts the TRANSFERENCIASDETALLE row, subtracts
                ' the quantity at the origin branch and adds it at the destination branch. When a
                ' branch has no PRODUCTOSUCURSAL row, one is created holding the signed quantity,
                ' with STOCKINICIAL 0. For example, moving 5 units from an origin that holds 20 to
                ' a destination with no row leaves 15 at the origin and a new row of 5 at the
                ' destination.
                sql = "DECLARE @CODPRODUCTO NUMERIC(18) " & _
                    "DECLARE @CODSUCURSAL NUMERIC(18) " & _
                    "DECLARE @FECHA VARCHAR(10) " & _
                    "DECLARE @CANTIDAD NUMERIC(18,5) " & _
                    "INSERT INTO TRANSFERENCIASDETALLE(CODTRANSFERENCIA, CODPRODUCTO, CANTIDADBRUTA, " & _
                    "CANTIDADMINIMA, CANTIDADTRANFERENCIA, CANTIDADENVASE, COSTOPROMEDIO, COSTOULTIMO, LINEANUMERO) " & _
                    "VALUES (" & _
                    CStr(codTransferencia) & "," & detalles.Rows(i).Item("Codproducto") & ", " & cantidadBruta & ", " & cantidadMinima & ", " & _
                    cantidad & ", " & cantidadEnvase & ", " & costo_promedio & ", " & costo & ", " & detalles.Rows(i).Item("Lin") & ")  " & _
                    "SET @CODPRODUCTO = " & detalles.Rows(i).Item("Codproducto") & " SET @CODSUCURSAL = " & SucursalOrigen & _
                    " SET @FECHA = '" & buscaFecha & "'" & _
                    "SET @CANTIDAD  = " & catidad & " IF EXISTS(" & _
                    "SELECT CODPRODUCTO " & _
                    "         FROM PRODUCTOSUCURSAL " & _
                    "         WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL) " & _
                    "BEGIN " & _
                    "	        UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDAD " & _
                    "	        WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL " & _
                    "END ELSE " & _
                    "BEGIN " & _
                    "	        INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO,CODSUCURSAL,CANTIDAD,STOCKINICIAL, " & _
                    "           ULTIMOINVENTARIO,UBICACION,FECGRA,COSTOPPALCIERRE,CANTIDADLIMITE) " & _
                    "	        VALUES(@CODPRODUCTO,@CODSUCURSAL,- @CANTIDAD,0,@FECHA,NULL,GETDATE(),0,NULL)  " & _
                    "END  " & _
                    "SET @CODPRODUCTO = " & detalles.Rows(i).Item("Codproducto") & _
                    " SET @CODSUCURSAL = " & SucursalDestino & " SET @FECHA = '" & buscaFecha & "'" & _
                    "SET @CANTIDAD  = " & catidad & " IF EXISTS(SELECT CODPRODUCTO" & _
                    " FROM PRODUCTOSUCURSAL" & _
                    " WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL) " & _
                    "BEGIN " & _
                    "	        UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDAD " & _
                    "	        WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL " & _
                    "END ELSE " & _
                    "BEGIN " & _
                    "	        INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO,CODSUCURSAL,CANTIDAD,STOCKINICIAL, " & _
                    "           ULTIMOINVENTARIO,UBICACION,FECGRA,COSTOPPALCIERRE,CANTIDADLIMITE) " & _
                    "	        VALUES(@CODPRODUCTO,@CODSUCURSAL,@CANTIDAD,0,@FECHA,NULL,GETDATE(),0,NULL)  " & _
                    "END "
                cmd.CommandText = sql
                ' A failure on any row throws to the Catch, which rolls back the earlier rows as
                ' well.
                cmd.ExecuteNonQuery()
            Next
            sql = ""
            ' Writes one TRANSFERENCIAENVASE row per caller-supplied container row. Each row needs
            ' the columns CodProducto, Lin, CodEnvase, Cantidad, Peso, ControlarPeso and
            ' ControlarStock. Cantidad and Peso get the same comma-to-dot conversion as the detail
            ' values.
            For i = 0 To (dtEnvase.Rows.Count - 1)
                cantidad = CType(dtEnvase.Rows(i).Item("Cantidad"), Decimal)
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                peso = CType(dtEnvase.Rows(i).Item("Peso"), Decimal)
                peso = peso.Replace(".", "")
                peso = peso.Replace(",", ".")

                sql = ""
                sql = "INSERT INTO TRANSFERENCIAENVASE(CODPRODUCTO, CODTRANSFERENCIA, LINEANUMERO, CODENVASE, " & _
                    "CANTIDAD, PESO, CONTROLARPESO, CONTROLARSTOCK) " & _
                    "VALUES(" & dtEnvase.Rows(i).Item("CodProducto") & ", " & codTransferencia & ", " & dtEnvase.Rows(i).Item("Lin") & ", " & _
                    dtEnvase.Rows(i).Item("CodEnvase") & ", " & cantidad & ", " & peso & ", " & dtEnvase.Rows(i).Item("ControlarPeso") & ", " & _
                    dtEnvase.Rows(i).Item("ControlarStock") & ")" & vbNewLine
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next

            '---------------------------------------------------- Actualizar producción pollo -----------------------------------------------------
            If actualizarProduccionBalanceado Then
                ' The arguments ask for the CODPRODUCCION of a PRODUCCIONPOLLO row that is still
                ' open (FECHAFIN IS NULL) at the destination branch of this company.
                Dim codProduccion As Long = funcion.Validar_Tabla("CODPRODUCCION", "PRODUCCIONPOLLO", "FECHAFIN IS NULL AND CODSUCURSAL", CType(SucursalDestino, String), CType(CodEmpresa, String))
                ' Gives the first free LINEANUMERO for that production. id then grows by one per
                ' detail row.
                Dim id As Integer = CInt(funcion.Validar_Tabla("LINEANUMERO + 1", "PRODUCCIONPOLLODETALLE", "CODPRODUCCION = " & CType(codProduccion, String) & " ---", CType(codProduccion, String), CType(CodEmpresa, String)))
                ' The currency of the production. It is compared below with the transfer's
                ' currency to decide whether the cost must be converted.
                Dim codMonedaProd As Long = funcion.Validar_Tabla("CODMONEDA", "PRODUCCIONPOLLO", "CODPRODUCCION", CType(codProduccion, String), CType(CodEmpresa, String))
                Dim cantidadActual, cantidadATransferir, costoUltimo, cotizacionActual As Decimal
                Dim sCant, sCost, sCantAct As String
                Dim vTotal As Decimal
                Dim subtotal As Decimal = 0
                ' The production's current quantity. Each detail row stores it as CANTIDADFECHA,
                ' and it is also the divisor that spreads the transferred cost over the
                ' production.
                cantidadActual = CType(funcion.Descripcion_Tabla("''), (CANTIDADACTUAL", "PRODUCCIONPOLLO", "CODPRODUCCION", CType(codProduccion, String), CodEmpresa), Decimal)
                For i = 0 To (detalles.Rows.Count - 1)
                    cantidadATransferir = CType(detalles.Rows(i).Item("Cantidad"), Decimal)
                    ' Rounding to 5 decimals before the literal is built matches the NUMERIC scale
                    ' used elsewhere, for example NUMERIC(18,5) in the detail batch.
                    vTotal = Math.Round(cantidadATransferir, 5)
                    sCant = vTotal.ToString
                    sCant = sCant.Replace(".", "")
                    sCant = sCant.Replace(",", ".")
                    costoUltimo = CType(detalles.Rows(i).Item("CostoPromedio"), Decimal)
                    vTotal = Math.Round(costoUltimo, 5)
                    sCost = vTotal.ToString
                    sCost = sCost.Replace(".", "")
                    sCost = sCost.Replace(",", ".")
                    vTotal = Math.Round(cantidadActual, 5)
                    sCantAct = vTotal.ToString
                    sCantAct = sCantAct.Replace(".", "")
                    sCantAct = sCantAct.Replace(",", ".")
                    sql = ""
                    ' Each transferred product becomes a production detail line. The line carries
                    ' its own CostoPromedio as COSTO, along with the transfer's date, currency and
                    ' cotizations.
                    sql = " INSERT INTO PRODUCCIONPOLLODETALLE(CODPRODUCCION, LINEANUMERO, CODCOMPRA, " & _
"       CODTRANSFERENCIA, CODAJUSTE, " & Chr(13) & Chr(10) & _
"       FECHA, CANTIDAD, COSTO, CODMONEDA, COTIZACION1, COTIZACION2, CODPRODUCTO, CANTIDADFECHA) " & Chr(13) & Chr(10) & _
"       VALUES(" & codProduccion & ", " & id & ", NULL, " & codTransferencia & ", NULL, " & Chr(13) & Chr(10) & _
"       @pFECHA, " & sCant & ", " & sCost & ", " & Chr(13) & Chr(10) & _
"       " & codMoneda & ", @pCOTIZACION1, @pCOTIZACION2,        " & detalles.Rows(i).Item("CodProducto") & ", " & sCantAct & ") " & Chr(13) & Chr(10)
                    ' Any product that is neither CODPOLLITO nor CODPOLLO is taken back out of
                    ' destination stock, which cancels the addition made by the detail batch. For
                    ' example, 200 kg of feed added at the destination above are subtracted here,
                    ' for a net change of zero there.
                    If detalles.Rows(i).Item("CodProducto") <> CODPOLLITO And detalles.Rows(i).Item("CodProducto") <> CODPOLLO Then
                        sql = sql & "   UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - " & sCant & _
                             "               WHERE CODPRODUCTO = " & detalles.Rows(i).Item("CodProducto") & _
                             "               AND CODSUCURSAL = " & SucursalDestino
                    End If

                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                    ' Accumulates the total cost in the transfer currency. For example, 100 at 2.5
                    ' plus 50 at 4 gives 450.
                    subtotal += cantidadATransferir * costoUltimo

                    ' The condition holds inside the loop, so id advances after every row.
                    If i < detalles.Rows.Count Then
                        id = id + 1
                    End If
                Next
                ' codMoneda is the CodMoneda parameter, because Visual Basic names ignore case.
                ' When the currencies differ, the total is multiplied by Cotizacion1 and divided
                ' by the production's COTIZACION1. For example, 450 × 7000 / 1 gives 3150000.
                If codMoneda <> codMonedaProd Then
                    cotizacionActual = CType(funcion.Descripcion_Tabla("''), (COTIZACION1", "PRODUCCIONPOLLO", "CODPRODUCCION", CType(codProduccion, String), CodEmpresa), Decimal)
                    subtotal = (CType(subtotal, Double) * CDbl(Cotizacion1)) / CType(cotizacionActual, Double)
                End If
                ' Turns the total into a cost per unit of the production. For example, 450 over
                ' 1000 current units adds 0.45. A cantidadActual of zero throws here, which rolls
                ' back the whole transfer.
                subtotal = subtotal / cantidadActual
                vTotal = Math.Round(subtotal, 5)
                Dim sSCost As String = vTotal.ToString
                sSCost = sSCost.Replace(".", "")
                sSCost = sSCost.Replace(",", ".")

                sql = ""
                ' Adds the per-unit cost to the production's COSTOACTUAL and to the CODPOLLITO
                ' closing cost at the destination branch. Both fields grow with each transfer that
                ' feeds the production.
                sql = " UPDATE PRODUCCIONPOLLO SET COSTOACTUAL = COSTOACTUAL + " & sSCost & _
                        " WHERE CODPRODUCCION = " & CType(codProduccion, String) & Chr(13) & Chr(10) & _
                        " UPDATE PRODUCTOSUCURSAL SET COSTOPPALCIERRE = COSTOPPALCIERRE + " & sSCost & _
                        " WHERE CODPRODUCTO = " & CType(CODPOLLITO, String) & " AND CODSUCURSAL = " & CType(SucursalDestino, String)
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If
            '-------------------------------------------------------------------------------------------------------------------------------------------------

            'Insertar en producción - producto
            If actualizarProduccionProducto Then
                ' Unlike the block above, this lookup uses the origin branch and has no FECHAFIN
                ' filter.
                Dim codProduccion As Long = funcion.Validar_Tabla("CODPRODUCCION", "PRODUCCIONPOLLO", "CODSUCURSAL", CType(SucursalOrigen, String), CType(CodEmpresa, String))
                Dim id As Integer = CInt(funcion.Validar_Tabla("LINEANUMERO + 1", "PRODUCCIONPOLLODETALLE", "CODPRODUCCION = " & CType(codProduccion, String) & " ---", CType(codProduccion, String), CType(CodEmpresa, String)))
                Dim cantidadActual, cantidadATransferir, costoUltimo As Decimal
                Dim sCant, sCost, sCantAct As String
                Dim vTotal As Decimal

                cantidadActual = CType(funcion.Descripcion_Tabla("''), (CANTIDADACTUAL", "PRODUCCIONPOLLO", "CODPRODUCCION", CType(codProduccion, String), CodEmpresa), Decimal)
                For i = 0 To (detalles.Rows.Count - 1)
                    ' Only CODPOLLO rows are written to the production. Every other row is skipped
                    ' but still consumes a line number below.
                    If detalles.Rows(i).Item("CodProducto") = CODPOLLO Then
                        cantidadATransferir = CType(detalles.Rows(i).Item("Cantidad"), Decimal)
                        vTotal = Math.Round(cantidadATransferir, 5)
                        sCant = vTotal.ToString
                        sCant = sCant.Replace(".", "")
                        sCant = sCant.Replace(",", ".")
                        costoUltimo = CType(detalles.Rows(i).Item("CostoPromedio"), Decimal)
                        vTotal = Math.Round(costoUltimo, 5)
                        sCost = vTotal.ToString
                        sCost = sCost.Replace(".", "")
                        sCost = sCost.Replace(",", ".")
                        vTotal = Math.Round(cantidadActual, 5)
                        sCantAct = vTotal.ToString
                        sCantAct = sCantAct.Replace(".", "")
                        sCantAct = sCantAct.Replace(",", ".")
                        sql = ""
                        ' Records the CODPOLLO line and adds its quantity to CANTIDADTRANSFERIDA.
                        ' It also sets the destination's CODPOLLO closing cost to this row's cost,
                        ' replacing the old value rather than adding to it.
                        sql = " INSERT INTO PRODUCCIONPOLLODETALLE(CODPRODUCCION, LINEANUMERO, CODCOMPRA, " & _
                              "       CODTRANSFERENCIA, CODAJUSTE, " & Chr(13) & Chr(10) & _
                              "       FECHA, CANTIDAD, COSTO, CODMONEDA, COTIZACION1, COTIZACION2, CODPRODUCTO, CANTIDADFECHA) " & Chr(13) & Chr(10) & _
                              "       VALUES(" & codProduccion & ", " & id & ", NULL, " & codTransferencia & ", NULL, " & Chr(13) & Chr(10) & _
                              "       @pFECHA, " & sCant & ", " & sCost & ", " & Chr(13) & Chr(10) & _
                              "       " & codMoneda & ", @pCOTIZACION1, @pCOTIZACION2,        " & detalles.Rows(i).Item("CodProducto") & ", " & sCantAct & ") " & Chr(13) & Chr(10) & _
                              "       UPDATE PRODUCCIONPOLLO SET CANTIDADTRANSFERIDA = CANTIDADTRANSFERIDA + " & sCant & _
                              "       WHERE CODPRODUCCION = " & codProduccion & Chr(13) & Chr(10) & _
                              "       UPDATE PRODUCTOSUCURSAL SET COSTOPPALCIERRE = " & sCost & Chr(13) & Chr(10) & _
                              "       WHERE CODPRODUCTO = " & CODPOLLO & Chr(13) & Chr(10) & _
                              "       AND CODSUCURSAL = " & SucursalDestino
                        cmd.CommandText = sql
                        cmd.ExecuteNonQuery()
                    End If
                    ' id advances for skipped rows too. For example, with the rows [feed,
                    ' CODPOLLO] and a first free line of 7, the CODPOLLO line is numbered 8.
                    If i < detalles.Rows.Count Then
                        id = id + 1
                    End If
                Next
            End If
            '-------------------------------------------------------------------------------------------------------------------------------------------------

            'Iniciar producción de pollo
            If iniciarProduccionPollo Then
                ' Opens a new production at the destination branch, built from the CODPOLLITO rows
                ' of this transfer.
                Dim cont As Integer = 0
                Dim cantidad, costoTotalPollitos, costoPromMovil As Decimal
                costoTotalPollitos = 0
                costoPromMovil = 0
                Dim sCantidad, sCosto As String
                sql = ""
                ' CODPRODUCCION and NUMPRODUCCION are each the company's current maximum plus 1,
                ' or 1 when the company has no production yet.
                sql = " DECLARE @CODPRODUCCION AS NUMERIC(9), " & Chr(13) & Chr(10) & _
"               @NUMPRODUCCION AS NUMERIC(9) " & Chr(13) & Chr(10) & _
"       SET @CODPRODUCCION = ISNULL((SELECT MAX(CODPRODUCCION) " & Chr(13) & Chr(10) & _
"       FROM PRODUCCIONPOLLO WHERE CODEMPRESA = " & CodEmpresa & "), 0) + 1 " & Chr(13) & Chr(10) & _
"       SET @NUMPRODUCCION = ISNULL((SELECT MAX(NUMPRODUCCION) " & Chr(13) & Chr(10) & _
"       FROM PRODUCCIONPOLLO WHERE CODEMPRESA = " & CodEmpresa & "), 0) + 1 " & Chr(13) & Chr(10)
                ' Adds up the quantities and costs of every CODPOLLITO row, and counts those rows
                ' in cont.
                For i = 0 To (detalles.Rows.Count - 1)
                    If detalles.Rows(i).Item("CodProducto") = CODPOLLITO Then
                        cont = cont + 1
                        cantidad = cantidad + CType(detalles.Rows(i).Item("Cantidad"), Decimal)
                        costoTotalPollitos = costoTotalPollitos + CType(detalles.Rows(i).Item("CostoPromedio"), Decimal)
                    End If
                Next
                ' The starting cost is the plain mean of the row costs, not weighted by quantity.
                ' For example, rows of 1000 at 3 and 500 at 5 give 1500 units at a cost of 4. When
                ' no row is CODPOLLITO, cont is 0, the division throws, and the transfer rolls
                ' back.
                costoPromMovil = costoTotalPollitos / cont
                Dim vTotal As Decimal
                vTotal = Math.Round(cantidad, 5)
                sCantidad = vTotal.ToString
                sCantidad = sCantidad.Replace(".", "")
                sCantidad = sCantidad.Replace(",", ".")
                vTotal = Math.Round(costoPromMovil, 5)
                sCosto = vTotal.ToString
                sCosto = sCosto.Replace(".", "")
                sCosto = sCosto.Replace(",", ".")
                ' The new production starts with CANTIDADCOMPRADA and CANTIDADACTUAL equal to the
                ' summed quantity, and with COSTOACTUAL and COSTOINICIAL equal to the mean cost.
                ' Its first detail line, numbered 1, points back to this transfer. The CODPOLLITO
                ' closing cost at the destination is set to that same mean.
                sql = sql & "   INSERT INTO PRODUCCIONPOLLO(CODPRODUCCION, CODUSUARIO, CODEMPRESA, CODSUCURSAL, CODPRODUCTO, " & Chr(13) & Chr(10) & _
"               NUMPRODUCCION, FECHAINICIO, FECHAFIN, CANTIDADCOMPRADA, CANTIDADMUERTA, CANTIDADTRANSFERIDA, " & Chr(13) & Chr(10) & _
"               CANTIDADACTUAL, COSTOACTUAL, FECGRA, CODMONEDA, COTIZACION1, COTIZACION2, COSTOINICIAL) " & Chr(13) & Chr(10) & _
"               VALUES(@CODPRODUCCION, " & CodUsuario & ", " & CodEmpresa & ", " & SucursalDestino & ", " & CODPOLLITO & ", " & Chr(13) & Chr(10) & _
"               @NUMPRODUCCION, @pFECHA, NULL, " & sCantidad & ", 0, 0, " & sCantidad & ", " & sCosto & ", GETDATE(), " & _
"               " & CodMoneda & ", @pCOTIZACION1, @pCOTIZACION2, " & sCosto & ") " & Chr(13) & Chr(10) & _
"               INSERT INTO PRODUCCIONPOLLODETALLE(CODPRODUCCION, LINEANUMERO, CODCOMPRA, " & _
"               CODTRANSFERENCIA, CODAJUSTE, " & Chr(13) & Chr(10) & _
"               FECHA, CANTIDAD, COSTO, CODMONEDA, COTIZACION1, COTIZACION2, CODPRODUCTO, CANTIDADFECHA) " & Chr(13) & Chr(10) & _
"               VALUES(@CODPRODUCCION, 1,  NULL, " & codTransferencia & ", NULL, " & Chr(13) & Chr(10) & _
"               @pFECHA, " & sCantidad & ", " & sCosto & ", " & Chr(13) & Chr(10) & _
"               " & CodMoneda & ", @pCOTIZACION1, @pCOTIZACION2, " & CODPOLLITO & ", " & sCantidad & ") " & Chr(13) & Chr(10) & _
"               UPDATE PRODUCTOSUCURSAL SET COSTOPPALCIERRE = " & sCosto & _
"               WHERE CODPRODUCTO = " & CODPOLLITO & _
"               AND CODSUCURSAL = " & SucursalDestino
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If
            '-------------------------------------------------------------------------------------------------------------------------------------------------

            'Insercion de producción -- Para cerrar produccion
            If actualizarProduccionPollo Then
                ' Follows the same steps as the production feed block, but without removing any
                ' product from destination stock.
                Dim codProduccion As Long = funcion.Validar_Tabla("CODPRODUCCION", "PRODUCCIONPOLLO", "FECHAFIN IS NULL AND CODSUCURSAL", CType(SucursalDestino, String), CType(CodEmpresa, String))
                Dim id As Long = funcion.Validar_Tabla("LINEANUMERO + 1", "PRODUCCIONPOLLODETALLE", "CODPRODUCCION = " & CType(codProduccion, String) & " ---", CType(codProduccion, String), CType(CodEmpresa, String))
                Dim codMonedaProd As Long = funcion.Validar_Tabla("CODMONEDA", "PRODUCCIONPOLLO", "CODPRODUCCION", CType(codProduccion, String), CType(CodEmpresa, String))
                Dim cantidadActual, cantidadATransferir, costoUltimo, cotizacionActual As Decimal
                Dim sCant, sCost, sCantAct As String
                Dim vTotal As Decimal
                Dim subtotal As Decimal = 0
                cantidadActual = CType(funcion.Descripcion_Tabla("''), (CANTIDADACTUAL", "PRODUCCIONPOLLO", "CODPRODUCCION", CType(codProduccion, String), CodEmpresa), Decimal)
                For i = 0 To (detalles.Rows.Count - 1)
                    cantidadATransferir = CType(detalles.Rows(i).Item("Cantidad"), Decimal)
                    vTotal = Math.Round(cantidadATransferir, 5)
                    sCant = vTotal.ToString
                    sCant = sCant.Replace(".", "")
                    sCant = sCant.Replace(",", ".")
                    costoUltimo = CType(detalles.Rows(i).Item("CostoPromedio"), Decimal)
                    vTotal = Math.Round(costoUltimo, 5)
                    sCost = vTotal.ToString
                    sCost = sCost.Replace(".", "")
                    sCost = sCost.Replace(",", ".")
                    vTotal = Math.Round(cantidadActual, 5)
                    sCantAct = vTotal.ToString
                    sCantAct = sCantAct.Replace(".", "")
                    sCantAct = sCantAct.Replace(",", ".")
                    sql = ""
                    ' Every detail row is written as a production line, whatever its product.
                    sql = " INSERT INTO PRODUCCIONPOLLODETALLE(CODPRODUCCION, LINEANUMERO, CODCOMPRA, " & _
"       CODTRANSFERENCIA, CODAJUSTE, " & Chr(13) & Chr(10) & _
"       FECHA, CANTIDAD, COSTO, CODMONEDA, COTIZACION1, COTIZACION2, CODPRODUCTO, CANTIDADFECHA) " & Chr(13) & Chr(10) & _
"       VALUES(" & codProduccion & ", " & id & ", NULL, " & codTransferencia & ", NULL, " & Chr(13) & Chr(10) & _
"       @pFECHA, " & sCant & ", " & sCost & ", " & Chr(13) & Chr(10) & _
"       " & codMoneda & ", @pCOTIZACION1, @pCOTIZACION2,        " & detalles.Rows(i).Item("CodProducto") & ", " & sCantAct & ") "

                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                    subtotal += cantidadATransferir * costoUltimo

                    If i < detalles.Rows.Count Then
                        id = id + 1
                    End If
                Next
                ' The same currency conversion as in the feed block. For example, 450 ×
                ' Cotizacion1 / production COTIZACION1.
                If codMoneda <> codMonedaProd Then
                    cotizacionActual = CType(funcion.Descripcion_Tabla("''), (COTIZACION1", "PRODUCCIONPOLLO", "CODPRODUCCION", CType(codProduccion, String), CodEmpresa), Decimal)
                    subtotal = (CType(subtotal, Double) * CDbl(Cotizacion1)) / CType(cotizacionActual, Double)
                End If
                ' The per-unit figure is added to COSTOACTUAL and to the CODPOLLITO closing cost
                ' below. A cantidadActual of zero throws and rolls back.
                subtotal = subtotal / cantidadActual
                vTotal = Math.Round(subtotal, 5)
                Dim sSCost As String = vTotal.ToString
                sSCost = sSCost.Replace(".", "")
                sSCost = sSCost.Replace(",", ".")

                sql = ""
                sql = " UPDATE PRODUCCIONPOLLO SET COSTOACTUAL = COSTOACTUAL + " & sSCost & _
                        " WHERE CODPRODUCCION = " & CType(codProduccion, String) & Chr(13) & Chr(10) & _
                        " UPDATE PRODUCTOSUCURSAL SET COSTOPPALCIERRE = COSTOPPALCIERRE + " & sSCost & _
                        " WHERE CODPRODUCTO = " & CType(CODPOLLITO, String) & " AND CODSUCURSAL = " & CType(SucursalDestino, String)
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If
            '-------------------------------------------------------------------------------------------------------------------------------------------------

            'Insertar ticket balanceado
            If Not (CodTicketBal = "") And Not (CodTicketBal = "0") Then
                sql = ""
                ' Links the balance ticket to the transfer. Setting ESTADO to 1 then hides the
                ' ticket from DsRecorrerBascula, which reads only ESTADO = 0.
                sql = " UPDATE TRANFERENCIA SET CODTICKETBAL = @pCODTICKETBAL WHERE CODTRANSFERENCIA = " & CType(codTransferencia, String)
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
                sql = ""
                sql = " UPDATE TRANSFERENCIABALANCEADO SET ESTADO = 1  WHERE CODTICKETBAL = @pCODTICKETBAL"
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If
            '-------------------------------------------------------------------------------------------------------------------------------------------------

            'Insersión del auditoria
            cmd.Parameters.Clear()
            ' The audit call receives cmd, which is still bound to myTrans. It also receives the
            ' flag triple 1, 0, 0, where Eliminar passes 0, 0, 1. The ticket code is appended to
            ' the description text.
            auditoria.InsertarMovimiento("Transferencia", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", CType(SucursalOrigen, String), CodEmpresa),
                funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", CType(TipoComprobante, String), CodEmpresa) & "  ",
                numComprobante, funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", CType(CodMoneda, String), CodEmpresa), Cotizacion1, Cotizacion2, Fecha, Date.Now.ToShortDateString(),
                "SUCURSAL DESTINO " & funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", CType(SucursalDestino, String), CodEmpresa) & "  Codigoticket: " & CodTicketBal, importe, CType(detalles.Rows.Count, String), CType(1, Byte),
                CType(0, Byte), CType(0, Byte), CodUsuario, CodEmpresa, cmd)

            ' Nothing is kept until this commit. The returned code comes from MAX plus 1, so a
            ' successful call never returns 0.
            myTrans.Commit()
            Return codTransferencia
        '-------------------------------------------------------------------------------------------------------------------------------------------------
        Catch ex As Exception
            ' The full exception text is shown to the user before the rollback.
            MsgBox(ex.ToString)
            Try
                ' When the rollback itself throws a SqlException, the method still ends by
                ' returning 0.
                myTrans.Rollback("InsertarTransferencias")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return 0
                End If
            End Try
            Return 0
        Finally
            ' Runs on every path, including the Return inside Try, so the connection is always
            ' handed back to Cerrar.
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Reverses a transfer inside one transaction. It gives the quantities back to the origin
    ''' branch, takes them from the destination branch, deletes the container, detail and header
    ''' rows, frees the balance ticket, and writes an audit row. It returns True after the commit
    ''' and False after a rollback.
    ''' </summary>
    Public Function Eliminar(ByVal codtransferencias As Long, ByVal detalles As DataTable, ByVal sucursalorigen As Long, ByVal sucursaldestino As Long, _
                                 ByVal codusuario As Long, ByVal codempresa As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, _
                                 ByVal tipocomprobante As Long, ByVal codmoneda As Long, ByVal fecha As String, ByVal numero As String, _
                                 ByVal importe As String, Optional ByVal CodticketBal As String = "") As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarTransferencias")
        'Realizar la insercion deshaciendo el stock del producto del codigo.
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Dim numero1 As String
        Dim i As Integer
        Try
            For i = 0 To (detalles.Rows.Count - 1)
                ' The row value is converted to String under the current culture and then to a
                ' dot-decimal literal, the same way Insertar does it. For example, "5,25" becomes
                ' "5.25".
                numero1 = detalles.Rows(i).Item("cantidad")
                numero1 = numero1.Replace(".", "")
                numero1 = numero1.Replace(",", ".")
                sql = ""
                ' The origin gets the quantity back and the destination loses it. For example,
                ' moving 5 units back takes the origin from 15 to 20 and the destination from 5 to
                ' 0. These are plain UPDATEs, so a branch without a stock row is left unchanged.
                sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + " & numero1 & " WHERE CODSUCURSAL = " & sucursalorigen & _
                " AND CODPRODUCTO = " & detalles.Rows(i).Item("CodProducto") & ""
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                sql = ""
                sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - " & numero1 & " WHERE CODSUCURSAL = " & sucursaldestino & _
                " AND CODPRODUCTO = " & detalles.Rows(i).Item("CodProducto") & ""
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
            sql = ""
            ' The child tables are emptied before the header, so no container or detail row is
            ' left pointing at a removed transfer.
            sql = "DELETE FROM TRANSFERENCIAENVASE WHERE CODTRANSFERENCIA = " & codtransferencias & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM TRANSFERENCIASDETALLE WHERE CODTRANSFERENCIA = " & codtransferencias & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM TRANFERENCIA WHERE CODTRANSFERENCIA = " & codtransferencias & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            'Cambiar estado al ticket
            If Not (CodticketBal = "") And Not (CodticketBal = "0") Then
                sql = ""
                sql = " UPDATE TRANFERENCIA SET CODTICKETBAL = NULL  WHERE CODTRANSFERENCIA = " & codtransferencias
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
                sql = ""
                sql = " UPDATE TRANSFERENCIABALANCEADO SET ESTADO = 0  WHERE CODTICKETBAL = @pCODTICKETBAL"
                cmd.Parameters.Clear()
                ' Eliminar adds no parameters at its start, so @pCODTICKETBAL is added just for
                ' this statement and cleared straight after.
                cmd.Parameters.AddWithValue("@pCODTICKETBAL", CodticketBal)
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            End If
            '-------------------------------------------------------------------------------------------------------------------------------------------------

            'Insersión del auditoria
            auditoria.InsertarMovimiento("Transferencia", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", CType(sucursalorigen, String), codempresa),
                funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", CType(tipocomprobante, String), codempresa) & "  ",
                numero, funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", CType(codmoneda, String), codempresa), cotizacion1, cotizacion2, fecha, Date.Now.ToShortDateString(),
                "SUCURSAL DESTINO " & funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", CType(sucursaldestino, String), codempresa), importe, CType(detalles.Rows.Count, String), CType(0, Byte),
                CType(0, Byte), CType(1, Byte), codusuario, codempresa, cmd)

            myTrans.Commit()
            Return True
        '-------------------------------------------------------------------------------------------------------------------------------------------------
        Catch ex As Exception
            ' No message is shown on this failure path, and every failure ends in False.
            Try
                myTrans.Rollback("EliminarTransferencias")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Rewrites a transfer as one SQL batch inside a transaction. The batch undoes the stock moves
    ''' of the stored detail, replaces the detail rows, updates the header, and applies the new
    ''' quantities at the origin and destination branches. It returns True after the commit and
    ''' False after a rollback, which also shows the error message.
    ''' </summary>
    Public Function Modificar(ByVal cod_transferencia As Long, ByVal codigo_moneda As Long, ByVal codigo_usuario As Long, _
                            ByVal codigo_empresa As Long, ByVal sucursalorigen As Integer, ByVal sucursaldestino As Integer, _
                            ByVal codigo_comprobante As Integer, _
                            ByVal numero_transferencia As String, ByVal fecha_transferencia As String, ByVal cotizacion1 As String, _
                            ByVal cotizacion2 As String, ByVal totalcosto As String, ByVal detalles As DataTable) As Boolean
        Dim cantidad As String
        ' Holds the detail as it is stored now, together with the branches saved in the header.
        ' The reversal below uses these stored branches, not the new ones.
        Dim detalle_anterior As New DataTable("detanterior")
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarTransferencias")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Dim i As Integer
        Try
            ' These parameters are used by the header UPDATE and by the @pFECHA of any stock row
            ' the batch creates.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@pNUMTRANSFERENCIA", If(numero_transferencia, ""))
            cmd.Parameters.AddWithValue("@pFECHA", If(fecha_transferencia, ""))
            cmd.Parameters.AddWithValue("@pCOTIZACION1", If(cotizacion1, ""))
            cmd.Parameters.AddWithValue("@pCOTIZACION2", If(cotizacion2, ""))
            sql = ""
            ' Joins each stored detail row to its header so every row knows both branches. A
            ' transfer without detail rows yields an empty table, and then nothing is reversed.
            sql = "SELECT AD.CODTRANSFERENCIA AS CODTRANSFERENCIA, AD.CODPRODUCTO AS CODPRODUCTO, AD.CANTIDADTRANFERENCIA AS CANTIDAD, " & _
                  "A.CODSUCURSAL AS SUCURSALORIGEN, A.SUCURSALDESTINO AS SUCURSALDESTINO FROM TRANSFERENCIASDETALLE AD, TRANFERENCIA A " & _
                  "WHERE AD.CODTRANSFERENCIA = " & CStr(cod_transferencia) & " AND AD.CODTRANSFERENCIA = A.CODTRANSFERENCIA"
            cmd.CommandText = sql
            ' The adapter runs through cmd, which is already bound to myTrans, so this read
            ' happens inside the transaction.
            da = New SqlDataAdapter(cmd)
            da.Fill(detalle_anterior)

            sql = ""
            ' Builds the reversal as text only. For example, a stored move of 5 units from branch
            ' 1 to branch 2 becomes CANTIDAD + 5 at branch 1 and CANTIDAD - 5 at branch 2. These
            ' statements run only at the final ExecuteNonQuery.
            For i = 0 To detalle_anterior.Rows.Count - 1
                cantidad = CType((detalle_anterior.Rows(i).Item("CANTIDAD")), String)
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                sql = sql & " UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + " & cantidad & _
                      " WHERE CODSUCURSAL = " & CStr(detalle_anterior.Rows(i).Item("SUCURSALORIGEN")) & " AND CODPRODUCTO = " & CStr(detalle_anterior.Rows(i).Item("CODPRODUCTO")) & " " & ControlChars.CrLf
                sql = sql & " UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - " & cantidad & _
                      " WHERE CODSUCURSAL = " & CStr(detalle_anterior.Rows(i).Item("SUCURSALDESTINO")) & " AND CODPRODUCTO = " & CStr(detalle_anterior.Rows(i).Item("CODPRODUCTO")) & " " & ControlChars.CrLf
            Next

            ' In the batch, the old detail is deleted before the new rows are inserted, so lines
            ' from the old and new detail never coexist.
            sql = sql & " DELETE FROM TRANSFERENCIASDETALLE WHERE CODTRANSFERENCIA = " & CType(cod_transferencia, String) & " " & ControlChars.CrLf
            sql = sql & " UPDATE TRANFERENCIA SET CODMONEDA = " & codigo_moneda & ", CODUSUARIO = " & codigo_usuario & _
                ", CODSUCURSAL = " & CType(sucursalorigen, String) & ", SUCURSALDESTINO = " & CType(sucursaldestino, String) & _
                ", CODCOMPROBANTE = " & CType(codigo_comprobante, String) & ", NUMTRANSFERENCIA = @pNUMTRANSFERENCIA" & _
                ", FECHATRANSFERENCIA = @pFECHA, COTIZACION1 = @pCOTIZACION1, COTIZACION2 = @pCOTIZACION2" & _
                ", FECGRA = GETDATE() WHERE CODTRANSFERENCIA = " & CType(cod_transferencia, String) & " " & ControlChars.CrLf
            ' detalle de la transferencia
            For i = 0 To (detalles.Rows.Count - 1)

                ' Me.cantidad is the field, and the plain cantidad a few statements below is the
                ' local. Both receive the same converted quantity.
                Me.cantidad = CType(detalles.Rows(i).Item("Cantidad"), String)
                Me.cantidad = Me.cantidad.Replace(".", "")
                Me.cantidad = Me.cantidad.Replace(",", ".")

                costo = CType(detalles.Rows(i).Item("CostoUltimo"), String)
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                costo_promedio = CType(detalles.Rows(i).Item("CostoPromedio"), String)
                costo_promedio = costo_promedio.Replace(".", "")
                costo_promedio = costo_promedio.Replace(",", ".")

                sql = sql & " INSERT INTO TRANSFERENCIASDETALLE(CODTRANSFERENCIA,CODPRODUCTO,CANTIDADTRANFERENCIA,COSTOPROMEDIO,COSTOULTIMO,LINEANUMERO) " & _
                    "VALUES (" & CType(cod_transferencia, String) & "," & detalles.Rows(i).Item("Codproducto") & ", " & _
                    Me.cantidad & ", " & costo_promedio & ", " & costo & "," & CType(i, String) & ") " & ControlChars.CrLf

                Dim codigo As Integer = 0
                ' Asks Validar_Tabla for the product's stock row at the origin branch, and a
                ' result of 0 is taken as no row. The check runs immediately, while the batch has
                ' not yet run, so it sees the state from before the reversal.
                codigo = funcion.Validar_Tabla("CODPRODUCTO", "PRODUCTOSUCURSAL", "CODSUCURSAL", CType(sucursalorigen, String) & "' AND CODPRODUCTO = " & detalles.Rows(i).Item("CodProducto") & " ---", CType(codigo_empresa, String))
                cantidad = CType(detalles.Rows(i).Item("Cantidad"), String)
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                ' When there is no stock row, one is created with the negated quantity. Otherwise
                ' the quantity is subtracted. For example, moving 5 units from a branch without a
                ' row creates a row holding -5.
                If codigo = 0 Then
                    sql = sql & " INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, STOCKINICIAL, ULTIMOINVENTARIO, FECGRA) " & _
                          "VALUES (" & detalles.Rows(i).Item("CodProducto") & ", " & sucursalorigen & ",-" & cantidad & ", 0,  @pFECHA,GETDATE()) " & ControlChars.CrLf
                Else
                    sql = sql & " UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - " & cantidad & _
                          " WHERE CODSUCURSAL = " & CType(sucursalorigen, String) & " AND CODPRODUCTO = " & _
                          detalles.Rows(i).Item("CodProducto") & " " & ControlChars.CrLf
                End If

                codigo = 0
                ' The same existence check for the destination, where a new row starts with the
                ' positive quantity.
                codigo = funcion.Validar_Tabla("CODPRODUCTO", "PRODUCTOSUCURSAL", "CODSUCURSAL", CType(sucursaldestino, String) & "' AND CODPRODUCTO = " & detalles.Rows(i).Item("CodProducto") & " ---", CType(codigo_empresa, String))
                If codigo = 0 Then
                    sql = sql & " INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, STOCKINICIAL, ULTIMOINVENTARIO, FECGRA) " & _
                          "VALUES (" & detalles.Rows(i).Item("CodProducto") & ", " & CType(sucursaldestino, String) & _
                          "," & cantidad & " , 0, @pFECHA, GETDATE()) " & ControlChars.CrLf
                Else
                    sql = sql & " UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + " & cantidad & _
                          " WHERE CODSUCURSAL = " & CType(sucursaldestino, String) & " AND CODPRODUCTO = " & _
                          detalles.Rows(i).Item("CodProducto") & " " & ControlChars.CrLf
                End If
            Next

            ' The whole batch runs as one command. Any failing statement throws, and the Catch
            ' rolls back everything, including the reversal.
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarTransferencias")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            ' The message is shown after the rollback attempt. When that attempt throws a
            ' SqlException on a live connection, the method returns False before this line is
            ' reached.
            MsgBox("Error" & ControlChars.CrLf & ex.Message)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Returns the shared dtCodigo, holding every transfer code of the company. Errors are ignored,
    ''' so a failed query returns an empty table.
    ''' </summary>
    Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataTable

        'Limpiamos el Datatable para llenarlo nuevamente
        dtCodigo.Rows.Clear()

        ser.Abrir(sqlc)

        'La sentencia sql no depende del stock del producto
        sql = ""
        sql = "SELECT CODTRANSFERENCIA FROM TRANFERENCIA WHERE CODEMPRESA = " & codigo_empresa & "  "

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
    ''' Returns the shared dtDescripcion, holding one transfer header together with the names and
    ''' numbers of its currency, both branches, comprobante type and user. Errors are ignored.
    ''' </summary>
    Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        'Limpiamos el Datatable para llenarlo nuevamente
        dtDescripcion.Rows.Clear()
        'Abrimos la conexion
        ser.Abrir(sqlc)
        sql = ""
        ' Style 103 formats the date as dd/mm/yyyy, and a missing ticket comes back as 0. Because
        ' all the joins are INNER JOINs, a header whose currency, branch, comprobante type or user
        ' has no matching row returns no row at all.
        sql = "SELECT T.CODTRANSFERENCIA, T.CODMONEDA, T.CODCOMPROBANTE, T.CODSUCURSAL, T.SUCURSALDESTINO, " & _
              "CONVERT(VARCHAR(10), T.FECHATRANSFERENCIA, 103) AS FECHATRANSFERENCIA, T.COTIZACION1, " & _
              "T.COTIZACION2, T.NUMTRANSFERENCIA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
              "RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, RTRIM(SU.NUMSUCURSAL) AS NUMSUCURSALDES, " & _
              "RTRIM(SU.DESSUCURSAL) AS DESSUCURSALDES, RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " & _
              "RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, ISNULL(T.ASR,0) AS ASR, RTRIM(U.DESUSUARIO) AS DESUSUARIO, ISNULL(CODTICKETBAL, 0) AS CODTICKETBAL FROM TRANFERENCIA T INNER JOIN MONEDA M ON T.CODMONEDA = M.CODMONEDA INNER JOIN " & _
              "SUCURSAL S ON T.CODSUCURSAL = S.CODSUCURSAL INNER JOIN SUCURSAL SU ON T.SUCURSALDESTINO = SU.CODSUCURSAL INNER JOIN TIPOCOMPROBANTE TC ON T.CODCOMPROBANTE = TC.CODCOMPROBANTE INNER JOIN " & _
              "USUARIO U ON T.CODUSUARIO = U.CODUSUARIO WHERE T.CODTRANSFERENCIA = " & codigo & " "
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
    ''' Returns the shared dtDetalle with the detail lines of one transfer, in LINEANUMERO order.
    ''' Errors are ignored.
    ''' </summary>
    Function DsRecorrerDetalle(ByVal codigo As Long) As DataTable

        'Limpiamos el Datatable para llenarlo nuevamente
        dtDetalle.Rows.Clear()

        ser.Abrir(sqlc)
        cmd.Connection = sqlc

        sql = ""
        ' TOTAL is COSTOULTIMO times the transferred quantity. For example, 5 units at 2.4 give
        ' 12. The INNER JOIN drops any line whose product is missing from PRODUCTOS.
        sql = "SELECT TD.CODTRANSFERENCIA AS CODTRANSFERENCIA, TD.CODPRODUCTO AS CODPRODUCTO, TD.CANTIDADBRUTA, " & _
            "TD.CANTIDADMINIMA, TD.CANTIDADTRANFERENCIA AS CANTIDAD, TD.CANTIDADENVASE, " & _
            "ISNULL(TD.COSTOPROMEDIO,0) AS COSTOPROMEDIO, TD.COSTOULTIMO AS COSTOULTIMO," & _
            "RTRIM(P.CODIGOBARRA) AS CODIGO, TD.COSTOULTIMO * TD.CANTIDADTRANFERENCIA AS TOTAL, " & _
            "ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESCRIPCION, P.CODMONEDA AS CODMONEDA, P.CODIVA AS CODIVA " & _
            "FROM TRANSFERENCIASDETALLE TD INNER JOIN PRODUCTOS P ON TD.CODPRODUCTO = P.CODPRODUCTO " & _
            "WHERE TD.CODTRANSFERENCIA = " & codigo & " ORDER BY TD.LINEANUMERO "

        Try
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
    ''' Returns the shared dtProducto with the product's description, currency and costs, with
    ''' COSTOPP reported as 0 when it is NULL. Errors are ignored.
    ''' </summary>
    Public Function ProductoDatos(ByVal codigoProducto As Long) As DataTable
        ser.Abrir(sqlc)
        dtProducto.Rows.Clear()

        sql = ""
        sql = "SELECT RTRIM(DESPRODUCTO) AS DESPRODUCTO, CODMONEDA, COSTOANTERIOR, ULTIMOCOSTO, " & _
                "ISNULL(COSTOPP, 0) AS COSTOPP FROM PRODUCTOS WHERE CODPRODUCTO = " & codigoProducto & " "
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
    ''' Returns a product's stock at a branch. The result is 0 both when no stock row exists and
    ''' when the query fails, so a caller cannot tell these cases from a real zero.
    ''' </summary>
    Public Function ProductoSucursal(ByVal codigoProducto As Long, ByVal codigoSucursal As Long) As Decimal
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT PS.CANTIDAD FROM PRODUCTOSUCURSAL PS WHERE PS.CODPRODUCTO = " & CType(codigoProducto, String) & " " & _
              "AND PS.CODSUCURSAL = " & CType(codigoSucursal, String) & " "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            ' Only the first row is read. The Return inside Try still runs the Finally, which
            ' closes the reader and the connection.
            If dr.HasRows Then
                dr.Read()
                Return CType(dr.Item("CANTIDAD"), Decimal)
            End If
            Return 0
        Catch ex As Exception
            Return 0
        Finally
            If dr IsNot Nothing Then dr.Close()
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Returns the shared dtEnvase with the container lines of a transfer. SUBTOTAL is CANTIDAD
    ''' times PESO, so 10 containers of 2.5 give 25. Errors are shown in a message box and an empty
    ''' table is returned.
    ''' </summary>
    Function DsRecorrerEnvase(ByVal codigo As Long) As DataTable
        ser.Abrir(sqlc)
        dtEnvase.Rows.Clear()
        sql = ""
        sql = " SELECT TE.CODPRODUCTO, TE.LINEANUMERO, " & _
            " E.CODENVASE, RTRIM(E.NUMENVASE) AS NUMENVASE, RTRIM(E.DESENVASE) AS DESENVASE, " & _
            " TE.CANTIDAD, TE.PESO, (TE.CANTIDAD * TE.PESO) AS SUBTOTAL, " & _
            " TE.CONTROLARPESO, TE.CONTROLARSTOCK " & _
            " FROM TRANSFERENCIAENVASE TE INNER JOIN ENVASE E ON E.CODENVASE = TE.CODENVASE " & _
            " WHERE TE.CODTRANSFERENCIA = " & codigo
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtEnvase)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtEnvase
    End Function

    '------------------------------------------------------- Producción ----------------------------------------------------
    Public Function Produccion(ByVal codTransferencia As Long, ByVal codMoneda As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long, _
                               ByVal codSucursal As Integer, ByVal fecha As String, ByVal cotizacion1 As String, ByVal cotizacion2 As String, _
                               ByVal detalles As DataTable, ByVal actualizarProduccionBalanceado As Boolean, _
                               ByVal actualizarProduccionProducto As Boolean, ByVal CODPOLLITO As Long) As Boolean
        ' Performs the same production feed step as in Insertar, on its own for a transfer that
        ' already exists. The open production is found at codSucursal, each detail row becomes a
        ' production line, and a per-unit cost is added to the production and to the CODPOLLITO
        ' closing cost. It returns True after the commit and False after a rollback.
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "Producción")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Dim i As Integer
        Try
            ' These parameters feed the @pFECHA and cotization values of every production line
            ' inserted below.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@pFECHA", If(fecha, ""))
            cmd.Parameters.AddWithValue("@pCOTIZACION1", If(cotizacion1, ""))
            cmd.Parameters.AddWithValue("@pCOTIZACION2", If(cotizacion2, ""))
            'Insertar en producción - producción de balanceado
            If actualizarProduccionBalanceado Then
                ' Looks up the production that is still open (FECHAFIN IS NULL) at codSucursal for
                ' this company.
                Dim codProduccion As Long = funcion.Validar_Tabla("CODPRODUCCION", "PRODUCCIONPOLLO", "FECHAFIN IS NULL AND CODSUCURSAL", CType(codSucursal, String), CType(codEmpresa, String))
                Dim id As Integer = CInt(funcion.Validar_Tabla("LINEANUMERO + 1", "PRODUCCIONPOLLODETALLE", "CODPRODUCCION = " & CType(codProduccion, String) & " ---", CType(codProduccion, String), CType(codEmpresa, String)))
                Dim codMonedaProd As Long = funcion.Validar_Tabla("CODMONEDA", "PRODUCCIONPOLLO", "CODPRODUCCION", CType(codProduccion, String), CType(codEmpresa, String))
                Dim cantidadActual, cantidadATransferir, costoUltimo, cotizacionActual As Decimal
                Dim sCant, sCost, sCantAct As String
                Dim vTotal As Decimal
                Dim subtotal As Decimal = 0
                cantidadActual = CType(funcion.Descripcion_Tabla("''), (CANTIDADACTUAL", "PRODUCCIONPOLLO", "CODPRODUCCION", CType(codProduccion, String), codEmpresa), Decimal)
                For i = 0 To (detalles.Rows.Count - 1)
                    cantidadATransferir = CType(detalles.Rows(i).Item("Cantidad"), Decimal)
                    vTotal = Math.Round(cantidadATransferir, 5)
                    sCant = vTotal.ToString
                    sCant = sCant.Replace(".", "")
                    sCant = sCant.Replace(",", ".")
                    costoUltimo = CType(detalles.Rows(i).Item("CostoPromedio"), Decimal)
                    vTotal = Math.Round(costoUltimo, 5)
                    sCost = vTotal.ToString
                    sCost = sCost.Replace(".", "")
                    sCost = sCost.Replace(",", ".")
                    vTotal = Math.Round(cantidadActual, 5)
                    sCantAct = vTotal.ToString
                    sCantAct = sCantAct.Replace(".", "")
                    sCantAct = sCantAct.Replace(",", ".")
                    sql = ""
                    sql = " INSERT INTO PRODUCCIONPOLLODETALLE(CODPRODUCCION, LINEANUMERO, CODCOMPRA, " & _
"       CODTRANSFERENCIA, CODAJUSTE, " & Chr(13) & Chr(10) & _
"       FECHA, CANTIDAD, COSTO, CODMONEDA, COTIZACION1, COTIZACION2, CODPRODUCTO, CANTIDADFECHA) " & Chr(13) & Chr(10) & _
"       VALUES(" & codProduccion & ", " & id & ", NULL, " & codTransferencia & ", NULL, " & Chr(13) & Chr(10) & _
"       @pFECHA, " & sCant & ", " & sCost & ", " & Chr(13) & Chr(10) & _
"       " & codMoneda & ", @pCOTIZACION1, @pCOTIZACION2,        " & detalles.Rows(i).Item("CodProducto") & ", " & sCantAct & ") "
                    ' Only CODPOLLITO is exempt here, so CODPOLLO rows are deducted from stock as
                    ' well. In Insertar both products are exempt.
                    If detalles.Rows(i).Item("CodProducto") <> CODPOLLITO Then
                        sql = sql & "   UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - " & sCant & _
                             "               WHERE CODPRODUCTO = " & detalles.Rows(i).Item("CodProducto") & _
                             "               AND CODSUCURSAL = " & codSucursal
                    End If

                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                    subtotal += cantidadATransferir * costoUltimo

                    If i < detalles.Rows.Count Then
                        id = id + 1
                    End If
                Next
                ' The currency conversion follows Insertar. For example, a total of 450 with a
                ' cotizacion1 of 7000 and a production COTIZACION1 of 1 gives 3150000 before the
                ' division by cantidadActual.
                If codMoneda <> codMonedaProd Then
                    cotizacionActual = CType(funcion.Descripcion_Tabla("''), (COTIZACION1", "PRODUCCIONPOLLO", "CODPRODUCCION", CType(codProduccion, String), codEmpresa), Decimal)
                    subtotal = (CType(subtotal, Double) * CDbl(cotizacion1)) / CType(cotizacionActual, Double)
                End If
                subtotal = subtotal / cantidadActual
                vTotal = Math.Round(subtotal, 5)
                Dim sSCost As String = vTotal.ToString
                sSCost = sSCost.Replace(".", "")
                sSCost = sSCost.Replace(",", ".")

                sql = ""
                sql = " UPDATE PRODUCCIONPOLLO SET COSTOACTUAL = COSTOACTUAL + " & sSCost & _
                        " WHERE CODPRODUCCION = " & CType(codProduccion, String) & Chr(13) & Chr(10) & _
                        " UPDATE PRODUCTOSUCURSAL SET COSTOPPALCIERRE = COSTOPPALCIERRE + " & sSCost & _
                        " WHERE CODPRODUCTO = " & CType(CODPOLLITO, String) & " AND CODSUCURSAL = " & CType(codSucursal, String)
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If
            ' The commit also runs when the flag is False, in which case the transaction is empty.
            myTrans.Commit()

            Return True
        Catch ex As Exception
            ' Both the original exception and any rollback SqlException are shown to the user.
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("Producción")
            Catch ex2 As SqlException
                MsgBox(ex2.ToString())
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function
    '------------------------------------------------------- End Producción ------------------------------------------------

    '----------------------------------------------------------- Transferencia Balanceado ----------------------------------

    Public Function InsertarBascula(ByVal NUMBASCULA As String, ByVal NUMTICKETBAL As String, ByVal FECHA As String, _
                                    ByVal EMPORINGEN As String, ByVal EMPDESTINO As String, ByVal NUMREMISION As String, _
                                    ByVal CHOFER As String, ByVal CICHOFER As String, ByVal CHAPA As String, ByVal NUMPRODUCTO As String, _
                                    ByVal PESONETO As String, ByVal PRECINTAN1 As String, ByVal PRECINTAN2 As String, _
                                    ByVal PRECINTAN3 As String, ByVal PRECINTAN4 As String, ByVal PRECINTAN5 As String, _
                                    ByVal PRECINTAN6 As String, ByVal PRECINTAN7 As String, ByVal UsuCodigo As String, _
                                    ByVal EmpCodigo As String) As Long
        ' Stays 0 unless the insert returns a code. Every failure path therefore ends with 0.
        Dim codigo As Long = 0
        Try
            ser.Abrir(sqlc)
            myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "insertarBascula")
            cmd.Connection = sqlc
            cmd.Transaction = myTrans
            Try
                sql = ""
                ' Reuses the CODTICKETBAL of an existing ticket with the same number, date and
                ' scale. Otherwise it takes MAX plus 1 under UPDLOCK and HOLDLOCK. Either way a
                ' new row is inserted with ESTADO 0, which makes it visible to DsRecorrerBascula.
                sql = " DECLARE @CODTICKETBAL AS NUMERIC(9)  " & _
                " SET @CODTICKETBAL = ISNULL((SELECT ISNULL(MAX(CODTICKETBAL),0) FROM TRANSFERENCIABALANCEADO " & _
                " WHERE NUMTICKETBAL = @pNUMTICKETBAL AND FECHA =  @pFECHA" & _
                " AND NUMBASCULA =  @pNUMBASCULA), 0)  " & _
                " IF  @CODTICKETBAL = 0 " & _
                "	BEGIN " & _
                " SET @CODTICKETBAL = (SELECT ISNULL(MAX(CODTICKETBAL), 0) + 1 FROM TRANSFERENCIABALANCEADO WITH (UPDLOCK, HOLDLOCK)) " & _
                "	END " & _
                " INSERT INTO TRANSFERENCIABALANCEADO (CODTICKETBAL, NUMBASCULA, NUMTICKETBAL, EMPRESAORIGEN, " & _
                "EMPRESADESTINO,   " & _
                "NUMREMISION, CHOFER, CICHOFER, CHAPA, NUMPRODUCTO, PESONETO, " & _
                "PRECINTAN1, PRECINTAN2, PRECINTAN3, PRECINTAN4,   " & _
                " PRECINTAN5, PRECINTAN6, PRECINTAN7,  " & _
                "FECHA, ESTADO, CODUSUARIO, CODEMPRESA, FECGRA) " & _
                " VALUES (@CODTICKETBAL, @pNUMBASCULAT, @pNUMTICKETBALT , @pEMPORIGEN, " & _
                            "@pEMPDESTINO , @pNUMREMISION , @pCHOFER , " & _
                            "@pCICHOFER,@pCHAPA,@pNUMPRODUCTO, @pPESONETO,  " & _
                            "@pPRECINTAN1 , @pPRECINTAN2 , @pPRECINTAN3 , " & _
                            "@pPRECINTAN4 , @pPRECINTAN5 , @pPRECINTAN6 , @pPRECINTAN7 ,  " & _
                            "@pFECHA, 0 , @pUSUCODIGO, @pEMPCODIGO, GETDATE()) SELECT @CODTICKETBAL AS CODIGO "

                cmd.Parameters.Clear()
                ' The stored values are trimmed copies. Trim throws on Nothing, which sends
                ' control to the inner Catch and rolls back.
                cmd.Parameters.AddWithValue("@pNUMBASCULAT", NUMBASCULA.Trim())
                cmd.Parameters.AddWithValue("@pNUMTICKETBALT", NUMTICKETBAL.Trim())
                cmd.Parameters.AddWithValue("@pEMPORIGEN", EMPORINGEN.Trim())
                cmd.Parameters.AddWithValue("@pEMPDESTINO", EMPDESTINO.Trim())
                cmd.Parameters.AddWithValue("@pNUMREMISION", NUMREMISION.Trim())
                cmd.Parameters.AddWithValue("@pCHOFER", CHOFER.Trim())
                cmd.Parameters.AddWithValue("@pCICHOFER", CICHOFER.Trim())
                cmd.Parameters.AddWithValue("@pCHAPA", CHAPA.Trim())
                cmd.Parameters.AddWithValue("@pNUMPRODUCTO", NUMPRODUCTO.Trim())
                cmd.Parameters.AddWithValue("@pPRECINTAN1", PRECINTAN1.Trim())
                cmd.Parameters.AddWithValue("@pPRECINTAN2", PRECINTAN2.Trim())
                cmd.Parameters.AddWithValue("@pPRECINTAN3", PRECINTAN3.Trim())
                cmd.Parameters.AddWithValue("@pPRECINTAN4", PRECINTAN4.Trim())
                cmd.Parameters.AddWithValue("@pPRECINTAN5", PRECINTAN5.Trim())
                cmd.Parameters.AddWithValue("@pPRECINTAN6", PRECINTAN6.Trim())
                cmd.Parameters.AddWithValue("@pPRECINTAN7", PRECINTAN7.Trim())
                ' The lookup parameters carry the values as passed, untrimmed. For example, " 12"
                ' is searched as " 12" but stored as "12".
                cmd.Parameters.AddWithValue("@pNUMBASCULA", NUMBASCULA)
                cmd.Parameters.AddWithValue("@pNUMTICKETBAL", NUMTICKETBAL)
                cmd.Parameters.AddWithValue("@pFECHA", If(FECHA, ""))
                cmd.Parameters.AddWithValue("@pPESONETO", If(PESONETO, ""))
                cmd.Parameters.AddWithValue("@pUSUCODIGO", If(UsuCodigo, ""))
                cmd.Parameters.AddWithValue("@pEMPCODIGO", If(EmpCodigo, ""))

                cmd.CommandText = sql
                ' The batch ends with SELECT @CODTICKETBAL, so one row comes back and gives the
                ' returned code.
                dr = cmd.ExecuteReader
                If dr.HasRows Then
                    dr.Read()
                    codigo = CType(dr.Item("CODIGO"), Long)
                    dr.Close()
                End If
                cmd.Parameters.Clear()

                ' The audit is written through cmd inside myTrans. CType to Long throws when
                ' UsuCodigo or EmpCodigo is not numeric, and that rolls back the ticket.
                auditoria.InsertarTabla("VentasBalanza", NUMTICKETBAL, _
                                    "Bascula: " & NUMBASCULA & " Tiket Salida:" & NUMTICKETBAL & " del: " & FECHA, _
                                    CType(1, Byte), CType(0, Byte), CType(0, Byte), CType(UsuCodigo, Long), CType(EmpCodigo, Long), cmd)

                myTrans.Commit()

            Catch ex As Exception
                ' After a failure in the inner block, the message is shown and the rollback is
                ' attempted. Execution then reaches the final Return, which returns 0.
                MsgBox(ex.ToString)
                Try
                    myTrans.Rollback("insertarBascula")
                Catch ex2 As SqlException
                    If myTrans.Connection IsNot Nothing Then
                        Return 0
                    End If
                End Try
            End Try
        Catch ex As Exception
            ' Catches failures in Abrir or BeginTransaction, which occur before any statement
            ' runs.
            Return 0
        Finally
            ' Parameters are cleared here as well, so no ticket values stay attached to cmd for
            ' the next method.
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
        Return codigo
    End Function

    ''' <summary>
    ''' Returns the shared dtDetalle holding the pending tickets (ESTADO 0) that match the ticket
    ''' number, scale and date. Each ticket is paired with the product whose CODIGOBARRA equals its
    ''' NUMPRODUCTO. Errors are ignored.
    ''' </summary>
    Function DsRecorrerBascula(ByVal nroTicket As String, ByVal NroBascula As String, _
                               ByVal fecha As String, ByVal codempresa As Long) As DataTable
        ser.Abrir(sqlc)
        dtDetalle.Rows.Clear()
        sql = ""
        ' Because of the ESTADO = 0 filter, a ticket already stamped by Insertar drops out, and it
        ' returns once Eliminar has reset it. NUMREMISION is reported as 0 when it is NULL.
        sql = " SELECT TB.CODTICKETBAL, P.CODPRODUCTO, P.CODIGOBARRA, P.DESPRODUCTO, " & _
              " TB.PESONETO, TB.EMPRESAORIGEN AS ORIGEN, TB.EMPRESADESTINO AS DESTINO, " & _
              " CONVERT(VARCHAR(10), FECHA, 103) AS FECHA, ISNULL(TB.NUMREMISION, 0 ) AS NUMREMISION  " & _
              " FROM TRANSFERENCIABALANCEADO TB " & _
              " INNER JOIN PRODUCTOS P ON P.CODIGOBARRA = TB.NUMPRODUCTO " & _
              " WHERE TB.FECHA = @pFECHA " & _
              " AND TB.NUMBASCULA = @pNUMBASCULA " & _
              " AND TB.NUMTICKETBAL = @pNUMTICKETBAL " & _
              " AND TB.ESTADO = 0 AND TB.CODEMPRESA = " & codempresa
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' Clearing first ensures that only these three parameters reach the query.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@pFECHA", If(fecha, ""))
            cmd.Parameters.AddWithValue("@pNUMBASCULA", If(NroBascula, ""))
            cmd.Parameters.AddWithValue("@pNUMTICKETBAL", If(nroTicket, ""))
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDetalle)
        Catch ex As Exception

        Finally
            ' Clearing again in Finally leaves cmd without parameters for whichever method runs
            ' next.
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
        Return dtDetalle
    End Function


End Class
