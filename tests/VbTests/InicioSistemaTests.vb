Imports System.IO
Imports System.Threading
Imports Xunit

Public Class InicioSistemaTests

    <Fact>
    Public Sub ActualizaRedCopiaDescomprimeYArrancaElSistema()
        ' The folder holding InicioSistema's assembly, where the program runs and the update
        ' lands.
        Dim carpeta As String = Path.GetDirectoryName(GetType(InicioSistema.ActualizaRed).Assembly.Location)
        ' A unique temporary network folder; the trailing slash matches the form of the path it
        ' replaces in the config.
        Dim red As String = Path.Combine(Path.GetTempPath(), "RedPrueba" & Guid.NewGuid().ToString("N")) & "/"
        Dim origen As String = Path.Combine(red, "origen")
        Directory.CreateDirectory(origen)
        ' A shell script named PruebaRed.exe that writes arrancado.txt in its working folder, so
        ' its launch can be detected.
        File.WriteAllText(Path.Combine(origen, "PruebaRed.exe"), "#!/bin/sh" & vbLf & "echo arrancado > arrancado.txt" & vbLf)
        File.WriteAllText(Path.Combine(origen, "leeme.txt"), "nuevo")
        Process.Start("chmod", "+x " & Path.Combine(origen, "PruebaRed.exe")).WaitForExit()
        ' bsdtar writes a zip-format archive named PruebaRed.rar into the parent folder, red.
        Dim tar As Process = Process.Start(New ProcessStartInfo("bsdtar", "--format zip -cf ../PruebaRed.rar PruebaRed.exe leeme.txt") With {.WorkingDirectory = origen, .UseShellExecute = False})
        tar.WaitForExit()

        Dim config As String = Path.Combine(carpeta, "RedConfig.xml")
        Dim original As String = File.ReadAllText(config)
        ' Files left from an earlier run are removed so the checks cannot pass on stale copies;
        ' File.Delete ignores missing files.
        For Each f As String In {"PruebaRed.rar", "PruebaRed.exe", "leeme.txt", "arrancado.txt"}
            File.Delete(Path.Combine(carpeta, f))
        Next
        Try
            ' Points the program at PruebaRed and at the temporary folder.
            File.WriteAllText(config, original.Replace("value=""Seguridad""", "value=""PruebaRed""").Replace("/var/tmp/OndaNetRed/", red))
            ' The program itself, in a process of its own: Mono's X11 driver keeps one UI thread.
            Dim programa As Process = Process.Start(New ProcessStartInfo("mono", "InicioSistema.exe") With {.WorkingDirectory = carpeta, .UseShellExecute = False})
            Assert.True(programa.WaitForExit(60000), "ActualizaRed no terminó")
            Dim arrancado As String = Path.Combine(carpeta, "arrancado.txt")
            ' The script may still be starting after the updater exits, so its marker is polled
            ' for up to 10 seconds.
            Dim limite As Date = Now.AddSeconds(10)
            While Not File.Exists(arrancado) AndAlso Now < limite
                Thread.Sleep(100)
            End While
            ' The archive was copied, unpacked over leeme.txt, and the script ran with carpeta as
            ' its working folder.
            Assert.True(File.Exists(Path.Combine(carpeta, "PruebaRed.rar")))
            Assert.Equal("nuevo", File.ReadAllText(Path.Combine(carpeta, "leeme.txt")))
            Assert.True(File.Exists(arrancado), "no se arrancó PruebaRed.exe")
        Finally
            ' The config is restored first, so a failed run does not leave it pointing at the
            ' temporary folder.
            File.WriteAllText(config, original)
            For Each f As String In {"PruebaRed.rar", "PruebaRed.exe", "leeme.txt", "arrancado.txt"}
                File.Delete(Path.Combine(carpeta, f))
            Next
            Directory.Delete(red, True)
        End Try
    End Sub

End Class
