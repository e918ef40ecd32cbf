' Stand-in for System.Data.OleDb, compiled into the site off Windows, where Mono has no OLE DB and
' the Jet engine does not run: the site's queries run with SQLite on the file that Data Source names.
Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Friend ReadOnly Connection As Mono.Data.Sqlite.SqliteConnection

        Public Sub New(ByVal connectionString As String)
            Dim builder As New Global.System.Data.Common.DbConnectionStringBuilder()
            builder.ConnectionString = connectionString
            builder.Remove("Provider")
            Connection = New Mono.Data.Sqlite.SqliteConnection(builder.ConnectionString)
        End Sub

        Public Sub Open()
            Connection.Open()
        End Sub

        Public Sub Close()
            Connection.Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Friend ReadOnly Command As Mono.Data.Sqlite.SqliteCommand

        Public Sub New(ByVal query As String, ByVal connection As OleDbConnection)
            Command = New Mono.Data.Sqlite.SqliteCommand(query, connection.Connection)
        End Sub
    End Class

    ''' <summary>
    ''' Fill opens a closed connection itself and closes it again.
    ''' </summary>
    Public Class OleDbDataAdapter
        Public Property SelectCommand As OleDbCommand

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Return New Mono.Data.Sqlite.SqliteDataAdapter(SelectCommand.Command).Fill(dataTable)
        End Function

        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Return New Mono.Data.Sqlite.SqliteDataAdapter(SelectCommand.Command).Fill(dataSet, srcTable)
        End Function
    End Class

End Namespace
