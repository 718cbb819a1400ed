/*
 * Inserts, updates, deletes and reads rows of the SISTEMAS table over connections opened by
 * ABD.Abrir and handed back to ABD.Cerrar. Each write method opens a connection, starts a
 * ReadCommitted transaction and runs one statement. It then commits and returns true, or rolls
 * back and returns false. The two read methods fill a new DataSet through an adapter without a
 * transaction. The connection, transaction, SQL text, adapter and DataSet are instance fields that
 * each call reassigns, so they reflect only the latest call.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using BD;
using Funcion;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace GarvoVex
{
    public class Sistemas
    {
        private string sql;
        private ABD ser;
        private Funcion.Funcion sentFuncion;
        private SqlCommand cmd;
        private DataSet ds;
        private SqlDataReader dr;
        private SqlDataAdapter da;
        private SqlConnection cnn;
        private SqlTransaction myTrans = default;
        /// <summary>
        /// Holds the key computed by the most recent Insertar call.
        /// </summary>
        private long CodSistemas;

        /// <summary>
        /// ABD supplies and closes connections, and Funcion provides the Maximo lookup used to
        /// build new keys.
        /// </summary>
        public Sistemas()
        {
            ser = new ABD();
            sentFuncion = new Funcion.Funcion();
        }

        public bool Insertar(
            string NUMSISTEMAS,
            string DESSISTEMAS,
            long CodUSU,
            long CodEmpresa,
            string fechaActualizacion,
            string HoraActualizacion,
            string nroVersion)
        {
            cnn = new SqlConnection();
            cnn = ser.Abrir();
            bool Insertar = default;
            SqlCommand cmd = cnn.CreateCommand();
            // BeginTransaction requires the connection returned by Abrir to be open already. The
            // command is bound to this transaction so its statement commits or rolls back with it.
            myTrans = cnn.BeginTransaction(System.Data.IsolationLevel.ReadCommitted, "InsertarSistemas");
            cmd.Connection = cnn;
            cmd.Transaction = myTrans;

            // The new key is one above the largest CODSISTEMAS that Maximo reports, so 41 gives
            // 42. Checked arithmetic throws OverflowException at long.MaxValue. Because this runs
            // before the try, any exception here reaches the caller instead of becoming a false
            // result.
            CodSistemas = checked(sentFuncion.Maximo("CODSISTEMAS", "SISTEMAS") + 1L);

            try
            {
                sql = "";
                // The numeric codes are written into the SQL text, the string values are passed as
                // parameters, and FECGRA takes the server clock from GETDATE().
                sql = "INSERT INTO SISTEMAS(CODSISTEMAS, CODUSUARIO, CODEMPRESA, NUMSISTEMAS, DESSISTEMAS, " + Constants.vbCrLf + "FECGRA, VERSION)" + Constants.vbCrLf + "VALUES ( " + CodSistemas + ", " + CodUSU + ",  " + CodEmpresa + ", @NUMSISTEMAS, @DESSISTEMAS, GETDATE() ," + Constants.vbCrLf + "@VERSION)";

                cmd.CommandText = sql;
                // A null argument is stored as an empty string, because SqlClient treats a
                // parameter whose value is null as not supplied and the command would fail.
                cmd.Parameters.AddWithValue("@NUMSISTEMAS", NUMSISTEMAS ?? "");
                cmd.Parameters.AddWithValue("@DESSISTEMAS", DESSISTEMAS ?? "");
                cmd.Parameters.AddWithValue("@VERSION", nroVersion ?? "");
                cmd.ExecuteNonQuery();
                myTrans.Commit();

                return true;
            }
            catch (Exception ex)
            {
                // Every failure inside the try ends up here. The result is false whether the
                // rollback succeeds or throws a SqlException, since Insertar still holds its
                // default value, false.
                try
                {
                    myTrans.Rollback("InsertarSISTEMAS");
                }
                catch (SqlException e)
                {
                    if (myTrans.Connection == null)
                    {
                        return false;
                    }
                    else
                    {
                        return false;
                    }
                }

                return Insertar;
            }
            finally
            {
                // Runs on both the commit path and the failure path, so each call hands its
                // connection to Cerrar once.
                ser.Cerrar(ref cnn);
            }
        }

        public bool Eliminar(long codSistemas)
        {
            cnn = new SqlConnection();
            cnn = ser.Abrir();
            bool Eliminar = default;
            SqlCommand cmd = cnn.CreateCommand();
            myTrans = cnn.BeginTransaction(System.Data.IsolationLevel.ReadCommitted, "EliminarSistemas");
            cmd.Connection = cnn;
            cmd.Transaction = myTrans;
            try
            {
                sql = "";
                // Deleting a code that has no row still commits and returns true, because the
                // affected-row count is not checked.
                sql = "DELETE FROM Sistemas WHERE codsistemas = " + codSistemas + "";

                cmd.CommandText = sql;
                cmd.ExecuteNonQuery();
                myTrans.Commit();

                return true;
            }
            catch (Exception ex)
            {
                try
                {
                    myTrans.Rollback("EliminarSistemas");
                }
                catch (SqlException e)
                {
                    if (myTrans.Connection == null)
                    {
                        return false;
                    }
                    else
                    {
                        return false;
                    }
                }

                return Eliminar;
            }
            finally
            {
                ser.Cerrar(ref cnn);
            }
        }

        public bool Modificar(string NUMSISTEMAS, string DESSISTEMAS, long CodUSU, long Codigo_De_Empresa, string fechaActualizacion, string HoraActualizacion, string nroVersion)
        {
            cnn = new SqlConnection();
            cnn = ser.Abrir();
            bool Modificar = default;
            SqlCommand cmd = cnn.CreateCommand();
            myTrans = cnn.BeginTransaction(System.Data.IsolationLevel.ReadCommitted, "ModificarSistemas");
            cmd.Connection = cnn;
            cmd.Transaction = myTrans;
            try
            {
                sql = "";
                // The row is located by NUMSISTEMAS and company rather than by CODSISTEMAS, and
                // CODUSUARIO is replaced with the caller's code. Zero matching rows, or several,
                // still commit and return true.
                sql = "UPDATE SISTEMAS SET DESSISTEMAS = @DESSISTEMAS, CODUSUARIO = " + CodUSU + ", " + Constants.vbCrLf + "FECGRA = GETDATE (), " + Constants.vbCrLf + "VERSION = @VERSION" + Constants.vbCrLf + "WHERE NUMSISTEMAS = @NUMSISTEMAS AND CODEMPRESA = " + Codigo_De_Empresa + " ";

                cmd.CommandText = sql;
                cmd.Parameters.AddWithValue("@DESSISTEMAS", DESSISTEMAS ?? "");
                cmd.Parameters.AddWithValue("@VERSION", nroVersion ?? "");
                cmd.Parameters.AddWithValue("@NUMSISTEMAS", NUMSISTEMAS ?? "");
                cmd.ExecuteNonQuery();
                myTrans.Commit();

                return true;
            }
            catch (Exception ex)
            {
                try
                {
                    myTrans.Rollback("ModificarSistemas");
                }
                catch (SqlException e)
                {
                    if (myTrans.Connection == null)
                    {
                        return false;
                    }
                    else
                    {
                        return false;
                    }
                }

                return Modificar;
            }
            finally
            {
                ser.Cerrar(ref cnn);
            }
        }

        public DataSet DsRecorrerCodigo(long Codigo_De_Empresa)
        {
            cnn = new SqlConnection();
            cnn = ser.Abrir();
            da = new SqlDataAdapter();
            sql = "";
            // Returns a single column, CODSISTEMAS, ordered by NUMSISTEMAS, giving codes in number
            // order that DsRecorrerDescripcion accepts.
            sql = "SELECT CODSISTEMAS FROM SISTEMAS WHERE CODEMPRESA = " + Codigo_De_Empresa + " ORDER BY NUMSISTEMAS";
            da = new SqlDataAdapter(sql, cnn);
            ds = new DataSet();
            da.Fill(ds);

            ser.Cerrar(ref cnn);
            return ds;
        }

        public DataSet DsRecorrerDescripcion(long Codigo_De_Sistemas, long CODEMPRESA)
        {
            cnn = new SqlConnection();
            cnn = ser.Abrir();
            da = new SqlDataAdapter();
            sql = "";
            // RTRIM strips trailing padding and ISNULL turns a missing VERSION into an empty
            // string, so NROVERSION is never null. Only the code filters the rows, and an unknown
            // code yields a table with no rows.
            sql = "SELECT RTRIM(S.NUMSISTEMAS) AS NUMSISTEMAS, RTRIM(S.DESSISTEMAS) AS DESSISTEMAS, " + Constants.vbCrLf + " RTRIM(ISNULL(S.VERSION, '')) AS NROVERSION" + Constants.vbCrLf + " FROM SISTEMAS S WHERE  S.CODSISTEMAS = " + Codigo_De_Sistemas + " ";
            da = new SqlDataAdapter(sql, cnn);
            ds = new DataSet();
            da.Fill(ds);
            ser.Cerrar(ref cnn);
            return ds;
        }
    }
}
