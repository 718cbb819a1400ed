' Los informes de Seguridad: cada uno muestra el DataSet que recibe por SetDataSource.
Imports CrystalDecisions.CrystalReports.Engine
''' <summary>
''' Each class adds nothing to ReportClass, so its type name alone tells the reports apart. Loading
''' and data binding use the inherited ReportClass members, such as SetDataSource.
''' </summary>
Public Class infSistemas : Inherits ReportClass : End Class
Public Class infUsuario : Inherits ReportClass : End Class
Public Class InfGrupoUsuario : Inherits ReportClass : End Class
Public Class infSucursal : Inherits ReportClass : End Class
Public Class infTablasActPorFecha : Inherits ReportClass : End Class
Public Class infTablasActPorTabla : Inherits ReportClass : End Class
Public Class infTablasActPorUsuario : Inherits ReportClass : End Class
Public Class infMovimientosActPorFecha : Inherits ReportClass : End Class
Public Class infMovimientosActPorMov : Inherits ReportClass : End Class
Public Class infMovimientosActPorUsuario : Inherits ReportClass : End Class
Public Class infMovimientosActPorUsuarioCtaCble : Inherits ReportClass : End Class
Public Class infRangoPermisos : Inherits ReportClass : End Class
Public Class infRangoPermisosGrupo : Inherits ReportClass : End Class
Public Class infRangoModulos : Inherits ReportClass : End Class
