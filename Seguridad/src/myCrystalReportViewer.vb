Partial Class myCrystalReportViewer

#Region "Propiedades heredadas del Visor original"

    ''' <summary>
    ''' The wrapper stores nothing itself; every property reads and writes the inner viewer
    ''' directly.
    ''' </summary>
    Public Property ReportSource() As Object
        Get
            ReportSource = CrystalReportViewer1.ReportSource

        End Get
        Set(ByVal Value As Object)
            CrystalReportViewer1.ReportSource = Value
        End Set
    End Property

    Public Property DisplayGroupTree() As Boolean
        Get
            DisplayGroupTree = CrystalReportViewer1.DisplayGroupTree
        End Get
        Set(ByVal Value As Boolean)
            CrystalReportViewer1.DisplayGroupTree = Value
        End Set
    End Property

    Public Property DisplayToolbar() As Boolean
        Get
            DisplayToolbar = CrystalReportViewer1.DisplayToolbar
        End Get
        Set(ByVal Value As Boolean)
            CrystalReportViewer1.DisplayToolbar = Value
        End Set
    End Property

    'Adaptación de la propiedad
    Public Property DisplayStatusbar() As Boolean
        Get
            ' The StatusBar built here only supplies a type to compare against. With no status bar
            ' among the viewer's controls, the getter returns False.
            Dim oControl As Object
            Dim oStatusBar As New System.Windows.Forms.StatusBar

            'Como no encuentro una propiedad que permiCrystalReportViewer conocer el estado de la barra de estado...
            'busco el control ex-profeso, y tomo el valor desde él.
            For Each oControl In CrystalReportViewer1.Controls
                ' Type match is exact, so a control derived from StatusBar is not found.
                If oControl.GetType Is oStatusBar.GetType Then
                    DisplayStatusbar = CType(oControl, System.Windows.Forms.StatusBar).Visible
                    oStatusBar.Dispose()
                    Exit Property
                End If
            Next

            oStatusBar.Dispose()
            oStatusBar = Nothing
        End Get
        Set(ByVal Value As Boolean)
            Dim oControl As Object
            Dim oStatusBar As New System.Windows.Forms.StatusBar

            'Como no encuentro una propiedad que permiCrystalReportViewer desactivar la barra de estado...
            'busco el control ex-profeso, y activo y desactivo su propiedad visible de acuerdo a cómo
            'asigno el valor de DisplayStatusbar.
            For Each oControl In CrystalReportViewer1.Controls
                ' Only the first status bar found is changed; with none, the assigned value is
                ' dropped and the getter keeps returning False.
                If oControl.GetType Is oStatusBar.GetType Then
                    CType(oControl, System.Windows.Forms.StatusBar).Visible = Value
                    Exit For
                End If
            Next

            oStatusBar.Dispose()
            oStatusBar = Nothing
        End Set
    End Property

#End Region


#Region "Eventos originales del Visor"

    Private Sub myCrystalReportViewer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Hiding the button on load leaves DisplayGroupTree as the only way to show or hide the
        ' group tree.
        CrystalReportViewer1.ShowGroupTreeButton = False
    End Sub

    Private Sub CrystalReportViewer1_Search(ByVal source As Object, ByVal e As CrystalDecisions.Windows.Forms.SearchEventArgs) Handles CrystalReportViewer1.Search

    End Sub

    Private Sub CrystalReportViewer1_Navigate(ByVal source As Object, ByVal e As CrystalDecisions.Windows.Forms.NavigateEventArgs) Handles CrystalReportViewer1.Navigate

    End Sub

#End Region


End Class
