/*
 * Keeps the bank accounts linked to clients in table CLIENTESCTABANCARIA and reads clients and
 * their accounts back for display. Insertar, Modificar and Eliminar each open the connection
 * through ser, start a named ReadCommitted transaction, run one statement and then write an audit
 * entry through the same command, so both changes commit together or are rolled back together. The
 * connection is closed in finally whether the write worked or not. The two lookups fill DataTables
 * that are kept and reused between calls. All methods share one command, connection, transaction
 * and SQL field, so calls on one instance must run one at a time.
 */
using BD;
using Funcion;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using VelneLin;
using System;
using System.Data;
using System.Data.SqlClient;

namespace SentClientesCtaBancaria
{
    public class ClientesCtaBancaria
    {

        private Funcion.Funcion funcion;
        private Auditoria auditoria;
        private ABD ser;
        private SqlConnection sqlc;
        private SqlCommand cmd;
        private SqlTransaction myTrans;
        private string sql;
        private DataTable dtCodigo;
        private DataTable dtDescripcion;
        private SqlDataReader dr;
        private SqlDataAdapter da;
        private int auxdecimal;
        public ClientesCtaBancaria()
        {
            funcion = new Funcion.Funcion();
            auditoria = new Auditoria();
            ser = new ABD();
            // The two tables are created once and cleared on each lookup, so every call returns
            // the same DataTable instance with its contents replaced.
            dtCodigo = new DataTable("CODIGO");
            dtDescripcion = new DataTable("DESCRIPCION");
            cmd = new SqlCommand();
            sqlc = new SqlConnection();
        }

        /// <summary>
        /// Returns true after commit; on any error it shows the exception in a message box, rolls
        /// back and returns false.
        /// </summary>
        public bool Insertar(long codcliente, string cliente, long codbanco, string banco, string numcuenta, string titular, long codUsuario, long codEmpresa)
        {
            ser.Abrir(ref sqlc);
            // The transaction name is passed again to Rollback below, so the two strings must stay
            // equal.
            myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarClientesCtaBancaria");
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;
            try
            {
                sql = "";
                // Numeric keys are written straight into the SQL text, while the two free-text
                // values go in as parameters; for client 25, bank 4, user 7 and company 3 the text
                // reads "VALUES(25, 4, @numcuenta, @titular, 7, 3, GETDATE())".
                sql = "INSERT INTO CLIENTESCTABANCARIA" + "(CODCLIENTE, CODBANCO, NUMCUENTA, TITULAR, CODUSUARIO, CODEMPRESA, FECGRA)" + " VALUES" + "(" + codcliente + ", " + codbanco + ", @numcuenta, @titular, " + codUsuario + ", " + codEmpresa + ", GETDATE())";
                cmd.CommandText = sql;
                cmd.Parameters.Clear();
                // A null account number or holder is stored as an empty string rather than as
                // NULL.
                cmd.Parameters.AddWithValue("@numcuenta", numcuenta ?? "");
                cmd.Parameters.AddWithValue("@titular", titular ?? "");
                cmd.ExecuteNonQuery();
                // Parameters are cleared before the command is handed to the audit call, so none
                // of them are left on it.
                cmd.Parameters.Clear();

                // The command still carries the open transaction, so the audit entry is written
                // under it. Insertar passes 1,0,0 in the three flag positions, where Modificar
                // passes 0,1,0 and Eliminar 0,0,1.
                auditoria.InsertarTabla("Clientes Cta. Bancaria", Conversions.ToString(codcliente), cliente + " Banco = " + banco + " - Nro. Cuenta = " + numcuenta, 1, 0, 0, codUsuario, codEmpresa, cmd);


                myTrans.Commit();
                return true;
            }
            catch (Exception ex)
            {
                var s = ex;
                Interaction.MsgBox(s.ToString(), MsgBoxStyle.OkOnly);
                try
                {
                    myTrans.Rollback("InsertarClientesCtaBancaria");
                }
                catch (Exception ex2)
                {
                    // Whether or not the connection is still attached after a failed rollback, the
                    // method ends by returning false.
                    if (!object.ReferenceEquals(myTrans.Connection, null))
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
        /// <summary>
        /// Unlike Insertar, the bank code arrives as a string and is sent as a parameter.
        /// </summary>
        public bool Modificar(long codcliente, string cliente, string codbanco, string banco, string numcuenta, string titular, long codUsuario, long codEmpresa)
        {
            ser.Abrir(ref sqlc);
            myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarClientesCtaBancaria");
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;
            try
            {
                sql = "";
                // The row is found by client, company, bank and account number, and SET writes
                // that same bank and account back. In practice only TITULAR, CODUSUARIO and FECGRA
                // change, and a call matching no row updates nothing but still writes an audit
                // entry and returns true.
                sql = "UPDATE CLIENTESCTABANCARIA " + " SET " + "TITULAR = @titular, " + " CODBANCO = @codbanco, " + " NUMCUENTA = @numcuenta, " + " CODUSUARIO = " + codUsuario + ", " + " FECGRA = GETDATE() " + " WHERE CODCLIENTE = " + codcliente + " " + " AND CODBANCO = @codbanco" + " AND NUMCUENTA = @numcuenta" + " AND CODEMPRESA = " + codEmpresa + " ";
                cmd.CommandText = sql;
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@titular", titular ?? "");
                cmd.Parameters.AddWithValue("@codbanco", codbanco ?? "");
                cmd.Parameters.AddWithValue("@numcuenta", numcuenta ?? "");
                cmd.ExecuteNonQuery();
                cmd.Parameters.Clear();

                auditoria.InsertarTabla("Clientes Cta. Bancaria", Conversions.ToString(codcliente), cliente + " Banco = " + banco + " - Nro. Cuenta = " + numcuenta, 0, 1, 0, codUsuario, codEmpresa, cmd);
                myTrans.Commit();
                return true;
            }
            catch (Exception ex)
            {
                var s = ex;
                Interaction.MsgBox(s.ToString(), MsgBoxStyle.OkOnly);
                try
                {
                    myTrans.Rollback("ModificarClientesCtaBancaria");
                }
                catch (Exception ex2)
                {
                    if (!object.ReferenceEquals(myTrans.Connection, null))
                    {
                        return false;
                    }

                }

                Interaction.MsgBox(s.ToString(), MsgBoxStyle.OkOnly);
                return false;
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }
        }
        /// <summary>
        /// An opcion of 1 deletes every account of the client in the company. Any other value
        /// deletes only the one account given by codbanco and numcuenta. Errors are not shown to
        /// the user; the method just returns false.
        /// </summary>
        public bool Eliminar(long codcliente, string cliente, int opcion, string codbanco, string banco, string numcuenta, long codUsuario, long codempresa)
        {
            ser.Abrir(ref sqlc);
            myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarClientesCtaBancaria");
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;
            try
            {
                sql = "";
                // Clearing here ensures the opcion 1 statement, which uses no parameters, runs
                // without any left over from an earlier call.
                cmd.Parameters.Clear();
                // For client 25 and company 3 this builds "WHERE CODCLIENTE = 25 AND CODEMPRESA =
                // 3", which removes all of that client's rows.
                if (opcion == 1)
                    sql = "DELETE FROM CLIENTESCTABANCARIA" + " WHERE CODCLIENTE = " + codcliente + " " + " AND CODEMPRESA = " + codempresa + " ";
                else
                {
                    sql = "DELETE FROM CLIENTESCTABANCARIA" + " WHERE CODCLIENTE = " + codcliente + " " + " AND CODBANCO =   @codbanco" + "  AND NUMCUENTA =  @numcuenta" + " AND CODEMPRESA = " + codempresa + " ";
                    cmd.Parameters.AddWithValue("@codbanco", codbanco ?? "");
                    cmd.Parameters.AddWithValue("@numcuenta", numcuenta ?? "");
                }

                cmd.CommandText = sql;
                cmd.ExecuteNonQuery();
                cmd.Parameters.Clear();

                // The audit key differs by case: the whole-client delete records a text made from
                // the client name, while the single delete records the bank code.
                if (opcion == 1)
                    auditoria.InsertarTabla("Clientes Cta. Bancararia", cliente + " - Todas los Datos de Cta Bancaria", "", 0, 0, 1, codUsuario, codempresa, cmd);
                else
                {
                    auditoria.InsertarTabla("Clientes Cta. Bancaria", codbanco, banco + " Nro. Cuenta = " + numcuenta, 0, 0, 1, codUsuario, codempresa, cmd);
                }

                myTrans.Commit();
                return true;
            }
            catch (Exception ex)
            {
                var s = ex;
                try
                {
                    myTrans.Rollback("EliminarClientesCtaBancaria");
                }
                catch (Exception ex2)
                {
                    if (!object.ReferenceEquals(myTrans.Connection, null))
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
        /// <summary>
        /// Any error is caught and ignored, so a failed query returns the table with no rows rather
        /// than throwing.
        /// </summary>
        public DataTable DsRecorrerCodigo(long codigo_empresa)
        {
            // Only rows are cleared; columns filled by an earlier call stay in place and Fill adds
            // rows to them.
            dtCodigo.Rows.Clear();
            ser.Abrir(ref sqlc);
            sql = "";
            // Returns every client of the company given by codigo_empresa, with surname and first name
            // joined by a space as DESCRIPCION.
            sql = "SELECT CODCLIENTE, RTRIM(NUMCLIENTE) AS NUMCLIENTE, RTRIM(APELLIDO) + ' ' + RTRIM(NOMBRE) AS DESCRIPCION " + " FROM CLIENTES " + " WHERE CODEMPRESA = " + codigo_empresa + "";
            try
            {
                cmd.Connection = sqlc;
                cmd.CommandText = sql;
                da = new SqlDataAdapter(cmd);
                da.Fill(dtCodigo);
            }
            catch (Exception ex)
            {
                var s = ex;
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }

            return dtCodigo;
        }
        /// <summary>
        /// Returns every account of client codigo in company codempresa, with bank number and name,
        /// holder, and account description. Like DsRecorrerCodigo, it gives an empty table on
        /// error.
        /// </summary>
        public DataTable DsRecorrerDescripcion(long codempresa, long codigo)
        {
            dtDescripcion.Rows.Clear();
            ser.Abrir(ref sqlc);
            sql = "";
            // The inner join to BANCO means an account row whose bank is missing is left out of
            // the result; a missing CUENTABANCARIA entry only leaves DESCRIPCION empty.
            sql = " SELECT CC.CODCLIENTE, RTRIM(CL.APELLIDO) + ' ' + RTRIM(CL.NOMBRE) AS CLIENTE, " + " ISNULL(CC.NUMCUENTA,'') AS NUMCUENTA, " + " ISNULL(CB.DESCRIPCION,'') AS DESCRIPCION, " + " ISNULL(CC.CODBANCO,0) AS CODBANCO, " + " ISNULL(RTRIM(B.NUMBANCO),'') AS NUMBANCO, ISNULL(RTRIM(B.DESBANCO),'') AS DESBANCO, ISNULL(RTRIM(CC.TITULAR),'') AS TITULAR " + " FROM CLIENTESCTABANCARIA CC " + " INNER JOIN CLIENTES CL ON CC.CODCLIENTE = CL.CODCLIENTE " + " INNER JOIN BANCO B ON CC.CODBANCO = B.CODBANCO" + "  LEFT JOIN CUENTABANCARIA CB ON CC.NUMCUENTA = CB.NUMCUENTA AND CC.CODBANCO = CB.CODBANCO  " + " WHERE CC.CODEMPRESA = " + codempresa + " AND CC.CODCLIENTE = " + codigo + " ";
            try
            {
                cmd.Connection = sqlc;
                cmd.CommandText = sql;
                da = new SqlDataAdapter(cmd);
                // Fill runs with the connection the method opened, and the finally block closes it
                // even if Fill throws.
                da.Fill(dtDescripcion);
            }
            catch (Exception ex)
            {
                var s = ex;
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }

            return dtDescripcion;
        }
    }
}
