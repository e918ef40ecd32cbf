Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' The site's grid and query helper, used through the served site as a browser uses them.
''' </summary>
Public Class SiteTests
    Implements IClassFixture(Of Host)

    ''' <summary>
    ''' IClassFixture gives every test in this class the same Host, and so the same server.
    ''' </summary>
    Private ReadOnly url As String

    Public Sub New(ByVal host As Host)
        url = host.Url
    End Sub

    Private Shared Function Command(ByVal argument As String) As Dictionary(Of String, String)
        ' The two fields make WebForms raise a command on RadGrid1. For example, "Edit$1" edits
        ' the row at zero-based index 1, which is employee 2.
        Return New Dictionary(Of String, String) From {{"__EVENTTARGET", "RadGrid1"}, {"__EVENTARGUMENT", argument}}
    End Function

    ''' <summary>Update, with a date typed into the edit row's date input.</summary>
    Private Shared Function Update(ByVal row As Integer, ByVal newDate As String) As Dictionary(Of String, String)
        Dim fields As Dictionary(Of String, String) = Command("Update")
        ' The field name is built from the row index. Row 1 gives
        ' "RadGrid1$i1$editPicker$dateInput".
        fields("RadGrid1$i" & row & "$editPicker$dateInput") = newDate
        Return fields
    End Function

    Private Shared Function RowDate(ByVal page As String, ByVal employeeID As Integer) As String
        ' The pattern finds the cell after the employee's ID cell. It returns "" when there is no
        ' match, for example while that row shows edit inputs.
        Return Regex.Match(page, "<td>" & employeeID & "</td><td>([^<]*)</td>").Groups(1).Value
    End Function

    <Fact>
    Public Sub GridListsEveryRowOfTable1()
        Dim page As String = New Browser(url & "WebForm1.aspx").Page
        Assert.Equal("12/08/1985 00:00:00", RowDate(page, 1))
        Assert.Equal("02/19/1990 00:00:00", RowDate(page, 2))
        Assert.Equal("08/30/1996 00:00:00", RowDate(page, 3))
    End Sub

    <Fact>
    Public Sub UpdateKeepsThePickedDateForThisSessionOnly()
        Dim browser As New Browser(url & "WebForm1.aspx")
        Dim editing As String = browser.PostBack(Command("Edit$1"))
        Assert.Contains("name=""RadGrid1$i1$editPicker$dateInput"" value=""02/19/1990""", editing)
        ' While row 1 is in edit mode its date is only in the picker input, so RowDate finds no
        ' plain cell.
        Assert.Equal("", RowDate(editing, 2))

        Dim updated As String = browser.PostBack(Update(1, "03/04/1991"))
        Assert.Equal("03/04/1991 00:00:00", RowDate(updated, 2))
        Assert.DoesNotContain("editPicker", updated)
        ' A new Browser has no cookie, so it still sees the original date. This shows the update
        ' stayed in the first session.
        Assert.Equal("02/19/1990 00:00:00", RowDate(New Browser(url & "WebForm1.aspx").Page, 2))
    End Sub

    <Fact>
    Public Sub EmptiedOrUnreadableDateLeavesTheRowAndCancelLeavesEditMode()
        Dim browser As New Browser(url & "WebForm1.aspx")
        browser.PostBack(Command("Edit$0"))
        ' Both an empty date and an unreadable one leave employee 1's date unchanged.
        Assert.Equal("12/08/1985 00:00:00", RowDate(browser.PostBack(Update(0, "")), 1))
        browser.PostBack(Command("Edit$0"))
        Assert.Equal("12/08/1985 00:00:00", RowDate(browser.PostBack(Update(0, "31/31/abcd")), 1))
        browser.PostBack(Command("Edit$0"))
        Dim cancelled As String = browser.PostBack(Command("Cancel"))
        Assert.DoesNotContain("editPicker", cancelled)
        Assert.Equal("12/08/1985 00:00:00", RowDate(cancelled, 1))
    End Sub

    <Fact>
    Public Sub DataSourceHelperReturnsTheSelectedRowsFromEitherDatabase()
        ' Helper.aspx exists only because Host copies it into the site.
        Dim page As String = New Browser(url & "Helper.aspx").Page
        Assert.Contains("<td>Davolio</td>", page)
        Assert.Contains("<td>Fuller</td>", page)
        Assert.DoesNotContain("Leverling", page)
        Assert.DoesNotContain("<td>1</td>", page)
        Assert.Contains("<td>2</td>", page)
        Assert.Contains("<td>3</td>", page)
    End Sub
End Class
