/*
 * Reads and writes collector rows in the COBRADOR table and driver rows in the CHOFERES table on
 * SQL Server, pairing each write with an audit entry. Every write method opens the connection
 * through ser, starts a named ReadCommitted transaction, and runs one statement through the shared
 * cmd. It then passes that same cmd to auditoria.InsertarTabla and commits, attempting a rollback
 * and returning false on an exception, and closes the connection in finally. The two read methods
 * refill reusable DataTables and return them. All methods reassign the same connection, command
 * and transaction fields, so calls on one instance must not overlap.
 */
namespace SentCobrador {
    using System;
    using System.Data;
    using System.Data.SqlClient;

    using VelneLin;
    using BD;
    
    public class SentCobrador {
        Funcion.Funcion funcion;
        VelneLin.Auditoria auditoria;
        BD.ABD ser;
        /// <summary>
        /// The connection, command and transaction are created once and rebound on each call;
        /// myTrans holds only the transaction of the call in progress.
        /// </summary>
        SqlConnection sqlc;
        SqlCommand cmd;
        SqlTransaction myTrans;
        string sql;
        /// <summary>
        /// Both tables are returned by reference, so the next read clears and refills the same
        /// object an earlier caller may still hold.
        /// </summary>
        DataTable dtCodigo;        
        DataTable dtDescripcion;       
        SqlDataReader dr;
        SqlDataAdapter da;
        

        /// <summary>
        /// Builds the helpers and the empty named tables; no connection is opened until a method
        /// calls ser.Abrir.
        /// </summary>
        public SentCobrador()
        {
            funcion = new Funcion.Funcion();
            auditoria = new VelneLin.Auditoria();
            ser = new BD.ABD();
            dtCodigo = new DataTable("CODIGO");
            dtDescripcion = new DataTable("DESCRIPCION");
            cmd = new SqlCommand();
            sqlc= new SqlConnection(); 
        }

        /// <summary>
        /// Adds a collector under the next free CODCOBRADOR and logs it; returns true only after
        /// the commit succeeds.
        /// </summary>
        public bool Insertar(string codigo, string descripcion, string usuario, long codUsuario, long codEmpresa, string porcencomi, string nroplanilla, string nrocuenta, string estadocobrador) // PERMITE INSERTAR UN NUEVO REGISTRO
        {
            // A user of "0" means no user: it becomes the marker "NULL", which the @USUARIO
            // parameter sends as a database NULL, and DsRecorrerDescripcion reads it back as 0.
            if (usuario == "0") usuario = "NULL";
            // Turns comma-decimal text into the dot form SQL Server parses: thousand dots go
            // first, then the comma becomes the point, so "1.234,5" becomes "1234,5" and then
            // "1234.5"; the other order would give "12345".
            porcencomi = porcencomi.Replace(".", "");
            porcencomi = porcencomi.Replace(",", ".");
            nroplanilla = nroplanilla.Replace(".", "");
            nroplanilla = nroplanilla.Replace(",", ".");
            nrocuenta = nrocuenta.Replace(".", "");
            nrocuenta = nrocuenta.Replace(",", ".");

            ser.Abrir(ref sqlc);
            // The same transaction name is given to Rollback in the catch block.
            myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarCobrador");
            // cmd needs both the connection and the transaction, because SqlClient rejects a
            // command on a connection with a pending transaction unless the command is enlisted in
            // it.
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;

            try
            {
                sql = "";
                // The key is computed inside the statement: UPDLOCK with HOLDLOCK keeps the MAX
                // read locked until the transaction ends, so two concurrent inserts cannot take
                // the same number. An empty table gives ISNULL(NULL,0)+1 = 1, and a highest key of
                // 41 gives 42. Number and description are stored in upper case.
                sql = "DECLARE @CODIGO AS NUMERIC(18) " +
                    "SET @CODIGO = (SELECT ISNULL(MAX(CODCOBRADOR), 0) + 1 FROM COBRADOR WITH (UPDLOCK, HOLDLOCK)) " +
                    "INSERT INTO COBRADOR(CODCOBRADOR, NUMCOBRADOR, DESCOBRADOR, USUARIO, CODUSUARIO, CODEMPRESA, FECGRA, PORCENCOMI, NROPLANILLA, NROCUENTA, ESTADOCOBRADOR) " +
                    "VALUES(@CODIGO, UPPER(@NUMCOBRADOR), UPPER(@DESCOBRADOR), @USUARIO, " + codUsuario + ", " + codEmpresa + ", GETDATE(), @PORCENCOMI, @NROPLANILLA, @NROCUENTA, @ESTADOCOBRADOR)"; 
                cmd.CommandText = sql;
                // Clearing first drops parameters left from an earlier call, and clearing after
                // execution hands the audit call a command without them; null strings are sent as
                // empty text.
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@NUMCOBRADOR", codigo ?? "");
                cmd.Parameters.AddWithValue("@DESCOBRADOR", descripcion ?? "");
                cmd.Parameters.AddWithValue("@USUARIO", usuario == "NULL" ? (object)DBNull.Value : usuario ?? "");
                cmd.Parameters.AddWithValue("@PORCENCOMI", porcencomi);
                cmd.Parameters.AddWithValue("@NROPLANILLA", nroplanilla);
                cmd.Parameters.AddWithValue("@NROCUENTA", nrocuenta);
                cmd.Parameters.AddWithValue("@ESTADOCOBRADOR", estadocobrador ?? "");
                cmd.ExecuteNonQuery();
                cmd.Parameters.Clear();
                                
                // Flags 1,0,0 mark an insert (the modify methods pass 0,1,0 and Eliminar 0,0,1);
                // it receives cmd still bound to the open transaction, and the commit runs only if
                // it returns without throwing.
                auditoria.InsertarTabla("Cobrador", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd);
                myTrans.Commit();
                return true;
            }
            catch (Exception ex)
            {
                // Whether the rollback succeeds or throws, this method returns false and shows
                // nothing, so callers only ever see true or false.
                try
                {
                    myTrans.Rollback("InsertarCobrador");
                }
                catch (System.Exception ex2)
                {
                    if (myTrans.Connection != null)
                    {
                        return false;
                    }
                } return false;
            }
            finally
            {
                // Runs after both the true and the false returns, so the connection opened before
                // the try is handed back to ser.Cerrar.
                ser.Cerrar(ref sqlc);
            }
        }

        /// <summary>
        /// Rewrites an existing collector located by CODCOBRADOR; numcodigo is used only for the
        /// audit entry, and unlike Insertar the connection is opened before the text conversions.
        /// </summary>
        public bool Modificar(long codigo, string numcodigo, string descripcion, string usuario, long codUsuario, long codEmpresa, string porcencomi, string nroplanilla, string nrocuenta, string estadocobrador)
        { // PERMITE MODIFICAR UN REGISTRO EXISTENTE
            ser.Abrir(ref sqlc);
            if (usuario == "0") usuario = "NULL";
            porcencomi = porcencomi.Replace(".", "");
            porcencomi = porcencomi.Replace(",", ".");
            nroplanilla = nroplanilla.Replace(".", "");
            nroplanilla = nroplanilla.Replace(",", ".");
            nrocuenta = nrocuenta.Replace(".", "");
            nrocuenta = nrocuenta.Replace(",", ".");

            myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarCobrador");
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;

            try
            {
                // The update leaves NUMCOBRADOR and CODEMPRESA as they are and stamps FECGRA with
                // server time; an unknown code updates nothing, yet the method still commits and
                // returns true.
                sql = "";
                // SE ACTUALIZA LA INFORMACION DEL COBRADOR SEGUN EL CODIGO
                sql = "UPDATE COBRADOR " +
                        "SET DESCOBRADOR = UPPER(@DESCOBRADOR), CODUSUARIO = " + codUsuario + ", PORCENCOMI = @PORCENCOMI, NROPLANILLA = @NROPLANILLA, NROCUENTA  = @NROCUENTA,  ESTADOCOBRADOR = @ESTADOCOBRADOR , USUARIO = @USUARIO, FECGRA = GETDATE() " +
                        "WHERE CODCOBRADOR = " + codigo + "";
                cmd.CommandText = sql;
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@DESCOBRADOR", descripcion ?? "");
                cmd.Parameters.AddWithValue("@PORCENCOMI", porcencomi);
                cmd.Parameters.AddWithValue("@NROPLANILLA", nroplanilla);
                cmd.Parameters.AddWithValue("@NROCUENTA", nrocuenta);
                cmd.Parameters.AddWithValue("@ESTADOCOBRADOR", estadocobrador ?? "");
                cmd.Parameters.AddWithValue("@USUARIO", usuario == "NULL" ? (object)DBNull.Value : usuario ?? "");
                cmd.ExecuteNonQuery();
                cmd.Parameters.Clear();

                auditoria.InsertarTabla("Cobrador", numcodigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd);
                myTrans.Commit();
                return true;
            }
            catch (Exception ex)
            {
                // A successful rollback leaves the transaction's Connection null, so the message
                // box with the exception text appears; if the rollback throws while Connection is
                // still set, false is returned with no message.
                try
                {
                    myTrans.Rollback("ModificarCobrador");
                }
                catch (System.Exception ex2)
                {
                    if (myTrans.Connection != null)
                    {
                        return false;
                    }
                }
                Microsoft.VisualBasic.Interaction.MsgBox(ex.ToString());
                return false;
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }
        }

        /// <summary>
        /// Deletes a collector by CODCOBRADOR; the audit entry uses the number and description the
        /// caller passes, not values read from the row.
        /// </summary>
        public bool Eliminar(long codigo, string numcodigo, string descripcion, long codUsuario, long codEmpresa)
        { // PERMITE ELIMINAR UN REGISTRO EXISTENTE
            ser.Abrir(ref sqlc);
            myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarCobrador");
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;

            try
            {
                sql = "";
                // A code with no row deletes nothing, and the method still writes the audit entry
                // and commits.
                sql = "DELETE FROM COBRADOR WHERE CODCOBRADOR = " + codigo + " ";
                cmd.CommandText = sql;
                cmd.ExecuteNonQuery();

                auditoria.InsertarTabla("Cobrador", numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd);
                myTrans.Commit();
                return true;
            }
            catch (Exception ex)
            {
                // Every failure path here, including a failed rollback, returns false without a
                // message.
                try
                {
                    myTrans.Rollback("EliminarCobrador");
                }
                catch (System.Exception ex2)
                {
                    if (myTrans.Connection != null)
                    {
                        return false;
                    }
                } return false;
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }
        }



        /// <summary>
        /// Lists each CODCOBRADOR of one company; clearing first keeps rows from piling up across
        /// calls.
        /// </summary>
        public DataTable DsRecorrerCodigo(long codigo_empresa) // RETORNA EL CODIGO MANEJADO EN LA APLICACION
        {
            dtCodigo.Rows.Clear();
            ser.Abrir(ref sqlc);
            sql = "";
            sql = "SELECT CODCOBRADOR FROM COBRADOR WHERE CODEMPRESA = " + codigo_empresa + ""; 

            // Exceptions from the fill are caught and not rethrown, so an empty table can mean
            // either no collectors or a failed read.
            try
            {
                cmd.Connection = sqlc;
                cmd.CommandText = sql;
                // The adapter runs cmd on the connection ser.Abrir already opened and, since it
                // found it open, leaves it open for ser.Cerrar.
                da = new SqlDataAdapter(cmd);
                da.Fill(dtCodigo);                                           
            }
            catch (System.Exception ex)
            {
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }
            return dtCodigo;
        }

        /// <summary>
        /// Returns the row for one collector code, with the linked user resolved.
        /// </summary>
        public DataTable DsRecorrerDescripcion(long codigo)
        {
            dtDescripcion.Rows.Clear();
            ser.Abrir(ref sqlc);
            sql = ""; 
            // The LEFT OUTER JOIN keeps the collector when USUARIO is NULL or matches no user;
            // ISNULL then yields USUARIO 0 and DESUSUARIO '', the same 0 the write methods store
            // as NULL. RTRIM removes trailing spaces.
            sql = "SELECT RTRIM(C.NUMCOBRADOR)AS NUMCOBRADOR, RTRIM(C.DESCOBRADOR)AS DESCOBRADOR, ISNULL(U.CODUSUARIO,0) AS USUARIO, ISNULL((RTRIM(U.DESUSUARIO)), '') AS DESUSUARIO FROM COBRADOR C LEFT OUTER JOIN  USUARIO U ON  C.USUARIO = U.CODUSUARIO " +
                  "WHERE CODCOBRADOR = " + codigo + "";

            // As in DsRecorrerCodigo, errors are caught and the shared table is returned anyway,
            // with no rows for an unknown code.
            try
            {
                cmd.Connection = sqlc;
                cmd.CommandText = sql;
                da = new SqlDataAdapter(cmd);
                da.Fill(dtDescripcion);
            }
            catch (System.Exception ex)
            {
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }
            return dtDescripcion;
        }

        /// <summary>
        /// Adds a driver to CHOFERES following Insertar's steps, with the transaction and the audit
        /// entry both named Repartidor.
        /// </summary>
        public bool InsertarChofer(string codigo, string descripcion, string usuario, long codUsuario, long codEmpresa, string porcencomi, string nroplanilla, string nrocuenta, string estadocobrador) // PERMITE INSERTAR UN NUEVO REGISTRO
        {
            if (usuario == "0") usuario = "NULL";
            porcencomi = porcencomi.Replace(".", "");
            porcencomi = porcencomi.Replace(",", ".");
            nroplanilla = nroplanilla.Replace(".", "");
            nroplanilla = nroplanilla.Replace(",", ".");
            nrocuenta = nrocuenta.Replace(".", "");
            nrocuenta = nrocuenta.Replace(",", ".");

            ser.Abrir(ref sqlc);
            myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarRepartidor");
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;

            try
            {
                sql = "";
                // CODCHOFER gets the same locked MAX+1 treatment, so the first driver receives 1.
                sql = "DECLARE @CODIGO AS NUMERIC(18) " +
                    "SET @CODIGO = (SELECT ISNULL(MAX(CODCHOFER), 0) + 1 FROM CHOFERES WITH (UPDLOCK, HOLDLOCK)) " +
                    "INSERT INTO CHOFERES(CODCHOFER, NUMCHOFER, DESCHOFER, CODUSUARIO, CODEMPRESA, FECGRA) " +
                    "VALUES(@CODIGO, UPPER(@NUMCHOFER), UPPER(@DESCHOFER), " + codUsuario + ", " + codEmpresa + ", GETDATE())";
                cmd.CommandText = sql;
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@NUMCHOFER", codigo ?? "");
                cmd.Parameters.AddWithValue("@DESCHOFER", descripcion ?? "");
                cmd.ExecuteNonQuery();
                cmd.Parameters.Clear();

                auditoria.InsertarTabla("Repartidor", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd);
                myTrans.Commit();
                return true;
            }
            catch (Exception ex)
            {
                try
                {
                    myTrans.Rollback("InsertarRepartidor");
                }
                catch (System.Exception ex2)
                {
                    if (myTrans.Connection != null)
                    {
                        return false;
                    }
                }
                // Reached after a rollback that succeeded, or one that failed once Connection was
                // already null; the exception text is shown before returning false.
                Microsoft.VisualBasic.Interaction.MsgBox(ex.ToString());
                return false;
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }
        }

        /// <summary>
        /// Renames a driver by CODCHOFER, logging a modify entry under Repartidor with numcodigo as
        /// its number.
        /// </summary>
        public bool ModificarChofer(long codigo, string numcodigo, string descripcion, string usuario, long codUsuario, long codEmpresa, string porcencomi, string nroplanilla, string nrocuenta, string estadocobrador)
        { // PERMITE MODIFICAR UN REGISTRO EXISTENTE
            ser.Abrir(ref sqlc);
            if (usuario == "0") usuario = "NULL";
            porcencomi = porcencomi.Replace(".", "");
            porcencomi = porcencomi.Replace(",", ".");
            nroplanilla = nroplanilla.Replace(".", "");
            nroplanilla = nroplanilla.Replace(",", ".");
            nrocuenta = nrocuenta.Replace(".", "");
            nrocuenta = nrocuenta.Replace(",", ".");

            myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarRepartidor");
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;

            try
            {
                // Only DESCHOFER, CODUSUARIO and FECGRA change; an unknown code updates nothing
                // and still commits.
                sql = "";
                // SE ACTUALIZA LA INFORMACION DEL CHOFER SEGUN EL CODIGO
                sql = "UPDATE CHOFERES " +
                        "SET DESCHOFER = UPPER(@DESCHOFER), CODUSUARIO = " + codUsuario + ", FECGRA = GETDATE() " +
                        "WHERE CODCHOFER = " + codigo + "";
                cmd.CommandText = sql;
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@DESCHOFER", descripcion ?? "");
                cmd.ExecuteNonQuery();
                cmd.Parameters.Clear();

                auditoria.InsertarTabla("Repartidor", numcodigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd);
                myTrans.Commit();
                return true;
            }
            catch (Exception ex)
            {
                try
                {
                    myTrans.Rollback("ModificarRepartidor");
                }
                catch (System.Exception ex2)
                {
                    if (myTrans.Connection != null)
                    {
                        return false;
                    }
                }
                Microsoft.VisualBasic.Interaction.MsgBox(ex.ToString());
                return false;
            }
            finally
            {
                // Closes the connection after every return, success or failure.
                ser.Cerrar(ref sqlc);
            }
        }
    }
}
