' Stand-in for the Jet OLE DB provider, which is a Windows DLL: the System.Data.OleDb members that
' Module1.dataQuest calls, handing the work to SQLite through Mono.Data.Sqlite. Under Mono, data.mdb
' is an SQLite file. Compiled into dmbd only where the OS is not Windows.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Friend ReadOnly Sqlite As New SqliteConnection
        Public Property ConnectionString As String

        ' Opens the file that Data Source names; like Jet, a missing file is an error.
        Public Sub Open()
            Dim builder As New Common.DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            Dim file As String = CStr(builder("Data Source")).Trim().Replace("\"c, IO.Path.DirectorySeparatorChar)
            Sqlite.ConnectionString = New SqliteConnectionStringBuilder With {.DataSource = file, .FailIfMissing = True}.ConnectionString
            Sqlite.Open()
        End Sub

        Public Sub Close()
            Sqlite.Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Public Property CommandText As String
        Public Property Connection As OleDbConnection

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(New SqliteCommand(CommandText, Connection.Sqlite).ExecuteReader())
        End Function
    End Class

    Public Class OleDbDataReader
        Private ReadOnly reader As SqliteDataReader

        Friend Sub New(reader As SqliteDataReader)
            Me.reader = reader
        End Sub

        Public Function Read() As Boolean
            Return reader.Read()
        End Function

        Public Function GetString(i As Integer) As String
            Return reader.GetString(i)
        End Function

        Default Public ReadOnly Property Item(i As Integer) As Object
            Get
                Return reader(i)
            End Get
        End Property
    End Class

    Public Class OleDbDataAdapter
    End Class

End Namespace
