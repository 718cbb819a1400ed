/*
 * Performs insert, update and delete operations and lookups on the TIPOLISTA price-list type
 * table. Each write opens the shared connection through ser.Abrir and runs its SQL inside a named
 * ReadCommitted transaction. It then passes the same command to auditoria.InsertarTabla, so the
 * change and its audit row commit or roll back together. ser.Cerrar in each finally block closes
 * the connection. Connection, command, transaction and result tables live in instance fields, so
 * one instance's calls reuse and overwrite the same objects.
 */
using Funcion;
using BD;
using System.Data.SqlClient;
using VelneLin;
using System;
using System.Data;

namespace sentTipoListaPrecio
{

    public class TipoListaPrecio
    {

        Funcion.Funcion funcion;
        VelneLin.Auditoria auditoria;
        BD.ABD ser;
        SqlConnection sqlc;
        /// <summary>
        /// Reused by every method: Connection, Transaction, CommandText and Parameters are
        /// reassigned or cleared on each call.
        /// </summary>
        SqlCommand cmd;
        SqlTransaction myTrans;
        string sql;
        /// <summary>
        /// The same DataTable instance is refilled and returned by every DsRecorrerCodigo call, so
        /// an earlier returned reference sees the new rows.
        /// </summary>
        DataTable dtCodigo;
        DataTable dtDescripcion;
        SqlDataReader dr;
        SqlDataAdapter da;

        public TipoListaPrecio()
        {
            funcion = new Funcion.Funcion();
            auditoria = new VelneLin.Auditoria();
            ser = new BD.ABD();
            dtCodigo = new System.Data.DataTable("CODIGO");
            dtDescripcion = new System.Data.DataTable("DESCRIPCION");
            cmd = new System.Data.SqlClient.SqlCommand();
            // An empty connection, later handed by ref to ser.Abrir and ser.Cerrar.
            sqlc = new System.Data.SqlClient.SqlConnection();
        }

        public bool Insertar(string codigo, string descripcion, string producto1, long codUsuario, long codEmpresa)
        {
            ser.Abrir(ref sqlc);
            myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarTipoListaPrecio");
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;
            try
            {
                sql = "";
                // The next CODLISTA is MAX+1 read under UPDLOCK and HOLDLOCK, so concurrent
                // inserts wait rather than reading the same maximum. With an existing maximum of 7
                // the new row gets 8; on an empty table ISNULL yields 0, giving 1.
                sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODLISTA), 0) + 1 FROM TIPOLISTA WITH (UPDLOCK, HOLDLOCK)) INSERT INTO TIPOLISTA(CODLISTA, NUMLISTA, DESLISTA, CODUSUARIO, CODEMPRESA, FECGRA) VALUES(@CODIGO, @NUMLISTA, @DESLISTA, " + codUsuario + ", " + codEmpresa + ", GETDATE())";
                cmd.CommandText = sql;
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@NUMLISTA", codigo.ToUpper());
                cmd.Parameters.AddWithValue("@DESLISTA", descripcion.ToUpper());
                cmd.ExecuteNonQuery();
                // Clearing here hands the audit call a command with an empty parameter collection
                // but still bound to this transaction.
                cmd.Parameters.Clear();
                // The flags 1,0,0 mark an insert; Modificar passes 0,1,0 and Eliminar 0,0,1. A
                // null producto1 is sent as an empty string.
                auditoria.InsertarTabla((producto1 ?? ""), codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd);
                // Commit happens only after both the insert and the audit succeed; any exception
                // before it leads to rollback and a false result.
                myTrans.Commit();
                return true;
            }
            catch (Exception ex)
            {
                try
                {
                    myTrans.Rollback("InsertarTipoListaPrecio");
                }
                catch (Exception ex2)
                {
                    // Whether or not rollback itself throws, the caller only ever sees false; the
                    // exception is not rethrown.
                    if (myTrans.Connection != null)
                    {
                        return false;
                    }
                }
                return false;
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }
        }

        public bool Modificar(long codigo, string numcodigo, string descripcion, string producto1, long codUsuario, long codEmpresa)
        {
            ser.Abrir(ref sqlc);
            myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarTipoListaPrecio");
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;
            try
            {
                sql = "";
                // Only DESLISTA, CODUSUARIO and FECGRA change. NUMLISTA and CODEMPRESA keep their
                // values, and the row is found by its numeric CODLISTA.
                sql = "UPDATE TIPOLISTA SET DESLISTA = @DESLISTA, CODUSUARIO = " + codUsuario + ", FECGRA = GETDATE() WHERE CODLISTA = " + codigo + "";
                cmd.CommandText = sql;
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@DESLISTA", descripcion.ToUpper());
                cmd.ExecuteNonQuery();
                cmd.Parameters.Clear();
                auditoria.InsertarTabla((producto1 ?? ""), numcodigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd);
                myTrans.Commit();
                return true;
            }
            catch (Exception ex)
            {
                try
                {
                    myTrans.Rollback("ModificarTipoListaPrecio");
                }
                catch (Exception ex2)
                {
                    if (myTrans.Connection != null)
                    {
                        return false;
                    }
                }
                // Only Modificar shows the exception text to the user, and only when the rollback
                // succeeded or the transaction had lost its connection.
                Microsoft.VisualBasic.Interaction.MsgBox(ex.ToString(), Microsoft.VisualBasic.MsgBoxStyle.OkOnly, (object)null);
                return false;
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }
        }

        public bool Eliminar(long codigo, string numcodigo, string descripcion, string producto1, long codUsuario, long codEmpresa)
        {
            ser.Abrir(ref sqlc);
            myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarTipoListaPrecio");
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;
            try
            {
                sql = "";
                sql = "DELETE FROM TIPOLISTA WHERE CODLISTA = " + codigo + " ";
                cmd.CommandText = sql;
                cmd.ExecuteNonQuery();
                // The deleted row's NUMLISTA and description come from the caller because the row
                // no longer exists to read them back.
                auditoria.InsertarTabla((producto1 ?? ""), numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd);
                myTrans.Commit();
                return true;
            }
            catch (Exception ex)
            {
                try
                {
                    myTrans.Rollback("EliminarTipoListaPrecio");
                }
                catch (Exception ex2)
                {
                    if (myTrans.Connection != null)
                    {
                        return false;
                    }
                }
                return false;
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }
        }

        public System.Data.DataTable DsRecorrerCodigo(long codigo_empresa)
        {
            // Rows are cleared but the columns from an earlier Fill remain. If the query fails,
            // the exception is swallowed and the table comes back empty.
            dtCodigo.Rows.Clear();
            ser.Abrir(ref sqlc);
            sql = "";
            sql = "SELECT CODLISTA FROM TIPOLISTA WHERE CODEMPRESA = " + codigo_empresa + "";
            try
            {
                cmd.Connection = sqlc;
                cmd.CommandText = sql;
                da = new System.Data.SqlClient.SqlDataAdapter(cmd);
                da.Fill(dtCodigo);
            }
            catch (Exception ex)
            {
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }
            return dtCodigo;
        }

        public System.Data.DataTable DsRecorrerDescripcion(long codigo)
        {
            dtDescripcion.Rows.Clear();
            ser.Abrir(ref sqlc);
            sql = "";
            // RTRIM removes trailing spaces so callers get trimmed code and description text. The
            // filter is CODLISTA alone, so at most the matching row for that code is returned.
            sql = "SELECT RTRIM(NUMLISTA) AS NUMLISTA, RTRIM(DESLISTA) AS DESLISTA FROM TIPOLISTA WHERE CODLISTA = " + codigo + "";
            try
            {
                cmd.Connection = sqlc;
                cmd.CommandText = sql;
                da = new System.Data.SqlClient.SqlDataAdapter(cmd);
                da.Fill(dtDescripcion);
            }
            catch (Exception ex)
            {
            }
            finally
            {
                // Runs whether or not Fill succeeded, so the connection is released before the
                // possibly empty table is returned.
                ser.Cerrar(ref sqlc);
            }
            return dtDescripcion;
        }

    }
}
