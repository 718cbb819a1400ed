' Shows a read-only grid of the rows that velneLin.Monitoreo returns for Principal.EmpCodigo and
' today's date, and refreshes it on every timer tick. Load builds an empty five-column table,
' binds it, then starts the timer. Each tick replaces the table with a new query result and
' rebinds the grid only when the row count changes, selecting the last row. Closing stops the
' timer before closing the connection that every tick passes to the query.
Imports MetroFramework
Imports System.Data.SqlClient
Imports System.Windows.Forms


Public Class MonitoreoSucesosOnLine
    Dim velneLin As New VelneLin.Auditoria
    ''' <summary>
    ''' This connection is passed to Monitoreo on each tick and is closed only when the form closes.
    ''' </summary>
    Dim cnn As New SqlClient.SqlConnection
    ''' <summary>
    ''' Created in MakeTableDetalle, then replaced by the query result on each tick.
    ''' </summary>
    Dim dtDetalle As DataTable

    ''' <summary>
    ''' Rebuilds the grid's table style. Any error is swallowed so a resize never fails.
    ''' </summary>
    Private Sub _Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Try
            MakeStyleDetalle()
        Catch ex As Exception
        End Try
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Character code 27 is Escape. Texto attaches this handler with AddHandler rather than a
    ''' Handles clause.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Select Case Asc(e.KeyChar)
            Case 27
                Close()
        End Select
    End Sub
    Private Sub Limpiar()
        dtDetalle.Rows.Clear()
        dgDetalle.DataSource = dtDetalle
        dgDetalle.TableStyles.Clear()
    End Sub

    Private Sub Texto()

        Principal.AsignarEventos(Me)

        Label1.Font = New Font("Microsoft Sans Serif", 12, FontStyle.Bold)
        Label1.Font = New Font("Microsoft Sans Serif", 12, FontStyle.Bold)
        Label1.ForeColor = Color.IndianRed

        ' Must run before Limpiar, which clears the rows of dtDetalle and would fail on a table
        ' that doesn't exist yet.
        MakeTableDetalle()

        dgDetalle.CaptionText = dgDetalle.CaptionText & Now.ToShortDateString
        Label1.Text = "Sucesos en Fecha " & Now.ToLongDateString

        AddHandler KeyPress, AddressOf Salir

    End Sub

    Private Sub _Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Texto()
        Limpiar()
        ' The timer starts only after the table exists and is bound, because each tick reads
        ' dtDetalle.Rows.Count.
        Timer1.Enabled = True
    End Sub

    Private Sub CargarDetalle()

        Dim intCantidadAnterior As Integer
        ' The count is kept before clearing so the tick can tell whether the result changed. If
        ' Monitoreo throws, dtDetalle stays cleared: with 5 rows before, the new count is 0, which
        ' differs from 5, so the grid is rebound to an empty table with no style.
        intCantidadAnterior = dtDetalle.Rows.Count
        dtDetalle.Rows.Clear()

        Try
            dtDetalle = velneLin.Monitoreo(Principal.EmpCodigo, Now.ToShortDateString, cnn)
        Catch ex As Exception
            ' The timer waits while the error shows, so a load that keeps failing (the connection
            ' can't open) shows one box at a time.
            Timer1.Enabled = False
            MsgBox(ex.ToString)
            Timer1.Enabled = True
        Finally
            ' The grid is rebound only when the row count differs from the previous tick. An equal
            ' count leaves the binding as it is and just reselects the last row, when there is one.
            If dtDetalle.Rows.Count <> intCantidadAnterior Then
                If dtDetalle.Rows.Count <> 0 Then
                    MakeStyleDetalle()
                    dgDetalle.DataSource = dtDetalle
                    ' For example, 12 rows select cell (11, 0), the last row.
                    Dim intUlt As Integer = dtDetalle.Rows.Count - 1
                    Dim celdaX As New DataGridCell(intUlt, 0)
                    dgDetalle.CurrentCell = celdaX
                Else
                    dgDetalle.TableStyles.Clear()
                    dgDetalle.DataSource = dtDetalle
                End If
            ElseIf intCantidadAnterior > 0 Then
                ' Here the new count equals the old one, so the old count still points at the last
                ' row.
                Dim intUlt As Integer = intCantidadAnterior - 1
                Dim celdaX As New DataGridCell(intUlt, 0)
                dgDetalle.CurrentCell = celdaX
            End If
        End Try
        Label1.Focus()
    End Sub

    Private Sub MakeTableDetalle()

        ' MakeStyleDetalle's style uses the MappingName "MONITOREO", so its column styles apply
        ' only to a table with this name.
        dtDetalle = New DataTable("MONITOREO")

        dtDetalle.Clear()
        Dim HoraABM As New DataColumn("HORAABM", GetType(String))
        Dim Movimiento As New DataColumn("MOVIMIENTO", GetType(String))
        Dim Usuario As New DataColumn("USUARIO", GetType(String))
        Dim Nivel As New DataColumn("NIVEL", GetType(String))
        Dim ABM As New DataColumn("ABM", GetType(String))


        dtDetalle.Columns.Add(HoraABM)
        dtDetalle.Columns.Add(Movimiento)
        dtDetalle.Columns.Add(Usuario)
        dtDetalle.Columns.Add(Nivel)
        dtDetalle.Columns.Add(ABM)

    End Sub

    ''' <summary>
    ''' A new style is built on each call and replaces the existing one, so repeated calls from
    ''' resize and from ticks don't add up.
    ''' </summary>
    Private Sub MakeStyleDetalle()
        Dim ts As New DataGridTableStyle
        ts.MappingName = "MONITOREO"
        ts.AlternatingBackColor = Color.LightGray
        ts.AllowSorting = False
        Dim tc As DataGridTextBoxColumn

        tc = New DataGridTextBoxColumn
        tc.MappingName = "HORAABM"
        tc.HeaderText = "Hora"
        tc.Width = 55
        tc.ReadOnly = True
        ts.GridColumnStyles.Add(tc)

        tc = New DataGridTextBoxColumn
        tc.MappingName = "MOVIMIENTO"
        tc.HeaderText = "Movimiento"
        tc.Width = 400
        tc.ReadOnly = True
        ts.GridColumnStyles.Add(tc)

        tc = New DataGridTextBoxColumn
        tc.MappingName = "USUARIO"
        tc.HeaderText = "Usuario"
        tc.Width = 200
        tc.ReadOnly = True
        ts.GridColumnStyles.Add(tc)

        tc = New DataGridTextBoxColumn
        tc.MappingName = "NIVEL"
        tc.HeaderText = "Nivel"
        tc.Width = 100
        tc.ReadOnly = True
        ts.GridColumnStyles.Add(tc)

        tc = New DataGridTextBoxColumn
        tc.MappingName = "ABM"
        tc.HeaderText = "Acción"
        tc.Width = 200
        tc.ReadOnly = True
        ts.GridColumnStyles.Add(tc)

        ts.SelectionBackColor = Color.PaleGreen
        ts.HeaderFont = New Font("Microsoft Sans Serif", 8, FontStyle.Bold)
        dgDetalle.TableStyles.Clear()
        dgDetalle.TableStyles.Add(ts)

        dgDetalle.ReadOnly = True

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        CargarDetalle()
    End Sub

    Private Sub MonitoreoSucesosOnLine_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' The timer stops first so no tick runs a query on the connection after it is closed.
        Timer1.Enabled = False
        cnn.Close()
    End Sub

End Class
