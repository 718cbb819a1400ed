''' <summary>
''' Opens a modal search grid over a given table, then copies the chosen row's code, number,
''' description and four extra column values into this module's public fields, which callers read
''' after Buscar_Tabla returns. Each call first resets those fields, so a cancelled search leaves
''' "0" instead of the previous selection.
''' </summary>
Module MdBuscador
    Public Campo_clave_tablas As String
    Public Campo_numero_tablas As String
    Public Campo_descripcion_tablas As String
    Public Campo1_clave As String
    Public Campo2_clave As String
    Public Campo3_clave As String
    Public Campo4_clave As String
    Public Sub Buscar_Tabla(nombre_tabla As String, nombre_campo_descripcion As String, nombre_campo_codigo As String, nombre_campo_numcodigo As String, Optional Titulo_Buscador As String = "", Optional sentencia_where As String = "", Optional group_by As String = "", Optional having As String = "", Optional opCampo1 As String = "", Optional opCampo1Text As String = "", Optional opCampo2 As String = "", Optional opCampo2Text As String = "", Optional opCampo3 As String = "", Optional opCampo3Text As String = "", Optional opCampo4 As String = "", Optional opCampo4Text As String = "", Optional PrimerasPalabras As String = "")
        Dim frm As New BuscadoresGrilla

        ' These String fields receive the number 0 converted to the text "0", which is what
        ' callers see when the dialog is not confirmed with OK.
        Campo_clave_tablas = 0
        Campo_numero_tablas = 0
        Campo_descripcion_tablas = 0
        Campo1_clave = 0
        Campo2_clave = 0
        Campo3_clave = 0
        Campo4_clave = 0

        ' Table and column names are placed on members of Principal, not on frm, before the dialog
        ' opens.
        Principal.CodigoBus = nombre_campo_codigo
        Principal.NumCodigoBus = nombre_campo_numcodigo
        Principal.DescripcionBus = nombre_campo_descripcion
        Principal.NombretablaBus = nombre_tabla
        frm.Titulo_Buscador = Titulo_Buscador
        frm.sentencia_where = sentencia_where
        frm.group_by = group_by
        frm.having = having
        frm.opCampo1 = opCampo1
        frm.opCampo2 = opCampo2
        frm.opCampo3 = opCampo3
        frm.opCampo4 = opCampo4
        frm.opCampo1Text = opCampo1Text
        frm.opCampo2Text = opCampo2Text
        frm.opCampo3Text = opCampo3Text
        frm.opCampo4Text = opCampo4Text
        frm.PrimerasPalabras = PrimerasPalabras

        ' ShowDialog blocks until the form closes, and ResultadoBusqueda is read only when the
        ' form closed with OK.
        frm.ShowDialog()

        If frm.DialogResult = DialogResult.OK Then
            Dim resultado As parametros = frm.ResultadoBusqueda
            Campo_clave_tablas = resultado.CodigoBuscar
            Campo_numero_tablas = resultado.NumeroBuscar
            Campo_descripcion_tablas = resultado.DescripcionBuscar
            Campo1_clave = resultado.Campo1

            Campo2_clave = resultado.Campo2
            Campo3_clave = resultado.Campo3
            Campo4_clave = resultado.Campo4
        End If
        ' A form shown with ShowDialog is not disposed when it closes, so it is released here
        ' after its result has been copied.
        frm.Dispose()
    End Sub
End Module
