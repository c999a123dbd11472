Imports System.IO
Imports System.IO.Compression
Imports Xunit
Imports UpdaterUsos

' The tests share the working folder and Modulo's fields: they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts from Preparar, which moves the process into a fresh temporary folder, so
''' relative paths such as viejo.exe, backup\viejo.exe and servidor/usos.rar all resolve inside that
''' folder.
''' </summary>
Public Class Pruebas
    ''' <summary>
    ''' rar.exe, Usos.exe and esquema.sql are read from the test binaries' folder, not from the
    ''' working folder.
    ''' </summary>
    Private ReadOnly binarios As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly fechaPaquete As New Date(2026, 6, 1, 12, 0, 0)

    ' A folder of its own as working folder, a configUsos.txt read by leerconfig, and the schema.
    Private Sub Preparar(ByVal logactivo As String)
        ' A random name under the temp path keeps one test's files and database away from the next
        ' test.
        Dim carpeta = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(carpeta, "servidor"))
        ' ChDir changes the process's current directory, one reason the tests cannot run in
        ' parallel.
        ChDir(carpeta)
        ' The leading "#" line must be skipped by leerconfig, and the three "!!" lines become the
        ' file list, giving contadorlista 3. The server address is a file URI ending in a slash,
        ' so ip & name points into servidor.
        File.WriteAllLines("configUsos.txt", {"# prueba", "Usos", "Usos.exe", "!!viejo.exe", "!!nuevo.exe", "!!falta.exe",
            "configUsos.txt", "1", New Uri(Path.Combine(carpeta, "servidor")).AbsoluteUri & "/", "usos.rar", logactivo,
            "127.0.0.1", "usos.db", "usos", Encripta("secreto")})
        ' The counter is reset before reading, so it reflects only this config's list entries.
        contadorlista = 0
        leerconfig()
        ' The schema runs after leerconfig so that it lands in the database file this config
        ' names.
        ConsultaSimple(File.ReadAllText(Path.Combine(binarios, "esquema.sql")))
    End Sub

    ' The served package holds the three files dated fechaPaquete; viejo.exe is older, nuevo.exe newer.
    ' rar.exe waits espera seconds before it extracts.
    Private Sub Paquete(ByVal espera As Integer)
        ' rar.exe is a shell script that sleeps espera seconds and then passes its arguments to
        ' the extractor built with the tests; espera 11 pushes extraction past ten seconds.
        File.WriteAllText("rar.exe", "#!/bin/sh" & vbLf & "sleep " & espera & vbLf & "exec mono """ & Path.Combine(binarios, "rar.exe") & """ ""$@""" & vbLf)
        ' Without the execute bit the script could not be started.
        Mono.Unix.Native.Syscall.chmod("rar.exe", Mono.Unix.Native.FilePermissions.S_IRWXU)
        Using zip = ZipFile.Open("servidor/usos.rar", ZipArchiveMode.Create)
            For Each nombre In {"viejo.exe", "nuevo.exe", "falta.exe"}
                Dim entrada = zip.CreateEntry(nombre)
                ' All entries share one date, so viejo.exe is older than the package, nuevo.exe is
                ' newer, and falta.exe has no local copy.
                entrada.LastWriteTime = fechaPaquete
                Using escritor As New StreamWriter(entrada.Open())
                    escritor.Write("paquete")
                End Using
            Next
        End Using
        File.WriteAllText("viejo.exe", "viejo")
        File.SetLastWriteTime("viejo.exe", fechaPaquete.AddDays(-1))
        File.WriteAllText("nuevo.exe", "propio")
        File.SetLastWriteTime("nuevo.exe", fechaPaquete.AddDays(1))
    End Sub

    <Fact>
    Public Sub LeerconfigSaltaComentariosYLeeCadaCampo()
        Preparar("1")
        Assert.Equal({"Usos", "Usos.exe", "configUsos.txt", "1", "usos.rar", "1", "127.0.0.1", "usos.db", "usos", "5699455D25574B"},
            {nomprog, ejecutable, origenconfig, opciones, comprimido, logactivo, ipbd, basedatos, usuario, pass})
        Assert.EndsWith("/servidor/", ip)
        ' The three "!!" lines are counted without their prefix, and the "#" line is not counted.
        Assert.Equal(3, contadorlista)
        Assert.Equal({"viejo.exe", "nuevo.exe", "falta.exe"}, {obtenerficherolista(0), obtenerficherolista(1), obtenerficherolista(2)})
    End Sub

    <Fact>
    Public Sub ConsultaDatoLeeLoQueEscribeConsultaSimple()
        Preparar("1")
        ' The quotes inside the event must survive both the write and the read back unchanged.
        escribelog("Prueba 'con' comillas")
        Assert.Equal("Prueba 'con' comillas", ConsultaDato("select evento from logupdaterusos"))
        ' A query on a missing table must yield an empty string rather than throw.
        Assert.Equal("", ConsultaDato("select fecha from no_existe"))
    End Sub

    <Fact>
    Public Sub EncriptaYDesEncripta()
        Assert.Equal("5699455D25574B", Encripta("secreto"))
        ' A longer text with a non-ASCII letter must decode back to itself.
        Assert.Equal("una clave más larga", DesEncripta(Encripta("una clave más larga")))
    End Sub

    ' One row in logupdaterusos per replacement with logactivo 1, none with 0; an extraction that
    ' takes more than ten seconds is waited for.
    <Theory>
    <InlineData("1", "1", 0)>
    <InlineData("0", "0", 0)>
    <InlineData("1", "1", 11)>
    Public Sub ProcesoActualizaLosFicherosMasViejos(ByVal log As String, ByVal filas As String, ByVal espera As Integer)
        Preparar(log)
        Paquete(espera)
        ' Main is created only to reach proceso. The form is never shown.
        Call New Main().proceso()
        Assert.Equal("paquete", File.ReadAllText("viejo.exe"))
        Assert.Equal("viejo", File.ReadAllText("backup\viejo.exe"))
        Assert.Equal("propio", File.ReadAllText("nuevo.exe"))
        Assert.Equal("paquete", File.ReadAllText("falta.exe"))
        ' count(*) comes back as text: "1" when logging is on and "0" when it is off.
        Assert.Equal(filas, ConsultaDato("select count(*) from logupdaterusos"))
    End Sub

    <Fact>
    Public Sub DescargarurlConservaElFicheroSiFallaLaDescarga()
        Preparar("1")
        File.WriteAllText("destino.txt", "anterior")
        ' The URL names a file absent from servidor, so the download fails and destino.txt must
        ' keep its old contents.
        descargarurl(ip & "no_existe.txt", "destino.txt")
        Assert.Equal("anterior", File.ReadAllText("destino.txt"))
    End Sub

    <Fact>
    Public Sub RollbackRestauraLasCopiasYBorraElPaquete()
        Preparar("1")
        MkDir("backup")
        File.WriteAllText("backup\viejo.exe", "copia")
        File.WriteAllText("viejo.exe", "roto")
        File.WriteAllText("nuevo.exe", "propio")
        File.WriteAllText("temp\usos.rar", "paquete")
        ' nuevo.exe has no backup copy, so rollback must leave it alone.
        Call New Main().rollback()
        Assert.Equal("copia", File.ReadAllText("viejo.exe"))
        Assert.Equal("propio", File.ReadAllText("nuevo.exe"))
        Assert.Equal("Rollback realizado", ConsultaDato("select evento from logupdaterusos"))
        Assert.False(File.Exists("temp\usos.rar"))
    End Sub

    <Fact>
    Public Sub AbrirProgramaArrancaUsos()
        Preparar("1")
        ' With forward slashes, "C:/USOS" is a relative folder named C: inside the working folder.
        Directory.CreateDirectory("C:/USOS")
        File.Copy(Path.Combine(binarios, "Usos.exe"), "C:/USOS/Usos.exe")
        ' On Unix the backslashes are ordinary name characters, so this link makes
        ' "C:\USOS\Usos.exe" resolve to the copied program.
        Mono.Unix.Native.Syscall.symlink("C:/USOS/Usos.exe", "C:\USOS\Usos.exe")
        Dim ventana As New Main()
        ventana.Show()
        ventana.Continuar.PerformClick()
        ' Usos writes usos.log by itself after Continuar starts it, so the loop polls for up to
        ' ten seconds (100 × 100 ms).
        For espera = 1 To 100
            If File.Exists("usos.log") Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' The logged path contains USOS, which shows that the copy under C:/USOS ran.
        Assert.Contains("USOS", File.ReadAllText("usos.log"))
    End Sub
End Class
