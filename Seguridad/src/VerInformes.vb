''' <summary>
''' Window that shows a report: the caller sets MyCrystalReportViewer1.ReportSource and shows it.
''' </summary>
Public Class VerInformes

    Private Sub _KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

End Class
