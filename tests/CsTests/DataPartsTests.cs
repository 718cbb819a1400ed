/*
 * Integration tests that drive the data classes against a live SQL Server database reached through
 * BD.ABD, checking that each insert, read, update and delete reaches its table and leaves the
 * expected rows in AUDITORIATABLAS. DatosPartes supplies the plumbing: ad hoc queries whose values
 * bind by position as @p0, @p1 and so on, the lowest company and user codes, short numbers for
 * test keys, and reference rows created on demand. A typical test inserts a row under a fresh
 * number, finds the code the table gave it by that number, reads it back through the class's own
 * list methods, then updates, deletes and compares the audit flags. Rows a class does not delete
 * itself are removed with direct SQL at the end.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using Xunit;

namespace CsTests
{
    /// <summary>
    /// Tests in this collection run one after another, since they all write to one database and
    /// some read MIN or MAX codes that a concurrent insert could shift.
    /// </summary>
    [CollectionDefinition("BaseDeDatos", DisableParallelization = true)]
    public class BaseDeDatosCs { }

    /// <summary>
    /// Lecturas y filas de referencia para las pruebas de las partes de datos, por la conexión de
    /// BD.ABD (Total.xml junto a las bibliotecas).
    /// </summary>
    static class DatosPartes
    {
        public static DataTable Tabla(string sql, params object[] valores)
        {
            var ser = new BD.ABD();
            // This Abrir overload returns the opened connection, while the class under test passes
            // its own field by ref.
            SqlConnection cnn = ser.Abrir();
            try
            {
                // No transaction is opened, so each statement takes effect on its own as soon as
                // it runs.
                var cmd = new SqlCommand(sql, cnn);
                for (int i = 0; i < valores.Length; i++) cmd.Parameters.AddWithValue("@p" + i, valores[i]);
                var dt = new DataTable();
                new SqlDataAdapter(cmd).Fill(dt);
                // The finally returns the connection to Cerrar whether dt is returned or the query
                // throws; the exception is not caught, so it fails the test.
                return dt;
            }
            finally { ser.Cerrar(ref cnn); }
        }

        public static object Valor(string sql, params object[] valores)
        {
            DataTable dt = Tabla(sql, valores);
            // Gives the first column of the first row, or null when there are no rows. An
            // aggregate such as MIN over an empty table still yields one row holding DBNull, which
            // Referencia checks for.
            return dt.Rows.Count == 0 ? null : dt.Rows[0][0];
        }

        /// <summary>
        /// Convert.ToInt64 turns a null from Valor into 0 but throws on DBNull, so this suits
        /// lookups expected to find a value.
        /// </summary>
        public static long Codigo(string sql, params object[] valores) => Convert.ToInt64(Valor(sql, valores));

        /// <summary>
        /// Emp and Usu are properties, not cached values, so every read runs its query again; Usu
        /// takes the lowest user of company Emp whose NIVELCUENTA is 1.
        /// </summary>
        public static long Emp => Codigo("SELECT MIN(CODEMPRESA) FROM EMPRESA");
        public static long Usu => Codigo("SELECT MIN(CODUSUARIO) FROM USUARIO WHERE CODEMPRESA = @p0 AND NIVELCUENTA = 1", Emp);

        /// <summary>
        /// Unico divides Ticks by 10,000,000 to get whole seconds, keeps the last five digits with
        /// % 100000 and appends this counter, incremented first and padded to two digits. A seconds
        /// count ending in 67890 gives "6789051" on the first call; leading zeros of the remainder
        /// are dropped, and past 99 the counter adds three digits.
        /// </summary>
        static int contador = 50;

        /// <summary>Número nuevo de pocas cifras para códigos y descripciones de prueba.</summary>
        public static string Unico() => (DateTime.Now.Ticks / 10000000L % 100000L).ToString() + (++contador).ToString("00");

        /// <summary>Código de la primera fila de tabla; si no hay ninguna, inserta una con los valores dados.</summary>
        public static long Referencia(string tabla, string campoCodigo, string columnas, string valores)
        {
            // Table and column names are joined into the SQL text, so they must be plain
            // identifiers. On an empty table MIN returns one DBNull row and the branch below
            // creates the row.
            object codigo = Valor("SELECT MIN(" + campoCodigo + ") FROM " + tabla);
            if (codigo == null || codigo is DBNull)
            {
                // The new row gets code 1; valores is a literal SQL fragment, so text values carry
                // their own quotes, as in "'1', 'GERENTE'".
                Tabla("INSERT INTO " + tabla + "(" + campoCodigo + ", " + columnas + ") VALUES (1, " + valores + ")");
                return 1;
            }
            // When rows exist, the lowest code is returned and the given values are neither
            // written nor compared with that row.
            return Convert.ToInt64(codigo);
        }

        /// <summary>
        /// Reuses the lowest existing client or creates client 1 named JUAN PEREZ in company Emp.
        /// </summary>
        public static long Cliente() => Referencia("CLIENTES", "CODCLIENTE", "NUMCLIENTE, NOMBRE, APELLIDO, CODEMPRESA", "'1', 'JUAN', 'PEREZ', " + Emp);

        /// <summary>Filas de AUDITORIATABLAS de la tabla cuyo NUMCODIGO es como patron (LIKE), en orden.</summary>
        public static DataTable Auditado(string archivo, string patron) =>
            Tabla("SELECT INSERTAR, MODIFICAR, ELIMINAR, DESCRIPCION FROM AUDITORIATABLAS WHERE TABLA = @p0 AND NUMCODIGO LIKE @p1 ORDER BY CODIGO", archivo, patron);

        /// <summary>Las marcas insertar, modificar, eliminar de las filas de auditoría, como "1,0,0".</summary>
        public static string[] Marcas(DataTable auditoria) => auditoria.Rows.Cast<DataRow>()
            .Select(r => Convert.ToInt32(r["INSERTAR"]) + "," + Convert.ToInt32(r["MODIFICAR"]) + "," + Convert.ToInt32(r["ELIMINAR"])).ToArray();

        /// <summary>
        /// Compared as an ordered array, so a table's audit rows for one number must be exactly one
        /// insert, one update and one delete, in CODIGO order, with no other row matching.
        /// </summary>
        public static readonly string[] AltaCambioBaja = { "1,0,0", "0,1,0", "0,0,1" };
    }

    [Collection("BaseDeDatos")]
    public class DataPartsTests
    {
        /// <summary>
        /// Shortcuts to the shared lookups; each use still queries the database.
        /// </summary>
        static long Emp => DatosPartes.Emp;
        static long Usu => DatosPartes.Usu;

        /// <summary>
        /// Alta, lectura, modificación y baja de un maestro de código, número y descripción, con sus
        /// tres filas de auditoría.
        /// </summary>
        static void Maestro(string tabla, string campoCodigo, string campoNumero, string campoDescripcion, string archivo,
            Func<string, string, bool> insertar, Func<long, string, string, bool> modificar, Func<long, string, string, bool> eliminar,
            Func<long, DataTable> codigos, Func<long, DataTable> descripcion)
        {
            // The number N plus Unico marks this run's row, and the generated code is found by it,
            // so it must not already exist in the table.
            string num = "N" + DatosPartes.Unico();
            // The description is passed in lower case; the reads below expect it stored in upper
            // case.
            Assert.True(insertar(num, "alta " + num));
            long codigo = DatosPartes.Codigo("SELECT " + campoCodigo + " FROM " + tabla + " WHERE " + campoNumero + " = @p0", num);
            // The company list must include the new code in its first column.
            Assert.Contains(codigos(Emp).Rows.Cast<DataRow>(), r => Convert.ToInt64(r[0]) == codigo);
            Assert.Equal("ALTA " + num, descripcion(codigo).Rows[0][campoDescripcion]);

            Assert.True(modificar(codigo, num, "cambio " + num));
            DataRow fila = descripcion(codigo).Rows[0];
            Assert.Equal(num, fila[campoNumero]);
            Assert.Equal("CAMBIO " + num, fila[campoDescripcion]);

            // The delete is given the description as stored, upper-cased after the update.
            Assert.True(eliminar(codigo, num, "CAMBIO " + num));
            Assert.Equal(0, descripcion(codigo).Rows.Count);
            // Auditado uses LIKE with num and no wildcards, so only audit rows whose NUMCODIGO
            // equals num are counted.
            Assert.Equal(DatosPartes.AltaCambioBaja, DatosPartes.Marcas(DatosPartes.Auditado(archivo, num)));
        }

        [Fact]
        public void CategoriaSeGrabaModificaYBorraConAuditoria()
        {
            var p = new SentCategoria.Categoria();
            // The same name is passed to every call and to Maestro, where Auditado filters the
            // audit table by it.
            Maestro("CATEGORIAPRODUCTO", "CODCATEGORIA", "NUMCATEGORIA", "DESCATEGORIA", "Categoria",
                (n, d) => p.Insertar(n, d, "Categoria", Usu, Emp), (c, n, d) => p.Modificar(c, n, d, "Categoria", Usu, Emp),
                (c, n, d) => p.Eliminar(c, n, d, "Categoria", Usu, Emp), p.DsRecorrerCodigo, p.DsRecorrerDescripcion);
        }

        [Fact]
        public void SubcategoriaSeGrabaModificaYBorraConAuditoria()
        {
            var p = new SenSubCategoria.Subcategoria();
            Maestro("SUBCATEGORIAPRODUCTO", "CODSUBCATEGORIA", "NUMSUBCATEGORIA", "DESSUBCATEGORIA", "SubCategoria",
                (n, d) => p.Insertar(n, d, "SubCategoria", Usu, Emp), (c, n, d) => p.Modificar(c, n, d, "SubCategoria", Usu, Emp),
                (c, n, d) => p.Eliminar(c, n, d, "SubCategoria", Usu, Emp), p.DsRecorrerCodigo, p.DsRecorrerDescripcion);
        }

        [Fact]
        public void FamiliaSeGrabaModificaYBorraConAuditoria()
        {
            var p = new sentFamilia.Familia();
            Maestro("FAMILIA", "CODFAMILIA", "NUMFAMILIA", "DESFAMILIA", "Familia",
                (n, d) => p.Insertar(n, d, "Familia", Usu, Emp), (c, n, d) => p.Modificar(c, n, d, "Familia", Usu, Emp),
                (c, n, d) => p.Eliminar(c, n, d, "Familia", Usu, Emp), p.DsRecorrerCodigo, p.DsRecorrerDescripcion);
        }

        [Fact]
        public void LineaSeGrabaModificaYBorraConAuditoria()
        {
            var p = new SentLinea.sentLinea();
            Maestro("LINEA", "CODLINEA", "NUMLINEA", "DESLINEA", "Linea",
                (n, d) => p.Insertar(n, d, "Linea", Usu, Emp), (c, n, d) => p.Modificar(c, n, d, "Linea", Usu, Emp),
                (c, n, d) => p.Eliminar(c, n, d, "Linea", Usu, Emp), p.DsRecorrerCodigo, p.DsRecorrerDescripcion);
        }

        [Fact]
        public void TipoDeListaDePrecioSeGrabaModificaYBorraConAuditoria()
        {
            var p = new sentTipoListaPrecio.TipoListaPrecio();
            Maestro("TIPOLISTA", "CODLISTA", "NUMLISTA", "DESLISTA", "Tipo Lista",
                (n, d) => p.Insertar(n, d, "Tipo Lista", Usu, Emp), (c, n, d) => p.Modificar(c, n, d, "Tipo Lista", Usu, Emp),
                (c, n, d) => p.Eliminar(c, n, d, "Tipo Lista", Usu, Emp), p.DsRecorrerCodigo, p.DsRecorrerDescripcion);
        }

        [Fact]
        public void CondicionDeCompraSeGrabaModificaYBorraConAuditoria()
        {
            var p = new SentCondicionCompra.CondicionCompra();
            string num = "C" + DatosPartes.Unico();
            // Codes are cast to int for this class's signature; the third argument, "1", is stored
            // as TIPOCONDICION and checked after the update.
            Assert.True(p.Insertar(num, "contado " + num, "1", (int)Usu, (int)Emp));
            long codigo = DatosPartes.Codigo("SELECT CODCONDICION FROM CONDICIONPAGO WHERE NUMCONDICION = @p0", num);
            Assert.Contains(p.DsRecorrerCodigo(Emp).Rows.Cast<DataRow>(), r => Convert.ToInt64(r[0]) == codigo);
            Assert.Equal("CONTADO " + num, p.DsRecorrerDescripcion(codigo).Rows[0]["DESCONDICION"]);

            Assert.True(p.Modificar((int)codigo, num, "credito " + num, "2", (int)Usu, (int)Emp));
            Assert.Equal("CREDITO " + num, p.DsRecorrerDescripcion(codigo).Rows[0]["DESCONDICION"]);
            // The update's "2" must reach TIPOCONDICION as the number 2.
            Assert.Equal(2L, DatosPartes.Codigo("SELECT TIPOCONDICION FROM CONDICIONPAGO WHERE CODCONDICION = @p0", codigo));

            Assert.True(p.Eliminar(codigo, num, "CREDITO " + num, Usu, Emp));
            Assert.Equal(0, p.DsRecorrerDescripcion(codigo).Rows.Count);
            // The three audit rows use different table names and NUMCODIGO forms: the insert under
            // "CondicionPago" with "Codigo = num", the update under "Condicion Pago", the delete
            // under "CondicionPago" with num alone. Each is therefore checked on its own rather
            // than against AltaCambioBaja.
            Assert.Equal(new[] { "1,0,0" }, DatosPartes.Marcas(DatosPartes.Auditado("CondicionPago", "Codigo = " + num)));
            Assert.Equal(new[] { "0,1,0" }, DatosPartes.Marcas(DatosPartes.Auditado("Condicion Pago", "Codigo = " + num)));
            Assert.Equal(new[] { "0,0,1" }, DatosPartes.Marcas(DatosPartes.Auditado("CondicionPago", num)));
        }

        [Fact]
        public void CobradorYRepartidorSeGrabanModificanYBorranConAuditoria()
        {
            var p = new SentCobrador.SentCobrador();
            string num = "C" + DatosPartes.Unico();
            // The commission is given as "2,5" and expected back as 2.5, so a comma is read as the
            // decimal separator.
            Assert.True(p.Insertar(num, "cobrador " + num, "0", Usu, Emp, "2,5", "10", "20", "1"));
            long codigo = DatosPartes.Codigo("SELECT CODCOBRADOR FROM COBRADOR WHERE NUMCOBRADOR = @p0", num);
            Assert.Contains(p.DsRecorrerCodigo(Emp).Rows.Cast<DataRow>(), r => Convert.ToInt64(r[0]) == codigo);
            DataRow fila = p.DsRecorrerDescripcion(codigo).Rows[0];
            Assert.Equal("COBRADOR " + num, fila["DESCOBRADOR"]);
            // A user argument of "0" is expected back as USUARIO 0.
            Assert.Equal(0L, Convert.ToInt64(fila["USUARIO"]));
            Assert.Equal(2.5m, Convert.ToDecimal(DatosPartes.Valor("SELECT PORCENCOMI FROM COBRADOR WHERE CODCOBRADOR = @p0", codigo)));

            // "1.234,5" must be stored as 1234.5: the dot is taken as a thousands separator, the
            // comma as the decimal one.
            Assert.True(p.Modificar(codigo, num, "cobrador zona sur", Usu.ToString(), Usu, Emp, "1.234,5", "10", "20", "1"));
            fila = p.DsRecorrerDescripcion(codigo).Rows[0];
            Assert.Equal("COBRADOR ZONA SUR", fila["DESCOBRADOR"]);
            // The user passed here is Usu, and its DESUSUARIO is expected to be ADMIN.
            Assert.Equal("ADMIN", fila["DESUSUARIO"]);
            Assert.Equal(1234.5m, Convert.ToDecimal(DatosPartes.Valor("SELECT PORCENCOMI FROM COBRADOR WHERE CODCOBRADOR = @p0", codigo)));

            Assert.True(p.Eliminar(codigo, num, "COBRADOR ZONA SUR", Usu, Emp));
            Assert.Equal(0, p.DsRecorrerDescripcion(codigo).Rows.Count);
            Assert.Equal(DatosPartes.AltaCambioBaja, DatosPartes.Marcas(DatosPartes.Auditado("Cobrador", num)));

            // Repartidores (CHOFERES).
            string chofer = "R" + DatosPartes.Unico();
            Assert.True(p.InsertarChofer(chofer, "repartidor " + chofer, "0", Usu, Emp, "0", "0", "0", "1"));
            long codChofer = DatosPartes.Codigo("SELECT CODCHOFER FROM CHOFERES WHERE NUMCHOFER = @p0", chofer);
            Assert.True(p.ModificarChofer(codChofer, chofer, "reparto norte", "0", Usu, Emp, "0", "0", "0", "1"));
            Assert.Equal("REPARTO NORTE", DatosPartes.Valor("SELECT DESCHOFER FROM CHOFERES WHERE CODCHOFER = @p0", codChofer));
            // Choferes are only inserted and updated through the class, so two audit rows are
            // expected and the row is then removed with direct SQL.
            Assert.Equal(new[] { "1,0,0", "0,1,0" }, DatosPartes.Marcas(DatosPartes.Auditado("Repartidor", chofer)));
            DatosPartes.Tabla("DELETE FROM CHOFERES WHERE CODCHOFER = @p0", codChofer);
        }

        [Fact]
        public void CiudadSeGrabaModificaYBorraConAuditoria()
        {
            var p = new SentCiudad.Ciudad();
            string num = "C" + DatosPartes.Unico();
            Assert.True(p.Insertar(num, "villa " + num, "4", Usu, Emp));
            // The city is found by its description, because NUMCIUDAD is expected to equal the
            // generated code as text rather than num.
            long codigo = DatosPartes.Codigo("SELECT CODCIUDAD FROM CIUDAD WHERE DESCIUDAD = @p0", "VILLA " + num);
            Assert.Contains(p.DsRecorrerCodigo(Emp).Rows.Cast<DataRow>(), r => Convert.ToInt64(r[0]) == codigo);
            Assert.Equal(codigo.ToString(), p.DsRecorrerDescripcion(codigo).Rows[0]["NUMCIUDAD"]);
            // The "4" given at insert is read back as DEPARTAMENTO 4.
            Assert.Equal(4L, Convert.ToInt64(p.DsRecorrerDescripcion(codigo).Rows[0]["DEPARTAMENTO"]));

            Assert.True(p.Modificar(codigo, num, "villa rica " + num, "0", Usu, Emp));
            Assert.Equal("VILLA RICA " + num, p.DsRecorrerDescripcion(codigo).Rows[0]["DESCIUDAD"]);
            // Updating with "0" is expected to leave DEPARTAMENTO as NULL rather than 0.
            Assert.IsType<DBNull>(p.DsRecorrerDescripcion(codigo).Rows[0]["DEPARTAMENTO"]);

            Assert.True(p.Eliminar(codigo, num, "VILLA RICA " + num, Usu, Emp));
            Assert.Equal(0, p.DsRecorrerDescripcion(codigo).Rows.Count);
            Assert.Equal(DatosPartes.AltaCambioBaja, DatosPartes.Marcas(DatosPartes.Auditado("Ciudad", num)));

            // La otra versión guarda el departamento elegido en CODZONA.
            string otra = "C" + DatosPartes.Unico();
            // InsertarOtro puts the chosen value, "3", in CODZONA, and ModificarOtro with "0"
            // clears it to NULL.
            Assert.True(p.InsertarOtro(otra, "luque " + otra, "3", Usu, Emp));
            long codOtra = DatosPartes.Codigo("SELECT CODCIUDAD FROM CIUDAD WHERE DESCIUDAD = @p0", "LUQUE " + otra);
            Assert.Equal(3L, DatosPartes.Codigo("SELECT CODZONA FROM CIUDAD WHERE CODCIUDAD = @p0", codOtra));
            Assert.True(p.ModificarOtro(codOtra, otra, "luque " + otra, "0", Usu, Emp));
            Assert.IsType<DBNull>(DatosPartes.Valor("SELECT CODZONA FROM CIUDAD WHERE CODCIUDAD = @p0", codOtra));
            // This second city is removed through the class, and its audit rows are not checked.
            Assert.True(p.Eliminar(codOtra, otra, "LUQUE " + otra, Usu, Emp));
        }

        [Fact]
        public void ContactoDeClienteSeGrabaModificaYBorraConAuditoria()
        {
            var p = new SentContactoC.ContactoC();
            // Ensures a cargo exists for the contact, creating cargo 1 GERENTE on an empty table.
            long cargo = DatosPartes.Referencia("CARGOCONTACTO", "CODCARGO", "NUMCARGO, DESCARGO", "'1', 'GERENTE'");
            long cliente = DatosPartes.Cliente();
            string nombre = "CONTACTO " + DatosPartes.Unico();
            string num = DatosPartes.Unico();
            // Read before the insert: MAX + 1, or 1 on an empty table through ISNULL. If codes run
            // up to 41, siguiente is 42 and the insert audit is expected under "Codigo = 42".
            long siguiente = DatosPartes.Codigo("SELECT ISNULL(MAX(CODNOMBRECONTACTO2), 0) + 1 FROM NOMBRECONTACTO2");
            Assert.True(p.Insertar(num, nombre, (int)Usu, (int)Emp, (int)cargo, (int)cliente));
            DataRow alta = DatosPartes.Tabla("SELECT CODNOMBRECONTACTO2, NUMCONTACTO FROM NOMBRECONTACTO2 WHERE DESNOMBRECONTACTO2 = @p0", nombre).Rows[0];
            long codigo = Convert.ToInt64(alta["CODNOMBRECONTACTO2"]);
            // El contacto guarda el número que se le da; el alta se audita con el código siguiente.
            Assert.Equal(num, Convert.ToString(alta["NUMCONTACTO"]).Trim());
            // This class returns a DataSet, so its rows are read from Tables[0].
            Assert.Contains(p.DsRecorrerCodigo(Emp).Tables[0].Rows.Cast<DataRow>(), r => Convert.ToInt64(r[0]) == codigo);
            DataRow fila = p.DsRecorrerDescripcion(codigo, Emp).Tables[0].Rows[0];
            Assert.Equal(nombre, fila["DESNOMBRECONTACTO2"]);
            Assert.Equal("GERENTE", fila["DESCARGO"]);

            Assert.True(p.Modificar((int)codigo, num, nombre + " B", (int)Usu, (int)Emp, (int)cargo, (int)cliente));
            Assert.Equal(nombre + " B", p.DsRecorrerDescripcion(codigo, Emp).Tables[0].Rows[0]["DESNOMBRECONTACTO2"]);
            Assert.Equal(new[] { "1,0,0" }, DatosPartes.Marcas(DatosPartes.Auditado("NombreContacto2", "Codigo = " + siguiente)));
            Assert.Equal(new[] { "0,1,0" }, DatosPartes.Marcas(DatosPartes.Auditado("NombreContacto2", "Codigo = " + num)));

            // Eliminar1 takes the code as text and the company before the user.
            Assert.True(p.Eliminar1(codigo.ToString(), Emp, Usu));
            Assert.Equal(0, p.DsRecorrerDescripcion(codigo, Emp).Tables[0].Rows.Count);
            DataTable baja = DatosPartes.Auditado("NombreContacto2", "Codigo = " + codigo);
            // The pattern "Codigo = " plus the code may also match the insert audit when siguiente
            // equals codigo, so only the last row is required to be the delete.
            Assert.Equal("0,0,1", DatosPartes.Marcas(baja).Last());
            // The delete audit keeps the name as it stood after the update.
            Assert.Equal(nombre + " B", baja.Rows[baja.Rows.Count - 1]["DESCRIPCION"]);
        }

        [Fact]
        public void SistemaSeGrabaModificaYBorra()
        {
            var p = new GarvoVex.Sistemas();
            string num = "S" + DatosPartes.Unico();
            // The two empty strings and "1.0" fill the remaining columns; NROVERSION is read back
            // as "1.0".
            Assert.True(p.Insertar(num, "ventas " + num, Usu, Emp, "", "", "1.0"));
            long codigo = DatosPartes.Codigo("SELECT CODSISTEMAS FROM SISTEMAS WHERE NUMSISTEMAS = @p0", num);
            Assert.Contains(p.DsRecorrerCodigo(Emp).Tables[0].Rows.Cast<DataRow>(), r => Convert.ToInt64(r[0]) == codigo);
            DataRow fila = p.DsRecorrerDescripcion(codigo, Emp).Tables[0].Rows[0];
            // Unlike the other masters, DESSISTEMAS is expected exactly as given, in lower case.
            Assert.Equal("ventas " + num, fila["DESSISTEMAS"]);
            Assert.Equal("1.0", fila["NROVERSION"]);

            // This Modificar finds the system by its number, not its code.
            Assert.True(p.Modificar(num, "ventas y cobros", Usu, Emp, "", "", "1.1"));
            fila = p.DsRecorrerDescripcion(codigo, Emp).Tables[0].Rows[0];
            Assert.Equal("ventas y cobros", fila["DESSISTEMAS"]);
            Assert.Equal("1.1", fila["NROVERSION"]);

            // Eliminar takes only the code, and no audit rows are checked.
            Assert.True(p.Eliminar(codigo));
            Assert.Equal(0, p.DsRecorrerDescripcion(codigo, Emp).Tables[0].Rows.Count);
        }

        [Fact]
        public void CuentaBancariaDeClienteSeGrabaModificaYBorraConAuditoria()
        {
            var p = new SentClientesCtaBancaria.ClientesCtaBancaria();
            long cliente = DatosPartes.Cliente();
            long banco = DatosPartes.Referencia("BANCO", "CODBANCO", "NUMBANCO, DESBANCO", "'1', 'BANCO NACIONAL'");
            string cuenta = "CTA" + DatosPartes.Unico();
            // A CUENTABANCARIA row for this bank and account lets the left join in
            // DsRecorrerDescripcion fill DESCRIPCION.
            DatosPartes.Tabla("INSERT INTO CUENTABANCARIA(CODBANCO, NUMCUENTA, DESCRIPCION) VALUES (@p0, @p1, 'CAJA DE AHORRO')", banco, cuenta);
            Assert.True(p.Insertar(cliente, "PEREZ JUAN", banco, "BANCO NACIONAL", cuenta, "juan perez", Usu, Emp));
            Assert.Contains(p.DsRecorrerCodigo(Emp).Rows.Cast<DataRow>(), r => Convert.ToInt64(r["CODCLIENTE"]) == cliente);
            // Select filters the returned table in memory, and Single requires exactly one row for
            // this account.
            DataRow fila = p.DsRecorrerDescripcion(Emp, cliente).Select("NUMCUENTA = '" + cuenta + "'").Single();
            Assert.Equal("juan perez", fila["TITULAR"]);
            Assert.Equal("CAJA DE AHORRO", fila["DESCRIPCION"]);
            // Una cuenta que no está entre las cuentas bancarias de la empresa también se lista.
            Assert.True(p.Insertar(cliente, "PEREZ JUAN", banco, "BANCO NACIONAL", cuenta + "B", "juan perez", Usu, Emp));
            Assert.Equal("", p.DsRecorrerDescripcion(Emp, cliente).Select("NUMCUENTA = '" + cuenta + "B'").Single()["DESCRIPCION"]);

            // The bank code goes in as text to match Modificar's signature; with the same bank and
            // account only TITULAR changes.
            Assert.True(p.Modificar(cliente, "PEREZ JUAN", banco.ToString(), "BANCO NACIONAL", cuenta, "juan y ana perez", Usu, Emp));
            Assert.Equal("juan y ana perez", p.DsRecorrerDescripcion(Emp, cliente).Select("NUMCUENTA = '" + cuenta + "'").Single()["TITULAR"]);

            // opcion 0 deletes just this bank and account pair; the "B" account is left in place.
            Assert.True(p.Eliminar(cliente, "PEREZ JUAN", 0, banco.ToString(), "BANCO NACIONAL", cuenta, Usu, Emp));
            Assert.Empty(p.DsRecorrerDescripcion(Emp, cliente).Select("NUMCUENTA = '" + cuenta + "'"));
            // Matched on DESCRIPCION ending in the account number, because the insert and update
            // audit under the client code and the delete under the bank code. The "B" account's
            // audit text ends in "B", so it is excluded.
            DataTable auditoria = DatosPartes.Tabla("SELECT INSERTAR, MODIFICAR, ELIMINAR FROM AUDITORIATABLAS WHERE TABLA = 'Clientes Cta. Bancaria' AND DESCRIPCION LIKE @p0 ORDER BY CODIGO", "%" + cuenta);
            Assert.Equal(DatosPartes.AltaCambioBaja, DatosPartes.Marcas(auditoria));
            // Removes the CUENTABANCARIA row added at the start.
            DatosPartes.Tabla("DELETE FROM CUENTABANCARIA WHERE NUMCUENTA = @p0", cuenta);
        }

        [Fact]
        public void VendedorSeGrabaModificaYBorraConAuditoria()
        {
            var p = new SentVendedor.SentVendedor();
            string num = "V" + DatosPartes.Unico();
            Assert.True(p.Insertar(num, "vendedor " + num, "mcal lopez 123", "021 123", "0981 123", "1234567", "12.5", "1", "0", "0", Usu, Emp));
            long codigo = DatosPartes.Codigo("SELECT CODVENDEDOR FROM VENDEDOR WHERE NUMVENDEDOR = @p0", num);
            // "12.5" is expected back as 12.5, while the update's "2,75" gives 2.75, so both
            // separators are read as decimal here.
            Assert.Equal(12.5m, Convert.ToDecimal(DatosPartes.Valor("SELECT PORCENCOMI FROM VENDEDOR WHERE CODVENDEDOR = @p0", codigo)));
            Assert.Contains(p.DsRecorrerCodigo(Emp).Rows.Cast<DataRow>(), r => Convert.ToInt64(r[0]) == codigo);
            DataRow fila = p.DsRecorrerDescripcion(codigo).Rows[0];
            Assert.Equal("VENDEDOR " + num, fila["DESVENDEDOR"]);
            Assert.Equal("MCAL LOPEZ 123", fila["DIRECCION"]);
            // A user of "0" reads back as USUARIO 0; the update sets Usu and expects DESUSUARIO
            // ADMIN.
            Assert.Equal(0L, Convert.ToInt64(fila["USUARIO"]));

            Assert.True(p.Modificar(codigo, num, "vendedora " + num, "eusebio ayala", "021 123", "0981 123", "1234567", "2,75", "1", "1", Usu.ToString(), Usu, Emp));
            fila = p.DsRecorrerDescripcion(codigo).Rows[0];
            Assert.Equal("VENDEDORA " + num, fila["DESVENDEDOR"]);
            Assert.Equal("ADMIN", fila["DESUSUARIO"]);
            Assert.Equal(2.75m, Convert.ToDecimal(DatosPartes.Valor("SELECT PORCENCOMI FROM VENDEDOR WHERE CODVENDEDOR = @p0", codigo)));

            Assert.True(p.Eliminar(codigo, num, "VENDEDORA " + num, Usu, Emp));
            Assert.Equal(0, p.DsRecorrerDescripcion(codigo).Rows.Count);
            Assert.Equal(DatosPartes.AltaCambioBaja, DatosPartes.Marcas(DatosPartes.Auditado("Vendedor", num)));
        }

        [Fact]
        public void ClienteSeGrabaYModificaConAuditoria()
        {
            var p = new SentClientes.Clientes();
            string num = "C" + DatosPartes.Unico();
            string dni = DatosPartes.Unico();
            // The observation " buena pagadora \r\n" is expected stored trimmed, and the birth
            // date "20/05/1990" is read day first.
            Assert.True(p.Insertar(num, "maria", "gomez", "0", "15/03/2024", "20/05/1990", dni, dni + "-1", "-1", "palma 1", "palma 1", 0, "021 1", "0981 1", "", "maria@correo.py", "",
                "0", "0", "", "500000", "30", "0", "0", "CONTADO", " buena pagadora \r\n", "0", "0", "1", "0", "0", "centro", Usu, Emp));
            long codigo = DatosPartes.Codigo("SELECT CODCLIENTE FROM CLIENTES WHERE NUMCLIENTE = @p0", num);
            DataRow fila = DatosPartes.Tabla("SELECT NOMBRE, APELLIDO, CLIENTEEXENTO, LIMCREDITO, OBSERVACION, CONVERT(VARCHAR(10), FECHANACIMIENTO, 103) AS NACIMIENTO, CODVENDEDOR FROM CLIENTES WHERE CODCLIENTE = @p0", codigo).Rows[0];
            Assert.Equal("MARIA", fila["NOMBRE"]);
            Assert.Equal(1, Convert.ToInt32(fila["CLIENTEEXENTO"]));
            Assert.Equal(500000m, Convert.ToDecimal(fila["LIMCREDITO"]));
            Assert.Equal("buena pagadora", fila["OBSERVACION"]);
            // Style 103 formats the stored date as dd/mm/yyyy for comparison.
            Assert.Equal("20/05/1990", fila["NACIMIENTO"]);
            Assert.IsType<DBNull>(fila["CODVENDEDOR"]);

            // An empty birth date string is expected to store NULL in FECHANACIMIENTO.
            Assert.True(p.Modificar(codigo, num, "maria jose", "gomez", "0", "15/03/2024", "", dni, dni + "-1", "0", "palma 2", "palma 2", 0, "021 1", "0981 1", "", "maria@correo.py", "",
                "0", "0", "", "750000", "30", "0", "0", "CREDITO", "", "0", "0", "1", "0", "0", "centro", Usu, Emp));
            fila = DatosPartes.Tabla("SELECT NOMBRE, LIMCREDITO, FECHANACIMIENTO FROM CLIENTES WHERE CODCLIENTE = @p0", codigo).Rows[0];
            Assert.Equal("MARIA JOSE", fila["NOMBRE"]);
            Assert.Equal(750000m, Convert.ToDecimal(fila["LIMCREDITO"]));
            Assert.IsType<DBNull>(fila["FECHANACIMIENTO"]);
            // The two-argument overload changes only OBSERVACION and is expected to store it
            // trimmed.
            Assert.True(p.Modificar(codigo, " cliente nueva "));
            Assert.Equal("cliente nueva", DatosPartes.Valor("SELECT OBSERVACION FROM CLIENTES WHERE CODCLIENTE = @p0", codigo));

            // The audit NUMCODIGO joins number and DNI; no delete is audited because the row is
            // removed with direct SQL.
            Assert.Equal(new[] { "1,0,0", "0,1,0" }, DatosPartes.Marcas(DatosPartes.Auditado("Clientes", "Codigo = " + num + " DNI = " + dni)));
            DatosPartes.Tabla("DELETE FROM CLIENTES WHERE CODCLIENTE = @p0", codigo);
        }

        [Fact]
        public void ProveedorSeGrabaModificaYBorraConAuditoria()
        {
            var p = new SentProveedor.Proveedor();
            string num = DatosPartes.Unico(), dni = "1234";
            string ruc = "80" + num + "-1";
            // The apostrophe in "o'brien" is expected to come back as a space, giving "O BRIEN".
            Assert.True(p.Insertar(num, "o'brien", "ana", dni, ruc, "ruta 2", "0", "0", "021 2", "0981 2", "", "ana@correo.py", "", "0", "ANA OBRIEN", "proveedor de leche",
                "0", "0", "30", "5", "0", Usu, Emp));
            long codigo = DatosPartes.Codigo("SELECT CODPROVEEDOR FROM PROVEEDOR WHERE NUMPROVEEDOR = @p0", num);
            Assert.Contains(p.DsRecorrerCodigo(Emp).Rows.Cast<DataRow>(), r => Convert.ToInt64(r[0]) == codigo);
            DataRow fila = p.DsRecorrerDescripcion(codigo).Rows[0];
            Assert.Equal("O BRIEN", fila["APELLIDO"]);
            Assert.Equal("PROVEEDOR DE LECHE", fila["OBSERVACION"]);
            // UltimoNumero returns text that must parse to a number at least as large as the one
            // just inserted.
            Assert.True(long.Parse(p.UltimoNumero(Emp)) >= long.Parse(num));

            Assert.True(p.Modificar(codigo, num, "obrien", "ana maria", dni, ruc, "ruta 2 km 10", "0", "0", "021 2", "0981 2", "", "ana@correo.py", "", "0", "ANA OBRIEN", "",
                "0", "0", "30", "5", "0", Usu, Emp));
            fila = p.DsRecorrerDescripcion(codigo).Rows[0];
            Assert.Equal("ANA MARIA", fila["NOMBRE"]);
            Assert.Equal("RUTA 2 KM 10", fila["DIRECCION"]);

            // The delete is given the stored upper-case surname and name together with DNI and
            // RUC.
            Assert.True(p.Eliminar(codigo, num, dni, ruc, "OBRIEN", "ANA MARIA", Usu, Emp));
            Assert.Equal(0, p.DsRecorrerDescripcion(codigo).Rows.Count);
            // The provider's audit NUMCODIGO joins number, DNI and RUC, so the pattern must
            // rebuild that exact text.
            Assert.Equal(DatosPartes.AltaCambioBaja, DatosPartes.Marcas(DatosPartes.Auditado("Proveedor", "Codigo = " + num + " DNI = " + dni + " RUC = " + ruc)));
        }
    }
}
