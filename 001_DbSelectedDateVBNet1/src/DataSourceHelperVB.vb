' Runs a query against a Jet database file and returns the rows as a filled DataTable. Both
' overloads create a connection and an adapter, set the query as the select command, then open,
' fill and close. They differ only in which .mdb file under the web root they map to a physical
' path.
Imports System.Data
Imports System.Data.OleDb
Imports System.Web

Public Class DataSourceHelperVB

    ''' <summary>
    ''' Set once, when the class is first used, so that first use must happen during a web request
    ''' for Server.MapPath to resolve "~/Nwind.mdb".
    ''' </summary>
    Public Shared connectionString As String = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & HttpContext.Current.Server.MapPath("~/Nwind.mdb")

    ' Provides a wrapper for retrieving recordsets from the database
    Public Shared Function GetDataTable(ByVal query As String) As DataTable

        Dim dbConn As OleDbConnection = New OleDbConnection(connectionString)
        Dim dbDataAdapter As OleDbDataAdapter = New OleDbDataAdapter

        dbDataAdapter.SelectCommand = New OleDbCommand(query, dbConn)

        Dim table As DataTable = New DataTable
        ' Open is outside Try, so a failed open skips Close, while Close in Finally still runs
        ' when Fill throws.
        dbConn.Open()
        Try
            dbDataAdapter.Fill(table)
        Finally
            dbConn.Close()
        End Try
        Return table

    End Function

    ' Provides a wrapper for retrieving recordsets from the database using a specified dbFile
    Public Shared Function GetDataTable(ByVal query As String, ByVal dbFile As String) As DataTable

        Dim dbConn As OleDbConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & HttpContext.Current.Server.MapPath(dbFile))
        Dim dbDataAdapter As OleDbDataAdapter = New OleDbDataAdapter

        dbDataAdapter.SelectCommand = New OleDbCommand(query, dbConn)

        Dim table As DataTable = New DataTable
        dbConn.Open()
        Try
            dbDataAdapter.Fill(table)
        Finally
            dbConn.Close()
        End Try
        Return table

    End Function

End Class
