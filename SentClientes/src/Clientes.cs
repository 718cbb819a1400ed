/*
 * Writes client records to the CLIENTES table in SQL Server. Insertar and the long Modificar
 * overload turn blank or zero optional codes into the marker "NULL". They then open a connection
 * through the BD helper, start a named ReadCommitted transaction, bind values through
 * AgregarValores and ValorSql, run one batch, record an audit entry and commit. The two-argument
 * Modificar only rewrites OBSERVACION and writes no audit entry. Every public method shares this
 * instance's connection, command, transaction and sql fields, so calls on one instance must not
 * overlap.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Data;
using System.Data.SqlClient;

namespace SentClientes
{
	public class Clientes
	{
		private Funcion.Funcion funcion;

		private VelneLin.Auditoria auditoria;

		private BD.ABD ser;

		/// <summary>
		/// Connection passed by reference to ser.Abrir and ser.Cerrar on every call; it is created
		/// once in the constructor.
		/// </summary>
		private SqlConnection sqlc;

		/// <summary>
		/// Single command reused by every method. Parameters accumulate on it until cleared, which
		/// is why each method clears them in its finally block.
		/// </summary>
		private SqlCommand cmd;

		/// <summary>
		/// Transaction of the current call, replaced each time a method begins one.
		/// </summary>
		private SqlTransaction myTrans;

		private string sql;

		private DataTable dtCodigo;

		private DataTable dtDescripcion;

		private DataTable dtZona;

		private SqlDataReader dr;

		private SqlDataAdapter da;

		public Clientes()
		{
			funcion = new Funcion.Funcion();
			auditoria = new VelneLin.Auditoria();
			ser = new BD.ABD();
			dtCodigo = new DataTable("CODIGO");
			dtDescripcion = new DataTable("DESCRIPCION");
			dtZona = new DataTable("ZONA");
			// The command and connection are built once here and reused by every later call.
			cmd = new SqlCommand();
			sqlc = new SqlConnection();
		}

		public bool Insertar(string numcliente, string nombre, string apellido, string codtipocliente, string fechaIngreso, string fechaNac, string dni, string ruc, string exento, string direccion, string direnvio, long codzona, string telefono, string celular, string fax, string mail, string web, string codcobrador, string codvendedor, string codcomision, string limitecredito, string diasvencimiento, string porcentaje, string codcuenta, string condicionvta, string obs, string codSucursal, string tipolista, string estado, string descuento, string codciudad, string barrio, long codUsuario, long codEmpresa)
		{
			// Optional codes that read as zero become the marker "NULL", which ValorSql later
			// turns into DBNull. Val parses only a leading number, so "", "0" and "abc" all give 0
			// and become NULL, while "12" stays "12".
			if (Conversion.Val(codcuenta) == 0.0)
			{
				codcuenta = "NULL";
			}
			if (Conversion.Val(codtipocliente) == 0.0)
			{
				codtipocliente = "NULL";
			}
			if (Conversion.Val(codcobrador) == 0.0)
			{
				codcobrador = "NULL";
			}
			if (Conversion.Val(codvendedor) == 0.0)
			{
				codvendedor = "NULL";
			}
			// The commission code becomes NULL only when it is empty, so "0" is kept and sent as a
			// value.
			if (Operators.CompareString(codcomision, "", TextCompare: false) == 0)
			{
				codcomision = "NULL";
			}
			if (Conversion.Val(tipolista) == 0.0)
			{
				tipolista = "NULL";
			}
			if (Conversion.Val(codSucursal) == 0.0)
			{
				codSucursal = "NULL";
			}
			if (Conversion.Val(codciudad) == 0.0)
			{
				codciudad = "NULL";
			}
			// A value of -1 is stored as 1, and any other number passes through. This conversion
			// runs before the try, so text that cannot become a double throws to the caller with
			// no transaction open.
			if (Conversions.ToDouble(exento) == -1.0)
			{
				exento = Conversions.ToString(1);
			}
			// Opening the connection and beginning the transaction sit outside the try. A failure
			// here reaches the caller without the rollback or the finally cleanup.
			ser.Abrir(ref sqlc);
			myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarCliente");
			cmd.Connection = sqlc;
			cmd.Transaction = myTrans;
			try
			{
				sql = "";
				// UPDLOCK and HOLDLOCK keep the rows read by MAX locked until the transaction
				// ends, so two concurrent inserts cannot compute the same code. With a current
				// maximum of 41 the new code is 42, and an empty table gives ISNULL(NULL, 0) + 1 =
				// 1. codzona, codUsuario and codEmpresa are longs written straight into the text.
				// The birth date starts as NULL, and CODCHOFER and CODRUTA are fixed at 1.
				sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODCLIENTE), 0) + 1 FROM CLIENTES WITH (UPDLOCK, HOLDLOCK)) INSERT INTO CLIENTES(CODCLIENTE, NUMCLIENTE, NOMBRE, APELLIDO, CODTIPOCLIENTE, FECHAINGRESO, FECHANACIMIENTO, NUMCEDULA, RUC, CLIENTEEXENTO, DIRECCION, DIRENVIO, CODZONA, TELEFONO, CELULAR, FAX, EMAIL, WEB, CODCOBRADOR, CODVENDEDOR, CODIGOCOMISION, LIMCREDITO, DIASVENCIMIENTO, PORCENTAJE, CODPLANCUENTA, CONDICIONVENTA, OBSERVACION, CODSUCURSAL, CODUSUARIO, CODEMPRESA, FECGRA, CODLISTA, ESTADOCLIENTE, CODCIUDAD,BARRIO, CODCHOFER, CODRUTA) VALUES(@CODIGO, UPPER(@NUMCLIENTE), UPPER(@NOMBRE), UPPER(@APELLIDO), @CODTIPOCLIENTE, @FECHAINGRESO, NULL, @NUMCEDULA, @RUC, @CLIENTEEXENTO, UPPER(@DIRECCION), UPPER(@DIRENVIO), " + codzona + ", @TELEFONO, @CELULAR, @FAX, @EMAIL, UPPER(@WEB), @CODCOBRADOR, @CODVENDEDOR, @CODIGOCOMISION, @LIMCREDITO, @DIASVENCIMIENTO, @PORCENTAJE, @CODPLANCUENTA, @CONDICIONVENTA, @OBSERVACION, @CODSUCURSAL, " + codUsuario + ", " + codEmpresa + ", GETDATE(), @CODLISTA, @ESTADOCLIENTE, @CODCIUDAD, @BARRIO,1,1) \r\n";
				// These thirteen parameters are shared with Modificar, so their names must match
				// the placeholders in both batches.
				AgregarValores(codtipocliente, exento, codcobrador, codvendedor, codcomision, limitecredito, diasvencimiento, porcentaje, codcuenta, codSucursal, tipolista, estado, codciudad);
				// TrimEnd on a null argument throws inside the try, which rolls back and returns
				// false. Only fechaIngreso and barrio are defaulted to empty instead.
				cmd.Parameters.AddWithValue("@NUMCLIENTE", numcliente.TrimEnd());
				cmd.Parameters.AddWithValue("@NOMBRE", nombre.TrimEnd());
				cmd.Parameters.AddWithValue("@APELLIDO", apellido.TrimEnd());
				cmd.Parameters.AddWithValue("@FECHAINGRESO", fechaIngreso ?? "");
				cmd.Parameters.AddWithValue("@NUMCEDULA", dni.TrimEnd());
				cmd.Parameters.AddWithValue("@RUC", ruc.TrimEnd());
				cmd.Parameters.AddWithValue("@DIRECCION", direccion.TrimEnd());
				cmd.Parameters.AddWithValue("@DIRENVIO", direnvio.TrimEnd());
				cmd.Parameters.AddWithValue("@TELEFONO", telefono.TrimEnd());
				cmd.Parameters.AddWithValue("@CELULAR", celular.TrimEnd());
				cmd.Parameters.AddWithValue("@FAX", fax.TrimEnd());
				cmd.Parameters.AddWithValue("@EMAIL", mail.TrimEnd());
				cmd.Parameters.AddWithValue("@WEB", web.TrimEnd());
				cmd.Parameters.AddWithValue("@CONDICIONVENTA", condicionvta.TrimEnd());
				// Trim(' ') strips spaces, then Trim() strips any remaining leading or trailing
				// whitespace such as tabs and line breaks.
				cmd.Parameters.AddWithValue("@OBSERVACION", obs.Trim(' ').Trim());
				cmd.Parameters.AddWithValue("@BARRIO", barrio ?? "");
				// CompareString treats null as empty, so a null or empty birth date leaves the
				// column NULL. Otherwise a second UPDATE is appended to the same batch, where
				// @CODIGO is still in scope and names the row just inserted.
				if (Operators.CompareString(fechaNac, "", TextCompare: false) != 0)
				{
					sql = sql + "UPDATE CLIENTES SET FECHANACIMIENTO = @FECHANACIMIENTO WHERE CODCLIENTE = @CODIGO ";
					cmd.Parameters.AddWithValue("@FECHANACIMIENTO", fechaNac);
				}
				cmd.CommandText = sql;
				cmd.ExecuteNonQuery();
				// Parameters are cleared because the same command, still bound to the open
				// transaction, is handed to the audit call next.
				cmd.Parameters.Clear();
				auditoria.InsertarTabla("Clientes", "Codigo = " + numcliente + " DNI = " + dni, apellido + " " + nombre, 1, 0, 0, codUsuario, codEmpresa, cmd);
				// Commit comes after the audit, so an exception from the audit call rolls back the
				// new client as well.
				myTrans.Commit();
				return true;
			}
			catch (Exception projectError)
			{
				Exception ex = projectError;
				try
				{
					// Rolls back using the name given to BeginTransaction.
					myTrans.Rollback("InsertarCliente");
				}
				catch (Exception projectError2)
				{
					// If the rollback itself fails while the transaction still has a connection,
					// false is returned without a message. Once Connection is null, meaning the
					// transaction has already completed, the original error is shown.
					if (myTrans.Connection != null)
					{
						return false;
					}
				}
				// The full exception text goes to a message box, and the caller only sees false.
				Interaction.MsgBox(ex.ToString());
				return false;
			}
			finally
			{
				// Runs on success and on failure alike, leaving the shared command empty and the
				// connection closed for the next call.
				cmd.Parameters.Clear();
				ser.Cerrar(ref sqlc);
			}
		}

		/// <summary>
		/// Returns true even when no row matches codigo, since the affected row count is not
		/// checked.
		/// </summary>
		public bool Modificar(long codigo, string numCliente, string nombre, string apellido, string codtipocliente, string fechaingreso, string fechanac, string dni, string ruc, string exento, string direccion, string direnvio, long codzona, string telefono, string celular, string fax, string mail, string web, string codcobrador, string codvendedor, string codcomision, string limitecredito, string diasvencimiento, string porcentaje, string codcuenta, string condicionvta, string obs, string codSucursal, string tipolista, string estado, string desuento, string codciudad, string barrio, long codUsuario, long codEmpresa)
		{
			if (Conversion.Val(codcuenta) == 0.0)
			{
				codcuenta = "NULL";
			}
			if (Conversion.Val(codtipocliente) == 0.0)
			{
				codtipocliente = "NULL";
			}
			if (Conversion.Val(codcobrador) == 0.0)
			{
				codcobrador = "NULL";
			}
			if (Conversion.Val(codvendedor) == 0.0)
			{
				codvendedor = "NULL";
			}
			if (Conversion.Val(codSucursal) == 0.0)
			{
				codSucursal = "NULL";
			}
			if (Conversion.Val(tipolista) == 0.0)
			{
				tipolista = "NULL";
			}
			if (Operators.CompareString(codcomision, "", TextCompare: false) == 0)
			{
				codcomision = "NULL";
			}
			if (Conversion.Val(codciudad) == 0.0)
			{
				codciudad = "NULL";
			}
			if (Conversions.ToDouble(exento) == -1.0)
			{
				exento = Conversions.ToString(1);
			}
			ser.Abrir(ref sqlc);
			myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarCliente");
			cmd.Connection = sqlc;
			cmd.Transaction = myTrans;
			try
			{
				sql = "";
				// Rewrites every editable column of the row identified by codigo. numCliente is
				// not written and appears only in the audit text. Unlike Insertar, WEB is stored
				// without UPPER. FECHANACIMIENTO is reset to NULL here and set again below only
				// when a birth date is given.
				string text = "UPDATE CLIENTES SET NOMBRE = UPPER(@NOMBRE), APELLIDO = UPPER(@APELLIDO), CODTIPOCLIENTE = @CODTIPOCLIENTE, FECHAINGRESO = @FECHAINGRESO, FECHANACIMIENTO = NULL, NUMCEDULA = @NUMCEDULA, RUC = @RUC, CLIENTEEXENTO = @CLIENTEEXENTO, DIRECCION = UPPER(@DIRECCION), DIRENVIO = UPPER(@DIRENVIO), CODZONA = " + codzona + ", TELEFONO = @TELEFONO, CELULAR = @CELULAR, FAX = @FAX, EMAIL = @EMAIL, WEB = @WEB, CODCOBRADOR = @CODCOBRADOR, CODVENDEDOR = @CODVENDEDOR, CODIGOCOMISION = @CODIGOCOMISION, LIMCREDITO = @LIMCREDITO, DIASVENCIMIENTO = @DIASVENCIMIENTO, PORCENTAJE = @PORCENTAJE, CODPLANCUENTA = @CODPLANCUENTA, CONDICIONVENTA = @CONDICIONVENTA, OBSERVACION = @OBSERVACION,  CODSUCURSAL = @CODSUCURSAL,  CODLISTA = @CODLISTA, ESTADOCLIENTE = @ESTADOCLIENTE,  CODCIUDAD = @CODCIUDAD , BARRIO = @BARRIO, CODCHOFER = 1 , CODRUTA = 1 ,  CODUSUARIO = ";
				sql = text + codUsuario + ", CODEMPRESA = " + codEmpresa + ", FECGRA = GETDATE() WHERE CODCLIENTE = " + codigo + " \r\n";
				AgregarValores(codtipocliente, exento, codcobrador, codvendedor, codcomision, limitecredito, diasvencimiento, porcentaje, codcuenta, codSucursal, tipolista, estado, codciudad);
				cmd.Parameters.AddWithValue("@NOMBRE", nombre.TrimEnd());
				cmd.Parameters.AddWithValue("@APELLIDO", apellido.TrimEnd());
				cmd.Parameters.AddWithValue("@FECHAINGRESO", fechaingreso ?? "");
				cmd.Parameters.AddWithValue("@NUMCEDULA", dni.TrimEnd());
				cmd.Parameters.AddWithValue("@RUC", ruc.TrimEnd());
				cmd.Parameters.AddWithValue("@DIRECCION", direccion.TrimEnd());
				cmd.Parameters.AddWithValue("@DIRENVIO", direnvio.TrimEnd());
				cmd.Parameters.AddWithValue("@TELEFONO", telefono.TrimEnd());
				cmd.Parameters.AddWithValue("@CELULAR", celular.TrimEnd());
				cmd.Parameters.AddWithValue("@FAX", fax.TrimEnd());
				cmd.Parameters.AddWithValue("@EMAIL", mail.TrimEnd());
				cmd.Parameters.AddWithValue("@WEB", web.TrimEnd());
				cmd.Parameters.AddWithValue("@CONDICIONVENTA", condicionvta.TrimEnd());
				cmd.Parameters.AddWithValue("@OBSERVACION", obs.Trim(' ').Trim());
				cmd.Parameters.AddWithValue("@BARRIO", barrio ?? "");
				if (Operators.CompareString(fechanac, "", TextCompare: false) != 0)
				{
					// This batch declares no @CODIGO, so the birth date update targets the row by
					// the literal codigo.
					sql = sql + "UPDATE CLIENTES SET FECHANACIMIENTO = @FECHANACIMIENTO WHERE CODCLIENTE = " + codigo + " ";
					cmd.Parameters.AddWithValue("@FECHANACIMIENTO", fechanac);
				}
				cmd.CommandText = sql;
				cmd.ExecuteNonQuery();
				cmd.Parameters.Clear();
				// Same audit call as Insertar, but with the flag arguments 0, 1, 0 instead of 1,
				// 0, 0.
				auditoria.InsertarTabla("Clientes", "Codigo = " + numCliente + " DNI = " + dni, apellido + " " + nombre, 0, 1, 0, codUsuario, codEmpresa, cmd);
				myTrans.Commit();
				return true;
			}
			catch (Exception projectError)
			{
				Exception ex = projectError;
				try
				{
					myTrans.Rollback("ModificarCliente");
				}
				catch (Exception projectError2)
				{
					if (myTrans.Connection != null)
					{
						return false;
					}
				}
				Interaction.MsgBox(ex.ToString());
				return false;
			}
			finally
			{
				cmd.Parameters.Clear();
				ser.Cerrar(ref sqlc);
			}
		}

		/// <summary>
		/// numCliente is trimmed and written into OBSERVACION of row codigo. No other column
		/// changes and no audit entry is written. The result is true even when no row matches.
		/// </summary>
		public bool Modificar(long codigo, string numCliente)
		{
			ser.Abrir(ref sqlc);
			myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarCliente");
			cmd.Connection = sqlc;
			cmd.Transaction = myTrans;
			try
			{
				sql = "";
				sql = "UPDATE CLIENTES SET OBSERVACION = @OBSERVACION  WHERE CODCLIENTE = " + codigo + " \r\n";
				cmd.Parameters.AddWithValue("@OBSERVACION", numCliente.Trim(' ').Trim());
				cmd.CommandText = sql;
				cmd.ExecuteNonQuery();
				myTrans.Commit();
				return true;
			}
			catch (Exception projectError)
			{
				Exception ex = projectError;
				try
				{
					myTrans.Rollback("ModificarCliente");
				}
				catch (Exception projectError2)
				{
					if (myTrans.Connection != null)
					{
						return false;
					}
				}
				Interaction.MsgBox(ex.ToString());
				return false;
			}
			finally
			{
				cmd.Parameters.Clear();
				ser.Cerrar(ref sqlc);
			}
		}

		/// <summary>
		/// Adds the parameters common to both full batches. Each value goes through ValorSql and
		/// reaches the server as text for it to convert. limitecredito, diasvencimiento and
		/// porcentaje are never turned into NULL on zero, only when null or "NULL".
		/// </summary>
		private void AgregarValores(string codtipocliente, string exento, string codcobrador, string codvendedor, string codcomision, string limitecredito, string diasvencimiento, string porcentaje, string codcuenta, string codSucursal, string tipolista, string estado, string codciudad)
		{
			cmd.Parameters.AddWithValue("@CODTIPOCLIENTE", ValorSql(codtipocliente));
			cmd.Parameters.AddWithValue("@CLIENTEEXENTO", ValorSql(exento));
			cmd.Parameters.AddWithValue("@CODCOBRADOR", ValorSql(codcobrador));
			cmd.Parameters.AddWithValue("@CODVENDEDOR", ValorSql(codvendedor));
			cmd.Parameters.AddWithValue("@CODIGOCOMISION", ValorSql(codcomision));
			cmd.Parameters.AddWithValue("@LIMCREDITO", ValorSql(limitecredito));
			cmd.Parameters.AddWithValue("@DIASVENCIMIENTO", ValorSql(diasvencimiento));
			cmd.Parameters.AddWithValue("@PORCENTAJE", ValorSql(porcentaje));
			cmd.Parameters.AddWithValue("@CODPLANCUENTA", ValorSql(codcuenta));
			cmd.Parameters.AddWithValue("@CODSUCURSAL", ValorSql(codSucursal));
			cmd.Parameters.AddWithValue("@CODLISTA", ValorSql(tipolista));
			cmd.Parameters.AddWithValue("@ESTADOCLIENTE", ValorSql(estado));
			cmd.Parameters.AddWithValue("@CODCIUDAD", ValorSql(codciudad));
		}

		/// <summary>
		/// Maps null, or the exact text "NULL" after trimming, to DBNull.Value; the comparison is
		/// case-sensitive. Anything else is returned trimmed, so " 500 " becomes "500" and "null"
		/// stays the string "null".
		/// </summary>
		private static object ValorSql(string valor)
		{
			if (valor == null || Operators.CompareString(valor.Trim(), "NULL", TextCompare: false) == 0)
			{
				return DBNull.Value;
			}
			return valor.Trim();
		}

		/// <summary>
		/// Returns false straight away. Its finally block still clears the shared command's
		/// parameters and calls ser.Cerrar on the shared connection.
		/// </summary>
		private bool ModificarObservacionSinUso()
		{
			try
			{
				return false;
			}
			catch (Exception projectError)
			{
				Exception ex = projectError;
				try
				{
					myTrans.Rollback("ModificarCliente");
				}
				catch (Exception projectError2)
				{
					if (myTrans.Connection != null)
					{
						return false;
					}
				}
				Interaction.MsgBox(ex.ToString());
				return false;
			}
			finally
			{
				cmd.Parameters.Clear();
				ser.Cerrar(ref sqlc);
			}
		}
	}
}
