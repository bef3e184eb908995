' Stand-in for the Jet OLE DB provider, which this machine does not have. It hands the given
' SQL to SQLite, so the Data Source of the connection string names an SQLite file.
Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace System.Data.OleDb

    Public Class OleDbConnection
        Friend ReadOnly Sqlite As SqliteConnection

        Public Sub New(ByVal connectionString As String)
            Dim builder As New DbConnectionStringBuilder()
            builder.ConnectionString = connectionString
            ' Only Data Source reaches SQLite here. Provider and every other key are dropped,
            ' whereas the real OleDbConnection hands the whole string to its provider.
            Sqlite = New SqliteConnection("Data Source=" & CStr(builder("Data Source")))
        End Sub

        Public Sub Open()
            Sqlite.Open()
        End Sub

        Public Sub Close()
            Sqlite.Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Private ReadOnly command As SqliteCommand

        Public Sub New(ByVal commandText As String, ByVal connection As OleDbConnection)
            Me.Connection = connection
            command = New SqliteCommand(commandText, connection.Sqlite)
        End Sub

        Public ReadOnly Property Connection As OleDbConnection

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(command.ExecuteReader())
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return command.ExecuteNonQuery()
        End Function
    End Class

    Public Class OleDbDataReader
        Private ReadOnly reader As SqliteDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            Me.reader = reader
        End Sub

        Public Function Read() As Boolean
            Return reader.Read()
        End Function

        Public Function GetInt32(ByVal ordinal As Integer) As Integer
            Return reader.GetInt32(ordinal)
        End Function

        Public Sub Close()
            reader.Close()
        End Sub
    End Class

End Namespace
