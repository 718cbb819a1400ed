Partial Public Class SISTEMAS

    ''' <summary>
    ''' The Reporte button: the list of the company's systems in the report viewer, as Informes >
    ''' Listado de Sistemas shows it.
    ''' </summary>
    Private Sub InformeSistemas()
        Ver = New VerInformes
        reporte = New Reportes.infSistemas
        reporte.SetDataSource(informe.infSistemas)
        Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Ver.MyCrystalReportViewer1.ReportSource = reporte
        Ver.WindowState = FormWindowState.Maximized
        Ver.Show()
    End Sub

End Class
