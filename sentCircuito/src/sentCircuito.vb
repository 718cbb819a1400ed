Imports System.Data.SqlClient

''' <summary>Circuitos (CIRCUITO) de una empresa; la planilla de órdenes de trabajo crea los que faltan.</summary>
Public Class sentCircuito
    Dim ser As New BD.ABD
    Dim auditoria As New VelneLin.Auditoria
    Dim sqlc As New SqlConnection
    Dim cmd As SqlCommand
    Dim myTrans As SqlTransaction

    ''' <summary>
    ''' Graba el circuito con la clave que da el llamador, en una transacción con su fila de
    ''' auditoría; False ante cualquier error. CIRCUITO no tiene clave: el llamador da Maximo + 1.
    ''' </summary>
    Public Function Insertar(ByVal codigo As Long, ByVal descripcion As String, ByVal estado As Object,
                             ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarCircuito")
        cmd = New SqlCommand("INSERT INTO CIRCUITO(CODCIRCUITO, DESCIRCUITO, ESTADO, CODUSUARIO, CODEMPRESA, FECGRA) " &
                             "VALUES(@CODCIRCUITO, @DESCIRCUITO, @ESTADO, @CODUSUARIO, @CODEMPRESA, GETDATE())", sqlc, myTrans)
        Try
            cmd.Parameters.AddWithValue("@CODCIRCUITO", codigo)
            cmd.Parameters.AddWithValue("@DESCIRCUITO", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@ESTADO", If(estado, DBNull.Value))
            cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
            cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            auditoria.InsertarTabla("Circuito", CStr(codigo), descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("InsertarCircuito")
            Catch ex2 As Exception
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function
End Class
