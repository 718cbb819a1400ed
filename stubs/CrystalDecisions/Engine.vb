' Stand-in for the Crystal Reports for .NET report engine, for this project: a report is the
' DataSet given to SetDataSource, which CrystalReportViewer shows.
Imports System.ComponentModel

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument
        Inherits Component

        Friend Datos As DataSet

        Public Sub SetDataSource(ByVal dataSet As DataSet)
            Datos = dataSet
        End Sub
    End Class

    ''' <summary>Base of the typed reports.</summary>
    Public Class ReportClass
        Inherits ReportDocument
    End Class

End Namespace
