<%@ Page %>
<html><body><form id="Form1" runat="server">
	<asp:ObjectDataSource ID="Nwind" runat="server" TypeName="DbSelectedDateVBNet1.DataSourceHelperVB" SelectMethod="GetDataTable">
		<SelectParameters><asp:Parameter Name="query" DefaultValue="SELECT LastName FROM Employees WHERE EmployeeID < 3" /></SelectParameters>
	</asp:ObjectDataSource>
	<asp:GridView ID="Employees" runat="server" DataSourceID="Nwind" />
	<asp:ObjectDataSource ID="Db1" runat="server" TypeName="DbSelectedDateVBNet1.DataSourceHelperVB" SelectMethod="GetDataTable">
		<SelectParameters>
			<asp:Parameter Name="query" DefaultValue="SELECT EmployeeID FROM Table1 WHERE EmployeeID > 1" />
			<asp:Parameter Name="dbFile" DefaultValue="~/db1.mdb" />
		</SelectParameters>
	</asp:ObjectDataSource>
	<asp:GridView ID="Table1" runat="server" DataSourceID="Db1" />
</form></body></html>
