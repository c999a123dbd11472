' Stand-in for the program the updater serves and starts (ejecutable, C:\USOS\Usos.exe).
' That program is not rebuilt: this one only records that it started, a line in usos.log
' in its working folder naming the copy that ran and that copy's last write time.
Imports System.IO

Module Usos
    Sub Main()
        Dim copia = Reflection.Assembly.GetEntryAssembly().Location
        File.AppendAllText("usos.log", Now & " " & copia & " " & File.GetLastWriteTime(copia) & vbLf)
    End Sub
End Module
