Imports System.Data
Imports System.Data.OleDb
Imports System.Web

Public Class DataSourceHelperVB

    ''' <summary>
    ''' Set once, when the class is first used. That first use must happen during a request, because
    ''' HttpContext.Current is Nothing outside one.
    ''' </summary>
    Public Shared connectionString As String = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & HttpContext.Current.Server.MapPath("~/Nwind.mdb")

    ' Provides a wrapper for retrieving recordsets from the database
    Public Shared Function GetDataTable(ByVal query As String) As DataTable

        Dim db1Conn As OleDbConnection = New OleDbConnection(connectionString)
        Dim db1DataAdapter As OleDbDataAdapter = New OleDbDataAdapter

        db1DataAdapter.SelectCommand = New OleDbCommand(query, db1Conn)

        Dim employeeData As DataTable = New DataTable
        ' The connection is opened before Try, so Finally only closes one that opened. Close still
        ' runs when Fill throws.
        db1Conn.Open()
        Try
            db1DataAdapter.Fill(employeeData)
        Finally
            db1Conn.Close()
        End Try
        Return employeeData

    End Function

    ' Provides a wrapper for retrieving recordsets from the database using a specified dbFile
    Public Shared Function GetDataTable(ByVal query As String, ByVal dbFile As String) As DataTable

        ' dbFile is an app-relative path such as "~/db1.mdb", resolved by MapPath against the
        ' current request.
        Dim db1Conn As OleDbConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & HttpContext.Current.Server.MapPath(dbFile))
        Dim db1DataAdapter As OleDbDataAdapter = New OleDbDataAdapter

        db1DataAdapter.SelectCommand = New OleDbCommand(query, db1Conn)

        Dim employeeData As DataTable = New DataTable
        db1Conn.Open()
        Try
            db1DataAdapter.Fill(employeeData)
        Finally
            db1Conn.Close()
        End Try
        Return employeeData

    End Function

End Class
