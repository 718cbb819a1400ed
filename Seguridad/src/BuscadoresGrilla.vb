Imports System.Data.SqlClient

''' <summary>
''' Lookup grid that MdBuscador.Buscar_Tabla opens. It lists the rows of Principal.NombretablaBus
''' (code, number, description and up to four more columns) for the current company; the text
''' typed above the grid filters the descriptions. Enter or a double click chooses the row,
''' Esc closes without a choice.
''' </summary>
Public Class BuscadoresGrilla
    Public Titulo_Buscador As String = ""
    ''' <summary>
    ''' Condition on the rows. One that ends in "=" ("S.CODEMPRESA = ", "EMPRESA = ") gets the
    ''' company code appended; empty means "CODEMPRESA = " and the company code.
    ''' </summary>
    Public sentencia_where As String = ""
    ''' <summary>
    ''' Appended as written after the WHERE clause as GROUP BY and HAVING text; an empty value
    ''' leaves that clause out of the query.
    ''' </summary>
    Public group_by As String = ""
    Public having As String = ""
    ''' <summary>
    ''' Each non-empty expression is added to the SELECT list as CAMPO1 to CAMPO4, and the matching
    ''' Text field becomes its column header. An empty one leaves the column out, and the matching
    ''' Resultado field is then not set.
    ''' </summary>
    Public opCampo1 As String = ""
    Public opCampo2 As String = ""
    Public opCampo3 As String = ""
    Public opCampo4 As String = ""
    Public opCampo1Text As String = ""
    Public opCampo2Text As String = ""
    Public opCampo3Text As String = ""
    Public opCampo4Text As String = ""
    ''' <summary>
    ''' Put into the search box before the first load, so the list opens already filtered by it.
    ''' </summary>
    Public PrimerasPalabras As String = ""

    ''' <summary>
    ''' Filled only by Elegir. After Cancel or Esc it is still the new, unfilled instance.
    ''' </summary>
    Private Resultado As New parametros
    Private ser As New BD.ABD
    Private sqlc As New SqlConnection
    ''' <summary>
    ''' Replaced on every Cargar. Elegir checks its columns to know which CAMPO values exist.
    ''' </summary>
    Private dtBusqueda As New DataTable("BUSQUEDA")

    Public ReadOnly Property ResultadoBusqueda() As parametros
        Get
            Return Resultado
        End Get
    End Property

    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Titulo_Buscador <> "" Then Me.Text = Titulo_Buscador
        txtBuscar.Text = PrimerasPalabras
        Cargar()
        txtBuscar.Focus()
        ' Moves the caret after the preset words, so typing continues them instead of replacing
        ' them.
        txtBuscar.SelectionStart = txtBuscar.Text.Length
    End Sub

    Private Sub Cargar()
        Dim cmd As New SqlCommand
        Dim sql As String
        Dim condicion As String = sentencia_where
        ' The company code is always sent as the @CODEMPRESA parameter. A condition such as
        ' "CODEMPRESA > 0" does not end in "=", so it is kept unchanged and the parameter goes
        ' unused.
        If condicion.Trim = "" Then condicion = "CODEMPRESA = "
        If condicion.TrimEnd.EndsWith("=") Then condicion = condicion & "@CODEMPRESA"

        ' Column, table and condition texts are joined into the SQL as given. Only the search text
        ' and the company code travel as parameters.
        sql = "SELECT " & Principal.CodigoBus & " AS CODIGO, " & Principal.NumCodigoBus & " AS NUMERO, " &
              Principal.DescripcionBus & " AS DESCRIPCION"
        If opCampo1 <> "" Then sql = sql & ", " & opCampo1 & " AS CAMPO1"
        If opCampo2 <> "" Then sql = sql & ", " & opCampo2 & " AS CAMPO2"
        If opCampo3 <> "" Then sql = sql & ", " & opCampo3 & " AS CAMPO3"
        If opCampo4 <> "" Then sql = sql & ", " & opCampo4 & " AS CAMPO4"
        sql = sql & " FROM " & Principal.NombretablaBus &
              " WHERE " & condicion & " AND " & Principal.DescripcionBus & " LIKE @BUSCAR "
        If group_by <> "" Then sql = sql & " GROUP BY " & group_by
        If having <> "" Then sql = sql & " HAVING " & having
        sql = sql & " ORDER BY " & Principal.DescripcionBus

        ' A fresh table each time, so columns from an earlier query with other CAMPO fields do not
        ' remain.
        dtBusqueda = New DataTable("BUSQUEDA")
        Try
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' The trimmed text is wrapped in % on both sides, so it matches anywhere in the
            ' description. Empty text gives "%%", which matches every non-null description.
            cmd.Parameters.AddWithValue("@BUSCAR", "%" & txtBuscar.Text.Trim & "%")
            cmd.Parameters.AddWithValue("@CODEMPRESA", Principal.EmpCodigo)
            Dim da As New SqlDataAdapter(cmd)
            da.Fill(dtBusqueda)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
        Finally
            ser.Cerrar(sqlc)
        End Try

        dgBuscar.DataSource = dtBusqueda
        ' CODIGO is hidden but stays in the row, because Elegir reads it.
        If dgBuscar.Columns.Contains("CODIGO") Then dgBuscar.Columns("CODIGO").Visible = False
        If dgBuscar.Columns.Contains("NUMERO") Then dgBuscar.Columns("NUMERO").HeaderText = "Código"
        If dgBuscar.Columns.Contains("DESCRIPCION") Then
            dgBuscar.Columns("DESCRIPCION").HeaderText = "Descripción"
            dgBuscar.Columns("DESCRIPCION").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        End If
        If dgBuscar.Columns.Contains("CAMPO1") Then dgBuscar.Columns("CAMPO1").HeaderText = opCampo1Text
        If dgBuscar.Columns.Contains("CAMPO2") Then dgBuscar.Columns("CAMPO2").HeaderText = opCampo2Text
        If dgBuscar.Columns.Contains("CAMPO3") Then dgBuscar.Columns("CAMPO3").HeaderText = opCampo3Text
        If dgBuscar.Columns.Contains("CAMPO4") Then dgBuscar.Columns("CAMPO4").HeaderText = opCampo4Text
    End Sub

    Private Sub Elegir()
        ' With no current row, nothing is chosen and the dialog stays open.
        If dgBuscar.CurrentRow Is Nothing Then Exit Sub
        Dim fila As DataRowView = CType(dgBuscar.CurrentRow.DataBoundItem, DataRowView)
        If fila Is Nothing Then Exit Sub
        Resultado.CodigoBuscar = fila("CODIGO").ToString.Trim
        Resultado.NumeroBuscar = fila("NUMERO").ToString.Trim
        Resultado.DescripcionBuscar = fila("DESCRIPCION").ToString.Trim
        If dtBusqueda.Columns.Contains("CAMPO1") Then Resultado.Campo1 = fila("CAMPO1").ToString.Trim
        If dtBusqueda.Columns.Contains("CAMPO2") Then Resultado.Campo2 = fila("CAMPO2").ToString.Trim
        If dtBusqueda.Columns.Contains("CAMPO3") Then Resultado.Campo3 = fila("CAMPO3").ToString.Trim
        If dtBusqueda.Columns.Contains("CAMPO4") Then Resultado.Campo4 = fila("CAMPO4").ToString.Trim
        ' OK tells the caller that ResultadoBusqueda now holds the chosen row.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub txtBuscar_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBuscar.TextChanged
        ' Every keystroke runs the whole query again against the database.
        If Me.Visible Then Cargar()
    End Sub

    Private Sub txtBuscar_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBuscar.KeyDown
        Select Case e.KeyCode
            ' Down hands focus to the grid, so the arrow keys browse the rows.
            Case Keys.Down
                dgBuscar.Focus()
                e.Handled = True
            ' Enter in the search box picks the grid's current row without moving focus.
            Case Keys.Enter
                Elegir()
                e.Handled = True
        End Select
    End Sub

    Private Sub dgBuscar_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dgBuscar.KeyDown
        If e.KeyCode = Keys.Enter Then
            Elegir()
            e.Handled = True
        End If
    End Sub

    Private Sub dgBuscar_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgBuscar.CellDoubleClick
        ' A double click on the header row gives RowIndex -1 and is ignored.
        If e.RowIndex >= 0 Then Elegir()
    End Sub

    Private Sub cmdAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAceptar.Click
        Elegir()
    End Sub

    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
