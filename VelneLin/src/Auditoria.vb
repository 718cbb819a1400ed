Imports BD
Imports System
Imports System.IO
Imports Funcion
Imports System.Text
Imports System.Data
Imports System.Data.SqlClient
Public Class Auditoria

    ''' <summary>
    ''' The connection, command, adapter and DataTables are fields shared by all the query methods.
    ''' Each call clears the rows of its table and fills it again, so every call returns the same
    ''' table object and overwrites what an earlier caller received. dtCodigo, dtDetalle,
    ''' dtModuloUsuario and dtSistema are each shared by two methods.
    ''' </summary>
    Dim funcion As New Funcion.Funcion
    Dim ser As New BD.ABD
    Dim sqlc As SqlConnection
    Dim cmd As SqlCommand
    Dim myTrans As SqlTransaction
    Dim sql As String
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDetalle As New DataTable("AUDITORIA")
    Dim dtMonitoreo As New DataTable("MONITOREO")
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    Dim usuario, nivel As String
    Dim dtSistema As New DataTable("SISTEMA")
    Dim dtModulo As New DataTable("MODULO")
    Dim dtModuloUsuario As New DataTable("MODULOUSUARIO")

    Public Sub New()
        cmd = New SqlCommand
        sqlc = New SqlConnection
    End Sub

    ''' <summary>
    ''' The command is reused across calls, so any parameter with the same name is removed before it
    ''' is added again. Otherwise AddWithValue would add a second parameter with that name. A
    ''' Nothing value is stored as an empty string.
    ''' </summary>
    Private Sub AgregarParametro(ByVal comando As SqlCommand, ByVal nombre As String, ByVal valor As String)
        If comando.Parameters.Contains(nombre) Then comando.Parameters.RemoveAt(nombre)
        comando.Parameters.AddWithValue(nombre, If(valor, ""))
    End Sub

    ''' <summary>
    ''' Only the listed names are removed, so any other parameters the caller placed on the command
    ''' stay in place.
    ''' </summary>
    Private Sub QuitarParametros(ByVal comando As SqlCommand, ByVal ParamArray nombres() As String)
        For Each nombre As String In nombres
            If comando.Parameters.Contains(nombre) Then comando.Parameters.RemoveAt(nombre)
        Next
    End Sub

    ''' <summary>
    ''' The cmd argument hides the cmd field. The insert runs on the caller's connection and in the
    ''' caller's transaction, if it has one, so the audit row is committed or rolled back together
    ''' with the caller's work.
    ''' </summary>
    Public Sub InsertarTabla(ByVal tabla As String, ByVal codigo As String, ByVal descripcion As String,
                             ByVal insertar As Byte, ByVal modificar As Byte, ByVal eliminar As Byte, ByVal codUsuario As Int64, ByVal codEmpresa As Int64, ByVal cmd As SqlCommand)
        usuario = funcion.Descripcion_Tabla("DESUSUARIO", "USUARIO", "CODUSUARIO", codUsuario, codEmpresa)
        ' A level of "1" becomes Administrador and "2" becomes Supervisor. Any other value,
        ' including an empty one, becomes Operador.
        Select Case funcion.Descripcion_Tabla("NIVELCUENTA", "USUARIO", "CODUSUARIO", codUsuario, codEmpresa)
            Case "1"
                nivel = "Administrador"
            Case "2"
                nivel = "Supervisor"
            Case Else
                nivel = "Operador"
        End Select
        sql = ""
        ' The new CODIGO is MAX+1, computed in the same batch as the insert. An empty table gives
        ' ISNULL(NULL,0)+1 = 1. The UPDLOCK and HOLDLOCK hints keep the lock until the transaction
        ' ends, so two writers in concurrent transactions do not read the same maximum. The
        ' company and the three flags are inserted as numbers; the text values go in as
        ' parameters.
        sql = "DECLARE @CODIGO AS NUMERIC(25) " &
                "SET @CODIGO = " &
                "(SELECT ISNULL(MAX(CODIGO), 0) + 1 FROM AUDITORIATABLAS WITH (UPDLOCK, HOLDLOCK)) " &
                "INSERT INTO AUDITORIATABLAS(CODIGO, EMPRESA, TABLA, NUMCODIGO, DESCRIPCION, USUARIO, NIVEL, INSERTAR, MODIFICAR, ELIMINAR) " &
                "VALUES(@CODIGO, " & codEmpresa & ", @AUD_TABLA, @AUD_NUMCODIGO, @AUD_DESCRIPCION, " &
                "@AUD_USUARIO, @AUD_NIVEL, " & insertar & ", " & modificar & ", " & eliminar & ")"
        cmd.CommandText = sql
        AgregarParametro(cmd, "@AUD_TABLA", tabla)
        AgregarParametro(cmd, "@AUD_NUMCODIGO", codigo)
        AgregarParametro(cmd, "@AUD_DESCRIPCION", descripcion)
        AgregarParametro(cmd, "@AUD_USUARIO", usuario)
        AgregarParametro(cmd, "@AUD_NIVEL", nivel)
        Try
            cmd.ExecuteNonQuery()
        Finally
            ' The audit parameters are removed even when the insert fails, so the caller gets its
            ' command back without them. CommandText, however, is left set to this insert.
            QuitarParametros(cmd, "@AUD_TABLA", "@AUD_NUMCODIGO", "@AUD_DESCRIPCION", "@AUD_USUARIO", "@AUD_NIVEL")
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as InsertarTabla, writing to AUDITORIAMOVIMIENTOS. Every movement value is
    ''' passed as a string parameter.
    ''' </summary>
    Public Sub InsertarMovimiento(ByVal movimiento As String, ByVal sucursal As String, ByVal comprobante As String, ByVal numero As String,
                                  ByVal moneda As String, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal fechaMovimiento As String, ByVal fechaProceso As String, ByVal observacion As String, ByVal importe As String, ByVal detalle As String,
                             ByVal insertar As Byte, ByVal modificar As Byte, ByVal eliminar As Byte, ByVal codUsuario As Int64, ByVal codEmpresa As Int64, ByVal cmd As SqlCommand)
        usuario = funcion.Descripcion_Tabla("DESUSUARIO", "USUARIO", "CODUSUARIO", codUsuario, codEmpresa)
        Select Case funcion.Descripcion_Tabla("NIVELCUENTA", "USUARIO", "CODUSUARIO", codUsuario, codEmpresa)
            Case "1"
                nivel = "Administrador"
            Case "2"
                nivel = "Supervisor"
            Case Else
                nivel = "Operador"
        End Select
        sql = ""
        sql = "DECLARE @CODIGO AS NUMERIC(25) " &
                "SET @CODIGO = " &
                "(SELECT ISNULL(MAX(CODIGO), 0) + 1 FROM AUDITORIAMOVIMIENTOS WITH (UPDLOCK, HOLDLOCK)) " &
                "INSERT INTO AUDITORIAMOVIMIENTOS(CODIGO, EMPRESA, MOVIMIENTO, SUCURSAL, COMPROBANTE, NUMERO, MONEDA, COTIZACION1, COTIZACION2, FECHAMOVIMIENTO, FECHAPROCESO, OBSERVACION, IMPORTE, DETALLE, USUARIO, NIVEL, INSERTAR, MODIFICAR, ELIMINAR) " &
                "VALUES(@CODIGO, " & codEmpresa & ", @AUD_MOVIMIENTO, @AUD_SUCURSAL, @AUD_COMPROBANTE, @AUD_NUMERO, @AUD_MONEDA, @AUD_COTIZACION1, @AUD_COTIZACION2, @AUD_FECHAMOVIMIENTO, @AUD_FECHAPROCESO, @AUD_OBSERVACION, @AUD_IMPORTE, @AUD_DETALLE, " &
                "@AUD_USUARIO, @AUD_NIVEL, " & insertar & ", " & modificar & ", " & eliminar & ")"
        cmd.CommandText = sql
        AgregarParametro(cmd, "@AUD_MOVIMIENTO", movimiento)
        AgregarParametro(cmd, "@AUD_SUCURSAL", sucursal)
        AgregarParametro(cmd, "@AUD_COMPROBANTE", comprobante)
        AgregarParametro(cmd, "@AUD_NUMERO", numero)
        AgregarParametro(cmd, "@AUD_MONEDA", moneda)
        AgregarParametro(cmd, "@AUD_COTIZACION1", cotizacion1)
        AgregarParametro(cmd, "@AUD_COTIZACION2", cotizacion2)
        AgregarParametro(cmd, "@AUD_FECHAMOVIMIENTO", fechaMovimiento)
        AgregarParametro(cmd, "@AUD_FECHAPROCESO", fechaProceso)
        AgregarParametro(cmd, "@AUD_OBSERVACION", observacion)
        AgregarParametro(cmd, "@AUD_IMPORTE", importe)
        AgregarParametro(cmd, "@AUD_DETALLE", detalle)
        AgregarParametro(cmd, "@AUD_USUARIO", usuario)
        AgregarParametro(cmd, "@AUD_NIVEL", nivel)
        Try
            cmd.ExecuteNonQuery()
        Finally
            QuitarParametros(cmd, "@AUD_MOVIMIENTO", "@AUD_SUCURSAL", "@AUD_COMPROBANTE", "@AUD_NUMERO", "@AUD_MONEDA",
                             "@AUD_COTIZACION1", "@AUD_COTIZACION2", "@AUD_FECHAMOVIMIENTO", "@AUD_FECHAPROCESO",
                             "@AUD_OBSERVACION", "@AUD_IMPORTE", "@AUD_DETALLE", "@AUD_USUARIO", "@AUD_NIVEL")
        End Try
    End Sub

    ''' <summary>
    ''' Runs a DELETE on CARGO through the caller's command. Any exception is caught and discarded,
    ''' so the caller gets no sign of failure.
    ''' </summary>
    Public Sub Eliminar(ByVal codigo As Int64, ByVal cmd As SqlCommand)
        Try
            sql = ""
            sql = "DELETE FROM CARGO WHERE CODCARGO = " & codigo & " "

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Returns one row per distinct table name. ARCHIVO and VALOR both hold that name, giving a
    ''' display column and a value column. Errors are discarded, and the DataSet is then returned
    ''' empty.
    ''' </summary>
    Public Function Tablas() As DataSet
        Dim ds As New DataSet
        ' The field connection is opened before the Try, so a failure to open reaches the caller.
        ' Once it is open, the Finally always closes it.
        ser.Abrir(sqlc)
        da = New SqlDataAdapter
        sql = ""
        sql = "SELECT DISTINCT TABLA AS ARCHIVO, TABLA AS VALOR FROM AUDITORIATABLAS"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql

            da = New SqlDataAdapter(cmd)
            da.Fill(ds)

        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    Public Function Movimientos() As DataSet
        Dim ds As New DataSet
        ser.Abrir(sqlc)
        da = New SqlDataAdapter
        sql = ""
        sql = " select distinct MOVIMIENTO as ARCHIVO, MOVIMIENTO as VALOR from AUDITORIAMOVIMIENTOS "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.CommandTimeout = 3000000

            da = New SqlDataAdapter(cmd)
            da.Fill(ds)

        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' condicion is appended right after the company filter, so it must be empty or begin with a
    ''' connector such as AND. When it is empty, every audit row of the company is deleted.
    ''' </summary>
    Public Function EliminarHistorialTablas(ByVal condicion As String, ByVal codEmpresa As Int64) As Boolean
        ser.Abrir(sqlc)
        ' The command must be given the transaction because the connection now has one pending.
        ' The method returns True only after the commit succeeds.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarHistoTablas")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "DELETE FROM AUDITORIATABLAS  WHERE EMPRESA = " & codEmpresa & " " & condicion & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                ' The rollback uses the same name as BeginTransaction. If the rollback itself
                ' fails, the method still returns False.
                myTrans.Rollback("EliminarHistoTablas")
            Catch ov As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' The Finally block closes the connection on every path, including after Return True.
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as EliminarHistorialTablas, applied to AUDITORIAMOVIMIENTOS.
    ''' </summary>
    Public Function EliminarHistorialMovimientos(ByVal condicion As String, ByVal codEmpresa As Int64) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarHistoMovimientos")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "DELETE FROM AUDITORIAMOVIMIENTOS  WHERE EMPRESA = " & codEmpresa & " " & condicion & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarHistoMovimientos")
            Catch ov As Exception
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
    ''' The argument is used as the company code. The query returns one row per distinct day, as
    ''' text in style 103 (dd/mm/yyyy). There is no ORDER BY, so the order of the days is not fixed.
    ''' </summary>
    Public Function DsRecorrerCodigoTablas(ByVal codigo As Int64) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT DISTINCT CONVERT(VARCHAR(10),FECHA,103) AS FECHA FROM AUDITORIATABLAS WHERE EMPRESA = " & codigo & " "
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

    Public Function DsRecorrerDescripcionTablas(ByVal fecha As String, ByVal codEmpresa As Int64) As DataTable
        dtDetalle.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' The date text is joined with a start time and an end time and cast on the server. How it
        ' is read depends on the session's date format. Rows with times after 23:59:59.000 on that
        ' day fall outside the range. In the CASE, INSERTAR takes priority over the other flags,
        ' and a row with no flag at 1 gives NULL in ABM.
        sql = " SELECT A.CODIGO AS NUMEROABM, E.NOMFANTASIA AS EMPRESA, CONVERT(VARCHAR(10), A.FECHA, 108) AS HORAABM, A.TABLA AS ARCHIVO, " &
                " A.NUMCODIGO AS CODIGO, A.DESCRIPCION AS DESCRIPCION, " &
                " A.USUARIO AS USUARIO, A.NIVEL AS NIVEL, " &
                " CASE " &
                " WHEN A.INSERTAR = 1 THEN 'Registro creado' " &
                " WHEN A.MODIFICAR = 1 THEN 'Registro modificado' " &
                " WHEN A.ELIMINAR = 1 THEN 'Registro eliminado' " &
                " END AS ABM, " &
                " CONVERT(VARCHAR(10), A.FECHA, 103) AS FECHAABM " &
                " FROM AUDITORIATABLAS A INNER JOIN EMPRESA E ON A.EMPRESA = E.CODEMPRESA " &
                " WHERE CODEMPRESA = " & codEmpresa & " " &
                " AND FECHA >= CAST(@AUD_FECHA + ' 00:00:00 ' AS DATETIME) AND FECHA <= CAST(@AUD_FECHA + ' 23:59:59 ' AS DATETIME) " &
                " ORDER BY HORAABM, ARCHIVO "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' This replaces any @AUD_FECHA left from an earlier call. The parameter stays on the
            ' shared command until it is replaced again or DsRecorrerModuloGrupo clears the
            ' collection.
            AgregarParametro(cmd, "@AUD_FECHA", fecha)
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDetalle)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDetalle
    End Function

    ''' <summary>
    ''' Same as DsRecorrerCodigoTablas, but reads AUDITORIAMOVIMIENTOS and fills the same dtCodigo
    ''' table.
    ''' </summary>
    Public Function DsRecorrerCodigoMovimientos(ByVal codigo As Int64) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT DISTINCT CONVERT(VARCHAR(10),FECHA,103) AS FECHA FROM AUDITORIAMOVIMIENTOS WHERE EMPRESA = " & codigo & " "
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
    ''' Same day filter as DsRecorrerDescripcionTablas, on movement audit rows. It fills the same
    ''' dtDetalle table, so a result from one method is overwritten by the other.
    ''' </summary>
    Public Function DsRecorrerDescripcionMovimientos(ByVal fecha As String, ByVal codEmpresa As Int64) As DataTable
        dtDetalle.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = " SELECT A.CODIGO AS NUMEROABM, E.NOMFANTASIA AS EMPRESA, A.MOVIMIENTO AS MOVIMIENTO, " &
                " A.SUCURSAL AS SUCURSAL, A.COMPROBANTE AS COMPROBANTE, " &
                " A.IMPORTE, " &
                " A.NUMERO AS NUMERO, A.MONEDA AS MONEDA, A.COTIZACION1, A.COTIZACION2, " &
                " A.FECHAMOVIMIENTO, A.FECHAPROCESO,A.DETALLE AS LINEASDETALLE, " &
                " A.USUARIO, A.NIVEL, " &
                " CASE " &
                " WHEN A.INSERTAR = 1 THEN 'Registro creado' " &
                " WHEN A.MODIFICAR = 1 THEN 'Registro modificado' " &
                " WHEN A.ELIMINAR = 1 THEN 'Registro eliminado' " &
                " END AS ABM, " &
                " CONVERT(VARCHAR(10), A.FECHA, 103) AS FECHAABM, " &
                " CONVERT(VARCHAR(10), A.FECHA, 108) AS HORAABM " &
                " FROM AUDITORIAMOVIMIENTOS A INNER JOIN EMPRESA E ON A.EMPRESA = E.CODEMPRESA " &
                " WHERE CODEMPRESA =   " & codEmpresa & " " &
                " AND FECHA >= CAST(@AUD_FECHA + ' 00:00:00 ' AS DATETIME) AND FECHA <= CAST(@AUD_FECHA + ' 23:59:59 ' AS DATETIME) " &
                " ORDER BY HORAABM, A.MOVIMIENTO  "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            AgregarParametro(cmd, "@AUD_FECHA", fecha)
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDetalle)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDetalle
    End Function

    ''' <summary>
    ''' Uses the caller's connection: it opens the connection only if it is closed and never closes
    ''' it, so closing is left to the caller. The UNION ALL merges movement rows and table rows into
    ''' one list ordered by full timestamp. For table rows, the table name goes in the MOVIMIENTO
    ''' column.
    ''' </summary>
    Public Function Monitoreo(ByVal codEmpresa As Int64, ByVal fecha As String, ByRef cnn As SqlConnection) As DataTable
        dtMonitoreo.Rows.Clear()
        If cnn.State = ConnectionState.Closed Then
            ser.Abrir(cnn)
        End If
        sql = ""
        sql = " SELECT FECHA, CONVERT(VARCHAR(10), A.FECHA, 108) AS HORAABM, A.MOVIMIENTO AS MOVIMIENTO, " &
                " A.USUARIO, A.NIVEL, " &
                " CASE " &
                " WHEN A.INSERTAR = 1 THEN 'Registro creado' " &
                " WHEN A.MODIFICAR = 1 THEN 'Registro modificado' " &
                " WHEN A.ELIMINAR = 1 THEN 'Registro eliminado' " &
                " END AS ABM " &
                " FROM AUDITORIAMOVIMIENTOS A " &
                " WHERE EMPRESA =   " & codEmpresa & " " &
                " AND FECHA >= CAST(@AUD_FECHA + ' 00:00:00 ' AS DATETIME) AND FECHA <= CAST(@AUD_FECHA + ' 23:59:59 ' AS DATETIME) " &
                " UNION ALL " &
                " SELECT FECHA, CONVERT(VARCHAR(10), A.FECHA, 108) AS HORAABM, A.TABLA AS MOVIMIENTO, " &
                " A.USUARIO, A.NIVEL, " &
                " CASE " &
                " WHEN A.INSERTAR = 1 THEN 'Registro creado' " &
                " WHEN A.MODIFICAR = 1 THEN 'Registro modificado' " &
                " WHEN A.ELIMINAR = 1 THEN 'Registro eliminado' " &
                " END AS ABM " &
                " FROM AUDITORIATABLAS A " &
                " WHERE EMPRESA =   " & codEmpresa & " " &
                " AND FECHA >= CAST(@AUD_FECHA + ' 00:00:00 ' AS DATETIME) AND FECHA <= CAST(@AUD_FECHA + ' 23:59:59 ' AS DATETIME) " &
                " ORDER BY FECHA, MOVIMIENTO  "
        Try
            cmd.Connection = cnn
            cmd.CommandText = sql
            ' A single @AUD_FECHA parameter supplies all four places where it appears in the
            ' query.
            AgregarParametro(cmd, "@AUD_FECHA", fecha)
            da = New SqlDataAdapter(cmd)
            da.Fill(dtMonitoreo)
        Catch ex As Exception
        Finally
        End Try
        Return dtMonitoreo
    End Function

    ''' <summary>
    ''' RTRIM removes trailing padding from the number and description columns.
    ''' </summary>
    Public Function DsSistemas(ByVal empcodigo As Int64) As DataTable
        dtSistema.Rows.Clear()
        ser.Abrir(sqlc)
        sql = " SELECT CODSISTEMAS AS CODIGO, RTRIM(NUMSISTEMAS)  AS NUMSISTEMA, " &
            " RTRIM(DESSISTEMAS) AS DESCRIPCION FROM SISTEMAS " &
            " WHERE CODEMPRESA = " & empcodigo & " " &
            " ORDER BY DESCRIPCION"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtSistema)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtSistema
    End Function

    ''' <summary>
    ''' Returns the modules of one system for one company. The comma join on CODSISTEMAS works as an
    ''' inner join.
    ''' </summary>
    Public Function DsModulos(ByVal codSistema As Int64, ByVal empcodigo As Int64) As DataTable
        dtModulo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = " SELECT CODMODULO AS CODIGO, RTRIM(DESMODULO) AS DESCRIPCION " &
            " FROM MODULOS M, SISTEMAS S WHERE M.CODSISTEMAS = S.CODSISTEMAS " &
            " AND M.CODSISTEMAS = " & codSistema & " AND M.CODEMPRESA = " & empcodigo & " " &
            " ORDER BY DESCRIPCION "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtModulo)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtModulo
    End Function

    Public Function DsRecorrerModuloUsuario(ByVal CodUsuario As Int64, ByVal CodSistema As Int64, ByVal codEmpresa As Int64) As DataTable
        dtModuloUsuario.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' Each permission column is turned into text. Only a value of exactly 0 gives 'No'. Any
        ' other value, including NULL (since NULL = 0 is not true), gives 'Si'.
        sql = " SELECT MU.CODMODULO AS CODMODULO, " &
            " CASE  WHEN  MU.[SELECT] = 0 THEN 'No' ELSE 'Si' END AS SELECTS, " &
            " CASE WHEN MU.[INSERT] = 0 THEN 'No' ELSE 'Si'  END AS INSERTS, " &
            " CASE WHEN  MU.[UPDATE] = 0 THEN 'No' ELSE 'Si' END AS UPDATES, " &
            " CASE WHEN MU.[DELETE] = 0 THEN 'No' ELSE 'Si' END  AS DELETES, " &
            " CASE WHEN MU.[PRINT] = 0 THEN 'No' ELSE 'Si'  END AS PRINTS, " &
            " CASE WHEN MU.[LIMITECREDITO] = 0 THEN 'No' ELSE 'Si'END AS LIMITECREDITO, " &
            " CASE WHEN MU.[DESC] = 0 THEN 'No'ELSE 'Si' END AS DESCUENTOS, " &
            " CASE WHEN MU.VENCIDAS = 0 THEN 'No' ELSE 'Si' END AS VENCIDAS, " &
            " CASE WHEN  MU.ANULAR = 0 THEN 'No' ELSE 'Si' END AS ANULAR, " &
            " M.DESMODULO AS DESMODULO " &
            " FROM MODULOS M, MODULOUSUARIO MU " &
            " WHERE M.CODSISTEMAS =        " & CodSistema & " " &
            " AND  MU.CODMODULO = M.CODMODULO AND  MU.CODUSUARIO =   " & CodUsuario & " AND  MU.CODEMPRESA =   " & codEmpresa & " " &
            " ORDER BY DESMODULO "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtModuloUsuario)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtModuloUsuario
    End Function

    ''' <summary>
    ''' Returns the same columns as DsRecorrerModuloUsuario and fills the same dtModuloUsuario
    ''' table, so user and group results overwrite each other.
    ''' </summary>
    Public Function DsRecorrerModuloGrupo(ByVal CodGrupo As Int64, ByVal CodSistema As Int64, ByVal codEmpresa As Int64) As DataTable
        dtModuloUsuario.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = " SELECT MG.CODMODULO AS CODMODULO, " &
            " CASE  WHEN  MG.[SELECT] = 0 THEN 'No' ELSE 'Si' END AS SELECTS, " &
            " CASE WHEN MG.[INSERT] = 0 THEN 'No' ELSE 'Si'  END AS INSERTS, " &
            " CASE WHEN  MG.[UPDATE] = 0 THEN 'No' ELSE 'Si' END AS UPDATES, " &
            " CASE WHEN MG.[DELETE] = 0 THEN 'No' ELSE 'Si' END  AS DELETES, " &
            " CASE WHEN MG.[PRINT] = 0 THEN 'No' ELSE 'Si'  END AS PRINTS, " &
            " CASE WHEN MG.[LIMITECREDITO] = 0 THEN 'No' ELSE 'Si'END AS LIMITECREDITO, " &
            " CASE WHEN MG.[DESC] = 0 THEN 'No'ELSE 'Si' END AS DESCUENTOS, " &
            " CASE WHEN MG.VENCIDAS = 0 THEN 'No' ELSE 'Si' END AS VENCIDAS, " &
            " CASE WHEN  MG.ANULAR = 0 THEN 'No' ELSE 'Si' END AS ANULAR, " &
            " M.DESMODULO AS DESMODULO " &
            " FROM MODULOS M, MODULOGRUPO MG " &
            " WHERE M.CODSISTEMAS = @CODSISTEMA " &
            " AND  MG.CODMODULO = M.CODMODULO AND  MG.CODIGO_GRUPO = @CODGRUPO AND  MG.CODEMPRESA = @CODEMPRESA " &
            " ORDER BY DESMODULO "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' Clearing the whole collection also removes any @AUD_FECHA left from earlier calls.
            ' The Finally clears it again so the group parameters do not remain on the shared
            ' command.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CODSISTEMA", CodSistema)
            cmd.Parameters.AddWithValue("@CODGRUPO", CodGrupo)
            cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
            da = New SqlDataAdapter(cmd)
            da.Fill(dtModuloUsuario)
        Catch ex As Exception
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
        Return dtModuloUsuario
    End Function

    Public Function TerminarTransacciones(ByVal direccion As String) As Boolean
        If direccion.Trim.Length = 0 Then Return False
        dtSistema.Rows.Clear()
        ser.Abrir(sqlc)
        sql = vbCrLf & " declare @IdTransaction sql_variant " & vbCrLf & " declare @TimeTransaction sql_variant " &
            vbCrLf & " declare @TransId varchar(10) " & vbCrLf &
            " declare @OpenTranStatus table(ActiveTransaction varchar(25), " & vbCrLf &
            "							    Details sql_variant) " & vbCrLf &
            " insert into @OpenTranStatus exec ('DBCC OPENTRAN WITH TABLERESULTS, NO_INFOMSGS') " & vbCrLf &
            " declare @InPutBuffer table(EventType varchar(100), " & vbCrLf &
            "						     IdParameters integer, " & vbCrLf &
            "						     EventInfo varchar(3000)) " & vbCrLf &
            " declare @TransactionReg table(EventType varchar(100), " &
            vbCrLf & "                               EventInfo varchar(3000), " & vbCrLf &
            "							    IdTransaction sql_variant, " & vbCrLf &
            "                               TimeTransaction sql_variant) " & vbCrLf &
            " declare #CursorTransacciones cursor for " & vbCrLf &
            "		select (select Details from @OpenTranStatus where ActiveTransaction = 'OLDACT_SPID') as SPID, " & vbCrLf &
            "		(select Details from @OpenTranStatus where ActiveTransaction = 'OLDACT_STARTTIME') as STARTTIME " & vbCrLf &
            " open #CursorTransacciones " & vbCrLf &
            " fetch next from #CursorTransacciones into @IdTransaction, @TimeTransaction " & vbCrLf &
            " while @@FETCH_STATUS = 0 " & vbCrLf &
            "   begin " & vbCrLf &
            "	        select @TransId = cast(@IdTransaction as integer) " & vbCrLf &
            "           if @TransId > 0 " & vbCrLf &
            "           begin " & vbCrLf &
            "       	    insert into @InPutBuffer exec ('DBCC INPUTBUFFER(' + @TransId + ')') " & vbCrLf &
            "       	    insert into @TransactionReg select EventType, EventInfo, " & vbCrLf &
            "									           @IdTransaction, @TimeTransaction " & vbCrLf &
            "									           from @InPutBuffer " & vbCrLf &
            "               exec ('KILL ' + @TransId) " & vbCrLf &
            "           end " & vbCrLf &
            "           fetch next from #CursorTransacciones into @IdTransaction, @TimeTransaction " & vbCrLf &
            "   end " & vbCrLf &
            " close #CursorTransacciones " & vbCrLf &
            " deallocate #CursorTransacciones " & vbCrLf &
            " select * from @TransactionReg " & vbCrLf

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            ' This fills dtSistema, the same table DsSistemas uses. Rows.Clear keeps existing
            ' columns and Fill adds any missing ones, so after both methods have run the table has
            ' the columns of both queries.
            da.Fill(dtSistema)
            If dtSistema.Rows.Count > 0 Then
                Dim intfilas As Integer = dtSistema.Rows.Count - 1
                For i As Integer = 0 To intfilas
                    Dim StrReturn As String = direccion
                    ' The date and time parts are not zero-padded; hour 9 and minute 5 give "95".
                    ' The row index is added to tell apart files written in the same call.
                    StrReturn = StrReturn + "\ErrorTransaction_" + Now.Year.ToString + Now.Month.ToString _
                                + Now.Day.ToString + "_" + Now.Hour.ToString + Now.Minute.ToString + "_" + i.ToString + ".txt"
                    Dim consider As FileStream = IO.File.Create(StrReturn)
                    ' GetBytes returns only the encoded text; the byte-order mark that
                    ' UTF8Encoding(True) enables is produced only by GetPreamble. The fields are
                    ' separated by ";" and line breaks.
                    Dim writestring() As Byte = New UTF8Encoding(True).GetBytes("Transaction;" + vbCrLf + dtSistema.Rows(i)("EventType").ToString + ";" + vbCrLf & dtSistema.Rows(i)("IdTransaction") &
                                                                                ";" + vbCrLf & dtSistema.Rows(i)("EventInfo") &
                                                                                ";" + vbCrLf & dtSistema.Rows(i)("TimeTransaction") & ";")
                    consider.Write(writestring, 0, writestring.Length)
                    consider.Close()
                Next
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
        ' True is reached only after at least one row was written to a file.
        Return True
    End Function
End Class
