' Shows employee birth dates in a RadGrid and edits them with a date picker. NeedDataSource reads
' EmployeesData, which loads Table1 from db1.mdb on first use and keeps the DataSet in session, so
' later requests work on that cached copy. When the grid builds editors, the BirthDate bound
' column gets a RadDatePickerEditor. On update, the handler finds the matching session row by
' EmployeeID and writes the picker's date into that DataSet only.
Imports System.Data.OleDb
Imports Telerik.WebControls

Public Class WebForm1
    Inherits System.Web.UI.Page

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
    End Sub

    Private Sub RadGrid1_NeedDataSource(ByVal source As Object, ByVal e As Telerik.WebControls.GridNeedDataSourceEventArgs) Handles RadGrid1.NeedDataSource
        RadGrid1.DataSource = EmployeesData
    End Sub

    Public ReadOnly Property EmployeesData() As DataSet
        Get
            ' A DataSet already stored under "EmployeesData" is returned as is, so the file is
            ' read again only after that session entry is gone.
            Dim ds As System.Data.DataSet = CType(Session("EmployeesData"), System.Data.DataSet)
            If Not ds Is Nothing Then
                Return ds
            End If
            ds = New DataSet
            Dim db1Conn As OleDbConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & Server.MapPath("~/db1.mdb"))
            Dim db1DataAdapter As OleDbDataAdapter = New OleDbDataAdapter
            db1DataAdapter.SelectCommand = New OleDbCommand( _
                "SELECT EmployeeID, BirthDate FROM Table1", db1Conn)
            ' Fill opens and closes the still-closed connection itself; the rows go into a table
            ' named "Employees", the name the update handler looks up.
            db1DataAdapter.Fill(ds, "Employees")
            Session("EmployeesData") = ds
            Return ds
        End Get

    End Property


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    'Required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

#End Region

    Private Sub RadGrid1_CreateColumnEditor(ByVal sender As Object, ByVal e As Telerik.WebControls.GridCreateColumnEditorEventArgs) Handles RadGrid1.CreateColumnEditor
        If TypeOf e.Column Is GridBoundColumn Then
            If e.Column.UniqueName = "BirthDate" Then
                ' Only BirthDate swaps in the picker editor; other columns keep the grid's own
                ' editor.
                e.ColumnEditor = New RadDatePickerEditor
            End If
        End If
    End Sub

    Private Sub RadGrid1_UpdateCommand(ByVal source As Object, ByVal e As Telerik.WebControls.GridCommandEventArgs) Handles RadGrid1.UpdateCommand
        Dim column As GridBoundColumn = CType(e.Item.OwnerTableView.GetColumn("BirthDate"), GridBoundColumn)
        Dim editor As RadDatePickerEditor = CType(column.ColumnEditor, RadDatePickerEditor)

        Dim row As DataRow
        'editable item in edit mode
        Dim editableItem As GridEditableItem = CType(e.Item, GridEditableItem)
        Dim dt As DataTable = Me.EmployeesData.Tables("Employees")

        ' Find the appropriate DataRow in the EmployeeData
        Dim rows As DataRow() = _
          dt.Select("EmployeeID = " & editableItem("EmployeeID").Text)
        ' With no match or several matches, the handler leaves the data untouched and does not
        ' cancel the update.
        If rows.Length <> 1 Then
            Return
        End If
        row = rows(0)

        row.BeginEdit()
        Try
            ' An empty picker gives Nothing, so the row stores DBNull.Value instead of keeping the
            ' old date.
            row("BirthDate") = If(editor.DatePicker.DbSelectedDate, DBNull.Value)
            row.EndEdit()
        Catch ex As Exception
            ' If the assignment fails, the row is rolled back and the grid is told the update was
            ' canceled.
            row.CancelEdit()
            e.Canceled = True
        End Try

    End Sub
End Class

''' <summary>
''' A grid column editor that hosts a single RadDatePicker in place of a text box.
''' </summary>
Public Class RadDatePickerEditor
    Inherits Telerik.WebControls.GridTextColumnEditor


    Private picker As RadDatePicker

    Protected Overrides Sub LoadControlsFromContainer()
        ' Finds the picker again as the container's first control, the slot AddControlsToContainer
        ' fills.
        Me.picker = CType(Me.ContainerControl.Controls(0), RadDatePicker)

    End Sub

    Public Overrides ReadOnly Property IsInitialized() As Boolean
        Get
            Return Not Me.picker Is Nothing
        End Get
    End Property

    Protected Overrides Sub AddControlsToContainer()
        Me.picker = New RadDatePicker
        Me.picker.ID = "editPicker"
        Me.ContainerControl.Controls.Add(Me.picker)

    End Sub

    Public Overrides Property Text() As String
        Get
            If Me.picker.DbSelectedDate <> Nothing And Me.picker.DbSelectedDate < Me.picker.MinDate Then
                Me.picker.DbSelectedDate = Me.picker.MinDate
            End If
            Return CType(Me.picker.DbSelectedDate, String)
        End Get
        Set(ByVal Value As String)
            ' Empty text clears the picker; any other text is passed to DbSelectedDate unchanged.
            If Value = "" Then
                Me.picker.DbSelectedDate = Nothing
            Else
                Me.picker.DbSelectedDate = Value
            End If
        End Set
    End Property

    Public ReadOnly Property DatePicker() As RadDatePicker
        Get
            Return picker
        End Get
    End Property
End Class
