' Jet stand-in, not the real provider: Mono has no OleDb and the Jet provider runs only on Windows.
' It opens the .mdb file named by Data Source as an SQLite database through Mono.Data.Sqlite and runs
' the program's statements there. Compiled into the program only off Windows.
Imports System.Data.Common
Imports Mono.Data.Sqlite

Public Class OleDbConnection
    Inherits DbConnection

    Friend ReadOnly Sqlite As SqliteConnection

    Public Sub New(ByVal connectionString As String)
        Dim builder As New DbConnectionStringBuilder With {.ConnectionString = connectionString}
        ' As Jet does, Open fails on a file that does not exist rather than making one.
        Sqlite = New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = builder("Data Source"), .FailIfMissing = True}.ToString)
        Me.ConnectionString = connectionString
    End Sub

    Public Overrides Property ConnectionString As String
    Public Overrides ReadOnly Property Database As String
    Public Overrides ReadOnly Property DataSource As String
    Public Overrides ReadOnly Property ServerVersion As String

    Public Overrides ReadOnly Property State As ConnectionState
        Get
            Return Sqlite.State
        End Get
    End Property

    Public Overrides Sub Open()
        Sqlite.Open()
    End Sub

    Public Overrides Sub Close()
        Sqlite.Close()
    End Sub

    Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
        Throw New NotSupportedException()
    End Sub

    Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
        Throw New NotSupportedException()
    End Function

    Protected Overrides Function CreateDbCommand() As DbCommand
        Throw New NotSupportedException()
    End Function
End Class

Public Class OleDbCommand
    Inherits DbCommand

    Private ReadOnly Sqlite As SqliteCommand

    Public Sub New(ByVal sql As String, ByVal conn As OleDbConnection)
        ' SQLite takes the Access date literal #yyyy-MM-dd HH:mm:ss# as quoted text.
        CommandText = System.Text.RegularExpressions.Regex.Replace(RewriteDeleteJoin(sql), "#(\d{4}-\d\d-\d\d \d\d:\d\d:\d\d)#", "'$1'")
        Sqlite = New SqliteCommand(CommandText, conn.Sqlite)
    End Sub

    Public Overrides Property CommandText As String
    Public Overrides Property CommandTimeout As Integer
    Public Overrides Property CommandType As CommandType
    Public Overrides Property DesignTimeVisible As Boolean
    Public Overrides Property UpdatedRowSource As UpdateRowSource
    Protected Overrides Property DbConnection As DbConnection
    Protected Overrides Property DbTransaction As DbTransaction
    Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection

    Public Overrides Function ExecuteNonQuery() As Integer
        Return Sqlite.ExecuteNonQuery()
    End Function

    Public Overrides Function ExecuteScalar() As Object
        Throw New NotSupportedException()
    End Function

    Public Overrides Sub Cancel()
        Throw New NotSupportedException()
    End Sub

    Public Overrides Sub Prepare()
        Throw New NotSupportedException()
    End Sub

    Protected Overrides Function CreateDbParameter() As DbParameter
        Throw New NotSupportedException()
    End Function

    Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
        Throw New NotSupportedException()
    End Function
End Class
