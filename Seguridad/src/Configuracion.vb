Imports System.IO
Imports System.Xml

''' <summary>
''' Seguridad > Configuración > Sistema: the settings the forms keep in ElriVo.xml (window state
''' and colours of each form, the last session) listed by key; Grabar writes the edited values
''' back, Cancelar leaves the file as it was.
''' </summary>
Public Class Configuracion
    ''' <summary>
    ''' One row per add element, with its key in CLAVE and its value in VALOR. Edits made in the
    ''' grid land in these rows.
    ''' </summary>
    Dim dtConfiguracion As DataTable

    Private Function ArchivoConfiguracion() As FileInfo
        Dim pAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        ' The same ElriVo.xml, next to the assembly, that each form reads in Configuraciones and
        ' writes when it closes.
        Return New FileInfo(Path.GetDirectoryName(pAssembly.Location) & "\ElriVo.xml")
    End Function

    Private Sub Configuracion_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim doc As New XmlDocument
        dtConfiguracion = New DataTable("CONFIGURACION")
        dtConfiguracion.Columns.Add("CLAVE", GetType(String))
        dtConfiguracion.Columns.Add("VALOR", GetType(String))
        doc.Load(ArchivoConfiguracion.FullName)
        ' Elements other than add are skipped. An add element without a key or value attribute
        ' throws here.
        For Each nodo As XmlNode In doc("configuration")("Usuario")
            If nodo.Name = "add" Then
                dtConfiguracion.Rows.Add(nodo.Attributes.GetNamedItem("key").Value, nodo.Attributes.GetNamedItem("value").Value)
            End If
        Next
        dgConfiguracion.DataSource = dtConfiguracion
        dgConfiguracion.Columns("CLAVE").HeaderText = "Clave"
        ' The key can't be edited, so every row still matches an element when Grabar runs.
        dgConfiguracion.Columns("CLAVE").ReadOnly = True
        dgConfiguracion.Columns("CLAVE").Width = 220
        dgConfiguracion.Columns("VALOR").HeaderText = "Valor"
        dgConfiguracion.Columns("VALOR").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
    End Sub

    Private Sub Grabar()
        Dim fi As FileInfo = ArchivoConfiguracion()
        Dim doc As New XmlDocument
        ' Commits the cell being edited, so its text is in dtConfiguracion before the rows are
        ' read.
        dgConfiguracion.EndEdit()
        ' The file is loaded again, so only the value attributes of matching keys change and the
        ' rest is kept as it is now on disk.
        doc.Load(fi.FullName)
        For Each nodo As XmlNode In doc("configuration")("Usuario")
            If nodo.Name = "add" Then
                For Each fila As DataRow In dtConfiguracion.Rows
                    ' Every row is compared with every element, so duplicate keys in the file all
                    ' receive the same value.
                    If fila("CLAVE") = nodo.Attributes.GetNamedItem("key").Value Then
                        nodo.Attributes.GetNamedItem("value").Value = fila("VALOR").ToString
                    End If
                Next
            End If
        Next
        doc.Save(fi.FullName)
        Mensaje("Configuración guardada")
    End Sub

    Private Sub cmdGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGrabar.Click
        Grabar()
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
