Imports System.Data.SqlClient

''' <summary>
''' Sucursales (SUCURSAL) de una empresa y sus zonas (ZONA). Cada grabación abre su conexión y
''' transacción, escribe la fila de auditoría en la misma transacción y devuelve False ante
''' cualquier error. Los campos se comparten entre métodos: una llamada a la vez por instancia.
''' </summary>
Public Class Sucursal
    ''' <summary>
    ''' ser.Abrir and ser.Cerrar are called on the one shared connection sqlc at the start and in
    ''' the Finally of every method, so each call opens and closes it once and two calls must not
    ''' overlap on the same instance.
    ''' </summary>
    Dim ser As New BD.ABD
    Dim auditoria As New VelneLin.Auditoria
    Dim sqlc As New SqlConnection
    Dim cmd As SqlCommand
    Dim myTrans As SqlTransaction
    ''' <summary>
    ''' Each query method fills one of these three tables and returns that same instance, so a
    ''' result the caller keeps is cleared and refilled by the next call of the same method.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtZona As New DataTable("ZONA")

    ''' <summary>Cero, vacío o Nothing (sin zona, sin sucursal madre) se guarda NULL.</summary>
    Private Shared Function Nulo(ByVal valor As Object) As Object
        ' Val turns "0", "" and any text without a leading number into 0, so those also become
        ' NULL: Nothing, 0 or "abc" give DBNull, while 7 stays 7.
        If valor Is Nothing OrElse IsDBNull(valor) OrElse Val(valor) = 0 Then Return DBNull.Value
        Return valor
    End Function

    Private Function Grabar(ByVal nombre As String, ByVal sql As String, ByVal numSucursal As String, ByVal desSucursal As String,
                            ByVal insertar As Byte, ByVal modificar As Byte, ByVal eliminar As Byte,
                            ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal ParamArray valores() As Object) As Boolean
        ser.Abrir(sqlc)
        ' The same name is given to Rollback in the Catch.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, nombre)
        ' The command is bound to myTrans because a connection with an open transaction rejects
        ' commands that are not enlisted in it.
        cmd = New SqlCommand(sql, sqlc, myTrans)
        Try
            ' Even positions hold parameter names and odd positions hold their values. A Nothing
            ' value is sent as "", while the DBNull from Nulo passes through unchanged and is
            ' stored as NULL.
            For i As Integer = 0 To valores.Length - 1 Step 2
                cmd.Parameters.AddWithValue(valores(i), If(valores(i + 1), ""))
            Next
            cmd.ExecuteNonQuery()
            ' The parameters are cleared so that auditoria can reuse cmd, and through it the
            ' transaction, for its own insert.
            cmd.Parameters.Clear()
            ' The audit row is written before Commit, so if it fails the main change is rolled
            ' back with it.
            auditoria.InsertarTabla("Sucursal", numSucursal, desSucursal, insertar, modificar, eliminar, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' The rollback has its own Try so that a second failure, for example on a broken
            ' connection, still ends in False rather than an exception.
            Try
                myTrans.Rollback(nombre)
            Catch ex2 As Exception
            End Try
            Return False
        Finally
            ' This runs on both the True and the False paths.
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>La clave nueva es MAX(CODSUCURSAL)+1, calculada dentro de la transacción.</summary>
    Public Function Insertar(ByVal numSucursal As String, ByVal desSucursal As String, ByVal codZona As Object, ByVal direccion As String,
                             ByVal telefono As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Object) As Boolean
        ' UPDLOCK and HOLDLOCK keep the read range locked until commit, so two concurrent inserts
        ' cannot both compute the same MAX+1. For example, if the maximum is 12 the new row gets
        ' 13, and an empty table gives 1. The maximum is taken over all companies, because the
        ' subquery has no CODEMPRESA filter. The audit flags are 1, 0, 0.
        Return Grabar("InsertarSucursal",
            "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODSUCURSAL), 0) + 1 FROM SUCURSAL WITH (UPDLOCK, HOLDLOCK)) " &
            "INSERT INTO SUCURSAL(CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODZONA, DIRECCION, TELEFONO, CODSUCURSALPERTENECE, CODUSUARIO, CODEMPRESA, FECGRA) " &
            "VALUES(@CODIGO, @NUMSUCURSAL, @DESSUCURSAL, @CODZONA, @DIRECCION, @TELEFONO, @PERTENECE, @CODUSUARIO, @CODEMPRESA, GETDATE())",
            numSucursal, desSucursal, 1, 0, 0, codUsuario, codEmpresa,
            "@NUMSUCURSAL", numSucursal, "@DESSUCURSAL", desSucursal, "@CODZONA", Nulo(codZona), "@DIRECCION", direccion,
            "@TELEFONO", telefono, "@PERTENECE", Nulo(codSucursal), "@CODUSUARIO", codUsuario, "@CODEMPRESA", codEmpresa)
    End Function

    Public Function Modificar(ByVal codSucursal As Long, ByVal numSucursal As String, ByVal desSucursal As String, ByVal codZona As Object,
                              ByVal direccion As String, ByVal telefono As String, ByVal codUsuario As Long, ByVal codEmpresa As Long,
                              ByVal codSucursalOrigen As Object) As Boolean
        ' The update matches both the code and the company, and it never changes CODEMPRESA.
        ' ExecuteNonQuery's row count is not checked, so a code that matches no row still returns
        ' True and writes an audit row. The audit flags are 0, 1, 0.
        Return Grabar("ModificarSucursal",
            "UPDATE SUCURSAL SET NUMSUCURSAL = @NUMSUCURSAL, DESSUCURSAL = @DESSUCURSAL, CODZONA = @CODZONA, DIRECCION = @DIRECCION, " &
            "TELEFONO = @TELEFONO, CODSUCURSALPERTENECE = @PERTENECE, CODUSUARIO = @CODUSUARIO, FECGRA = GETDATE() " &
            "WHERE CODSUCURSAL = @CODSUCURSAL AND CODEMPRESA = @CODEMPRESA",
            numSucursal, desSucursal, 0, 1, 0, codUsuario, codEmpresa,
            "@NUMSUCURSAL", numSucursal, "@DESSUCURSAL", desSucursal, "@CODZONA", Nulo(codZona), "@DIRECCION", direccion,
            "@TELEFONO", telefono, "@PERTENECE", Nulo(codSucursalOrigen), "@CODUSUARIO", codUsuario,
            "@CODSUCURSAL", codSucursal, "@CODEMPRESA", codEmpresa)
    End Function

    Public Function Eliminar(ByVal codSucursal As Long, ByVal numSucursal As String, ByVal desSucursal As String,
                             ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ' numSucursal and desSucursal are used only for the audit row, and the audit flags are 0,
        ' 0, 1.
        Return Grabar("EliminarSucursal", "DELETE FROM SUCURSAL WHERE CODSUCURSAL = @CODSUCURSAL AND CODEMPRESA = @CODEMPRESA",
                      numSucursal, desSucursal, 0, 0, 1, codUsuario, codEmpresa, "@CODSUCURSAL", codSucursal, "@CODEMPRESA", codEmpresa)
    End Function

    ''' <summary>Llena y devuelve siempre la misma tabla; vacía si la consulta falla.</summary>
    Private Function Llenar(ByVal tabla As DataTable, ByVal sql As String, ByVal nombre As String, ByVal valor As Object) As DataTable
        ' Only the rows are cleared, so the columns created by the first Fill remain and later
        ' fills add rows without duplicating results.
        tabla.Rows.Clear()
        ser.Abrir(sqlc)
        Try
            Dim da As New SqlDataAdapter(sql, sqlc)
            da.SelectCommand.Parameters.AddWithValue(nombre, valor)
            ' A failed query is swallowed by the empty Catch, so the caller gets whatever rows
            ' were loaded before the failure, usually none.
            da.Fill(tabla)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return tabla
    End Function

    ''' <summary>Los CODSUCURSAL de la empresa, en orden.</summary>
    Public Function DsRecorrerCodigo(ByVal codEmpresa As Long) As DataTable
        ' The codes are ordered numerically here.
        Return Llenar(dtCodigo, "SELECT CODSUCURSAL FROM SUCURSAL WHERE CODEMPRESA = @CODEMPRESA ORDER BY CODSUCURSAL", "@CODEMPRESA", codEmpresa)
    End Function

    ''' <summary>Una sucursal, con número y nombre de la sucursal a la que pertenece.</summary>
    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        ' The ISNULLs turn a stored NULL back into 0, the reverse of what Nulo does. The LEFT JOIN
        ' keeps a branch that has no parent branch, with the two parent columns set to NULL.
        Return Llenar(dtDescripcion, "SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " &
            "RTRIM(S.DIRECCION) AS DIRECCION, RTRIM(S.TELEFONO) AS TELEFONO, ISNULL(S.CODZONA, 0) AS CODZONA, ISNULL(S.CODSUCURSALPERTENECE, 0) AS CODSUCURSALPERTENECE, " &
            "RTRIM(P.NUMSUCURSAL) AS NUMSUCURSALPERTENECE, RTRIM(P.DESSUCURSAL) AS DESSUCURSALPERTENECE " &
            "FROM SUCURSAL S LEFT OUTER JOIN SUCURSAL P ON S.CODSUCURSALPERTENECE = P.CODSUCURSAL WHERE S.CODSUCURSAL = @CODSUCURSAL", "@CODSUCURSAL", codigo)
    End Function

    ''' <summary>Las zonas de la empresa como CODIGO y DESCRIPCION, por nombre.</summary>
    Public Function Zona(ByVal codEmpresa As Long) As DataTable
        ' The aliases CODIGO and DESCRIPCION give these columns generic names.
        Return Llenar(dtZona, "SELECT CODZONA AS CODIGO, RTRIM(DESZONA) AS DESCRIPCION FROM ZONA WHERE CODEMPRESA = @CODEMPRESA ORDER BY DESZONA", "@CODEMPRESA", codEmpresa)
    End Function
End Class
