Imports System.Data.SqlClient
Imports System.Xml

''' <summary>
''' Los datos de la cadena de conexión "Conect" de Total.xml: Cliente (workstation id), Servidor
''' (data source), BaseDatos (initial catalog), Usuario y Contraseña. Al crearse lee los de
''' Total.xml por BD.ABD; guardarDatosConeccion los escribe en otro archivo de ese formato.
''' </summary>
Public Class Coneccion
    Public Property Cliente() As String = ""
    Public Property Servidor() As String = ""
    Public Property BaseDatos() As String = ""
    Public Property Usuario() As String = ""
    Public Property Contraseña() As String = ""

    Public Sub New()
        Dim ser As New BD.ABD
        Try
            ser.Leer()
        Catch ex As Exception
            Exit Sub ' without a readable Total.xml the fields stay empty
        End Try
        Dim cadena As New SqlConnectionStringBuilder(ser.Conect)
        Cliente = cadena.WorkstationID
        Servidor = cadena.DataSource
        BaseDatos = cadena.InitialCatalog
        Usuario = cadena.UserID
        Contraseña = cadena.Password
    End Sub

    ''' <summary>
    ''' Escribe la cadena de conexión con estos datos en la clave "Conect" del XML de la ruta
    ''' carpeta (configuration/Usuario/add), creando el archivo o la clave si faltan. Sin Usuario
    ''' la conexión usa la seguridad integrada.
    ''' </summary>
    Public Sub guardarDatosConeccion(ByVal carpeta As String)
        Dim cadena As New SqlConnectionStringBuilder With {.WorkstationID = Cliente, .DataSource = Servidor, .InitialCatalog = BaseDatos}
        If Usuario = "" Then
            cadena.IntegratedSecurity = True
        Else
            cadena.UserID = Usuario
            cadena.Password = Contraseña
        End If
        Dim doc As New XmlDocument
        If IO.File.Exists(carpeta) Then doc.Load(carpeta) Else doc.LoadXml("<?xml version=""1.0"" encoding=""utf-8""?><configuration><Usuario /></configuration>")
        Dim nodo As XmlElement = doc.SelectSingleNode("configuration/Usuario/add[@key='Conect']")
        If nodo Is Nothing Then
            nodo = doc.CreateElement("add")
            nodo.SetAttribute("key", "Conect")
            doc.SelectSingleNode("configuration/Usuario").AppendChild(nodo)
        End If
        nodo.SetAttribute("value", cadena.ConnectionString)
        doc.Save(carpeta)
    End Sub
End Class
