' Keeps a per-company list of price priorities in the PRECIOPRIORIDAD table, where ORDEN is each
' row's position in that company's list. Insertar, Modificar and Eliminar each open the shared
' connection, run their SQL and an audit entry inside one named transaction on the shared command,
' then commit or roll back. They return True only after commit. The read methods reuse the same
' connection and command without a transaction. Calls on one instance share cmd, sqlc and sql, so
' they must not overlap.
Imports System.Data.SqlClient
Public Class sentPrecioPrioridad
    Dim funcion As New Funcion.Funcion
    Dim auditoria As New VelneLin.Auditoria
    Dim ser As New BD.ABD
    Dim sqlc As SqlConnection
    Dim cmd As SqlCommand
    Dim myTrans As SqlTransaction
    Dim sql As String
    ''' <summary>
    ''' Each read method clears and refills one of these tables and returns the same instance, so an
    ''' earlier returned reference also sees the new rows.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    Public Sub New()
        cmd = New SqlCommand
        sqlc = New SqlConnection
    End Sub
    Public Function Insertar(ByVal codigo As String, ByVal descripcion As String, ByVal orden As Long, ByVal ordenanterior As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarPrecioPrioridad")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Shifts positions in the range [orden, ordenanterior) down the list to open a slot.
            ' For example, orden=2 and ordenanterior=5 turn rows 2, 3 and 4 into 3, 4 and 5, and
            ' the new row then takes 2.
            sql = "UPDATE PRECIOPRIORIDAD SET ORDEN = ORDEN+1 " & _
                "WHERE ORDEN >= " & orden & " and ORDEN < " & ordenanterior & " AND CODEMPRESA = @CODEMPRESA "
            sql = sql & " DECLARE @CODIGO AS NUMERIC(18) " & _
                "SET @CODIGO = (SELECT ISNULL(MAX(CODPRIORIDAD), 0) + 1 FROM PRECIOPRIORIDAD WITH (UPDLOCK, HOLDLOCK)) " & _
                "INSERT INTO PRECIOPRIORIDAD(CODPRIORIDAD, NUMPRIORIDAD, DESPRIORIDAD, ORDEN, CODUSUARIO, " & _
                "CODEMPRESA, FECGRA) " & _
                "VALUES(@CODIGO, @NUMPRIORIDAD, @DESPRIORIDAD, " & orden & ", " & codUsuario & ", " & codEmpresa & ", GETDATE())"
            cmd.CommandText = sql
            ' The command object is reused across calls, so parameters left over from the previous
            ' statement must be dropped first.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@NUMPRIORIDAD", If(codigo, ""))
            cmd.Parameters.AddWithValue("@DESPRIORIDAD", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
            cmd.ExecuteNonQuery()
            ' Cleared again so the audit call receives the command, with its connection and
            ' transaction, but without this statement's parameters.
            cmd.Parameters.Clear()
            ' The three flags 1, 0, 0 here, 0, 1, 0 in Modificar and 0, 0, 1 in Eliminar mark
            ' which operation is being audited.
            auditoria.InsertarTabla("Prioridad de Precio", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Insertar = True
        Catch ex As Exception
            Try
                myTrans.Rollback("InsertarPrecioPrioridad")
            Catch ex2 As Exception
                ' If the rollback itself fails while the transaction still has a connection, the
                ' method returns False at once; the Finally block still closes the connection.
                If Not myTrans.Connection Is Nothing Then
                    Insertar = False
                    Exit Function
                End If
            End Try
            Insertar = False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function
    Public Function Modificar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal orden As Long, ByVal ordenanterior As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarPrecioPrioridad")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            If ordenanterior <> orden Then
                ' Moving later in the list, for example from 2 to 5, pulls rows 3, 4 and 5 back to
                ' 2, 3 and 4. Moving earlier, from 5 to 2, pushes rows 2, 3 and 4 to 3, 4 and 5.
                ' Equal values skip the shift.
                If ordenanterior < orden Then
                    sql = "UPDATE PRECIOPRIORIDAD SET ORDEN = ORDEN - 1 " & _
                        "WHERE ORDEN > " & ordenanterior & " and ORDEN <= " & orden & " AND CODEMPRESA = @CODEMPRESA "
                Else
                    sql = "UPDATE PRECIOPRIORIDAD SET ORDEN = ORDEN + 1 " & _
                        "WHERE ORDEN >= " & orden & " and ORDEN < " & ordenanterior & " AND CODEMPRESA = @CODEMPRESA "
                End If
            End If
            ' Appended after any shift, so the target row's new ORDEN fills the slot the shift
            ' left free. This statement selects by CODPRIORIDAD alone.
            sql = sql & " UPDATE PRECIOPRIORIDAD SET DESPRIORIDAD = @DESPRIORIDAD, ORDEN = " & orden & ", " & _
                "CODUSUARIO = " & codUsuario & ", FECGRA = GETDATE() " & _
                "WHERE CODPRIORIDAD = " & codigo & ""
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESPRIORIDAD", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            auditoria.InsertarTabla("Prioridad de Precio", numcodigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Modificar = True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarPrecioPrioridad")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Modificar = False
                    Exit Function
                End If
            End Try
            ' Only this method shows the exception to the user. The early exit above skips the
            ' message.
            MsgBox(ex.ToString)
            Modificar = False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function Eliminar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal orden As Long, ByVal ordenanterior As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarPrecioPrioridad")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Removes the row by its key alone; the ORDEN values of the remaining rows are not
            ' renumbered.
            sql = "DELETE FROM PRECIOPRIORIDAD " & _
                "WHERE CODPRIORIDAD = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            auditoria.InsertarTabla("Prioridad de Precio", numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Eliminar = True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarPrecioPrioridad")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Eliminar = False
                    Exit Function
                End If
            End Try
            Eliminar = False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc) : sql = ""
        sql = "SELECT CODPRIORIDAD FROM PRECIOPRIORIDAD " & _
            "WHERE CODEMPRESA = " & codigo_empresa & ""
        ' Errors are swallowed, so a failed query returns the table as emptied on the previous
        ' line.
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

    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc) : sql = ""
        sql = "SELECT RTRIM(NUMPRIORIDAD) AS NUMPRIORIDAD, RTRIM(DESPRIORIDAD) AS DESPRIORIDAD, " & _
            "ORDEN FROM PRECIOPRIORIDAD WHERE CODPRIORIDAD = " & codigo & ""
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
    ''' Returns the company's highest ORDEN, or 0 when it has no rows. A failure while reading also
    ''' gives 0, while a failure running the query propagates after the connection is closed.
    ''' </summary>
    Public Function NuevoRegistro(ByVal codEmpresa As Long) As Long
        ser.Abrir(sqlc) : sql = ""
        sql = "SELECT ISNULL(MAX(ORDEN),0) AS maximo FROM PRECIOPRIORIDAD WHERE CODEMPRESA = " & codEmpresa & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                NuevoRegistro = CLng(dr.Item("maximo"))
            Catch ex As Exception
                NuevoRegistro = 0
            End Try
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function
End Class
