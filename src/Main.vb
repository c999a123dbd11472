''' <summary>
''' A launcher form that refreshes a configuration file from a remote location and, when opciones is
''' "0", decides whether to update before starting the executable named by ejecutable. The update
''' check compares a version read from the downloaded archive with the fecha value from the local
''' version table. Long work runs on BackgroundWorker1, where accion chooses between proceso, which
''' extracts the archive and replaces newer files, and rollback, which restores files from the
''' backup folder. Each worker run reports progress once per listed file. When the run finishes, the
''' form shows a message, launches the executable and ends the process.
''' </summary>
Public Class Main
    ''' <summary>
    ''' 0 selects update and 1 selects restore. It must be set before RunWorkerAsync, because both
    ''' DoWork and RunWorkerCompleted read it.
    ''' </summary>
    Dim accion As Integer

    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Read errors are ignored, so the steps below run with whatever configuration values
            ' are already set.
            leerconfig()
        Catch
        End Try

        ObtenerFichero(ip & origenconfig, ficheroconfig)
        If Not System.IO.Directory.Exists("temp") Then
            MkDir("temp")
        End If
        ' The copy is first downloaded into temp. It replaces the working file only if the
        ' download produced it, so a failed download leaves the existing copy in place.
        ObtenerFichero(ip & origenconfig, "temp" & "\" & ficheroconfig)
        If System.IO.File.Exists("temp" & "\" & ficheroconfig) Then
            Kill(ficheroconfig)
            FileCopy("temp" & "\" & ficheroconfig, ficheroconfig)
        End If
        Label2.Text = nomprog
        'Si la opcion del programa es cero entonces se verifica si existe actualizacion
        If opciones = "0" Then
            BotonActualizar()
        End If

    End Sub

    Private Sub Continuar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Continuar.Click
        Shell("C:\USOS\Usos.exe")
        Me.Close()
    End Sub


    Public Sub BotonActualizar()
        Try
            Reparar.Enabled = False
            Continuar.Enabled = False
            Dim versioneng As String
            If Not System.IO.Directory.Exists("temp") Then
                MkDir("temp")
            End If
            ObtenerFichero(ip & origenconfig, "temp" & "\" & ficheroconfig)
            If System.IO.File.Exists("temp" & "\" & ficheroconfig) Then
                Kill(ficheroconfig)
                FileCopy("temp" & "\" & ficheroconfig, ficheroconfig)
            End If
            ' The archive version is read from temp, so the archive is expected to be there
            ' already from a previous run.
            versioneng = ObtenerVersion("temp" & "\" & comprimido)
            Dim versionlocal As String = ConsultaDato("select fecha from version")

            ' Both values are compared as strings. When the archive value is greater than or equal
            ' to the local fecha, no update runs. The form closes, the executable starts and End
            ' stops the process at once.
            If versioneng >= versionlocal Then
                Me.WindowState = FormWindowState.Minimized
                Me.Close()
                Ejecutar(ejecutable)
                End
            Else
                lblInfo.Text = "Actualizando Usos. Espere por favor..."
                barProgreso.Value = 0
                panelProgreso.Visible = True
                panelProgreso.Refresh()
                accion = 0
                BackgroundWorker1.RunWorkerAsync()
            End If

        Catch
            Me.WindowState = FormWindowState.Minimized
            Me.Close()
            Ejecutar(ejecutable)
            End
        End Try
    End Sub


    Public Sub proceso()

        ObtenerFichero(ip & comprimido, "temp" & "\" & comprimido)
        Dim nombres As String
        Dim versionesng As String
        Dim versionlocal As String
        'Comando Extraer
        Dim str As String = "rar.exe x -y " & "temp" & "\" & comprimido & " temp"
        'extrae el comprimido
        Shell(str, vbHide, True)


        For i = 0 To contadorlista - 1
            nombres = eliminarruta(obtenerficherolista(i)) 'Hace que el objeto nombre tenga el nombre del fichero
            ' A file missing locally is copied first, so the version comparison below has a local
            ' file to read.
            If Not System.IO.File.Exists(obtenerficherolista(i)) Then
                Actualizar("temp" & "\" & nombres, obtenerficherolista(i))
            End If
            versionesng = ObtenerVersion("temp" & "\" & nombres)
            versionlocal = ObtenerVersion(obtenerficherolista(i))
            'compara las versiones y decide si actualiza o no
            If versionesng > versionlocal Then
                Actualizar("temp" & "\" & nombres, obtenerficherolista(i))
                If logactivo = "1" Then
                    escribelog("Actualizacion de " & nombres & " desde la version " & versionlocal & " a la versión " & versionesng)
                End If
            End If
            ' This raises ProgressChanged on the UI thread. The handler ignores the value passed
            ' and adds a fixed step instead.
            BackgroundWorker1.ReportProgress(i)
        Next
    End Sub

    Private Sub Reparar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Reparar.Click
        Try
            Reparar.Enabled = False
            Continuar.Enabled = False
            lblInfo.Text = "Restaurando el programa. Espere por favor..."
            barProgreso.Value = 0
            panelProgreso.Visible = True
            panelProgreso.Refresh()
            accion = 1
            BackgroundWorker1.RunWorkerAsync()
        Catch
            Me.WindowState = FormWindowState.Minimized
            Me.Close()
            Ejecutar(ejecutable)
            End
        End Try
    End Sub


    Public Sub rollback()
        For i = 0 To contadorlista - 1
            ' Only files that have a same-named copy in backup are restored. The others are left
            ' untouched.
            If System.IO.File.Exists("backup" & "\" & eliminarruta(obtenerficherolista(i))) Then
                Restaurar("backup" & "\" & eliminarruta(obtenerficherolista(i)), obtenerficherolista(i))
            End If
            BackgroundWorker1.ReportProgress(i)
        Next

        If logactivo = "1" Then
            escribelog("Rollback realizado")
        End If

        ' Deleting the archive means a later update has to download it again.
        If System.IO.File.Exists("temp" & "\" & comprimido) Then
            Kill("temp" & "\" & comprimido)
        End If

    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        If accion = 1 Then
            rollback()
        Else
            proceso()
        End If
    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        ' Each report adds Maximum/contadorlista. With a Maximum of 100 and 4 files, the steps are
        ' 25, and the guard stops at 75 so the completed handler sets the final value.
        If barProgreso.Value < barProgreso.Maximum - (barProgreso.Maximum / contadorlista) Then
            barProgreso.Value = barProgreso.Value + (barProgreso.Maximum / contadorlista)
        End If
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        barProgreso.Value = barProgreso.Maximum
        ' e.Error holds any exception thrown inside proceso or rollback. It is shown instead of
        ' the success message.
        If e.Error IsNot Nothing Then
            MessageBox.Show(e.Error.Message)
        ElseIf accion = 1 Then
            MessageBox.Show("Restauración completada")
        Else
            MessageBox.Show("Actualización completada")
        End If
        ' Whatever the outcome, the form hides, the executable starts and the process ends.
        Me.Hide()
        Ejecutar(ejecutable)
        End
    End Sub
End Class
