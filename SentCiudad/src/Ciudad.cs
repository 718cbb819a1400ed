/*
 * Reads and writes rows of the CIUDAD table on SQL Server and lists DEPARTAMENTO rows for a
 * selector. Each write method opens sqlc through ser and starts a named ReadCommitted transaction.
 * It then runs one statement on the shared cmd and hands that same cmd to auditoria.InsertarTabla.
 * After that it commits, or rolls back and returns false on any exception, and the connection is
 * closed in finally. Each read method clears one of three cached DataTables, fills it through a
 * SqlDataAdapter and returns that same table object. All methods share sqlc, cmd, sql and da, so
 * calls on one instance must not overlap.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using Funcion;
using VelneLin;
using BD;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace SentCiudad;

public class Ciudad
{
    private Funcion.Funcion funcion;
    private Auditoria auditoria;
    private ABD ser;
    private SqlConnection sqlc;
    private SqlCommand cmd;
    private SqlTransaction myTrans;
    private string sql;
    /// <summary>
    /// Each table is created once and returned by reference, so a caller's earlier result is
    /// cleared and refilled by the next call to the same read method.
    /// </summary>
    private DataTable dtCodigo;
    private DataTable dtDescripcion;
    private DataTable dtDepartamento;
    private SqlDataReader dr;
    SqlDataAdapter da;

    public Ciudad()
    {
        funcion = new Funcion.Funcion();
        auditoria = new Auditoria();
        ser = new ABD();
        dtCodigo = new DataTable("CODIGO");
        dtDescripcion = new DataTable("DESCRIPCION");
        dtDepartamento = new DataTable("DEPARTAMENTO");
        cmd = new SqlCommand();
        sqlc = new SqlConnection();
    }

    #region ABM Ciudad

    /// <summary>
    /// Permite insertar la Ciudad.
    /// </summary>
    /// <returns>si fue insertado o no.</returns>
    public bool Insertar(string codigo, string descripcion, string codDepartamento, long codUsuario, long codEmpresa)
    {
        // A department code of "0" means none: it becomes the marker "NULL", which the parameter
        // step below turns into DBNull so the column is stored as SQL NULL.
        if (codDepartamento == "0") { codDepartamento = "NULL"; }
        ser.Abrir(ref sqlc);
        // The transaction name is repeated in Rollback in the catch block. cmd must be bound to
        // both the connection and this transaction before it executes.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarCiudad");
        cmd.Connection = sqlc;
        cmd.Transaction = myTrans;

        try
        {
            sql = "";
            // The new code is the highest CODCIUDAD plus one (41 gives 42; an empty table gives
            // ISNULL(NULL, 0) + 1 = 1) and is written to both CODCIUDAD and NUMCIUDAD. UPDLOCK
            // with HOLDLOCK keeps the read range locked until commit, so two concurrent inserts
            // cannot compute the same number. The codigo argument never reaches the row; it only
            // goes to the audit call.
            sql = "DECLARE @CODIGO AS NUMERIC(18) "
                + "SET @CODIGO = (SELECT ISNULL(MAX(CODCIUDAD), 0) + 1 FROM CIUDAD WITH (UPDLOCK, HOLDLOCK)) "
                + "INSERT INTO CIUDAD(CODCIUDAD, NUMCIUDAD, DESCIUDAD, CODDEPARTAMENTO, CODZONA, CODUSUARIO, CODEMPRESA, FECGRA) VALUES(@CODIGO, @CODIGO, UPPER(@DESCRIPCION), @CODDEPARTAMENTO " + ", NULL" + ", " + codUsuario + ", " + codEmpresa + ", GETDATE() )";
            cmd.CommandText = sql;
            // cmd is shared by every method, so parameters left from an earlier call would
            // otherwise clash with these names.
            cmd.Parameters.Clear();
            cmd.Parameters.AddWithValue("@DESCRIPCION", descripcion ?? "");
            cmd.Parameters.AddWithValue("@CODDEPARTAMENTO", codDepartamento == "NULL" ? DBNull.Value : (object)codDepartamento);
            cmd.ExecuteNonQuery();
            // Clearing again hands cmd to the audit call with no leftover parameters.
            cmd.Parameters.Clear();

            // The audit call receives cmd while it is still bound to the open transaction, before
            // Commit. Its 1, 0, 0 flags differ from the 0, 1, 0 passed by the updates and the 0,
            // 0, 1 passed by Eliminar.
            auditoria.InsertarTabla("Ciudad", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd);

            myTrans.Commit();
            return true;
        }
        catch (Exception ex)
        {
            // If the rollback itself throws, the method still returns false on either branch.
            // Nothing is rethrown, so callers see only the boolean.
            try { myTrans.Rollback("InsertarCiudad"); }
            catch (Exception ex2) { if (myTrans.Connection != null) { return false; } }
            return false;
        }
        finally { ser.Cerrar(ref sqlc); }
    }

    /// <summary>
    /// Permite modificar la Ciudad.
    /// </summary>
    /// <returns>si fue modificado o no.</returns>
    public bool Modificar(long codigo, string numcodigo, string descripcion, string codDepartamento, long codUsuario, long codEmpresa)
    {
        if (codDepartamento == "0") { codDepartamento = "NULL"; }
        ser.Abrir(ref sqlc);
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarCiudad");
        cmd.Connection = sqlc;
        cmd.Transaction = myTrans;

        try
        {
            sql = "";
            // This also sets CODZONA to NULL, so a zone stored through the Otro methods is cleared
            // when a row is saved here. CODEMPRESA keeps its inserted value.
            sql = "UPDATE CIUDAD SET "
                + "DESCIUDAD = UPPER(@DESCRIPCION), CODDEPARTAMENTO = @CODDEPARTAMENTO, CODZONA = NULL"
                + ", CODUSUARIO = " + codUsuario + ", FECGRA = GETDATE() "
                + "WHERE CODCIUDAD = " + codigo;
            cmd.CommandText = sql;
            cmd.Parameters.Clear();
            cmd.Parameters.AddWithValue("@DESCRIPCION", descripcion ?? "");
            cmd.Parameters.AddWithValue("@CODDEPARTAMENTO", codDepartamento == "NULL" ? DBNull.Value : (object)codDepartamento);
            cmd.ExecuteNonQuery();
            cmd.Parameters.Clear();

            // The audit receives numcodigo, not the numeric codigo used in the WHERE clause.
            auditoria.InsertarTabla("Ciudad", numcodigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd);

            myTrans.Commit();
            return true;
        }
        catch (Exception ex)
        {
            try { myTrans.Rollback("ModificarCiudad"); }
            catch (Exception ex2) { if (myTrans.Connection != null) { return false; } }
            // Unlike Insertar and Eliminar, a failure here shows the full exception text in a
            // message box before returning false.
            Interaction.MsgBox(ex.ToString(), MsgBoxStyle.OkOnly, null);
            return false;
        }
        finally { ser.Cerrar(ref sqlc); }
    }

    /// <summary>
    /// Permite eliminar la Ciudad.
    /// </summary>
    /// <returns>si fue eliminado o no</returns>
    public bool Eliminar(long codigo, string numcodigo, string descripcion, long codUsuario, long codEmpresa)
    {
        ser.Abrir(ref sqlc);
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarCiudad");
        cmd.Connection = sqlc;
        cmd.Transaction = myTrans;

        try
        {
            sql = "";
            sql = "DELETE FROM CIUDAD WHERE CODCIUDAD = " + codigo + " ";
            cmd.CommandText = sql;
            cmd.ExecuteNonQuery();

            // The audit write runs inside the same transaction as the delete, so it is discarded
            // whenever Commit is not reached.
            auditoria.InsertarTabla("Ciudad", numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd);

            myTrans.Commit();
            return true;
        }
        catch (Exception ex)
        {
            try { myTrans.Rollback("EliminarCiudad"); }
            catch (Exception ex2) { if (myTrans.Connection != null) { return false; } }
            return false;
        }
        finally { ser.Cerrar(ref sqlc); }
    }

    #endregion

    #region Recorrer

    /// <summary>
    /// Recorrer la Ciudad.
    /// </summary>
    /// <returns>dt</returns>
    public DataTable DsRecorrerCodigo(long codigo_empresa)
    {
        // Rows are cleared first, so a failed query returns an empty table instead of the previous
        // result. Columns from an earlier fill remain.
        dtCodigo.Rows.Clear();
        ser.Abrir(ref sqlc);
        sql = "";
        sql = "SELECT CODCIUDAD FROM CIUDAD WHERE CODEMPRESA = " + codigo_empresa;

        try
        {
            cmd.Connection = sqlc;
            cmd.CommandText = sql;
            da = new SqlDataAdapter(cmd);
            da.Fill(dtCodigo);
        }
        catch (Exception ex) { }
        finally { ser.Cerrar(ref sqlc); }
        return dtCodigo;
    }

    /// <summary>
    /// Recorrer la Ciudad.
    /// </summary>
    /// <returns>dt</returns>
    public DataTable DsRecorrerDescripcion(long codigo)
    {
        dtDescripcion.Rows.Clear();
        ser.Abrir(ref sqlc);
        sql = "";
        // Returns only the rows whose CODCIUDAD equals codigo. DEPARTAMENTO holds the department
        // code rather than its name, and RTRIM strips trailing padding.
        sql = "SELECT C.CODDEPARTAMENTO AS DEPARTAMENTO, " +
              "RTRIM(C.NUMCIUDAD) AS NUMCIUDAD, " +
              "RTRIM(C.DESCIUDAD) AS DESCIUDAD " +
              "FROM CIUDAD C WHERE C.CODCIUDAD = " + codigo;
        try
        {
            cmd.Connection = sqlc;
            cmd.CommandText = sql;
            da = new SqlDataAdapter(cmd);
            da.Fill(dtDescripcion);
        }
        catch (Exception ex) { }
        finally { ser.Cerrar(ref sqlc); }
        return dtDescripcion;
    }

    #endregion

    #region Cargar Combo

    /// <summary>
    /// Cargar combo Departamento
    /// </summary>
    /// <returns>dtDepartamento</returns>
    public DataTable CargarCombo(long codempresa)
    {
        dtDepartamento.Rows.Clear();
        ser.Abrir(ref sqlc);
        sql = "";
        // ORDER BY uses the column alias, so rows come sorted by the trimmed name. The CODIGO and
        // DESCRIPCION aliases supply the value and text columns.
        sql = "SELECT CODDEPARTAMENTO AS CODIGO, RTRIM(DESDEPARTAMENTO) AS DESCRIPCION FROM DEPARTAMENTO " +
        "WHERE CODEMPRESA = " + codempresa + " ORDER BY DESCRIPCION";
        try
        {
            cmd.Connection = sqlc;
            cmd.CommandText = sql;
            da = new SqlDataAdapter(cmd);
            da.Fill(dtDepartamento);
        }
        catch (Exception ex) { }
        finally { ser.Cerrar(ref sqlc); }

        return dtDepartamento;
    }

    #endregion

    #region ABM Otro

    /// <summary>
    /// Permite insertar la Ciudad.
    /// </summary>
    /// <returns>si fue insertado o no.</returns>
    public bool InsertarOtro(string codigo, string descripcion, string codDepartamento, long codUsuario, long codEmpresa)
    {
        // Same flow as Insertar, except the value passed as codDepartamento is stored in CODZONA
        // and CODDEPARTAMENTO is always NULL. Between the two insert paths, at most one of the two
        // columns is filled.
        if (codDepartamento == "0") { codDepartamento = "NULL"; }
        ser.Abrir(ref sqlc);
        // This reuses the name "InsertarCiudad" from Insertar; the name only has to match this
        // method's own Rollback.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarCiudad");
        cmd.Connection = sqlc;
        cmd.Transaction = myTrans;

        try
        {
            sql = "";
            sql = "DECLARE @CODIGO AS NUMERIC(18) "
                + "SET @CODIGO = (SELECT ISNULL(MAX(CODCIUDAD), 0) + 1 FROM CIUDAD WITH (UPDLOCK, HOLDLOCK)) "
                + "INSERT INTO CIUDAD(CODCIUDAD, NUMCIUDAD, DESCIUDAD, CODDEPARTAMENTO, CODZONA, CODUSUARIO, CODEMPRESA, FECGRA) VALUES(@CODIGO, @CODIGO, UPPER(@DESCRIPCION), NULL " + ", @CODZONA" + ", " + codUsuario + ", " + codEmpresa + ", GETDATE() )";
            cmd.CommandText = sql;
            cmd.Parameters.Clear();
            cmd.Parameters.AddWithValue("@DESCRIPCION", descripcion ?? "");
            cmd.Parameters.AddWithValue("@CODZONA", codDepartamento == "NULL" ? DBNull.Value : (object)codDepartamento);
            cmd.ExecuteNonQuery();
            cmd.Parameters.Clear();

            auditoria.InsertarTabla("Ciudad", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd);

            myTrans.Commit();
            return true;
        }
        catch (Exception ex)
        {
            try { myTrans.Rollback("InsertarCiudad"); }
            catch (Exception ex2) { if (myTrans.Connection != null) { return false; } }
            return false;
        }
        finally { ser.Cerrar(ref sqlc); }
    }

    /// <summary>
    /// Permite modificar la Ciudad.
    /// </summary>
    /// <returns>si fue modificado o no.</returns>
    public bool ModificarOtro(long codigo, string numcodigo, string descripcion, string codDepartamento, long codUsuario, long codEmpresa)
    {
        if (codDepartamento == "0") { codDepartamento = "NULL"; }
        ser.Abrir(ref sqlc);
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarCiudad");
        cmd.Connection = sqlc;
        cmd.Transaction = myTrans;

        try
        {
            sql = "";
            // Only CODZONA is changed, and CODDEPARTAMENTO keeps whatever is stored. "0" still
            // becomes NULL, as in the other write methods.
            sql = "UPDATE CIUDAD SET "
                + "DESCIUDAD = UPPER(@DESCRIPCION), CODZONA = @CODZONA"
                + ", CODUSUARIO = " + codUsuario + ", FECGRA = GETDATE() "
                + "WHERE CODCIUDAD = " + codigo;
            cmd.CommandText = sql;
            cmd.Parameters.Clear();
            cmd.Parameters.AddWithValue("@DESCRIPCION", descripcion ?? "");
            cmd.Parameters.AddWithValue("@CODZONA", codDepartamento == "NULL" ? DBNull.Value : (object)codDepartamento);
            cmd.ExecuteNonQuery();
            cmd.Parameters.Clear();

            // The audit flags match Modificar's, so the audit record looks the same for both
            // update paths.
            auditoria.InsertarTabla("Ciudad", numcodigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd);

            myTrans.Commit();
            return true;
        }
        catch (Exception ex)
        {
            try { myTrans.Rollback("ModificarCiudad"); }
            catch (Exception ex2) { if (myTrans.Connection != null) { return false; } }
            // As in Modificar, the exception text is shown in a message box before returning
            // false.
            Interaction.MsgBox(ex.ToString(), MsgBoxStyle.OkOnly, null);
            return false;
        }
        finally { ser.Cerrar(ref sqlc); }
    }

    #endregion
}
