' Stand-in for the ADO COM library (ADODB) that Modulo uses to reach its Oracle database
' through OraOLEDB. There is no COM and no Oracle here: it holds only the members Modulo
' calls and hands the SQL on to SQLite (Mono.Data.Sqlite), on the file named by the
' connection string's Data Source. Provider, User ID and Password are taken and not checked.
Imports System.Data.Common
Imports Mono.Data.Sqlite

Public Enum ConnectModeEnum
    adModeShareExclusive = 12
End Enum

Public Enum CursorLocationEnum
    adUseClient = 3
End Enum

Public Enum CommandTypeEnum
    adCmdText = 1
End Enum

Public Enum CursorTypeEnum
    adOpenStatic = 3
End Enum

Public Enum LockTypeEnum
    adLockBatchOptimistic = 4
End Enum

Public Enum ObjectStateEnum
    adStateClosed = 0
    adStateOpen = 1
End Enum

Public Class Connection
    Public ConnectionString As String
    Public Mode As ConnectModeEnum
    Public CursorLocation As CursorLocationEnum
    Public ConnectionTimeout As Integer
    Friend Sqlite As SqliteConnection

    Public Sub Open(ByVal connectionString As String)
        Dim partes As New DbConnectionStringBuilder()
        partes.ConnectionString = connectionString
        Sqlite = New SqliteConnection("Data Source=" & CStr(partes("Data Source")))
        Sqlite.Open()
    End Sub

    Public Sub Close()
        Sqlite.Close()
    End Sub

    Public ReadOnly Property State As ObjectStateEnum
        Get
            If Sqlite IsNot Nothing AndAlso Sqlite.State = ConnectionState.Open Then Return ObjectStateEnum.adStateOpen
            Return ObjectStateEnum.adStateClosed
        End Get
    End Property
End Class

Public Class Command
    Public ActiveConnection As Connection
    Public CommandText As String
    Public CommandType As CommandTypeEnum

    Public Sub Execute()
        Using cmd As New SqliteCommand(CommandText, ActiveConnection.Sqlite)
            cmd.ExecuteNonQuery()
        End Using
    End Sub
End Class

Public Class Field
    Public Value As Object
End Class

' Client-side, static cursor: Open reads every row, so the recordset still answers
' once its ActiveConnection is set to Nothing.
Public Class Recordset
    Public CursorLocation As CursorLocationEnum
    Public CursorType As CursorTypeEnum
    Public LockType As LockTypeEnum
    Public ActiveConnection As Connection
    Private filas As New List(Of Object())

    Public Sub Open(ByVal source As String, ByVal conn As Connection)
        Using cmd As New SqliteCommand(source, conn.Sqlite), lector As SqliteDataReader = cmd.ExecuteReader()
            While lector.Read()
                Dim fila(lector.FieldCount - 1) As Object
                lector.GetValues(fila)
                filas.Add(fila)
            End While
        End Using
    End Sub

    Public ReadOnly Property EOF As Boolean
        Get
            Return filas.Count = 0
        End Get
    End Property

    Public ReadOnly Property Fields(ByVal i As Integer) As Field
        Get
            Return New Field With {.Value = filas(0)(i)}
        End Get
    End Property
End Class
