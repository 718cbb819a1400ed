Imports BD.ABD
''' <summary>
''' Keeps the USUARIO, MODULOS, SISTEMAS and MODULOUSUARIO tables in sync with the UI. Every method
''' passes the shared connection to ser.Abrir, runs one command, and hands the connection back to
''' ser.Cerrar in a Finally block. Because the connection, command, transaction and SQL text are
''' instance fields, two calls on the same instance must never overlap.
''' </summary>
Public Class sentUsuarios
    Private funcion As Funcion.Funcion = New Funcion.Funcion()
    Private ser As BD.ABD = New BD.ABD()
    ''' <summary>
    ''' This single connection object is reused by every method. BeginTransaction needs it open, so
    ''' ser.Abrir must run before each transaction starts.
    ''' </summary>
    Private sqlc As SqlClient.SqlConnection = New SqlClient.SqlConnection()
    ''' <summary>
    ''' One command object is shared by all methods. Parameters added by one call stay on it until a
    ''' later method calls Parameters.Clear.
    ''' </summary>
    Private cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand()
    ''' <summary>
    ''' Each writing method replaces this with a fresh transaction. Its Catch block rolls it back by
    ''' the name it was started with.
    ''' </summary>
    Private myTrans As SqlClient.SqlTransaction
    Private sql As String
    ''' <summary>
    ''' The same instance is returned by every DsRecorrerCodigo call. A caller holding an earlier
    ''' result sees its rows cleared and refilled on the next call.
    ''' </summary>
    Private dtCodigo As DataTable = New DataTable("CODIGO")
    ''' <summary>
    ''' This works like dtCodigo, but for DsRecorrerDescripcion.
    ''' </summary>
    Private dtDescripcion As DataTable = New DataTable("DESCRIPCION")
    Private dr As SqlClient.SqlDataReader
    Private da As SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Adds one user in a single SQL batch and returns True only after commit. Any exception in the
    ''' batch gives False, and the error is not surfaced.
    ''' </summary>
    Public Function Insertar(DescripcionUsuario As String, Contraseña As String, Nivel As Integer,
                             UsuarioGra As String, CodEmpresa As Long, CodSucursalPertenece As String, Caduca As String,
                             Frecuencia As String, FechaCaducidad As String, habilitado As String) As Boolean

        ser.Abrir(sqlc)
        ' A blank or whitespace branch becomes the text "NULL", which ValorONulo later turns into
        ' DBNull. For example, "  " becomes "NULL" and then DBNull.Value.
        If CodSucursalPertenece.Trim.Length = 0 Then
            CodSucursalPertenece = "NULL"
        End If
        If Frecuencia = "" Then
            Frecuencia = "NULL"
        End If
        ' The comparison is exact and case-sensitive. Only "True" stores 1; "true", "" or Nothing
        ' all store 0.
        If Caduca = "True" Then
            Caduca = "1"
        Else
            Caduca = "0"
        End If
        ' The transaction is named so the Rollback in the Catch block can refer to the same name.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarUsuario")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        ' Parameters left on the shared command by an earlier call would otherwise be sent again
        ' with this batch.
        cmd.Parameters.Clear()
        Try
            sql = ""
            ' UPDLOCK and HOLDLOCK keep the rows read for MAX locked until commit, so concurrent
            ' inserts wait instead of computing the same code. An empty table gives
            ' ISNULL(NULL,0)+1 = 1; a maximum of 41 gives 42. Nivel, CodEmpresa and Caduca are
            ' numbers concatenated into the text, while the strings go through parameters.
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODUSUARIO), 0) + 1 FROM USUARIO WITH (UPDLOCK, HOLDLOCK)) " &
                "INSERT INTO USUARIO(CODUSUARIO, DESUSUARIO, PASSUSUARIO, NIVELCUENTA, USUGRA, " &
                " CODEMPRESA, FECGRA, CODSUCURSALPERTENECE, CADUCA, HABILITADO) " &
                " VALUES (@CODIGO, " & "@DESUSUARIO, " & "@PASSUSUARIO, " & Nivel & ", " &
                "@USUGRA, " & CodEmpresa & ", GETDATE(), @CODSUCURSALPERTENECE, " &
                    Caduca & ", @HABILITADO) "
            If FechaCaducidad <> "" Then
                ' This UPDATE uses the @CODIGO variable declared earlier in the batch. It
                ' therefore has to stay in the same CommandText as the INSERT.
                sql = sql & "UPDATE USUARIO SET FECHACADUCIDAD = @FECHACADUCIDAD WHERE CODUSUARIO = @CODIGO"
                cmd.Parameters.AddWithValue("@FECHACADUCIDAD", FechaCaducidad)
            End If
            ' If(x, "") turns a Nothing argument into an empty string, so the parameter always has
            ' a value.
            cmd.Parameters.AddWithValue("@DESUSUARIO", If(DescripcionUsuario, ""))
            cmd.Parameters.AddWithValue("@PASSUSUARIO", If(Contraseña, ""))
            cmd.Parameters.AddWithValue("@USUGRA", If(UsuarioGra, ""))
            ' ValorONulo stores blank text or "NULL" as a database NULL instead of a string.
            cmd.Parameters.AddWithValue("@CODSUCURSALPERTENECE", ValorONulo(CodSucursalPertenece))
            cmd.Parameters.AddWithValue("@HABILITADO", ValorONulo(habilitado))
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                ' Only a SqlException from Rollback is caught here. Any other exception type
                ' raised by Rollback leaves the method; Finally still closes the connection.
                myTrans.Rollback("InsertarUsuario")
            Catch ex2 As SqlClient.SqlException
                If (myTrans.Connection IsNot Nothing) Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' Finally runs on every Return path, including success, so the connection is always
            ' passed back to ser.Cerrar.
            ser.Cerrar(sqlc)
        End Try

    End Function
    ''' <summary>
    ''' Rewrites every editable column of one user, matched by both company and user code. FECGRA is
    ''' stamped with the server time.
    ''' </summary>
    Public Function Modificar(CodigoUsuario As Long, DescripcionUsuario As String, Contrasena As String,
                              Nivel As Integer, UsuarioGra As Long, CodEmpresa As Long, CodSucursalPertenece As String,
                              caduca As String, Frecuencia As String, FechaCaducidad As String, habilitado As String) As Boolean

        ' This uses the same exact-match rule as Insertar: only "True" becomes 1.
        If caduca = "True" Then
            caduca = "1"
        Else
            caduca = "0"
        End If

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarUsuario")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        cmd.Parameters.Clear()
        Try
            sql = ""
            sql = "UPDATE USUARIO SET DESUSUARIO = " & "@DESUSUARIO, " &
                " PASSUSUARIO = " & "@PASSUSUARIO, NIVELCUENTA = " & Nivel & ", " &
                " USUGRA = " & UsuarioGra & ", FECGRA = GETDATE() , " &
                " CODSUCURSALPERTENECE = @CODSUCURSALPERTENECE, " &
                " CADUCA = " & caduca & ",  " &
                " HABILITADO = @HABILITADO"
            ' Both branches append the same WHERE clause. FECHACADUCIDAD is included in the SET
            ' list only when a date is given; otherwise the stored date is left as it is.
            If FechaCaducidad <> "" Then
                sql = sql & ", FECHACADUCIDAD = " & "@FECHACADUCIDAD WHERE CODEMPRESA  = " & CodEmpresa & " AND CODUSUARIO = " & CodigoUsuario & " "
                cmd.Parameters.AddWithValue("@FECHACADUCIDAD", FechaCaducidad)
            Else
                sql = sql & " WHERE CODEMPRESA  = " & CodEmpresa & " AND CODUSUARIO = " & CodigoUsuario & " "
            End If
            cmd.Parameters.AddWithValue("@DESUSUARIO", If(DescripcionUsuario, ""))
            cmd.Parameters.AddWithValue("@PASSUSUARIO", If(Contrasena, ""))
            cmd.Parameters.AddWithValue("@CODSUCURSALPERTENECE", ValorONulo(CodSucursalPertenece))
            cmd.Parameters.AddWithValue("@HABILITADO", ValorONulo(habilitado))

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarUsuario")
            Catch ex2 As Exception
                If (myTrans.Connection IsNot Nothing) Then
                    Return False
                End If
            End Try
            ' Unlike Insertar, the full exception text is shown to the user before returning
            ' False.
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function
    ''' <summary>
    ''' Deletes one user by company and user code. ExecuteNonQuery's row count is ignored, so a code
    ''' that matches nothing still returns True.
    ''' </summary>
    Public Function Eliminar(codigoUsuario As Long, codEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarUsuario")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Both codes are Long, so they are concatenated as plain digits.
            sql = "DELETE FROM USUARIO WHERE CODEMPRESA = " & codEmpresa & " AND CODUSUARIO = " & codigoUsuario & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarUsuario")
            Catch ex2 As Exception
                If (myTrans.Connection IsNot Nothing) Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function
    ''' <summary>
    ''' Returns the user codes of one company. Errors are swallowed, so a failed query yields an
    ''' empty table rather than an exception.
    ''' </summary>
    Public Function DsRecorrerCodigo(codigo_empresa As Long) As DataTable
        ' Rows.Clear keeps the columns created by the first Fill. Later Fills add rows only.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT CODUSUARIO FROM USUARIO WHERE CODEMPRESA = " & codigo_empresa & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function
    ''' <summary>
    ''' Loads one user by code alone, without a company filter. Errors are swallowed the same way as
    ''' in DsRecorrerCodigo.
    ''' </summary>
    Public Function DsRecorrerDescripcion(codigoUsuario As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' Style 103 formats FECHACADUCIDAD as dd/mm/yyyy text, and a NULL date becomes ''. NULL
        ' values of CADUCA and HABILITADO read as 0.
        sql = "SELECT RTRIM(U.DESUSUARIO) AS DESUSUARIO, RTRIM(U.PASSUSUARIO) AS PASSUSUARIO, RTRIM(U.NIVELCUENTA)AS NIVELCUENTA, ISNULL(U.HABILITADO, 0) AS HABILITADO, ISNULL(U.CADUCA, 0) AS CADUCA, ISNULL(U.HABILITADO, 0) AS HABILITADO, ISNULL(CONVERT(VARCHAR(10), U.FECHACADUCIDAD, 103),'') AS FECHACADUCIDAD FROM USUARIO U WHERE U.CODUSUARIO = " & codigoUsuario & " ORDER BY DESUSUARIO"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function
#Region "MODULOS"
    ''' <summary>
    ''' Adds a module only when no module with the same description exists for that system and
    ''' company. It returns True even when the IF skips the INSERT.
    ''' </summary>
    Public Function InsertarModulos(codEmpresa As Long, codUsuario As Long, sistema As Long, modulo As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarModulo")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        cmd.Parameters.Clear()
        Try
            sql = ""
            ' The next code is taken as MAX+1 under a held lock before the existence check. For
            ' example, with a maximum of 7, a new module gets 8.
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODMODULO), 0) + 1 FROM MODULOS WITH (UPDLOCK, HOLDLOCK)) " &
                  "IF NOT EXISTS(SELECT DESMODULO FROM MODULOS WHERE CODSISTEMAS = " & sistema & " AND DESMODULO = " & "@DESMODULO" & " AND CODEMPRESA = " & codEmpresa & ") " & vbCrLf &
                    "BEGIN " & vbCrLf &
                    "   INSERT INTO MODULOS(CODMODULO, CODSISTEMAS, CODEMPRESA, DESMODULO, USUARIO, FECGRA) " &
                    "   VALUES (@CODIGO, " & sistema & ", " & codEmpresa & ", " & "@DESMODULO, " &
                    "   " & codUsuario & ", GETDATE()) " &
                    "END"
            cmd.Parameters.AddWithValue("@DESMODULO", If(modulo, ""))
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("InsertarModulo")
            Catch ex2 As SqlClient.SqlException
                If (myTrans.Connection IsNot Nothing) Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function
    ''' <summary>
    ''' This works like InsertarModulos, but duplicates are detected by NUMSISTEMAS within the
    ''' company, not by description.
    ''' </summary>
    Public Function InsertarSistemas(codEmpresa As Long, codUsuario As Long, numSistema As String, desSistema As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarSistema")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        cmd.Parameters.Clear()
        Try
            sql = ""
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODSISTEMAS), 0) + 1 FROM SISTEMAS WITH (UPDLOCK, HOLDLOCK)) " &
                  "IF NOT EXISTS(SELECT DESSISTEMAS FROM SISTEMAS WHERE NUMSISTEMAS = " & "@NUMSISTEMAS" & " AND CODEMPRESA = " & codEmpresa & ") " & vbCrLf &
                  "BEGIN " & vbCrLf &
                  "   INSERT INTO SISTEMAS(CODSISTEMAS, NUMSISTEMAS, CODEMPRESA, DESSISTEMAS, CODUSUARIO, FECGRA) " &
                  "   VALUES (@CODIGO, @NUMSISTEMAS, " & codEmpresa & ", " & "@DESSISTEMAS, " &
                  "   " & codUsuario & ", GETDATE()) " &
                  "END"
            ' NUMSISTEMAS is passed as a parameter, so the same @NUMSISTEMAS value is used both in
            ' the check and in the INSERT.
            cmd.Parameters.AddWithValue("@NUMSISTEMAS", If(numSistema, ""))
            cmd.Parameters.AddWithValue("@DESSISTEMAS", If(desSistema, ""))
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("InsertarSistema")
            Catch ex2 As SqlClient.SqlException
                If (myTrans.Connection IsNot Nothing) Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function
#End Region
#Region "MODULOUSUARIO"
    ''' <summary>
    ''' Returns CodModulo when a matching MODULOUSUARIO row exists, and 0 otherwise. Callers can use
    ''' this to choose between InsertarModuloUsuario and ModificarModuloUsuario.
    ''' </summary>
    Public Function ExisteModuloUsuario(CodSistema As Long, CodUsuario As Long, CodModulo As Long, CodEmpresa As Long) As Long
        ser.Abrir(sqlc)
        sql = ""
        ' MAX over no rows still returns one row, holding NULL. Reading that DBNull as Long
        ' throws, and the Catch turns it into 0.
        sql = "SELECT MAX(CODMODULO) as CODIGO FROM MODULOUSUARIO WHERE CODMODULO = " & CodModulo & " AND CODUSUARIO = " & CodUsuario & " AND CODEMPRESA = " & CodEmpresa & " "

        With cmd
            .CommandText = sql
            .Connection = sqlc
            ' ExecuteReader sits outside the Try, so only failures after the reader opens are
            ' converted to 0.
            dr = .ExecuteReader()
            Try
                dr.Read()
                Return dr("CODIGO")
            Catch ex As Exception
                Return 0
            Finally
                dr.Close()
                ser.Cerrar(sqlc)
            End Try
        End With


    End Function
    ''' <summary>
    ''' Overwrites all nine permission flags of one user on one module in a single UPDATE.
    ''' </summary>
    Public Function ModificarModuloUsuario(CodModulo As Long, CodUsuario As Long, ModSelect As Integer, ModInsert As Integer,
                                           ModUpdate As Integer, ModDelete As Integer, ModPrint As Integer, ModVencidas As Integer,
                                           ModLimiteCredito As Integer, ModDescuentos As Integer, ModAnular As Integer, CodEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarModuloUsuario")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' SELECT, INSERT, UPDATE, DELETE, PRINT and DESC are T-SQL reserved words. They must
            ' stay bracketed to be used as column names.
            sql = "UPDATE MODULOUSUARIO SET [SELECT] = " & ModSelect & ", " &
                " [INSERT] = " & ModInsert & ", [UPDATE] = " & ModUpdate & ", " &
                " [DELETE] = " & ModDelete & ", [PRINT] = " & ModPrint & ", " &
                " VENCIDAS = " & ModVencidas & ", LIMITECREDITO = " & ModLimiteCredito & ",  " &
                " [DESC] = " & ModDescuentos & ", ANULAR = " & ModAnular &
                " WHERE CODMODULO = " & CodModulo & " AND CODUSUARIO = " & CodUsuario & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarModuloUsuario")
            Catch ex2 As Exception
                If (myTrans.Connection IsNot Nothing) Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function
    ''' <summary>
    ''' Inserts a new permission row with every flag and the current server time. There is no
    ''' existence check here, so ExisteModuloUsuario decides beforehand whether a row is already
    ''' there.
    ''' </summary>
    Public Function InsertarModuloUsuario(CodModulo As Long, CodUsuario As Long, ModSelect As Integer, ModInsert As Integer,
                                          ModUpdate As Integer, ModDelete As Integer, ModPrint As Integer, ModVencidas As Integer,
                                          ModLimiteCredito As Integer, ModDescuentos As Integer, ModAnular As Integer, CodEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarModuloUsuario")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "INSERT INTO MODULOUSUARIO(CODUSUARIO, CODEMPRESA, CODMODULO, [SELECT], [INSERT], [UPDATE], [DELETE], [PRINT], VENCIDAS, LIMITECREDITO, [DESC], ANULAR, FECGRA) " &
                "VALUES (" & CodUsuario & ", " & CodEmpresa & ", " & CodModulo & ", " & ModSelect & ", " & ModInsert & ", " & ModUpdate & ", " & ModDelete & ", " &
                ModPrint & ", " & ModVencidas & ", " & ModLimiteCredito & ", " & ModDescuentos & ", " & ModAnular & ",GETDATE()) "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("InsertarModuloUsuario")
            Catch ex2 As SqlClient.SqlException
                If (myTrans.Connection IsNot Nothing) Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function
    ''' <summary>
    ''' Removes the permission row of one user, module and company. It returns True even when
    ''' nothing matched.
    ''' </summary>
    Public Function EliminarModuloUsuario(codigoUsuario As Long, codModulo As Long, codEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarModuloUsuario")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "DELETE FROM MODULOUSUARIO WHERE CODMODULO = " & codModulo & " AND  CODUSUARIO = " & codigoUsuario &
                   " AND CODEMPRESA = " & codEmpresa & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarModuloUsuario")
            Catch ex2 As Exception
                If (myTrans.Connection IsNot Nothing) Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function
#End Region
    ''' <summary>
    ''' Changes one permission column by name. Column names cannot be SQL parameters, so
    ''' NombreColumna brackets and escapes the name before it is put into the text. An empty name
    ''' throws inside the Try, which rolls back and returns False.
    ''' </summary>
    Function ModificarModuloPermiso(CodModulo As Long, CodUsuario As Long, columna As String, permiso As Integer, CodEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarModuloPermiso")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "UPDATE MODULOUSUARIO SET " & NombreColumna(columna) & " = " & CInt(permiso) & " " &
                " WHERE CODMODULO = " & CodModulo & " AND CODUSUARIO = " & CodUsuario &
                " AND CODEMPRESA = " & CodEmpresa & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarModuloPermiso")
            Catch ex2 As Exception
                If (myTrans.Connection IsNot Nothing) Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Sets a new password and pushes the expiry forward from today.
    ''' </summary>
    Public Function ModificarContraseña(CodigoUsuario As Long, DescripcionUsuario As String, Contrasena As String,
                              Nivel As Integer, UsuarioGra As Long, CodEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarUsuario")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        cmd.Parameters.Clear()
        Try
            sql = ""
            ' FECHACADUCIDAD becomes today plus the user's FRECUENCIA in days, or 30 days when
            ' FRECUENCIA is NULL. It is formatted with style 103 before being stored. For example,
            ' a FRECUENCIA of 15 gives the date 15 days from now.
            sql = "UPDATE USUARIO SET PASSUSUARIO =  @PASSUSUARIO, " &
                " USUGRA = " & UsuarioGra & ", FECGRA = GETDATE(), " &
                " fechacaducidad= convert(varchar(10),dateadd(day,isnull(frecuencia,30),GETDATE()),103) " &
                " WHERE CODEMPRESA  = " & CodEmpresa & " AND CODUSUARIO = " & CodigoUsuario & " "
            cmd.Parameters.AddWithValue("@PASSUSUARIO", If(Contrasena, ""))

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarUsuario")
            Catch ex2 As Exception
                If (myTrans.Connection IsNot Nothing) Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function

    ''' <summary>
    ''' Maps Nothing, empty, whitespace and any casing of "NULL" to DBNull.Value. Any other text is
    ''' returned untrimmed, so " 1" stays " 1".
    ''' </summary>
    Private Function ValorONulo(valor As String) As Object
        If valor Is Nothing OrElse valor.Trim.Length = 0 OrElse valor.Trim.Equals("NULL", StringComparison.OrdinalIgnoreCase) Then
            Return DBNull.Value
        End If
        Return valor
    End Function

    ''' <summary>
    ''' Builds a bracketed SQL identifier. Examples: "SELECT" gives "[SELECT]", "[DESC]" stays
    ''' "[DESC]", and "a]b" gives "[a]]b]".
    ''' </summary>
    Private Function NombreColumna(columna As String) As String
        Dim nombre As String = If(columna, "").Trim()
        ' One outer bracket pair is removed and its "]]" escapes are undone first. This keeps an
        ' already bracketed name from being wrapped twice.
        If nombre.Length >= 2 AndAlso nombre.StartsWith("[") AndAlso nombre.EndsWith("]") Then
            nombre = nombre.Substring(1, nombre.Length - 2).Replace("]]", "]")
        End If
        If nombre.Length = 0 Then
            Throw New ArgumentException("columna")
        End If
        ' Every remaining "]" is doubled, so the name cannot close the bracket early.
        Return "[" & nombre.Replace("]", "]]") & "]"
    End Function
End Class
