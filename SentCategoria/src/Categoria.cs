/*
 * Manages product category rows in CATEGORIAPRODUCTO: Insertar, Modificar and Eliminar each open
 * the connection through ser, run one statement plus an audit write inside a single ReadCommitted
 * transaction, commit, and close the connection in finally. Any exception leads to a rollback
 * attempt and a false result. DsRecorrerCodigo and DsRecorrerDescripcion read into DataTables that
 * the instance keeps. The connection, command, transaction, SQL text and adapter are fields shared
 * by every method, so one instance should run one operation at a time.
 */
using Funcion;
using VelneLin;
using BD;
using System.Data;
using System.Data.SqlClient;

namespace SentCategoria
{
    public class Categoria
    {
        Funcion.Funcion funcion;
        Auditoria auditoria;
        ABD ser;
        SqlConnection sqlc;
        SqlCommand cmd;
        SqlTransaction myTrans;
        string sql;
        DataTable dtCodigo;
        DataTable dtDescripcion;
        SqlDataReader dr;
        SqlDataAdapter da;

        /// <summary>
        /// Each helper and table is created once here; the same SqlConnection object is reopened by
        /// ser.Abrir and closed by ser.Cerrar on every call.
        /// </summary>
        public Categoria()
        {
            funcion = new Funcion.Funcion();
            auditoria = new Auditoria();
            ser = new ABD();
            dtCodigo = new DataTable("CODIGO");
            dtDescripcion = new DataTable("DESCRIPCION");
            cmd = new SqlCommand();
            sqlc = new SqlConnection();
        }

        public bool Insertar(string codigo, string descripcion, string producto1, long codUsuario, long codEmpresa)
        {
            ser.Abrir(ref sqlc);
            myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarCategoriaProducto");
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;

            try
            {
                sql = "";
                // The new key is MAX(CODCATEGORIA)+1, read under UPDLOCK and HOLDLOCK so the range
                // stays locked until commit and two concurrent inserts cannot compute the same
                // key. For example, a max of 7 gives 8, and an empty table gives ISNULL(NULL,0)+1
                // = 1. Code and description are stored uppercased.
                sql = "DECLARE @CODIGO AS NUMERIC(18) " +
                      "SET @CODIGO = (SELECT ISNULL(MAX(CODCATEGORIA), 0) + 1 FROM CATEGORIAPRODUCTO WITH (UPDLOCK, HOLDLOCK)) " +
                      "INSERT INTO CATEGORIAPRODUCTO(CODCATEGORIA, NUMCATEGORIA, DESCATEGORIA, CODUSUARIO, CODEMPRESA, FECGRA) " +
                      "VALUES(@CODIGO, UPPER(@NUMCATEGORIA), UPPER(@DESCATEGORIA), " + codUsuario + ", " + codEmpresa + ", GETDATE())";
                cmd.CommandText = sql;
                cmd.Parameters.Clear();
                // Null arguments become empty strings, so both parameters always carry a string
                // value.
                cmd.Parameters.AddWithValue("@NUMCATEGORIA", codigo ?? "");
                cmd.Parameters.AddWithValue("@DESCATEGORIA", descripcion ?? "");
                cmd.ExecuteNonQuery();
                // Parameters are cleared before the same command, still bound to this transaction,
                // is handed to the audit writer, so the audit row commits or rolls back together
                // with the insert.
                cmd.Parameters.Clear();

                // The three numeric flags vary by operation: 1,0,0 here, 0,1,0 in Modificar and
                // 0,0,1 in Eliminar.
                auditoria.InsertarTabla(producto1 ?? "", codigo, descripcion, 1, 0, 0,
                                                   codUsuario, codEmpresa, cmd);
                myTrans.Commit();

                return true;
            }
            catch (System.Exception ex)
            {
                try
                {
                    // Rolls back by the name given to BeginTransaction above.
                    myTrans.Rollback("InsertarCategoriaProducto");
                }
                catch (System.Exception ex2)
                {
                    if (myTrans.Connection != null)
                    {
                        return false;
                    }
                }
                return false;
            }
            finally { ser.Cerrar(ref sqlc); }
        }

        public bool Modificar(long codigo, string numcodigo, string descripcion, string producto1, long codUsuario, long codEmpresa)
        {
            ser.Abrir(ref sqlc);
            myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarCategoriaProducto");
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;

            try
            {
                sql = "";
                // Only the description, user and timestamp change; NUMCATEGORIA and CODEMPRESA are
                // left as stored, and numcodigo is used only for the audit row.
                sql = "UPDATE CATEGORIAPRODUCTO SET DESCATEGORIA = UPPER(@DESCATEGORIA), " +
                      "CODUSUARIO = " + codUsuario + ", FECGRA = GETDATE() WHERE CODCATEGORIA = " + codigo + "";
                cmd.CommandText = sql;
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@DESCATEGORIA", descripcion ?? "");
                cmd.ExecuteNonQuery();
                cmd.Parameters.Clear();

                auditoria.InsertarTabla(producto1 ?? "", numcodigo, descripcion, 0, 1, 0,
                                                   codUsuario, codEmpresa, cmd);
                myTrans.Commit();

                return true;
            }
            catch (System.Exception ex)
            {
                try
                {
                    myTrans.Rollback("ModificarCategoriaProducto");
                }
                catch (System.Exception ex2)
                {
                    if (myTrans.Connection != null)
                    {
                        return false;
                    }
                }
                // Only Modificar shows the exception text. It is reached when the rollback
                // succeeded, or when the rollback threw and the transaction no longer had a
                // connection.
                Microsoft.VisualBasic.Interaction.MsgBox(ex.ToString());
                return false;
            }
            finally { ser.Cerrar(ref sqlc); }
        }

        public bool Eliminar(long codigo, string numcodigo, string descripcion, string producto1, long codUsuario, long codEmpresa)
        {
            ser.Abrir(ref sqlc);
            myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarCategoriaProducto");
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;

            try
            {
                sql = "";
                // If no row has this key, the delete still succeeds, so the audit row is written
                // and true is returned.
                sql = "DELETE FROM  CATEGORIAPRODUCTO WHERE CODCATEGORIA = " + codigo + " ";
                cmd.CommandText = sql;
                cmd.ExecuteNonQuery();

                auditoria.InsertarTabla(producto1 ?? "", numcodigo, descripcion, 0, 0, 1,
                                                   codUsuario, codEmpresa, cmd);
                myTrans.Commit();

                return true;
            }
            catch (System.Exception ex)
            {
                try
                {
                    myTrans.Rollback("EliminarCategoriaProducto");
                }
                catch (System.Exception ex2)
                {
                    if (myTrans.Connection != null)
                    {
                        return false;
                    }
                }
                return false;
            }
            finally { ser.Cerrar(ref sqlc); }
        }

        public DataTable DsRecorrerCodigo(long codigo_empresa)
        {
            // Rows are cleared so repeated calls do not accumulate. The same DataTable instance is
            // returned each time, so a table returned earlier shows the new rows, and after a
            // failed query it is left empty.
            dtCodigo.Rows.Clear();
            ser.Abrir(ref sqlc);
            sql = "";
            sql = "SELECT CODCATEGORIA FROM CATEGORIAPRODUCTO WHERE CODEMPRESA = " + codigo_empresa + "";

            try
            {
                cmd.Connection = sqlc;
                cmd.CommandText = sql;
                da = new SqlDataAdapter(cmd);
                da.Fill(dtCodigo);
            }
            catch (System.Exception ex) { }
            finally { ser.Cerrar(ref sqlc); }

            return dtCodigo;
        }

        public DataTable DsRecorrerDescripcion(long codigo)
        {
            // Cleared for the same reason as in DsRecorrerCodigo; a key with no match yields an
            // empty table.
            dtDescripcion.Rows.Clear();
            ser.Abrir(ref sqlc);
            sql = "";
            // RTRIM removes trailing spaces from the stored values, for example padding in
            // fixed-width columns.
            sql = "SELECT RTRIM(NUMCATEGORIA) AS NUMCATEGORIA, RTRIM(DESCATEGORIA) AS DESCATEGORIA FROM  CATEGORIAPRODUCTO WHERE CODCATEGORIA = " + codigo + "";

            try
            {
                cmd.Connection = sqlc;
                cmd.CommandText = sql;
                da = new SqlDataAdapter(cmd);
                da.Fill(dtDescripcion);
            }
            catch (System.Exception ex) { }
            finally { ser.Cerrar(ref sqlc); }

            return dtDescripcion;
        }
    }
}
