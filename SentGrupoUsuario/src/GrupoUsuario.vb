Imports System.Data.SqlClient
Public Class GrupoUsuario
    ''' <summary>
    ''' The connection, command, transaction, SQL text, reader and adapter are fields shared by
    ''' every method, and each call overwrites them. Two calls on one instance therefore cannot run
    ''' at the same time without disturbing each other. Each public method opens the connection
    ''' through ser.Abrir and hands it back to ser.Cerrar in a Finally block.
    ''' </summary>
    Dim sqlc As SqlConnection
    ''' <summary>
    ''' The one command is reused by every method. The write methods clear its parameters before
    ''' adding their own, so no value is carried over from an earlier call.
    ''' </summary>
    Dim cmd As SqlCommand
    Dim myTrans As SqlTransaction
    Dim sql As String
    Dim ser As BD.ABD
    ''' <summary>
    ''' Filled only by DsRecorrerCodigo. Its rows are cleared at the start of each call, and this
    ''' same instance is returned each time, so a table a caller kept from an earlier call is
    ''' emptied and refilled by the next one.
    ''' </summary>
    Dim dtCodigo As DataTable
    Dim dtDescripcion As DataTable
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    Dim funcion As Funcion.Funcion
    ''' <summary>
    ''' Created with the instance rather than in the constructor. VerModulo_PorGrupo clears its rows
    ''' and refills it on each call, then returns this same object.
    ''' </summary>
    Dim dtModulo As New DataTable

    ''' <summary>
    ''' Builds the helper objects and empty tables without opening anything; connecting is left to
    ''' each method's call to ser.Abrir.
    ''' </summary>
    Public Sub New()

        funcion = New Funcion.Funcion
        ser = New BD.ABD
        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")
        cmd = New SqlCommand
        sqlc = New SqlConnection

    End Sub


    ''' <summary>
    ''' Adds one USUARIO row whose code is one more than the highest existing CODUSUARIO, in its own
    ''' transaction. Returns True after commit and False after any exception, once a rollback has
    ''' been tried. Example: with a highest code of 41 the new row gets 42, and with an empty table
    ''' ISNULL(NULL, 0) + 1 gives 1.
    ''' </summary>
    Public Function Insertar(ByVal DescripcionGrupoUsuario As String, ByVal Contraseña As String, ByVal Nivel As Integer, ByVal GrupoUsuario As String, ByVal UsuarioGra As String, ByVal CodEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        ' The transaction is named so that the Rollback call in the Catch block can name the same
        ' transaction.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarGrupoUsuario")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            sql = ""
            ' UPDLOCK with HOLDLOCK keeps the range read by MAX locked until commit, so a second
            ' caller inserting at the same time waits instead of reading the same maximum and
            ' producing a duplicate code. The numeric arguments are joined into the text; the
            ' string arguments travel as parameters.
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODUSUARIO), 0) + 1 FROM USUARIO WITH (UPDLOCK, HOLDLOCK)) " & _
                    "INSERT INTO USUARIO(CODUSUARIO, DESUSUARIO, PASSUSUARIO, NIVELCUENTA, USUGRA, CODEMPRESA, FECGRA, CODIGO_GRUPO) " & _
                    " VALUES (@CODIGO, @DESUSUARIO, @PASSUSUARIO, " & Nivel & ",  @USUGRA, " & CodEmpresa & ", GETDATE() , @CODIGO_GRUPO )"

            cmd.Parameters.Clear()
            ' If(x, "") turns a Nothing argument into an empty string, so each parameter receives
            ' a value and the column receives '' rather than NULL.
            cmd.Parameters.AddWithValue("@DESUSUARIO", If(DescripcionGrupoUsuario, ""))
            cmd.Parameters.AddWithValue("@PASSUSUARIO", If(Contraseña, ""))
            cmd.Parameters.AddWithValue("@USUGRA", If(UsuarioGra, ""))
            cmd.Parameters.AddWithValue("@CODIGO_GRUPO", If(GrupoUsuario, ""))
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' Only a SqlException from Rollback is caught here; any other exception type raised by
            ' the rollback leaves the method, although the Finally block still runs. When a
            ' SqlException is caught, both branches end in False.
            Try
                myTrans.Rollback("InsertarGrupoUsuario")
            Catch ex2 As SqlException

                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try

            Return False

        Finally
            ' Runs after every Return above, so the connection is handed back to ser.Cerrar
            ' whether the insert committed or failed.
            ser.Cerrar(sqlc)
        End Try

    End Function


    ''' <summary>
    ''' Rewrites the description, password, level, recording user and timestamp of one user chosen
    ''' by company and user code; CODIGO_GRUPO is left as it is. ExecuteNonQuery's row count is not
    ''' checked, so a code that matches no row still commits and returns True.
    ''' </summary>
    Public Function Modificar(ByVal CodigoUsuario As Long, ByVal DescripcionGrupoUsuario As String, ByVal Contrasena As String, ByVal Nivel As Integer, ByVal UsuarioGra As Long, ByVal CodEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarUsuario")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try

            sql = ""
            sql = "UPDATE USUARIO SET DESUSUARIO = @DESUSUARIO, " & _
                   " PASSUSUARIO = @PASSUSUARIO, NIVELCUENTA = " & Nivel & ", " & _
                   " USUGRA = " & UsuarioGra & ", FECGRA = GETDATE() " & _
                   " WHERE CODEMPRESA  = " & CodEmpresa & " AND CODUSUARIO = " & CodigoUsuario & " "
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESUSUARIO", If(DescripcionGrupoUsuario, ""))
            cmd.Parameters.AddWithValue("@PASSUSUARIO", If(Contrasena, ""))
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarUsuario")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            ' Shown after the rollback attempt and before Finally, so the message box holds the
            ' connection open until the user closes it.
            MsgBox(ex.ToString)

            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function


    ''' <summary>
    ''' Deletes the user with this company and code. A pair that matches nothing still commits and
    ''' returns True, because the affected-row count is ignored.
    ''' </summary>
    Public Function Eliminar(ByVal codigoUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarUsuario")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "DELETE FROM USUARIO WHERE CODEMPRESA = " & codEmpresa & " AND CODUSUARIO = " & codigoUsuario & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarUsuario")
            Catch ex2 As Exception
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
    ''' Lists the CODIGO_GRUPO values of GRUPO_ACCESO for one company. Any error is swallowed, and
    ''' the cleared table, possibly empty or partly filled, is returned.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT CODIGO_GRUPO FROM GRUPO_ACCESO WHERE CODEMPRESA = " & codigo_empresa & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' A new adapter wraps the shared command on each call. Fill creates the columns on the
            ' first call and appends rows to the table that was cleared above.
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function


    ''' <summary>
    ''' Looks up one access group by its numeric code. RTRIM strips trailing spaces from both
    ''' columns, a NULL description becomes '', and the rows are sorted by description.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = " SELECT ISNULL(RTRIM(CODIGO_GRUPO),0) AS CODIGO_GRUPO, " & _
         " ISNULL(RTRIM(DESCRIPCION),'') AS DESCRIPCION " & _
         " FROM GRUPO_ACCESO WHERE CODIGO_GRUPO = " & codigo & " " & _
         " ORDER BY DESCRIPCION "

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
    ''' Computes the next CODMODULO, then inserts only if this company and system have no module
    ''' with the same description. When such a module exists, nothing is written, yet the
    ''' transaction commits and the method returns True. Example: with a highest CODMODULO of 9 and
    ''' no module named "Ventas" (a sample description) under system 2, a row with code 10 is added.
    ''' </summary>
    Public Function InsertarModulos(ByVal codEmpresa As Long, ByVal codUsuario As Long, ByVal sistema As Long, ByVal modulo As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarModulo")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' @CODIGO is computed and the MODULOS range is locked before the existence test, so
            ' the lock is taken even when the insert is skipped.
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODMODULO), 0) + 1 FROM MODULOS WITH (UPDLOCK, HOLDLOCK)) " & _
                  "IF NOT EXISTS(SELECT DESMODULO FROM MODULOS WHERE CODSISTEMAS = " & sistema & " AND DESMODULO = @DESMODULO AND CODEMPRESA = " & codEmpresa & ") " & vbCrLf & _
                  "BEGIN " & vbCrLf & _
                  "   INSERT INTO MODULOS(CODMODULO, CODSISTEMAS, CODEMPRESA, DESMODULO, USUARIO, FECGRA)" & _
                  "    VALUES (@CODIGO, " & sistema & ", " & codEmpresa & ", @DESMODULO,    " & codUsuario & ", GETDATE()) END"
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESMODULO", If(modulo, ""))
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("InsertarModulo")
            Catch ex2 As SqlException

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
    ''' Works like InsertarModulos for SISTEMAS, but the duplicate test is on NUMSISTEMAS and
    ''' company rather than on the description. A repeated number is skipped silently, and the
    ''' method still returns True.
    ''' </summary>
    Public Function InsertarSistemas(ByVal codEmpresa As Long, ByVal codUsuario As Long, ByVal numSistema As String, ByVal desSistema As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarSistema")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODSISTEMAS), 0) + 1 FROM SISTEMAS WITH (UPDLOCK, HOLDLOCK)) " & _
                  "IF NOT EXISTS(SELECT DESSISTEMAS FROM SISTEMAS WHERE NUMSISTEMAS = @NUMSISTEMAS AND CODEMPRESA = " & codEmpresa & ") " & vbCrLf & _
                  "BEGIN " & vbCrLf & _
                  "   INSERT INTO SISTEMAS(CODSISTEMAS, NUMSISTEMAS, CODEMPRESA, DESSISTEMAS, CODUSUARIO, FECGRA)" & _
                  "    VALUES (@CODIGO, @NUMSISTEMAS, " & codEmpresa & ", @DESSISTEMAS,    " & codUsuario & ", GETDATE()) END"
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@NUMSISTEMAS", If(numSistema, ""))
            cmd.Parameters.AddWithValue("@DESSISTEMAS", If(desSistema, ""))
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("InsertarSistema")
            Catch ex2 As SqlException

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
    ''' Returns CodModulo when a MODULOGRUPO row for this module, group and company exists, and 0
    ''' otherwise. MAX over no rows still yields one row holding NULL; CLng of that DBNull throws,
    ''' and the Catch turns it into 0. Example: module 7 present gives 7, absent gives 0.
    ''' </summary>
    Public Function ExisteModuloGrupoUsuario(ByVal CodSistema As Long, ByVal CodGrupo As Long, ByVal CodModulo As Long, ByVal CodEmpresa As Long) As Long
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT MAX(CODMODULO) as CODIGO FROM MODULOGRUPO WHERE CODMODULO = " & CodModulo & " AND CODIGO_GRUPO = " & CodGrupo & " AND CODEMPRESA = " & CodEmpresa & " "

        Try
            cmd.CommandText = sql
            cmd.Connection = sqlc
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                Return CLng(dr("CODIGO"))
            Catch ex As Exception
                Return 0
            Finally
                ' The reader is closed before the connection is handed back, since a connection
                ' cannot be reused while a reader on it is open.
                dr.Close()
                ser.Cerrar(sqlc)
            End Try
        Finally

        End Try

    End Function


    ''' <summary>
    ''' Same test as ExisteModuloGrupoUsuario, made against MODULOUSUARIO with a user code in place
    ''' of the group.
    ''' </summary>
    Public Function ExisteModuloUsuario(ByVal CodSistema As Long, ByVal CodUsuario As Long, ByVal CodModulo As Long, ByVal CodEmpresa As Long) As Long
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT MAX(CODMODULO) as CODIGO FROM MODULOUSUARIO WHERE CODMODULO = " & CodModulo & " AND CODUSUARIO = " & CodUsuario & " AND CODEMPRESA = " & CodEmpresa & " "

        Try
            cmd.CommandText = sql
            cmd.Connection = sqlc
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                Return CLng(dr("CODIGO"))
            Catch ex As Exception
                Return 0
            Finally
                dr.Close()
                ser.Cerrar(sqlc)
            End Try
        Finally

        End Try

    End Function


    ''' <summary>
    ''' Sets all nine permission flags of one module and group in one statement. The WHERE clause
    ''' matches module and group only, so the update reaches every CODEMPRESA holding that pair.
    ''' Columns such as SELECT, INSERT, UPDATE, DELETE, PRINT and DESC are reserved words in T-SQL,
    ''' so they are bracketed.
    ''' </summary>
    Public Function ModificarModuloGrupoUsuario(ByVal CodModulo As Long, ByVal CodGrupo As Long, ByVal ModSelect As Integer, ByVal ModInsert As Integer, ByVal ModUpdate As Integer, _
                                                ByVal ModDelete As Integer, ByVal ModPrint As Integer, ByVal ModVencidas As Integer, ByVal ModLimiteCredito As Integer, _
                                                ByVal ModDescuentos As Integer, ByVal ModAnular As Integer, ByVal CodEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarModuloGrupoUsuario")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try

            sql = ""
            sql = "UPDATE MODULOGRUPO SET [SELECT] = " & ModSelect & ",  [INSERT] = " & ModInsert & ", [UPDATE] = " & ModUpdate & ",  [DELETE] = " & ModDelete & ", " & _
                   "[PRINT] = " & ModPrint & ",  VENCIDAS = " & ModVencidas & ", LIMITECREDITO = " & ModLimiteCredito & ",   [DESC] = " & ModDescuentos & ", " & _
                   "ANULAR = " & ModAnular & " WHERE CODMODULO = " & CodModulo & " AND CODIGO_GRUPO = " & CodGrupo & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarModuloGrupoUsuario")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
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
    ''' Adds a MODULOGRUPO row with every flag and no existence check. ExisteModuloGrupoUsuario
    ''' answers whether the module, group and company row is already present, which separates this
    ''' case from ModificarModuloGrupoUsuario.
    ''' </summary>
    Public Function InsertarModuloGrupoUsuario(ByVal CodModulo As Long, ByVal CodGrupo As Long, ByVal ModSelect As Integer, ByVal ModInsert As Integer, ByVal ModUpdate As Integer, _
                                               ByVal ModDelete As Integer, ByVal ModPrint As Integer, ByVal ModVencidas As Integer, ByVal ModLimiteCredito As Integer, _
                                               ByVal ModDescuentos As Integer, ByVal ModAnular As Integer, ByVal CodEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarModuloGrupoUsuario")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "INSERT INTO MODULOGRUPO(CODIGO_GRUPO, CODEMPRESA, CODMODULO, [SELECT], [INSERT], [UPDATE], [DELETE], [PRINT], VENCIDAS, LIMITECREDITO, [DESC], ANULAR, FECGRA)" & _
                  " VALUES (" & CodGrupo & ", " & CodEmpresa & ", " & CodModulo & ", " & ModSelect & ", " & ModInsert & ", " & ModUpdate & ", " & ModDelete & ", " & ModPrint & ", " & ModVencidas & ", " & ModLimiteCredito & ", " & ModDescuentos & ", " & ModAnular & ",GETDATE()) "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("InsertarModuloGrupoUsuario")
            Catch ex2 As SqlException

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
    ''' Removes the permission row for one module, group and company, and shows the exception text
    ''' when the delete fails.
    ''' </summary>
    Public Function EliminarModuloGrupo(ByVal CodGrupo As Long, ByVal codModulo As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarModuloGrupo")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "DELETE FROM MODULOGRUPO WHERE CODMODULO = " & codModulo & " AND  CODIGO_GRUPO = " & CodGrupo & " AND CODEMPRESA = " & codEmpresa & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarModuloGrupo")
            Catch ex2 As Exception

                If Not myTrans.Connection Is Nothing Then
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
    ''' Changes a single permission column chosen by name at run time. NombreColumna turns the name
    ''' into one bracketed identifier, for example "SELECT" into "[SELECT]". A Nothing column name
    ''' makes Trim throw inside this Try, which leads to rollback, the message box and False.
    ''' </summary>
    Public Function ModificarModuloPermiso(ByVal CodModulo As Long, ByVal CodGrupo As Long, ByVal columna As String, ByVal permiso As Integer, ByVal CodEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarModuloPermiso")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try

            sql = ""
            sql = "UPDATE MODULOGRUPO SET " & NombreColumna(columna) & " = " & permiso & "  WHERE CODMODULO = " & CodModulo & " " & _
                   "AND CODIGO_GRUPO = " & CodGrupo & " AND CODEMPRESA = " & CodEmpresa & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarModuloPermiso")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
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
    ''' Trims the name and strips one outer pair of brackets, undoing any ]] escape inside it. It
    ''' then escapes every ] as ]] and wraps the result in brackets, so the output is always a
    ''' single bracketed name. Examples: " [PRINT] " gives "[PRINT]", and "a]b" gives "[a]]b]". The
    ''' length test keeps a lone "[" from being stripped, so it becomes "[[]".
    ''' </summary>
    Private Function NombreColumna(ByVal columna As String) As String
        Dim nombre As String = columna.Trim()
        If nombre.Length >= 2 AndAlso nombre.StartsWith("[") AndAlso nombre.EndsWith("]") Then
            nombre = nombre.Substring(1, nombre.Length - 2).Replace("]]", "]")
        End If
        Return "[" & nombre.Replace("]", "]]") & "]"
    End Function


    ''' <summary>
    ''' Returns, as column CODIGO, the CODUSUARIO of each user in the given group and company, with
    ''' a NULL code shown as 0. As in the other readers, errors are swallowed and the shared table
    ''' is returned either way.
    ''' </summary>
    Public Function VerModulo_PorGrupo(ByVal CodGrupo As Long, ByVal CodEmpresa As Long) As DataTable
        dtModulo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = " SELECT  isnull(CODUSUARIO,0) as CODIGO FROM USUARIO WHERE CODIGO_GRUPO = " & CodGrupo & " AND CODEMPRESA = " & CodEmpresa & " "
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

End Class
