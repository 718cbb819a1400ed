/*
 * Keeps the LINEA table in step through insert, update and delete methods, and reads codes and
 * descriptions back into DataTables. Each write runs in its own named ReadCommitted transaction on
 * the shared connection, passes the transaction-bound command to the audit call, then commits, or
 * rolls back and returns false on any exception. Every method reuses the same connection, command
 * and transaction fields. The two tables returned are the same objects on each call and are
 * cleared by the next call.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using Microsoft.VisualBasic;

namespace SentLinea {

	public class sentLinea {

		Funcion.Funcion funcion;
		VelneLin.Auditoria auditoria;
		BD.ABD ser;
		SqlConnection sqlc;
		SqlCommand cmd;
		SqlTransaction myTrans;
		string sql;
		DataTable dtCodigo;
		DataTable dtDescripcion;
		SqlDataReader dr;
		SqlDataAdapter da;

		public sentLinea() {

			funcion = new Funcion.Funcion();
			auditoria = new VelneLin.Auditoria();
			ser = new BD.ABD();
			dtCodigo = new DataTable("CODIGO");
			dtDescripcion = new DataTable("DESCRIPCION");
			cmd = new SqlCommand();
			sqlc = new SqlConnection();
		}

		/// <summary>
		/// The new CODLINEA is the current maximum plus one, worked out inside the INSERT batch:
		/// with codes 1, 2 and 5 it becomes 6, and on an empty table ISNULL gives 0 + 1 = 1.
		/// </summary>
		public bool Insertar(string codigo, string descripcion, string producto2, long codUsuario, long codEmpresa) {

			ser.Abrir(ref sqlc);
			myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarLinea");
			cmd.Connection = sqlc;
			cmd.Transaction = myTrans;

			try {
				sql = "";
				// UPDLOCK with HOLDLOCK keeps the range locked until commit, so two concurrent
				// inserts cannot read the same maximum.
				sql = "DECLARE @CODIGO AS NUMERIC(18) " +
					"SET @CODIGO = (SELECT ISNULL(MAX(CODLINEA), 0) + 1 FROM LINEA WITH (UPDLOCK, HOLDLOCK)) " +
					"INSERT INTO LINEA(CODLINEA, NUMLINEA, DESLINEA, CODUSUARIO, CODEMPRESA, FECGRA) " +
					"VALUES(@CODIGO, UPPER(@NUMLINEA), UPPER(@DESLINEA), " + Convert.ToString(codUsuario) + ", " +
					Convert.ToString(codEmpresa) + ", GETDATE())";

				cmd.CommandText = sql;
				cmd.Parameters.Clear();
				cmd.Parameters.AddWithValue("@NUMLINEA", codigo ?? "");
				cmd.Parameters.AddWithValue("@DESLINEA", descripcion ?? "");
				cmd.ExecuteNonQuery();
				// Parameters are cleared before the command is handed to the audit call.
				cmd.Parameters.Clear();

				// The three byte flags are 1,0,0 here, 0,1,0 in Modificar and 0,0,1 in Eliminar.
				// The audit call comes before Commit, so an exception from it rolls back the
				// insert too.
				auditoria.InsertarTabla(producto2 + "", codigo, descripcion, (Byte)1, (Byte)0, (Byte)0, codUsuario, codEmpresa, cmd);							
				myTrans.Commit();
				return true;
			}
			catch(Exception ex) {
				// The method returns false whether or not the rollback succeeds.
				try { myTrans.Rollback("InsertarLinea"); }
				catch(Exception ex2) { if(myTrans.Connection != null) return false; }
				return false;
			}
			finally { ser.Cerrar(ref sqlc); }
		}
		/// <summary>
		/// Only the description, user and timestamp change; numcodigo goes solely to the audit
		/// record.
		/// </summary>
		public bool Modificar(long codigo, string numcodigo, string descripcion, string producto2, long codUsuario, long codempresa) {

			ser.Abrir(ref sqlc);
			myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarLinea");
			cmd.Connection = sqlc;
			cmd.Transaction = myTrans;

			try {
				sql = "";
				sql = "UPDATE LINEA SET DESLINEA = UPPER(@DESLINEA), CODUSUARIO = " + Convert.ToString(codUsuario) + ", FECGRA = GETDATE() " +
					"WHERE CODLINEA = " + Convert.ToString(codigo) + "";

				cmd.CommandText = sql;
				cmd.Parameters.Clear();
				cmd.Parameters.AddWithValue("@DESLINEA", descripcion ?? "");
				cmd.ExecuteNonQuery();
				cmd.Parameters.Clear();
				auditoria.InsertarTabla(producto2 + "", numcodigo, descripcion, (Byte)0, (Byte)1, (Byte)0, codUsuario, codempresa, cmd);		
				myTrans.Commit();
				return true;
			}
			catch(Exception ex) {
				try { myTrans.Rollback("ModificarLinea"); }
				catch(Exception ex2) { if(myTrans.Connection != null) return false; }
				// Unlike the other writes, a failure here also shows the exception text in a
				// message box.
				Interaction.MsgBox(ex.ToString(), MsgBoxStyle.OkOnly, null);
				return false;
			}
			finally { ser.Cerrar(ref sqlc); }
		}
		public bool Eliminar(long codigo, string numcodigo, string descripcion, string producto2, long codUsuario, long codEmpresa) {

			ser.Abrir(ref sqlc);
			myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarLinea");
			cmd.Connection = sqlc;
			cmd.Transaction = myTrans;

			try {
				sql = "";
				sql = "DELETE FROM LINEA " +
					"WHERE CODLINEA = " + Convert.ToString(codigo) + " ";

				cmd.CommandText = sql;
				cmd.ExecuteNonQuery();
				auditoria.InsertarTabla(producto2 + "", numcodigo, descripcion, (Byte)0, (Byte)0, (Byte)1, codUsuario, codEmpresa, cmd);
				myTrans.Commit();
				return true;
			}
			catch(Exception ex) {
				try { myTrans.Rollback("EliminarLinea"); }
				catch(Exception ex2) { if(myTrans.Connection != null) return false; }
				return false;
			}
			finally { ser.Cerrar(ref sqlc); }
		}
		public DataTable DsRecorrerCodigo(long codigo_empresa) {

			// Clearing first means the table holds only this company's codes; on an error it comes
			// back empty or partly filled.
			dtCodigo.Rows.Clear();
			ser.Abrir(ref sqlc);
			sql = "";
			sql = "SELECT CODLINEA FROM LINEA " + "WHERE CODEMPRESA = " + Convert.ToString(codigo_empresa) + "";

			try {
				cmd.Connection = sqlc;
				cmd.CommandText = sql;
				da = new SqlDataAdapter(cmd);
				da.Fill(dtCodigo);
			}
			catch(Exception ex) { }
			finally { ser.Cerrar(ref sqlc); }
			return dtCodigo;
		}
		public DataTable DsRecorrerDescripcion(long codigo) {

			dtDescripcion.Rows.Clear();
			ser.Abrir(ref sqlc);
			sql = "";
			// RTRIM strips padding from fixed-width values, and the aliases keep the original
			// column names.
			sql = "SELECT RTRIM(NUMLINEA)AS NUMLINEA, RTRIM(DESLINEA)AS DESLINEA FROM LINEA " +
				"WHERE CODLINEA = " + Convert.ToString(codigo) + "";
			try {
				cmd.Connection = sqlc;
				cmd.CommandText = sql;
				da = new SqlDataAdapter(cmd);
				da.Fill(dtDescripcion);
			}
			catch(Exception ex) { }
			finally { ser.Cerrar(ref sqlc); }
			return dtDescripcion;
		}

	}
}
