Imports System.Net
Imports System.IO
Module Modulo
    ''' <summary>
    ''' Relative path of the configuration file that leerconfig opens, so it is resolved against the
    ''' process's current directory.
    ''' </summary>
    Public ficheroconfig As String = "configUsos.txt"
    Public origenconfig As String = ""
    ''' <summary>
    ''' Declared without a type, so ejecutable, nomprog, opciones, logactivo and cadconexion are
    ''' Object variables holding whatever string leerconfig assigns.
    ''' </summary>
    Public ejecutable = ""
    Public nomprog = ""
    Public opciones = ""
    Public logactivo = ""
    Public ip As String = ""
    Public ipbd As String = ""
    Public basedatos As String = ""
    Public comprimido As String = ""
    Public usuario As String = ""
    ''' <summary>
    ''' Holds the password as read from the configuration file; ConsultaSimple and ConsultaDato pass
    ''' it through DesEncripta when building the connection string, so it is expected in the hex
    ''' form Encripta produces.
    ''' </summary>
    Public pass As String = ""
    Public cadconexion = ""

    ''' <summary>
    ''' Fixed array with indices 0 to 100; leerconfig stores the "!!" entries here and contadorlista
    ''' counts them, so contadorlista is the number of valid slots.
    ''' </summary>
    Private Listaficheros(100) As String
    Public contadorlista As Integer = 0
    Private Listaficheros2(100) As String
    Public contadorlista2 As Integer = 0

    ''' <summary>
    ''' Moves an existing destino aside to destino_copia before downloading, and copies it back if
    ''' the download throws. The _copia file is left on disk in both outcomes.
    ''' </summary>
    Public Sub descargarurl(ByVal url As String, ByVal destino As String)
        Dim existia As Boolean = False
        If (System.IO.File.Exists(destino)) Then
            existia = True
            My.Computer.FileSystem.CopyFile(destino, destino & "_copia", True)
            Kill(destino)
        End If

        Try
            My.Computer.Network.DownloadFile(url, destino)

        Catch ex As System.Exception
            If (existia) Then
                My.Computer.FileSystem.CopyFile(destino & "_copia", destino, True)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads fields by position rather than by key. Each line that does not start with "#" advances
    ''' campo by one, so the order of lines in the file fixes which variable each value lands in.
    ''' Lines after the eleventh field are read but ignored.
    ''' </summary>
    Public Sub leerconfig()
        Dim archivo As New System.IO.StreamReader(ficheroconfig)
        Dim campo As Integer = 0

        Dim linea As String = ""
        Do While Not (archivo.EndOfStream)
            linea = Trim(archivo.ReadLine)
            ' Comment lines are skipped before the field counter is used. Lines read here are not
            ' trimmed, unlike the first line of each iteration.
            While Mid(linea, 1, 1) = "#"
                linea = archivo.ReadLine
            End While

            Select Case campo
                Case 0
                    'capturamos el nombre del programa 
                    nomprog = linea
                Case 1
                    'capturamos el ejecutable 
                    ejecutable = linea
                Case 2
                    ' Any run of lines starting with "!!" is taken as a file list without
                    ' advancing campo. The first line without the prefix becomes origenconfig. For
                    ' example, "!!a.dll", "!!b.dll", "\\srv\cfg" stores "a.dll" and "b.dll" and
                    ' sets contadorlista to 2.
                    Do While Mid(linea, 1, 2) = "!!"

                        Listaficheros(contadorlista) = Mid(linea, 3, Len(linea))
                        contadorlista = contadorlista + 1

                        linea = archivo.ReadLine
                    Loop
                    'capturamos el origen de la configuracion
                    origenconfig = linea
                Case 3
                    'capturamos las opciones
                    opciones = linea
                Case 4
                    ip = linea
                Case 5
                    comprimido = linea
                Case 6
                    logactivo = linea
                Case 7
                    ipbd = linea
                Case 8
                    basedatos = linea
                Case 9
                    usuario = linea
                Case 10
                    pass = linea
            End Select
            campo = campo + 1
        Loop
        archivo.Close()

    End Sub

    Public Function obtenerficherolista(ByVal i As Integer) As String
        Return Listaficheros(i)
    End Function

    Public Function obtenerficherolista2(ByVal i As Integer) As String
        Return Listaficheros2(i)
    End Function

    ''' <summary>
    ''' Returns the last write time as a fixed-width stamp of year, month, day, hour and minute, or
    ''' "" if the file does not exist. Each part below 10 is padded with a zero, so month 3 becomes
    ''' "03" and a four-digit year gives 12 digits.
    ''' </summary>
    Public Function ObtenerVersion(ByVal s As String) As String
        Dim fich As FileInfo
        fich = New FileInfo(s)
        ObtenerVersion = ""
        If fich.Exists Then
            Dim mes, dia, hora, minuto As String
            mes = fich.LastWriteTime.Month
            dia = fich.LastWriteTime.Day
            hora = fich.LastWriteTime.Hour
            minuto = fich.LastWriteTime.Minute
            If Len(mes) = 1 Then mes = "0" & mes
            If Len(dia) = 1 Then dia = "0" & dia
            If Len(hora) = 1 Then hora = "0" & hora
            If Len(minuto) = 1 Then minuto = "0" & minuto
            Dim r(4) As String
            r(0) = fich.LastWriteTime.Year
            r(1) = mes
            r(2) = dia
            r(3) = hora
            r(4) = minuto

            ObtenerVersion = Join(r, "")
        End If
    End Function

    Public Sub Ejecutar(ByVal programa As String)
        ' Starts the command minimized with focus and returns immediately, without waiting for it
        ' to finish.
        Shell(programa, vbMinimizedFocus, False)


    End Sub

    ''' <summary>
    ''' Any exception from the download is swallowed, so callers cannot tell whether destino was
    ''' refreshed.
    ''' </summary>
    Public Sub ObtenerFichero(ByVal origen As String, ByVal destino As String)
        Try
            descargarurl(origen, destino)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Before replacing destino with origen, copies the current destino into a "backup" folder
    ''' under the current directory, keeping only its file name. A later update of the same name
    ''' overwrites that backup. All errors are swallowed.
    ''' </summary>
    Public Sub Actualizar(ByVal origen As String, ByVal destino As String)
        Try
            If Not Directory.Exists("backup") Then
                MkDir("backup")
            End If
            If System.IO.File.Exists(destino) Then
                FileCopy(destino, "backup\" & eliminarruta(destino))
                Kill(destino)
            End If

            FileCopy(origen, destino)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Same replace-by-copy as Actualizar but without taking a backup, so it can put a file from
    ''' the backup folder back in place.
    ''' </summary>
    Public Sub Restaurar(ByVal origen As String, ByVal destino As String)
        Try
            If System.IO.File.Exists(destino) Then
                Kill(destino)
            End If

            FileCopy(origen, destino)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Repeatedly cuts everything up to the first backslash, so only the text after the last one
    ''' remains. For example, "C:\a\b.exe" becomes "a\b.exe" and then "b.exe". Each cut keeps at
    ''' most 200 characters.
    ''' </summary>
    Public Function eliminarruta(ByVal s As String) As String
        Do While (InStr(s, "\") > 0)
            s = Mid(s, InStr(s, "\") + 1, 200)
        Loop
        Return s
    End Function

    ''' <summary>
    ''' Returns the physical address of the first interface the system lists, or "" when there are
    ''' none.
    ''' </summary>
    Public Function obtenermac() As String
        Dim nics As System.Net.NetworkInformation.NetworkInterface() = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
        Dim adaptador As System.Net.NetworkInformation.NetworkInterface
        obtenermac = ""
        For Each adaptador In nics
            obtenermac = adaptador.GetPhysicalAddress().ToString
            Exit For
        Next adaptador
    End Function

    ''' <summary>
    ''' Collects only local addresses whose text contains "192.168.". Each match is put in front
    ''' with " || " after it, so matches A then B give "B || A || ". The result is "" if none match.
    ''' </summary>
    Public Function obtenerip() As String
        Dim host As System.Net.IPHostEntry
        Dim localdir As String
        Dim ip As System.Net.IPAddress
        localdir = System.Net.Dns.GetHostName
        host = Dns.GetHostEntry(localdir)
        Dim cad As String = ""
        For Each ip In host.AddressList
            If InStr(ip.ToString(), "192.168.") <> 0 Then
                cad = ip.ToString & " || " & cad
            End If
        Next ip


        Return cad


    End Function

    Public Function obtenerequipo() As String
        Return SystemInformation.ComputerName()
    End Function

    Public Sub escribelog(ByVal evento As String)
        ' Single quotes in evento are doubled so the text stays inside its SQL string literal. ip,
        ' mac and equipo are inserted as returned.
        ConsultaSimple("insert into logupdaterusos (ip, mac, equipo,evento) values ('" + obtenerip() + "', '" + obtenermac() + "','" + obtenerequipo() + "', '" + Replace(evento, "'", "''") + "')")
    End Sub

    ''' <summary>
    ''' Opens a new connection per call, runs consulta as text with no result read, and closes.
    ''' Failures are swallowed and only close a connection left open.
    ''' </summary>
    Public Sub ConsultaSimple(ByVal consulta As String)
        Dim conn As ADODB.Connection = Nothing
        Try
            Dim cmd As ADODB.Command
            conn = New ADODB.Connection
            Dim oraconection As String
            oraconection = "Provider=OraOLEDB.Oracle.1" & _
          ";Password=" & DesEncripta(pass) & _
          ";Persist Security Info=True" & _
            ";User ID=" & usuario & _
          ";Data Source=" & basedatos

            With conn
                .ConnectionString = oraconection
                .Mode = ADODB.ConnectModeEnum.adModeShareExclusive
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                .ConnectionTimeout = 15
                .Open(oraconection)
            End With


            cmd = New ADODB.Command
            With cmd
                .ActiveConnection = conn
                .CommandText = consulta
                .CommandType = ADODB.CommandTypeEnum.adCmdText
                .Execute()
            End With

            conn.Close()

        Catch ex As System.Exception
            If conn IsNot Nothing AndAlso conn.State = ADODB.ObjectStateEnum.adStateOpen Then conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row as a string. The result is "" when there are no
    ''' rows or anything fails.
    ''' </summary>
    Public Function ConsultaDato(ByVal consulta As String) As String
        Dim cmd As ADODB.Command
        Dim conn As ADODB.Connection = Nothing
        Dim rs As New ADODB.Recordset
        Dim respuesta As String = ""


        Try
            conn = New ADODB.Connection
            Dim oraconection As String
            oraconection = "Provider=OraOLEDB.Oracle.1" & _
          ";Password=" & DesEncripta(pass) & _
          ";Persist Security Info=True" & _
            ";User ID=" & usuario & _
          ";Data Source=" & basedatos

            With conn
                .ConnectionString = oraconection
                .Mode = ADODB.ConnectModeEnum.adModeShareExclusive
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                .ConnectionTimeout = 15
                .Open(oraconection)
            End With


            cmd = New ADODB.Command
            With cmd
                .ActiveConnection = conn
                .CommandText = consulta
                .CommandType = ADODB.CommandTypeEnum.adCmdText
                .Execute()
            End With

            With rs
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                .CursorType = ADODB.CursorTypeEnum.adOpenStatic
                .LockType = ADODB.LockTypeEnum.adLockBatchOptimistic
                ' Opening the recordset runs consulta again, independently of the command executed
                ' above, and loads the rows client-side.
                .Open(consulta, conn)
                ' Detaching the connection leaves a disconnected client-side recordset, so its
                ' rows can still be read after this.
                .ActiveConnection = Nothing
                If Not .EOF Then

                    'obtenemos el dato de la primera columna

                    respuesta = .Fields(0).Value

                End If
            End With

            conn.Close()

        Catch ex As System.Exception
            If conn IsNot Nothing AndAlso conn.State = ADODB.ObjectStateEnum.adStateOpen Then conn.Close()
        End Try
        Return respuesta

    End Function

    ''' <summary>
    ''' XORs each character with the key character at the same position, cycling the key after its
    ''' last character, and writes each result as two hex digits. An input of n characters gives 2n
    ''' characters, and a value of 10 is written "0A".
    ''' </summary>
    Public Function Encripta(ByVal Pass As String) As String

        Const KeyReference As String = "%ü&/@#$A"
        Dim EncChar As String
        Dim KeyChar As String

        Dim EncStrTmp As String = ""
        Dim KeyStr As String = KeyReference
        Dim lngPassLng As Integer

        'Calculamos la longitud de la palabre clave
        lngPassLng = Len(Pass)

        'Iniciamos bucle a tantas iteraciones como lngPassLng haya
        For Indice = 1 To lngPassLng

            'Aislamos el carácter actual a codificar
            EncChar = Mid(Pass, Indice, 1)

            'Aislamos el carácter correspondiente del keyword
            KeyChar = Mid(KeyStr, (((Indice - 1) Mod Len(KeyStr)) + 1), 1)

            EncStrTmp = EncStrTmp & Right("0" & Hex(Asc(KeyChar) Xor Asc(EncChar)), 2)

            'Finalizamos bucle
        Next Indice

        Encripta = EncStrTmp

    End Function

    ''' <summary>
    ''' Reverses Encripta by reading two hex digits at a time. j counts decoded characters so the
    ''' same key position as in encryption is used, and XOR restores the original character, so "0A"
    ''' gives back 10 before the key is applied.
    ''' </summary>
    Public Function DesEncripta(ByVal Pass As String) As String

        Const KeyReference As String = "%ü&/@#$A"
        Dim EncChar As String
        Dim KeyChar As String

        Dim EncStrTmp As String = ""
        Dim KeyStr As String = KeyReference
        Dim lngPassLng As Integer
        Dim j As Integer

        'Calculamos la longitud de la palabre clave
        lngPassLng = Len(Pass)

        j = 1

        'Iniciamos bucle a tantas iteraciones como lngPassLng haya
        For Indice = 1 To lngPassLng Step 2

            'Aislamos el carácter actual a decodificar
            EncChar = Mid(Pass, Indice, 2)



            'Aislamos el carácter correspondiente del keyword
            KeyChar = Mid(KeyStr, (((j - 1) Mod Len(KeyStr)) + 1), 1)

            ' Val with the "&h" prefix parses the pair as hexadecimal.
            EncStrTmp = EncStrTmp & Chr(Asc(KeyChar) Xor (Val("&h" & EncChar)))

            j = j + 1
            'Finalizamos bucle
        Next Indice

        DesEncripta = EncStrTmp

    End Function
  
End Module
