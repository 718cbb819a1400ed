Imports System.Data.SqlClient

''' <summary>
''' Empresas (EMPRESA), al modo de SentSucursal.Sucursal: cada grabación abre su conexión y
''' transacción, escribe la fila de auditoría (en la empresa codEmpresa de la sesión) en la misma
''' transacción y devuelve False ante cualquier error. Una llamada a la vez por instancia.
''' </summary>
Public Class Empresa
    ''' <summary>
    ''' Each method opens its own connection on this shared instance and closes it before returning.
    ''' </summary>
    Dim ser As New BD.ABD
    Dim auditoria As New VelneLin.Auditoria
    Dim sqlc As New SqlConnection
    Dim cmd As SqlCommand
    Dim myTrans As SqlTransaction
    ''' <summary>
    ''' Llenar clears and refills these same table objects, so a table returned earlier changes when
    ''' the same query method is called again.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")

    ''' <summary>
    ''' An empty codigo marks an insert. valores holds name and value pairs in turn, so its length
    ''' must be even.
    ''' </summary>
    Private Function Grabar(ByVal nombre As String, ByVal sql As String, ByVal codigo As String, ByVal nomFantasia As String,
                            ByVal insertar As Byte, ByVal modificar As Byte, ByVal eliminar As Byte,
                            ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal ParamArray valores() As Object) As Boolean
        ser.Abrir(sqlc)
        ' The transaction is named after the operation so the Catch below can roll it back by that
        ' name.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, nombre)
        cmd = New SqlCommand(sql, sqlc, myTrans)
        Try
            For i As Integer = 0 To valores.Length - 1 Step 2
                ' A Nothing value is sent as an empty string, not as NULL; for example, a Nothing
                ' telefono stores "" in TELEFONO.
                cmd.Parameters.AddWithValue(valores(i), If(valores(i + 1), ""))
            Next
            ' An insert reads back its new key so the audit row names it.
            If codigo = "" Then codigo = CStr(cmd.ExecuteScalar()) Else cmd.ExecuteNonQuery()
            ' The command, still tied to sqlc and myTrans, goes to the audit call with no
            ' parameters left. If the audit call throws, the Catch also undoes the EMPRESA change.
            cmd.Parameters.Clear()
            auditoria.InsertarTabla("Empresa", codigo, nomFantasia, insertar, modificar, eliminar, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                ' A failing rollback is ignored, so the caller still gets False rather than an
                ' exception.
                myTrans.Rollback(nombre)
            Catch ex2 As Exception
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>La clave nueva es MAX(CODEMPRESA)+1, calculada dentro de la transacción.</summary>
    Public Function Insertar(ByVal nomFantasia As String, ByVal ruc As String, ByVal direccion As String, ByVal telefono As String,
                             ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ' UPDLOCK and HOLDLOCK hold the lock until commit, so two inserts cannot both read the
        ' same MAX. An empty table gives ISNULL(NULL, 0) + 1 = 1, and a highest key of 7 gives 8.
        ' The trailing SELECT @CODIGO is the value ExecuteScalar returns to Grabar.
        Return Grabar("InsertarEmpresa",
            "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODEMPRESA), 0) + 1 FROM EMPRESA WITH (UPDLOCK, HOLDLOCK)) " &
            "INSERT INTO EMPRESA(CODEMPRESA, NOMFANTASIA, RUCCONTRIBUYENTE, DIRECCION, TELEFONO) " &
            "VALUES(@CODIGO, @NOMFANTASIA, @RUC, @DIRECCION, @TELEFONO) SELECT @CODIGO",
            "", nomFantasia, 1, 0, 0, codUsuario, codEmpresa,
            "@NOMFANTASIA", nomFantasia, "@RUC", ruc, "@DIRECCION", direccion, "@TELEFONO", telefono)
    End Function

    Public Function Modificar(ByVal codigo As Long, ByVal nomFantasia As String, ByVal ruc As String, ByVal direccion As String,
                              ByVal telefono As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ' codigo goes in twice: as text for the audit row and as the numeric @CODIGO for the
        ' WHERE.
        Return Grabar("ModificarEmpresa",
            "UPDATE EMPRESA SET NOMFANTASIA = @NOMFANTASIA, RUCCONTRIBUYENTE = @RUC, DIRECCION = @DIRECCION, TELEFONO = @TELEFONO " &
            "WHERE CODEMPRESA = @CODIGO",
            CStr(codigo), nomFantasia, 0, 1, 0, codUsuario, codEmpresa,
            "@NOMFANTASIA", nomFantasia, "@RUC", ruc, "@DIRECCION", direccion, "@TELEFONO", telefono, "@CODIGO", codigo)
    End Function

    Public Function Eliminar(ByVal codigo As Long, ByVal nomFantasia As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ' A code that matches no row raises no error, so this still commits, writes an audit row
        ' and returns True.
        Return Grabar("EliminarEmpresa", "DELETE FROM EMPRESA WHERE CODEMPRESA = @CODIGO",
                      CStr(codigo), nomFantasia, 0, 0, 1, codUsuario, codEmpresa, "@CODIGO", codigo)
    End Function

    ''' <summary>Llena y devuelve siempre la misma tabla; vacía si la consulta falla.</summary>
    Private Function Llenar(ByVal tabla As DataTable, ByVal sql As String, Optional ByVal codigo As Object = Nothing) As DataTable
        ' Clearing before the fill keeps a failed query from leaving rows from an earlier call.
        ' Columns from the first fill remain.
        tabla.Rows.Clear()
        ser.Abrir(sqlc)
        Try
            Dim da As New SqlDataAdapter(sql, sqlc)
            ' Only DsRecorrerDescripcion passes codigo. Without it, no @CODIGO parameter is added.
            If codigo IsNot Nothing Then da.SelectCommand.Parameters.AddWithValue("@CODIGO", codigo)
            da.Fill(tabla)
        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return tabla
    End Function

    ''' <summary>Los CODEMPRESA de todas las empresas, en orden.</summary>
    Public Function DsRecorrerCodigo() As DataTable
        Return Llenar(dtCodigo, "SELECT CODEMPRESA FROM EMPRESA ORDER BY CODEMPRESA")
    End Function

    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        Return Llenar(dtDescripcion, "SELECT CODEMPRESA, RTRIM(NOMFANTASIA) AS NOMFANTASIA, RTRIM(RUCCONTRIBUYENTE) AS RUCCONTRIBUYENTE, " &
            "RTRIM(DIRECCION) AS DIRECCION, RTRIM(TELEFONO) AS TELEFONO FROM EMPRESA WHERE CODEMPRESA = @CODIGO", codigo)
    End Function
End Class
