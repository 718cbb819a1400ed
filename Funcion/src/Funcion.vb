Imports System.Data.SqlClient
Imports System.Globalization
Imports QRCoder

Public Class Funcion
    Private ser As New BD.ABD
    Private sqlc As New SqlConnection
    Private cmd As New SqlCommand
    Private da As SqlDataAdapter

#Region "Tablas"

    ''' <summary>
    ''' Valor de campo en la fila de tabla cuya condicion es igual a valor, de la empresa.
    ''' campo y condicion se escriben tal cual en la sentencia:
    ''' SELECT RTRIM(campo) FROM tabla WHERE condicion = valor AND CODEMPRESA = codEmpresa.
    ''' Se lee la última columna de la primera fila; sin fila o con NULL devuelve "0".
    ''' </summary>
    Public Function Descripcion_Tabla(ByVal campo As String, ByVal tabla As String, ByVal condicion As String, ByVal valor As Object, ByVal codEmpresa As Long) As String
        Return Descripcion(campo, tabla, condicion & " = @VALOR AND CODEMPRESA = @CODEMPRESA", valor, codEmpresa)
    End Function

    ''' <summary>
    ''' Como Descripcion_Tabla, para tablas de otra base (sin CODEMPRESA):
    ''' SELECT RTRIM(campo) FROM tabla WHERE condicion = valor.
    ''' </summary>
    Public Function Descripcion_TablaOtro(ByVal campo As String, ByVal tabla As String, ByVal condicion As String, ByVal valor As Object, ByVal codEmpresa As Long) As String
        Return Descripcion(campo, tabla, condicion & " = @VALOR", valor, codEmpresa)
    End Function

    Private Function Descripcion(ByVal campo As String, ByVal tabla As String, ByVal condicion As String, ByVal valor As Object, ByVal codEmpresa As Long) As String
        Dim resultado As String = "0"
        Try
            ser.Abrir(sqlc)
            cmd = New SqlCommand("SELECT RTRIM(" & campo & ") FROM " & tabla & " WHERE " & condicion, sqlc)
            cmd.Parameters.AddWithValue("@VALOR", Convert.ToString(valor))
            cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
            Dim dr As SqlDataReader = cmd.ExecuteReader
            If dr.Read Then
                If Not IsDBNull(dr(dr.FieldCount - 1)) Then resultado = CStr(dr(dr.FieldCount - 1))
            End If
            dr.Close()
        Catch ex As Exception
            resultado = "0"
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' Código (mayor) de campo en las filas de tabla cuya condicion es igual a valor, de la empresa;
    ''' 0 si no hay. valor va entre comillas tal cual:
    ''' SELECT ISNULL(MAX(campo), 0) FROM tabla WHERE condicion = 'valor' AND CODEMPRESA = codEmpresa.
    ''' </summary>
    Public Function Validar_Tabla(ByVal campo As String, ByVal tabla As String, ByVal condicion As String, ByVal valor As Object, ByVal codEmpresa As Long) As Long
        Dim resultado As Long = 0
        Try
            ser.Abrir(sqlc)
            cmd = New SqlCommand("SELECT ISNULL(MAX(" & campo & "), 0) FROM " & tabla & " WHERE " & condicion & " = '" & Convert.ToString(valor) & "' AND CODEMPRESA = @CODEMPRESA", sqlc)
            cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
            resultado = CLng(cmd.ExecuteScalar)
        Catch ex As Exception
            resultado = 0
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' Cantidad de filas de tabla con condicion igual a valor, de la empresa.
    ''' </summary>
    Public Function Cantidad_De_Registros(ByVal campo As String, ByVal tabla As String, ByVal condicion As String, ByVal valor As Object, ByVal codEmpresa As Long) As Long
        Dim resultado As Long = 0
        Try
            ser.Abrir(sqlc)
            cmd = New SqlCommand("SELECT COUNT(" & campo & ") FROM " & tabla & " WHERE " & condicion & " = @VALOR AND CODEMPRESA = @CODEMPRESA", sqlc)
            cmd.Parameters.AddWithValue("@VALOR", Convert.ToString(valor))
            cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
            resultado = CLng(cmd.ExecuteScalar)
        Catch ex As Exception
            resultado = 0
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' Mayor valor de campo en tabla (0 si está vacía).
    ''' </summary>
    Public Function Maximo(ByVal campo As String, ByVal tabla As String) As Long
        Try
            ser.Abrir(sqlc)
            cmd = New SqlCommand("SELECT ISNULL(MAX(" & campo & "), 0) FROM " & tabla, sqlc)
            Return CLng(cmd.ExecuteScalar)
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Siguiente valor de campo en tabla, leído por la conexión abierta cnn.
    ''' </summary>
    Public Function MaximoMas1(ByVal campo As String, ByVal tabla As String, ByVal cnn As SqlConnection) As Long
        Dim comando As New SqlCommand("SELECT ISNULL(MAX(" & campo & "), 0) + 1 FROM " & tabla, cnn)
        Return CLng(comando.ExecuteScalar)
    End Function

    ''' <summary>
    ''' Ejecuta la sentencia en una transacción; True si se grabó todo.
    ''' </summary>
    Public Function Insertar(ByVal sql As String) As Boolean
        Dim myTrans As SqlTransaction = Nothing
        Try
            ser.Abrir(sqlc)
            myTrans = sqlc.BeginTransaction
            cmd = New SqlCommand(sql, sqlc, myTrans)
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            If myTrans IsNot Nothing Then
                Try
                    myTrans.Rollback()
                Catch
                End Try
            End If
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Primera columna de la primera fila de la consulta (Nothing sin filas).
    ''' </summary>
    Public Function ExecuteScalar(ByVal sql As String) As Object
        Try
            ser.Abrir(sqlc)
            cmd = New SqlCommand(sql, sqlc)
            Return cmd.ExecuteScalar
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function CargarDataTable(ByVal sql As String) As DataTable
        Dim dt As New DataTable
        Try
            ser.Abrir(sqlc)
            cmd = New SqlCommand(sql, sqlc)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Fecha del servidor como dd/mm/aaaa.
    ''' </summary>
    Public Function FunFechaServidor() As String
        Return CStr(ExecuteScalar("SELECT CONVERT(VARCHAR(10), GETDATE(), 103)"))
    End Function

#End Region

#Region "Validaciones de formularios"

    ''' <summary>
    ''' Muestra en etiqueta la descripción (campoDescripcion) de la fila de tabla cuyo campoNumero
    ''' es el texto escrito. Devuelve "0" (nada que mostrar) o el aviso si no existe.
    ''' </summary>
    Public Function descripcion_rango(ByVal texto As Control, ByVal etiqueta As Label, ByVal campoNumero As String, ByVal tabla As String, ByVal campoDescripcion As String, ByVal codEmpresa As Long) As String
        etiqueta.Text = ""
        If texto.Text.Trim = "" Then Return "0"
        Dim dt As DataTable = Buscar(campoNumero, campoDescripcion, tabla, campoNumero, texto.Text.Trim, codEmpresa)
        If dt.Rows.Count = 0 Then Return "No existe " & texto.Text.Trim
        etiqueta.Text = CStr(dt.Rows(0)(1))
        Return "0"
    End Function

    ''' <summary>
    ''' Al crear un registro (boton con "&amp;Grabar"), avisa si el número escrito ya existe en la
    ''' empresa, y vuelve a pedirlo; si no, sigue en la descripción. Devuelve "0" o el aviso.
    ''' </summary>
    Public Function crear_validated_codigo(ByVal boton As Control, ByVal txtNumero As Control, ByVal txtDescripcion As Control, ByVal campoCodigo As String, ByVal tabla As String, ByVal campoNumero As String, ByVal codEmpresa As Long) As String
        If Not boton.Enabled Or boton.Text <> "&Grabar" Or txtNumero.Text.Trim = "" Then Return "0"
        Dim dt As DataTable = Buscar(campoCodigo, campoNumero, tabla, campoNumero, txtNumero.Text.Trim, codEmpresa)
        If dt.Rows.Count > 0 Then
            txtNumero.Text = ""
            txtNumero.Focus()
            Return "Código ya existe"
        End If
        txtDescripcion.Focus()
        Return "0"
    End Function

    ''' <summary>
    ''' Código de otra tabla escrito por su número: pone el código en txtCodigo.Tag y la descripción
    ''' en etiqueta. Devuelve "0" o el aviso si no existe.
    ''' </summary>
    Public Function validacion_codigo_tabla_dependiente(ByVal boton As Control, ByVal txtCodigo As Control, ByVal etiqueta As Control, ByVal campoCodigo As String, ByVal tabla As String, ByVal campoDescripcion As String, ByVal campoNumero As String, ByVal codEmpresa As Long) As String
        If Not boton.Enabled Then Return "0"
        txtCodigo.Tag = 0
        etiqueta.Text = ""
        If txtCodigo.Text.Trim = "" Then Return "0"
        Dim dt As DataTable = Buscar(campoCodigo, campoDescripcion, tabla, campoNumero, txtCodigo.Text.Trim, codEmpresa)
        If dt.Rows.Count = 0 Then
            Dim aviso As String = "No existe " & txtCodigo.Text.Trim
            txtCodigo.Text = ""
            txtCodigo.Focus()
            Return aviso
        End If
        txtCodigo.Tag = dt.Rows(0)(0)
        etiqueta.Text = CStr(dt.Rows(0)(1))
        Return "0"
    End Function

    Private Function Buscar(ByVal campo1 As String, ByVal campo2 As String, ByVal tabla As String, ByVal condicion As String, ByVal valor As String, ByVal codEmpresa As Long) As DataTable
        Dim dt As New DataTable
        Try
            ser.Abrir(sqlc)
            cmd = New SqlCommand("SELECT " & campo1 & ", RTRIM(" & campo2 & ") FROM " & tabla & " WHERE " & condicion & " = @VALOR AND CODEMPRESA = @CODEMPRESA", sqlc)
            cmd.Parameters.AddWithValue("@VALOR", valor)
            cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dt
    End Function

#End Region

#Region "Acceso"

    ''' <summary>
    ''' Fila del usuario en la empresa por su nombre (con su contraseña, que compara el llamador),
    ''' abierta hasta que se cierre el lector.
    ''' </summary>
    Public Function usuario(ByVal desUsuario As String, ByVal password As String, ByVal codEmpresa As Object) As SqlDataReader
        Dim cnn As SqlConnection = ser.Abrir()
        Dim comando As New SqlCommand("SELECT CODUSUARIO AS codigo, RTRIM(DESUSUARIO) AS usuario, RTRIM(PASSUSUARIO) AS password, " &
            "NIVELCUENTA AS nivel, CODEMPRESA AS empresa, ISNULL(CADUCA, 0) AS caduca, ISNULL(HABILITADO, 0) AS habilitado, " &
            "ISNULL(CONVERT(VARCHAR(10), FECHACADUCIDAD, 103), '') AS fechaCaducidad " &
            "FROM USUARIO WHERE DESUSUARIO = @USUARIO AND CODEMPRESA = @CODEMPRESA", cnn)
        comando.Parameters.AddWithValue("@USUARIO", If(desUsuario, ""))
        comando.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
        Try
            Return comando.ExecuteReader(CommandBehavior.CloseConnection)
        Catch
            cnn.Close()
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Empresas para el combo de Acceso: tabla "Table" con CODIGO y NOMBRE.
    ''' </summary>
    Public Function Empresa() As DataSet
        Return Lista("SELECT CODEMPRESA AS CODIGO, RTRIM(NOMFANTASIA) AS NOMBRE FROM EMPRESA ORDER BY CODEMPRESA", Nothing)
    End Function

    ''' <summary>
    ''' Sucursales de la empresa: tabla "Table" con CODIGO y NOMBRE.
    ''' </summary>
    Public Function Sucursal(ByVal codEmpresa As Object) As DataSet
        Return Lista("SELECT CODSUCURSAL AS CODIGO, RTRIM(DESSUCURSAL) AS NOMBRE FROM SUCURSAL WHERE CODEMPRESA = @CODEMPRESA ORDER BY CODSUCURSAL", codEmpresa)
    End Function

    Private Function Lista(ByVal sql As String, ByVal codEmpresa As Object) As DataSet
        Dim ds As New DataSet
        Try
            ser.Abrir(sqlc)
            cmd = New SqlCommand(sql, sqlc)
            If codEmpresa IsNot Nothing Then cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
            da = New SqlDataAdapter(cmd)
            da.Fill(ds)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Sucursal a la que pertenece el usuario (Nothing si no tiene).
    ''' </summary>
    Public Function UsuarioSucursal(ByVal codEmpresa As Object, ByVal codUsuario As Object) As Object
        Try
            ser.Abrir(sqlc)
            cmd = New SqlCommand("SELECT CODSUCURSALPERTENECE FROM USUARIO WHERE CODUSUARIO = @CODUSUARIO AND CODEMPRESA = @CODEMPRESA", sqlc)
            cmd.Parameters.AddWithValue("@CODUSUARIO", Val(codUsuario))
            cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
            Dim codigo As Object = cmd.ExecuteScalar
            If IsDBNull(codigo) Then codigo = Nothing
            Return codigo
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

#End Region

#Region "Números"

    ''' <summary>
    ''' El importe redondeado a los decimales de la moneda (0 si es nulo).
    ''' </summary>
    Public Function Ajuste(ByVal valor As Object, ByVal decimales As Integer) As Object
        If valor Is Nothing OrElse IsDBNull(valor) Then Return 0D
        Return Math.Round(CDec(valor), decimales, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' El importe redondeado como texto con separador de miles y los decimales de la moneda.
    ''' </summary>
    Public Function AjusteDecimalesString(ByVal valor As Object, ByVal decimales As Integer) As String
        Return FormatNumber(Ajuste(valor, decimales), decimales)
    End Function

    ''' <summary>
    ''' Importe en letras: 1500 = "UN MIL QUINIENTOS"; los decimales van como "CON 50/100".
    ''' </summary>
    Public Shared Function NumeroaLetras(ByVal numero As Object) As String
        Dim importe As Decimal = Math.Abs(CDec(numero))
        Dim entero As Decimal = Decimal.Truncate(importe)
        Dim letras As String
        If entero = 0 Then letras = "CERO" Else letras = Letras999999999999(entero)
        Dim centimos As Decimal = Math.Round((importe - entero) * 100)
        If centimos > 0 Then letras = letras & " CON " & centimos.ToString("00") & "/100"
        Return letras
    End Function

    Private Shared ReadOnly Unidades() As String = {"", "UN", "DOS", "TRES", "CUATRO", "CINCO", "SEIS", "SIETE", "OCHO", "NUEVE", "DIEZ",
        "ONCE", "DOCE", "TRECE", "CATORCE", "QUINCE", "DIECISEIS", "DIECISIETE", "DIECIOCHO", "DIECINUEVE", "VEINTE",
        "VEINTIUN", "VEINTIDOS", "VEINTITRES", "VEINTICUATRO", "VEINTICINCO", "VEINTISEIS", "VEINTISIETE", "VEINTIOCHO", "VEINTINUEVE"}
    Private Shared ReadOnly Decenas() As String = {"", "", "", "TREINTA", "CUARENTA", "CINCUENTA", "SESENTA", "SETENTA", "OCHENTA", "NOVENTA"}
    Private Shared ReadOnly Centenas() As String = {"", "CIENTO", "DOSCIENTOS", "TRESCIENTOS", "CUATROCIENTOS", "QUINIENTOS", "SEISCIENTOS", "SETECIENTOS", "OCHOCIENTOS", "NOVECIENTOS"}

    ' De 1 a 999; "UN" al final se dice "UNO" salvo delante de MIL o MILLONES.
    Private Shared Function Letras999(ByVal n As Integer, ByVal apocope As Boolean) As String
        Dim texto As String
        If n = 100 Then Return "CIEN"
        texto = Centenas(n \ 100)
        Dim resto As Integer = n Mod 100
        If resto > 0 Then
            Dim parte As String
            If resto < 30 Then
                parte = Unidades(resto)
            Else
                parte = Decenas(resto \ 10)
                If resto Mod 10 > 0 Then parte = parte & " Y " & Unidades(resto Mod 10)
            End If
            If Not apocope And parte.EndsWith("UN") Then parte = parte & "O"
            texto = (texto & " " & parte).Trim
        End If
        Return texto
    End Function

    Private Shared Function Letras999999999999(ByVal n As Decimal) As String
        Dim millones As Integer = CInt(Decimal.Truncate(n / 1000000D))
        Dim miles As Integer = CInt(Decimal.Truncate((n Mod 1000000D) / 1000D))
        Dim resto As Integer = CInt(n Mod 1000D)
        Dim texto As String = ""
        If millones > 0 Then
            If millones >= 1000 Then
                texto = Letras999(millones \ 1000, True) & " MIL"
                If millones Mod 1000 > 0 Then texto = texto & " " & Letras999(millones Mod 1000, True)
            Else
                texto = Letras999(millones, True)
            End If
            If millones = 1 Then texto = texto & " MILLON" Else texto = texto & " MILLONES"
        End If
        If miles > 0 Then texto = texto & " " & Letras999(miles, True) & " MIL"
        If resto > 0 Then texto = texto & " " & Letras999(resto, False)
        Return texto.Trim
    End Function

#End Region

#Region "Colores"

    ''' <summary>
    ''' Componentes de un color guardado como nombre (Color.Name: "Red" o ARGB en hexadecimal
    ''' "ff8080ff") o como número ARGB.
    ''' </summary>
    Public Function ColorRed(ByVal color As Object) As Integer
        Return Colorde(color).R
    End Function

    Public Function ColorGreen(ByVal color As Object) As Integer
        Return Colorde(color).G
    End Function

    Public Function ColorBlue(ByVal color As Object) As Integer
        Return Colorde(color).B
    End Function

    Private Function Colorde(ByVal color As Object) As Color
        Dim texto As String = Convert.ToString(color).Trim
        Dim argb As Integer
        If Integer.TryParse(texto, argb) Then Return Drawing.Color.FromArgb(argb)
        If texto.Length = 8 AndAlso Integer.TryParse(texto, NumberStyles.HexNumber, CultureInfo.InvariantCulture, argb) Then Return Drawing.Color.FromArgb(argb)
        Return Drawing.Color.FromName(texto)
    End Function

#End Region

#Region "Documentos electrónicos"

    ''' <summary>
    ''' Imagen PNG del código QR del texto.
    ''' </summary>
    Public Function generar(ByVal qr As String) As Byte()
        Using generador As New QRCodeGenerator
            Using datos As QRCodeData = generador.CreateQrCode(qr, QRCodeGenerator.ECCLevel.M)
                Return New PngByteQRCode(datos).GetGraphic(5)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' El CDC (44 dígitos) en grupos de 4 separados por un espacio, como se imprime en el KuDE.
    ''' </summary>
    Public Function cdcpartir(ByVal cdc As Object) As String
        Dim texto As String = Convert.ToString(cdc).Trim
        Dim partes As New List(Of String)
        For i As Integer = 0 To texto.Length - 1 Step 4
            partes.Add(texto.Substring(i, Math.Min(4, texto.Length - i)))
        Next
        Return String.Join(" ", partes)
    End Function

    ''' <summary>
    ''' True si el tipo de comprobante se emite como documento electrónico (TIPOCOMPROBANTE.ELECTRONICO = 1).
    ''' </summary>
    Public Function esElectronico(ByVal codComprobante As Integer) As Boolean
        Try
            ser.Abrir(sqlc)
            cmd = New SqlCommand("SELECT ISNULL(ELECTRONICO, 0) FROM TIPOCOMPROBANTE WHERE CODCOMPROBANTE = @CODCOMPROBANTE", sqlc)
            cmd.Parameters.AddWithValue("@CODCOMPROBANTE", codComprobante)
            Return CLng(If(cmd.ExecuteScalar, 0)) = 1
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

#End Region

End Class
