' Stand-in for the Crystal Reports for .NET Windows Forms viewer, for this project: it shows the
' report's data on one page, the values of its table Cabecera above and the rows of Detalle
' in a grid, with a search box in the toolbar and the row count in a StatusBar.
Imports CrystalDecisions.CrystalReports.Engine

Namespace CrystalDecisions.Windows.Forms

    Public Class SearchEventArgs
        Inherits EventArgs

        Public Property TextToSearch() As String
    End Class

    ''' <summary>The stand-in shows the whole report as one page, so it never navigates.</summary>
    Public Class NavigateEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub SearchEventHandler(ByVal source As Object, ByVal e As SearchEventArgs)
    Public Delegate Sub NavigateEventHandler(ByVal source As Object, ByVal e As NavigateEventArgs)

    Public Class CrystalReportViewer
        Inherits Control

        Private ReadOnly barra As New Panel()
        Private ReadOnly buscar As New TextBox()
        Private ReadOnly cabecera As New Label()
        Private WithEvents detalle As New DataGridView()
        Private ReadOnly estado As New StatusBar()
        Private mReportSource As Object
        Private mToolbar As Boolean = True

        Public Event Search As SearchEventHandler
        Public Event Navigate As NavigateEventHandler

        ''' <summary>
        ''' Unlike the Crystal viewer, where these show or hide the group tree and choose the view,
        ''' here they are only stored and change nothing on screen.
        ''' </summary>
        Public Property DisplayGroupTree() As Boolean = True
        Public Property ShowGroupTreeButton() As Boolean = True
        Public Property ActiveViewIndex() As Integer = -1

        Public Sub New()
            barra.Dock = DockStyle.Top
            barra.Height = buscar.Height + 6
            buscar.SetBounds(60, 3, 150, buscar.Height)
            barra.Controls.Add(New Label With {.Text = "Buscar:", .AutoSize = True, .Location = New Point(6, 6)})
            barra.Controls.Add(buscar)
            AddHandler buscar.KeyDown, Sub(s As Object, k As KeyEventArgs)
                                           If k.KeyCode = Keys.Enter Then BuscarTexto()
                                       End Sub
            cabecera.Dock = DockStyle.Top
            cabecera.Padding = New Padding(8)
            cabecera.BackColor = SystemColors.Window
            detalle.Dock = DockStyle.Fill
            detalle.BackgroundColor = SystemColors.Window
            detalle.ReadOnly = True
            detalle.AllowUserToAddRows = False
            detalle.AllowUserToDeleteRows = False
            detalle.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
            Controls.Add(detalle)
            Controls.Add(cabecera)
            Controls.Add(barra)
            Controls.Add(estado)
        End Sub

        Public Property DisplayToolbar() As Boolean
            Get
                Return mToolbar
            End Get
            Set(ByVal value As Boolean)
                mToolbar = value
                barra.Visible = value
            End Set
        End Property

        ''' <summary>A ReportDocument (or Nothing); setting it shows its data.</summary>
        Public Property ReportSource() As Object
            Get
                Return mReportSource
            End Get
            Set(ByVal value As Object)
                mReportSource = value
                ' The Crystal viewer also accepts a report file path here. In this stub any value
                ' that is not a ReportDocument, a path included, clears the header, the grid and
                ' the status text.
                Mostrar(If(TypeOf value Is ReportDocument, CType(value, ReportDocument).Datos, Nothing))
            End Set
        End Property

        Private Sub Mostrar(ByVal datos As DataSet)
            Dim texto As New System.Text.StringBuilder()
            If datos IsNot Nothing AndAlso datos.Tables.Contains("Cabecera") Then
                For Each fila As DataRow In datos.Tables("Cabecera").Rows
                    For Each valor As Object In fila.ItemArray
                        If Not IsDBNull(valor) AndAlso Not TypeOf valor Is Byte() AndAlso CStr(valor).Trim <> "" Then texto.AppendLine(CStr(valor))
                    Next
                Next
            End If
            cabecera.Text = texto.ToString.TrimEnd()
            cabecera.Height = TextRenderer.MeasureText(cabecera.Text, cabecera.Font).Height + 16
            cabecera.Visible = cabecera.Text <> ""

            detalle.DataSource = Nothing
            If datos IsNot Nothing AndAlso datos.Tables.Contains("Detalle") Then
                Dim tabla As DataTable = datos.Tables("Detalle")
                detalle.DataSource = tabla
                estado.Text = tabla.Rows.Count & " registros"
            Else
                estado.Text = ""
            End If
        End Sub

        ' Only the columns the report filled are shown.
        Private Sub detalle_DataBindingComplete(ByVal sender As Object, ByVal e As DataGridViewBindingCompleteEventArgs) Handles detalle.DataBindingComplete
            Dim tabla As DataTable = TryCast(detalle.DataSource, DataTable)
            If tabla Is Nothing Then Return
            For Each columna As DataGridViewColumn In detalle.Columns
                Dim usada As Boolean = False
                For Each fila As DataRow In tabla.Rows
                    If Not IsDBNull(fila(columna.DataPropertyName)) Then usada = True : Exit For
                Next
                columna.Visible = usada
            Next
        End Sub

        ' Selects the next cell after the current one whose text holds the searched text.
        Private Sub BuscarTexto()
            Dim e As New SearchEventArgs With {.TextToSearch = buscar.Text}
            RaiseEvent Search(Me, e)
            If e.TextToSearch = "" OrElse detalle.Rows.Count = 0 Then Return
            Dim cols As Integer = detalle.Columns.Count
            Dim inicio As Integer = 0
            If detalle.CurrentCell IsNot Nothing Then inicio = detalle.CurrentCell.RowIndex * cols + detalle.CurrentCell.ColumnIndex + 1
            For i As Integer = 0 To detalle.Rows.Count * cols - 1
                Dim n As Integer = (inicio + i) Mod (detalle.Rows.Count * cols)
                Dim celda As DataGridViewCell = detalle.Rows(n \ cols).Cells(n Mod cols)
                If celda.Visible AndAlso CStr(celda.FormattedValue).IndexOf(e.TextToSearch, StringComparison.CurrentCultureIgnoreCase) >= 0 Then
                    detalle.CurrentCell = celda
                    estado.Text = detalle.Rows.Count & " registros"
                    Return
                End If
            Next
            estado.Text = "No se encontró """ & e.TextToSearch & """"
        End Sub

    End Class

End Namespace
