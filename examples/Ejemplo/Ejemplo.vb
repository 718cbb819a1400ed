' Ejemplo de las bibliotecas de datos: graba una prioridad de precio con sentPrecioPrioridad, la vuelve
' a leer y muestra la fila de auditoría que escribió (AUDITORIATABLAS, leída con VelneLin.Auditoria).
' Usa la empresa y el administrador de las primeras filas de la base (database/03_first_rows.sql).
Module Ejemplo

    Sub Main()
        Dim empresa As Long = 1, usuario As Long = 1
        Dim prioridad As New sentPrecioPrioridad.sentPrecioPrioridad
        Dim numero As String = "EJ" & Now.ToString("HHmmss")
        Dim orden As Long = prioridad.NuevoRegistro(empresa) + 1

        If Not prioridad.Insertar(numero, "PRECIO DE EJEMPLO", orden, orden, usuario, empresa) Then
            Console.WriteLine("No se pudo grabar la prioridad " & numero & ".")
            Environment.Exit(1)
        End If

        ' La prioridad recién grabada es la de mayor código de la empresa.
        Dim codigo As Long = 0
        For Each fila As DataRow In prioridad.DsRecorrerCodigo(empresa).Rows
            codigo = Math.Max(codigo, CLng(fila("CODPRIORIDAD")))
        Next
        Dim leida As DataRow = prioridad.DsRecorrerDescripcion(codigo).Rows(0)
        Console.WriteLine("Grabada la prioridad {0}: número {1}, descripción {2}, orden {3}", codigo, leida("NUMPRIORIDAD"), leida("DESPRIORIDAD"), leida("ORDEN"))

        Dim auditoria As New VelneLin.Auditoria
        For Each fila As DataRow In auditoria.DsRecorrerDescripcionTablas(Now.ToString("dd/MM/yyyy"), empresa).Select("CODIGO = '" & numero & "'")
            Console.WriteLine("Auditoría {0}: {1} {2} {3}, {4} por {5} ({6}) el {7} a las {8}", fila("NUMEROABM"), fila("ARCHIVO"), fila("CODIGO"), fila("DESCRIPCION"),
                              fila("ABM"), fila("USUARIO"), fila("NIVEL"), fila("FECHAABM"), fila("HORAABM"))
        Next
    End Sub

End Module
