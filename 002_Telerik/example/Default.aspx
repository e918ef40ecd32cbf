<%@ Page %>
<%@ Register TagPrefix="rad" Namespace="Telerik.WebControls" Assembly="RadInput" %>
<script runat="server">
	void Show(object sender, EventArgs e)
	{
		Posted.Text = Server.HtmlEncode("Date: " + Picked.SelectedDate.ToString("yyyy-MM-dd") + "; phone: " + Phone.TextWithLiterals);
	}
</script>
<html>
<body>
	<form id="Form1" runat="server">
		<p>Date: <rad:RadDateInput ID="Picked" runat="server" DateFormat="d" /></p>
		<p>Phone: <rad:RadMaskedTextBox ID="Phone" runat="server" Mask="(###) ###-####" /></p>
		<asp:Button ID="Send" runat="server" Text="Send" OnClick="Show" />
		<p><asp:Label ID="Posted" runat="server" /></p>
	</form>
</body>
</html>
