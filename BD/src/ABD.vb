Imports System.Data.SqlClient

Public Class ABD
    ''' <summary>
    ''' Stays empty until Leer finds a matching key. If Total.xml has no "Conect" entry, Abrir uses
    ''' whatever value this field already holds.
    ''' </summary>
    Private _Conect As String = ""

    Public Property Conect() As String
        Get
            Return _Conect
        End Get
        Set(ByVal value As String)
            _Conect = value
        End Set
    End Property

    ''' <summary>
    ''' Reads Total.xml from the folder of the assembly that contains this class. If several add
    ''' elements under configuration/Usuario have key "Conect", the last one wins. A missing file, a
    ''' missing configuration/Usuario element or an add without a key attribute throws.
    ''' </summary>
    Public Sub Leer()
        Dim asm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
        Dim fullpath As String = asm.Location
        Dim direccion As String = fullpath
        direccion = IO.Path.GetDirectoryName(fullpath)
        Dim fi As New IO.FileInfo(direccion + "\Total.xml")
        Dim xmLd As New Xml.XmlDocument()
        xmLd.Load(fi.FullName)
        For Each nodo As Xml.XmlNode In xmLd("configuration")("Usuario")
            If nodo.Name = "add" Then
                If nodo.Attributes.GetNamedItem("key").Value = "Conect" Then
                    Conect = nodo.Attributes.GetNamedItem("value").Value
                End If
            End If
        Next
    End Sub

    Public Sub Abrir(ByRef cnn As SqlConnection)
        If cnn Is Nothing Then cnn = New SqlConnection
        ' An open connection is returned unchanged. Other non-closed states are closed first,
        ' because ConnectionString can only be set while the connection is closed.
        If cnn.State = ConnectionState.Open Then Exit Sub
        If cnn.State <> ConnectionState.Closed Then cnn.Close()
        ' Total.xml is reread on every open, so an edited file takes effect on the next
        ' connection.
        Leer()
        cnn.ConnectionString = Conect
        cnn.Open()
    End Sub

    ''' <summary>
    ''' The caller owns the returned open connection and must close it, for example with Cerrar.
    ''' </summary>
    Public Function Abrir() As SqlConnection
        Dim cnn As New SqlConnection
        Abrir(cnn)
        Return cnn
    End Function

    Public Sub Cerrar(ByRef cnn As SqlConnection)
        If cnn Is Nothing Then Exit Sub
        ' The connection is closed but not disposed, so the same object can be passed to Abrir
        ' again.
        If cnn.State <> ConnectionState.Closed Then cnn.Close()
    End Sub
End Class
