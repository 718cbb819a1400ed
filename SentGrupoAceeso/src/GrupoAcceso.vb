' Runs insert, update and delete statements and lookup queries on the GRUPO_ACCESO table, each
' scoped to one company code. Every write method opens a connection through ser.Abrir and runs its
' work inside a named ReadCommitted transaction. It commits and returns True, or rolls back and
' returns False on any exception, and ser.Cerrar closes the connection in Finally. The read
' methods fill and return a fresh DataSet. The connection, transaction, SQL text and DataSet are
' class fields that each call reassigns, so one call's values remain until the next call
' overwrites them.
Imports System.Data
Imports System.Data.SqlClient
Imports BD.ABD
Imports Funcion.Funcion
Imports VelneLin.Auditoria

Public Class GrupoAcceso
    Dim sql As String
    Dim ser As New BD.ABD
    Dim sentFuncion As New Funcion.Funcion
    Dim VelneLin As New VelneLin.Auditoria
    Dim cmd As SqlCommand
    Dim ds As DataSet
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    Dim cnn As SqlConnection
    Dim myTrans As SqlTransaction
    Dim CodSistemas As Long
    Public Function Insertar(ByVal NUMGRUPO As String, ByVal DESCRIPCION As String, ByVal CodUSU As Long, ByVal CodEmpresa As Long, ByVal NIVELGRUPO As String) As Boolean
        cnn = New SqlConnection
        cnn = ser.Abrir()
        Dim cmd As SqlCommand = cnn.CreateCommand
        Try
            myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarGrupos")
            cmd.Connection = cnn
            cmd.Transaction = myTrans

            ' The new key is one more than the value sentFuncion.Maximo returns for CODIGO_GRUPO
            ' in GRUPO_ACCESO; for example, 7 gives 8.
            CodSistemas = sentFuncion.Maximo("CODIGO_GRUPO", "GRUPO_ACCESO") + 1
            sql = ""
            sql = " INSERT INTO GRUPO_ACCESO(CODIGO_GRUPO, CODUSUARIO, " & _
                  "CODEMPRESA, NUMGRUPO, DESCRIPCION, FECGRA, NIVELGRUPO) " & _
                  "VALUES ( " & CodSistemas & ", " & CodUSU & ",  " & CodEmpresa & ", " & _
                  "@NUMGRUPO, @DESCRIPCION, GETDATE(), @NIVELGRUPO )"
            cmd.CommandText = sql
            ' A Nothing NUMGRUPO or DESCRIPCION is stored as an empty string, while NIVELGRUPO is
            ' passed unchanged.
            cmd.Parameters.AddWithValue("@NUMGRUPO", If(NUMGRUPO, ""))
            cmd.Parameters.AddWithValue("@DESCRIPCION", If(DESCRIPCION, ""))
            cmd.Parameters.AddWithValue("@NIVELGRUPO", NIVELGRUPO)
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception

            Try
                ' Rolling back to the name given in BeginTransaction undoes the insert; if the
                ' rollback itself throws, the method still ends with False.
                myTrans.Rollback("InsertarGrupos")
            Catch exRollback As Exception
                If (myTrans IsNot Nothing AndAlso myTrans.Connection IsNot Nothing) Then
                    Return False
                End If
            End Try

            Return False
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    Public Function Eliminar(ByVal codigo As Long, ByVal codEmpresa As Long, ByVal USUGRA As Long, ByVal desGrupo As String) As Boolean
        ser.Abrir(cnn)
        cmd = New SqlCommand
        ' The transaction name here must match the one passed to Rollback below.
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarGrupo")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "DELETE FROM GRUPO_ACCESO WHERE CODEMPRESA = " & codEmpresa & _
                  " AND CODIGO_GRUPO = " & codigo & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            ' The audit row is written with the same cmd, which carries myTrans. Because Commit
            ' comes after it, an exception from this call rolls back the delete as well.
            VelneLin.InsertarTabla("Grupo de Usuarios", codigo, "Grupo: " & desGrupo, _
                                                                    0, 0, 1, USUGRA, _
                                                                    1, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception

            Try
                myTrans.Rollback("EliminarGrupo")
            Catch exRollback As Exception
                ' Both branches of this rollback handler lead to False, so callers see only a
                ' Boolean and never the exception.
                If (myTrans.Connection IsNot Nothing) Then
                    Return False
                End If
            End Try

            Return False
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    Public Function Modificar(ByVal NUMGRUPO As String, ByVal DESCRIPCION As String, ByVal CodUSU As Long, ByVal CodEmpresa As Long, ByVal NIVELGRUPO As String, ByVal CODGRUPO As String) As Boolean
        cnn = New SqlConnection
        cnn = ser.Abrir()
        Dim cmd As SqlCommand = cnn.CreateCommand
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarGrupos")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' The batch holds two statements that share the @NIVELGRUPO and @CODGRUPO parameters.
            ' The second statement copies the group level into NIVELCUENTA for every USUARIO row
            ' in that group and company, and one transaction commits or undoes both updates
            ' together.
            sql = "UPDATE GRUPO_ACCESO SET NUMGRUPO = @NUMGRUPO, " & _
                                      "DESCRIPCION = @DESCRIPCION, " & _
                                        "CODUSUARIO = " & CodUSU & ", " & _
                                        "FECGRA = GETDATE (), " & _
                                        " NIVELGRUPO = @NIVELGRUPO " & vbNewLine & _
                    "WHERE CODIGO_GRUPO = @CODGRUPO AND CODEMPRESA = " & CodEmpresa & " " & vbNewLine & _
                    "UPDATE USUARIO SET  NIVELCUENTA = @NIVELGRUPO WHERE CODIGO_GRUPO = @CODGRUPO AND CODEMPRESA = " & CodEmpresa & " "
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@NUMGRUPO", If(NUMGRUPO, ""))
            cmd.Parameters.AddWithValue("@DESCRIPCION", If(DESCRIPCION, ""))
            cmd.Parameters.AddWithValue("@NIVELGRUPO", NIVELGRUPO)
            ' CODGRUPO arrives as a string and is bound as a parameter, while CodEmpresa and
            ' CodUSU are placed into the text as numbers.
            cmd.Parameters.AddWithValue("@CODGRUPO", If(CODGRUPO, ""))
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception

            Try
                myTrans.Rollback("ModificarGrupos")
            Catch exRollback As Exception
                If (myTrans.Connection IsNot Nothing) Then
                    Return False
                End If
            End Try

            Return False
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Returns only the group codes of one company, in ascending order, and an empty table when the
    ''' company has none.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal Codigo_De_Empresa As Long) As DataSet
        cnn = New SqlConnection()
        cnn = ser.Abrir

        da = New SqlDataAdapter
        sql = ""

        sql = "SELECT CODIGO_GRUPO FROM GRUPO_ACCESO WHERE CODEMPRESA = " & Codigo_De_Empresa & " ORDER BY CODIGO_GRUPO"
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        Try
            ' There is no Catch, so a Fill error reaches the caller, but Finally still closes the
            ' connection.
            da.Fill(ds)
        Finally
            ser.Cerrar(cnn)
        End Try
        Return ds
    End Function

    Public Function DsRecorrerDescripcion(ByVal Codigo As Long, ByVal CODEMPRESA As Long) As DataSet
        cnn = New SqlConnection()
        cnn = ser.Abrir

        da = New SqlDataAdapter
        sql = ""
        ' Trailing spaces are trimmed from NUMGRUPO and DESCRIPCION, and NIVELGRUPO is returned
        ' under the column name GRUPO. Matching on both company and code yields at most the rows
        ' for that one group.
        sql = " SELECT RTRIM(S.NUMGRUPO) AS NUMGRUPO, RTRIM(S.DESCRIPCION) AS DESCRIPCION,   S.NIVELGRUPO AS GRUPO, FECGRA   FROM GRUPO_ACCESO S WHERE S.CODEMPRESA = " & CODEMPRESA & " AND  S.CODIGO_GRUPO = " & Codigo & " "
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        Try
            da.Fill(ds)
        Finally
            ser.Cerrar(cnn)
        End Try
        Return ds
    End Function
End Class
