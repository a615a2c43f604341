' Stand-in for the Jet OLE DB provider (Provider=Microsoft.Jet.OLEDB.4.0), which exists only on
' Windows. It is compiled into the program when the build is not on Windows, in place of the
' System.Data.OleDb classes that frmMain calls, and hands the work to SQLite through
' Mono.Data.Sqlite: the file that Data Source names is a SQLite database file.
Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Friend ReadOnly Sqlite As Mono.Data.Sqlite.SqliteConnection

        Public Sub New(ByVal connectionString As String)
            Dim Jet As New Common.DbConnectionStringBuilder
            Jet.ConnectionString = connectionString
            ' As Jet does, opening a database that does not exist fails instead of making one.
            Dim Builder As New Mono.Data.Sqlite.SqliteConnectionStringBuilder
            Builder.DataSource = Jet("Data Source").ToString.Trim
            Builder.FailIfMissing = True
            Sqlite = New Mono.Data.Sqlite.SqliteConnection(Builder.ConnectionString)
        End Sub

        Public Sub Open()
            Sqlite.Open()
        End Sub

        Public Sub Close()
            Sqlite.Close()
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly Values As New List(Of Object)

        Public Sub Clear()
            Values.Clear()
        End Sub

        ''' <summary>
        ''' Jet binds parameters by position, so the name is not kept.
        ''' </summary>
        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            Values.Add(value)
        End Sub
    End Class

    Public Class OleDbCommand
        Public Property Connection As OleDbConnection
        Public Property CommandText As String
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Using Command As Mono.Data.Sqlite.SqliteCommand = ToSqlite()
                Return Command.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Using Command As Mono.Data.Sqlite.SqliteCommand = ToSqlite()
                Return Command.ExecuteScalar()
            End Using
        End Function

        ''' <summary>
        ''' @@IDENTITY becomes SQLite's last_insert_rowid(), which is kept per connection as Jet's
        ''' is. Each other @name becomes a positional ?, bound in the order the values were added.
        ''' </summary>
        Friend Function ToSqlite() As Mono.Data.Sqlite.SqliteCommand
            Dim Sql As String = CommandText.Replace("@@IDENTITY", "last_insert_rowid()")
            Sql = Text.RegularExpressions.Regex.Replace(Sql, "@\w+", "?")
            Dim Command As New Mono.Data.Sqlite.SqliteCommand(Sql, Connection.Sqlite)
            For Each Value As Object In Parameters.Values
                Command.Parameters.Add(New Mono.Data.Sqlite.SqliteParameter With {.Value = Value})
            Next
            Return Command
        End Function
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly SelectCommand As OleDbCommand

        Public Sub New(ByVal selectCommand As OleDbCommand)
            Me.SelectCommand = selectCommand
        End Sub

        ''' <summary>
        ''' Reads the select command as it stands at each call, since frmMain changes its text
        ''' between fills.
        ''' </summary>
        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Using Command As Mono.Data.Sqlite.SqliteCommand = SelectCommand.ToSqlite(),
                  Adapter As New Mono.Data.Sqlite.SqliteDataAdapter(Command)
                Return Adapter.Fill(dataSet, srcTable)
            End Using
        End Function
    End Class

End Namespace
