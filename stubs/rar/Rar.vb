' Stand-in for the RAR archiver's command line (rar.exe), which can't be had here.
' It does what the updater asks of it, `rar.exe x -y ARCHIVE DEST`: it extracts every
' file of ARCHIVE (a zip archive) into DEST, overwriting, keeping each entry's last write
' time and the Unix mode the archive recorded. Names are joined as the updater joins
' them, DEST & "\" & name, so that the updater reads them back under Mono.
Imports System.IO
Imports System.IO.Compression
Imports Mono.Unix.Native

Module Rar
    Function Main(ByVal args As String()) As Integer
        Dim ficheros = args.Where(Function(a) Not a.StartsWith("-")).ToArray()
        If ficheros.Length <> 3 OrElse ficheros(0) <> "x" Then
            Console.Error.WriteLine("uso: rar.exe x -y ARCHIVO DESTINO")
            Return 1
        End If
        Using archivo = ZipFile.OpenRead(ficheros(1))
            For Each entrada In archivo.Entries
                Dim destino = ficheros(2) & "\" & entrada.Name
                entrada.ExtractToFile(destino, True)
                Dim modo = (entrada.ExternalAttributes >> 16) And &O7777
                If modo <> 0 Then Syscall.chmod(destino, CType(modo, FilePermissions))
            Next
        End Using
        Return 0
    End Function
End Module
