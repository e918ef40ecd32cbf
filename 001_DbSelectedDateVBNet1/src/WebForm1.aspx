<%@ Page AutoEventWireup="false" Inherits="DbSelectedDateVBNet1.WebForm1" %>
<%@ Register TagPrefix="rad" Namespace="Telerik.WebControls" Assembly="RadGrid" %>
<html>
<body>
	<form id="Form1" runat="server">
		<rad:RadGrid ID="RadGrid1" runat="server">
			<Columns>
				<rad:GridBoundColumn UniqueName="EmployeeID" DataField="EmployeeID" ReadOnly="true" />
				<rad:GridBoundColumn UniqueName="BirthDate" DataField="BirthDate" />
			</Columns>
		</rad:RadGrid>
	</form>
</body>
</html>
