<%@ Page %>
<%@ Register TagPrefix="rad" Namespace="Telerik.WebControls" Assembly="RadInput" %>
<html><body><form id="Form1" runat="server">
	<rad:RadDateInput ID="Date" runat="server" RadCalendarID="NoSuchCalendar" />
</form></body></html>
