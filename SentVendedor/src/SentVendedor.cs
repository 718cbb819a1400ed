/*
 * Keeps VENDEDOR rows in step with the caller. It inserts, updates or deletes one seller inside a
 * named transaction together with an audit call, and it reads seller codes for a company or one
 * seller's joined details into DataTables. The constructor builds one connection, one command and
 * both result tables, and every call on the instance reuses them. Each method opens the connection
 * through ser.Abrir before use and closes it through ser.Cerrar in finally. Write methods show any
 * error in a message box and return false; read methods return their shared table.
 */
using Funcion;
using VelneLin;
using BD;
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace SentVendedor
{
    public class SentVendedor
    {
        Funcion.Funcion funcion;
        VelneLin.Auditoria auditoria;
        BD.ABD ser;
        /// <summary>
        /// Single connection reused by every method; Abrir and Cerrar receive it by ref around each
        /// call.
        /// </summary>
        System.Data.SqlClient.SqlConnection sqlc;
        System.Data.SqlClient.SqlCommand cmd;
        /// <summary>
        /// Transaction of the current write, kept in a field so the catch block can roll it back by
        /// the name it was started with.
        /// </summary>
        System.Data.SqlClient.SqlTransaction myTrans;
        string sql;
        /// <summary>
        /// Result tables are created once and returned by reference. Each read clears its table's
        /// rows first, so a table a caller kept from an earlier call is emptied and refilled.
        /// </summary>
        System.Data.DataTable dtCodigo;
        System.Data.DataTable dtDescripcion;
        System.Data.SqlClient.SqlDataReader dr;
        System.Data.SqlClient.SqlDataAdapter da;
        public SentVendedor()
        {
            funcion = new Funcion.Funcion();
            auditoria = new VelneLin.Auditoria();
            ser = new BD.ABD();
            dtCodigo = new System.Data.DataTable("CODIGO");
            dtDescripcion = new System.Data.DataTable("DESCRIPCION");
            cmd = new System.Data.SqlClient.SqlCommand();
            sqlc = new System.Data.SqlClient.SqlConnection();
        }
        /// <summary>
        /// Turns user text into a parameter value. null, or exactly "NULL" under a binary,
        /// case-sensitive compare, becomes DBNull so the column gets SQL NULL; any other text
        /// passes through. For example "NULL" gives DBNull, while "null" is stored as the text
        /// "null".
        /// </summary>
        private static object ValorUsuario(string usuario)
        {
            if (usuario == null || Operators.CompareString(usuario, "NULL", false) == 0)
                return DBNull.Value;
            return usuario;
        }
        /// <summary>
        /// Adds a seller with a generated CODVENDEDOR and an insert audit entry in one transaction,
        /// and returns true only after commit. porcentaje must be non-null, since it is read before
        /// the try.
        /// </summary>
        public bool Insertar(string codigo, string descripcion, string direccion, string telefono, string celular, string cedula, string porcentaje, string estado, string descuento, string Usuario, long codUsuario, long codEmpresa)
        {
            ser.Abrir(ref sqlc);

            // "0" becomes "NULL", which ValorUsuario then sends as DBNull, so "0" and null both
            // store SQL NULL.
            if (Operators.CompareString(Usuario, "0", false) == 0)
                Usuario = "NULL";

            // Commission text is normalised from "1.234,5" style to "1234.5": thousands dots are
            // dropped first, then the decimal comma becomes a dot. Swapping the two steps would
            // delete the decimal point. Text without a comma is taken as already using a dot as
            // the decimal separator and is left as it is, so "12.5" stays "12.5".
            if (porcentaje.Contains(","))
                porcentaje = porcentaje.Replace(".", "");
            porcentaje = porcentaje.Replace(",", ".");

            myTrans = sqlc.BeginTransaction(System.Data.IsolationLevel.ReadCommitted, "InsertarVendedor");
            cmd.Connection = sqlc;
            // cmd is shared, so its connection and transaction are set again on every call before
            // it is used.
            cmd.Transaction = myTrans;

            try
            {
                sql = "";
                // The new CODVENDEDOR is MAX + 1 computed inside the same statement, giving 1 on
                // an empty table. The MAX is read under UPDLOCK, HOLDLOCK, so a concurrent insert
                // waits for this transaction and reads the new MAX.
                sql = "DECLARE @CODIGO AS NUMERIC(18) " +
                    "SET @CODIGO = (SELECT ISNULL(MAX(CODVENDEDOR), 0) + 1 FROM VENDEDOR WITH (UPDLOCK, HOLDLOCK)) " +

                "INSERT INTO VENDEDOR" +
                "(CODVENDEDOR, NUMVENDEDOR, DESVENDEDOR, DIRECCION, TELEFONO, CELULAR, USUARIO, CODUSUARIO, CODEMPRESA, FECGRA, " +
                "PORCENCOMI, ESTADOVENDEDOR, TIENEDESCUENTO) " +
                "VALUES" +
                "(@CODIGO, @NUMVENDEDOR, @DESVENDEDOR, @DIRECCION, @TELEFONO, @CELULAR, " +
                " @USUARIO, " + codUsuario + ", " + codEmpresa + ", GETDATE()," +
                " @PORCENCOMI, @ESTADOVENDEDOR, @TIENEDESCUENTO )";

                // Clearing first drops parameters the shared command may still hold from an
                // earlier call. descripcion and direccion are uppercased here; a null in either
                // throws inside the try and leads to rollback.
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@NUMVENDEDOR", codigo ?? "");
                cmd.Parameters.AddWithValue("@DESVENDEDOR", descripcion.ToUpper());
                cmd.Parameters.AddWithValue("@DIRECCION", direccion.ToUpper());
                cmd.Parameters.AddWithValue("@TELEFONO", telefono ?? "");
                cmd.Parameters.AddWithValue("@CELULAR", celular ?? "");
                cmd.Parameters.AddWithValue("@USUARIO", ValorUsuario(Usuario));
                cmd.Parameters.AddWithValue("@PORCENCOMI", porcentaje);
                cmd.Parameters.AddWithValue("@ESTADOVENDEDOR", estado);
                cmd.Parameters.AddWithValue("@TIENEDESCUENTO", descuento);
                cmd.CommandText = sql;
                cmd.ExecuteNonQuery();
                // Parameters are cleared so the audit call receives cmd, still tied to this
                // transaction, without the insert's parameters. The audit gets the caller's
                // codigo, not the generated CODVENDEDOR, with flags 1,0,0, where Modificar passes
                // 0,1,0 and Eliminar 0,0,1.
                cmd.Parameters.Clear();
                auditoria.InsertarTabla("Vendedor", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd);

                // Commit comes only after both the insert and the audit call have succeeded; an
                // exception from either reaches the rollback instead.
                myTrans.Commit();
                return true;
            }
            catch (Exception e)
            {
                Object e2 = e;
                Interaction.MsgBox(e2.ToString(), MsgBoxStyle.OkOnly, null);
                // A failing rollback is caught, and false is returned whatever the state of the
                // transaction's connection.
                try
                {
                    myTrans.Rollback("InsertarVendedor");
                }
                catch (Exception ex)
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
                // Runs on every exit, including the returns inside catch.
                ser.Cerrar(ref sqlc);
            }
        }
        /// <summary>
        /// Updates the row whose CODVENDEDOR equals codigo and audits it under numcodigo. The
        /// affected-row count is not checked, so a codigo with no row still audits, commits and
        /// returns true. Unlike Insertar, the description is uppercased by UPPER in SQL, a null
        /// description becomes "", and CEDULA is written.
        /// </summary>
        public bool Modificar(long codigo, string numcodigo, string descripcion, string direccion, string telefono, string celular, string cedula, string porcentaje, string estado, string descuento, string Usuario, long codUsuario, long codEmpresa)
        {
            ser.Abrir(ref sqlc);

            if (Operators.CompareString(Usuario, "0", false) == 0)
                Usuario = "NULL";

            if (porcentaje.Contains(","))
                porcentaje = porcentaje.Replace(".", "");
            porcentaje = porcentaje.Replace(",", ".");

            myTrans = sqlc.BeginTransaction(System.Data.IsolationLevel.ReadCommitted, "ModificarVendedor");
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;

            try
            {
                sql = "";

                sql = "UPDATE VENDEDOR SET DESVENDEDOR = UPPER(@DESVENDEDOR), " +
                    "CODUSUARIO = " + codUsuario + ", DIRECCION = @DIRECCION, TELEFONO = @TELEFONO, " +
                    "CELULAR = @CELULAR, CEDULA = @CEDULA, " +
                    "PORCENCOMI = @PORCENCOMI, ESTADOVENDEDOR  = @ESTADOVENDEDOR ,  TIENEDESCUENTO = @TIENEDESCUENTO , " +
                    "USUARIO = @USUARIO, FECGRA = GETDATE() " +
                    "WHERE CODVENDEDOR = " + codigo + "";

                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@DESVENDEDOR", descripcion ?? "");
                cmd.Parameters.AddWithValue("@DIRECCION", direccion.ToUpper());
                cmd.Parameters.AddWithValue("@TELEFONO", telefono ?? "");
                cmd.Parameters.AddWithValue("@CELULAR", celular ?? "");
                cmd.Parameters.AddWithValue("@CEDULA", cedula ?? "");
                cmd.Parameters.AddWithValue("@PORCENCOMI", porcentaje);
                cmd.Parameters.AddWithValue("@ESTADOVENDEDOR", estado);
                cmd.Parameters.AddWithValue("@TIENEDESCUENTO", descuento);
                cmd.Parameters.AddWithValue("@USUARIO", ValorUsuario(Usuario));
                cmd.CommandText = sql;
                cmd.ExecuteNonQuery();
                cmd.Parameters.Clear();
                auditoria.InsertarTabla("Vendedor", numcodigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd);

                myTrans.Commit();
                return true;
            }
            catch (Exception e)
            {
                Object e2 = e;
                // Here the message box comes after the rollback. It is skipped when the rollback
                // throws while myTrans.Connection is non-null, and false is returned either way.
                try
                {
                    myTrans.Rollback("ModificarVendedor");
                }
                catch (Exception ex)
                {
                    if (myTrans.Connection != null)
                    {
                        return false;
                    }
                }
                Interaction.MsgBox(e2.ToString(), MsgBoxStyle.OkOnly, null);
                return false;
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }
        }
        /// <summary>
        /// Deletes by CODVENDEDOR and audits with the numcodigo and descripcion the caller passes,
        /// since the DELETE reads nothing back from the row. The DELETE text has no parameters.
        /// </summary>
        public bool Eliminar(long codigo, string numcodigo, string descripcion, long codUsuario, long codEmpresa)
        {
            ser.Abrir(ref sqlc);
            myTrans = sqlc.BeginTransaction(System.Data.IsolationLevel.ReadCommitted, "EliminarVendedor");
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;

            try
            {
                sql = "";
                sql = "DELETE FROM VENDEDOR WHERE CODVENDEDOR = " + codigo + " ";
                cmd.CommandText = sql;
                cmd.ExecuteNonQuery();
                auditoria.InsertarTabla("Vendedor", numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd);

                myTrans.Commit();
                return true;
            }
            catch (Exception e)
            {
                Object e2 = e;
                Interaction.MsgBox(e2.ToString(), MsgBoxStyle.OkOnly, null);
                try
                {
                    myTrans.Rollback("EliminarVendedor");
                }
                catch (Exception ex)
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
        /// <summary>
        /// Returns every CODVENDEDOR of one company, one row per seller, in the shared dtCodigo.
        /// Errors are caught with no message, so on failure the table holds only what Fill added
        /// before failing.
        /// </summary>
        public System.Data.DataTable DsRecorrerCodigo(long codigo_empresa)
        {
            dtCodigo.Rows.Clear();
            ser.Abrir(ref sqlc);
            sql = "";
            sql = "SELECT CODVENDEDOR " +
                "FROM VENDEDOR WHERE CODEMPRESA = " + codigo_empresa + "";
            try
            {
                cmd.Connection = sqlc;
                cmd.CommandText = sql;
                // A new adapter is built on each call around the shared command, and Fill appends
                // to the table whose rows were just cleared.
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
        /// <summary>
        /// Reads one seller by CODVENDEDOR with its TIPOVENDEDOR, COBRADOR, two SUCURSAL rows,
        /// USUARIO and SUPERVISORVENTA. Every join is LEFT OUTER and ISNULL fills the gaps, so a
        /// seller with no CODCOBRADOR still comes back, with CODCOBRADOR 0 and NUMCOBRADOR "".
        /// SUCURSAL is joined twice, as S for CODSUCURSALPERTENECE and SU for CODSUCURSALPRODUCTO.
        /// The USUARIO output column is U.CODUSUARIO, so it is 0 when V.USUARIO is NULL, for
        /// example after ValorUsuario sent DBNull. RTRIM strips trailing spaces from most text
        /// columns.
        /// </summary>
        public System.Data.DataTable DsRecorrerDescripcion(long codigo)
        {
            dtDescripcion.Rows.Clear();
            ser.Abrir(ref sqlc);
            sql = "";

            sql = " SELECT RTRIM(V.NUMVENDEDOR)AS NUMVENDEDOR, RTRIM(V.DESVENDEDOR)AS DESVENDEDOR,  " +
                " RTRIM(V.DIRECCION)AS DIRECCION, RTRIM(V.TELEFONO)AS TELEFONO,  " +
                " RTRIM(V.CELULAR)AS CELULAR,  " +
                " ISNULL(T.CODTIPOVENDEDOR,0) AS CODTIPOVENDEDOR,  " +
                " ISNULL(RTRIM(T.NUMTIPOVENDEDOR),'')  AS NUMTIPOVENDEDOR,  " +
                " ISNULL(RTRIM(T.DESTIPOVENDEDOR),'') AS DESTIPOVENDEDOR,  " +
                " ISNULL(S.CODSUCURSAL,0) AS CODSUCURSALPERTENECE,  " +
                " ISNULL(RTRIM(S.NUMSUCURSAL),'')  AS NUMSUCURSALPERTENECE,  " +
                " ISNULL(RTRIM(S.DESSUCURSAL),'') AS DESSUCURSALPERTENECE,  " +
                " ISNULL(SU.CODSUCURSAL,0) AS CODSUCURSALPRODUCTO,  " +
                " ISNULL(RTRIM(SU.NUMSUCURSAL),'')  AS NUMSUCURSALPRODUCTO,  " +
                " ISNULL(RTRIM(SU.DESSUCURSAL),'') AS DESSUCURSALPRODUCTO,  " +
                " ISNULL(U.CODUSUARIO,0) AS USUARIO,  " +
                " ISNULL(RTRIM(U.DESUSUARIO),'') AS DESUSUARIO,  " +
                " ISNULL(V.CODSUPERVISOR,0) AS CODSUPERVISOR,  " +
                " ISNULL(RTRIM(SV.NUMSUPERVISOR),'')  AS NUMSUPERVISOR,  " +
                " ISNULL(RTRIM(SV.DESCRIPCION),'') AS DESSUPERVISOR,   " +
                " ISNULL(V.MAXIMO,0) AS MAXIMO,  " +
                " ISNULL(V.MINIMO,0) AS MINIMO,  " +
                " ISNULL(CO.NUMCOBRADOR,'') AS NUMCOBRADOR,  " +
                " ISNULL(CO.DESCOBRADOR,'') AS DESCOBRADOR,  " +
                " ISNULL(CO.CODCOBRADOR,0) AS CODCOBRADOR  " +
                " FROM VENDEDOR V  " +
                " LEFT OUTER JOIN TIPOVENDEDOR T ON V.CODTIPOVENDEDOR = T.CODTIPOVENDEDOR  " +
                " LEFT OUTER JOIN COBRADOR CO ON V.CODCOBRADOR = CO.CODCOBRADOR  " +
                " LEFT OUTER JOIN SUCURSAL S ON V.CODSUCURSALPERTENECE = S.CODSUCURSAL  " +
                " LEFT OUTER JOIN SUCURSAL SU ON  V.CODSUCURSALPRODUCTO = SU.CODSUCURSAL  " +
                " LEFT OUTER JOIN  USUARIO U ON  V.USUARIO = U.CODUSUARIO  " +
                " LEFT OUTER JOIN SUPERVISORVENTA SV ON SV.CODSUPERVISOR = V.CODSUPERVISOR  " +
                " WHERE CODVENDEDOR = " + codigo + " ";

            try
            {
                cmd.Connection = sqlc;
                cmd.CommandText = sql;
                da = new System.Data.SqlClient.SqlDataAdapter(cmd);
                da.Fill(dtDescripcion);
            }
            catch (Exception ex)
            {

                // Unlike DsRecorrerCodigo, a failed read is shown in a message box; the table is
                // still returned.
                Interaction.MsgBox(ex.ToString(), MsgBoxStyle.OkOnly, null);
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }

            return dtDescripcion;

        }
    }
}
