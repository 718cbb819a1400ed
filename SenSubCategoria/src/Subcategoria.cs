/*
 * Creates, updates, deletes and reads rows of SUBCATEGORIAPRODUCTO over one connection, one
 * command and one transaction held in fields. Each write method opens the connection through ser,
 * starts a named ReadCommitted transaction, runs its statement, hands the same command to
 * auditoria, then commits. On any exception it rolls back and returns false, and it closes the
 * connection in finally. The two read methods refill DataTables kept in fields and return them.
 * Every method overwrites the same connection, command and transaction fields, so one instance
 * handles one call at a time.
 */
using BD;
using Funcion;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using VelneLin;
using System;
using System.Data;
using System.Data.SqlClient;

namespace SenSubCategoria
{
    public class Subcategoria
    {
        Funcion.Funcion funcion;

        VelneLin.Auditoria auditoria;

        BD.ABD ser;

        SqlConnection sqlc = new SqlConnection();

        SqlCommand cmd = new SqlCommand();

        /// <summary>
        /// Holds the transaction of the current write call and is replaced at the start of each
        /// Insertar, Modificar or Eliminar.
        /// </summary>
        SqlTransaction myTrans;

        string sql;

        /// <summary>
        /// DsRecorrerCodigo returns this same instance, not a copy, so each call clears and refills
        /// any table a caller already holds.
        /// </summary>
        DataTable dtCodigo = new DataTable("CODIGO");

        DataTable dtDescripcion = new DataTable("DESCRIPCION");

        SqlDataReader dr;

        SqlDataAdapter da;

        public Subcategoria()
        {
            funcion = new Funcion.Funcion();
            auditoria = new VelneLin.Auditoria();
            ser = new BD.ABD();
            // Replaces the command and connection made by the field initializers; the connection
            // stays closed until ser.Abrir runs.
            cmd = new SqlCommand();
            sqlc = new SqlConnection();
        }

        public bool Insertar(string codigo, string descripcion, string producto1, long codUsuario, long codEmpresa)
        {
            // Runs before the try, so an error while opening the connection or starting the
            // transaction reaches the caller instead of returning false, and finally does not
            // close anything.
            ser.Abrir(ref sqlc);
            myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarSubCategoria");
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;
            try
            {
                sql = "";
                // The new key is MAX(CODSUBCATEGORIA) + 1 over the whole table, not per company,
                // and 1 when the table is empty; the locked read makes a concurrent insert wait
                // for this one.
                sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODSUBCATEGORIA), 0) + 1 FROM SUBCATEGORIAPRODUCTO WITH (UPDLOCK, HOLDLOCK)) INSERT INTO SUBCATEGORIAPRODUCTO(CODSUBCATEGORIA, NUMSUBCATEGORIA, DESSUBCATEGORIA, CODUSUARIO, CODEMPRESA, FECGRA) VALUES(@CODIGO, UPPER(@NUMSUBCATEGORIA), UPPER(@DESSUBCATEGORIA), " + codUsuario + ", " + codEmpresa + ", GETDATE())";
                cmd.CommandText = sql;
                // The command is shared across calls, so parameters from an earlier call are
                // removed first.
                cmd.Parameters.Clear();
                // A null code or description is stored as an empty string, and SQL uppercases the
                // value.
                cmd.Parameters.AddWithValue("@NUMSUBCATEGORIA", codigo ?? "");
                cmd.Parameters.AddWithValue("@DESSUBCATEGORIA", descripcion ?? "");
                cmd.ExecuteNonQuery();
                // Clears the parameters so the audit call gets the command without this
                // statement's parameters.
                cmd.Parameters.Clear();
                // The three write methods pass 1,0,0, 0,1,0 and 0,0,1 in these three positions.
                // The command handed over is still bound to myTrans.
                auditoria.InsertarTabla(producto1 ?? "", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd);
                // Commits only after the audit call returns without throwing, so a failure there
                // rolls back the insert as well.
                myTrans.Commit();
                return true;
            }
            catch (Exception ex)
            {
                try
                {
                    // Rolls back by the name given to BeginTransaction; if the rollback itself
                    // throws, the method still returns false.
                    myTrans.Rollback("InsertarSubCategoria");
                }
                catch (Exception ex3)
                {
                    if (!(myTrans.Connection is null))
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
            myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarSubCategoria");
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;
            try
            {
                sql = "";
                // Changes only the description, user and date. NUMSUBCATEGORIA and CODEMPRESA stay
                // as they were, and numcodigo only reaches the audit record.
                sql = "UPDATE SUBCATEGORIAPRODUCTO SET DESSUBCATEGORIA = UPPER(@DESSUBCATEGORIA), CODUSUARIO = " + codUsuario + ", FECGRA = GETDATE() WHERE CODSUBCATEGORIA = " + codigo;
                cmd.CommandText = sql;
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@DESSUBCATEGORIA", descripcion ?? "");
                cmd.ExecuteNonQuery();
                cmd.Parameters.Clear();
                auditoria.InsertarTabla(producto1 ?? "", numcodigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd);
                myTrans.Commit();
                return true;
            }
            catch (Exception ex)
            {
                try
                {
                    myTrans.Rollback("ModificarSubCategoria");
                }
                catch (Exception ex3)
                {
                    if (!(myTrans.Connection is null))
                    {
                        return false;
                    }

                }

                // Of the write methods, only Modificar shows the exception text to the user, after
                // the rollback.
                Interaction.MsgBox(ex.ToString());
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
            myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarSubCategoria");
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;
            try
            {
                sql = "";
                // Deletes by key alone; numcodigo and descripcion serve only the audit record.
                sql = "DELETE FROM SUBCATEGORIAPRODUCTO WHERE CODSUBCATEGORIA = " + codigo + " ";
                cmd.CommandText = sql;
                cmd.ExecuteNonQuery();
                auditoria.InsertarTabla(producto1 ?? "", numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd);
                myTrans.Commit();
                return true;
            }
            catch (Exception ex)
            {
                try
                {
                    myTrans.Rollback("EliminarSubCategoria");
                }
                catch (Exception ex3)
                {
                    if (!(myTrans.Connection is null))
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

        public DataTable DsRecorrerCodigo(long codigo_empresa)
        {
            // Only the rows are cleared, so the columns created by an earlier fill stay in the
            // table.
            dtCodigo.Rows.Clear();
            ser.Abrir(ref sqlc);
            sql = "";
            sql = "SELECT CODSUBCATEGORIA FROM SUBCATEGORIAPRODUCTO WHERE CODEMPRESA = " + codigo_empresa;
            try
            {
                cmd.Connection = sqlc;
                cmd.CommandText = sql;
                da = new SqlDataAdapter(cmd);
                // If the query fails, the exception is dropped and the emptied table is returned.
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

        public DataTable DsRecorrerDescripcion(long codigo)
        {
            dtDescripcion.Rows.Clear();
            ser.Abrir(ref sqlc);
            sql = "";
            // RTRIM strips trailing spaces, so a value stored as 'A1   ' comes back as 'A1'.
            sql = "SELECT RTRIM(NUMSUBCATEGORIA) AS NUMSUBCATEGORIA, RTRIM(DESSUBCATEGORIA) AS DESSUBCATEGORIA FROM SUBCATEGORIAPRODUCTO WHERE CODSUBCATEGORIA = " + codigo;
            try
            {
                cmd.Connection = sqlc;
                cmd.CommandText = sql;
                da = new SqlDataAdapter(cmd);
                da.Fill(dtDescripcion);
            }
            catch (Exception ex)
            {
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }

            return dtDescripcion;
        }
    }
}
