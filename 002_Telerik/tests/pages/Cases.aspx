<%@ Page Culture="th-TH" %>
<%@ Register TagPrefix="rad" Namespace="Telerik.WebControls" Assembly="RadInput" %>
<html><body><form id="Form1" runat="server">
	<rad:RadDateInput ID="German" runat="server" Culture="de-DE" DateFormat="D" />
	<rad:RadMaskedTextBox ID="Events" runat="server" Mask="###" DisplayFormatPosition="Right" OnClientValueChanged="changed" AllowEmptyEnumerations="true" />
	<rad:RadDateInput ID="NoScripts" runat="server" RadControlsDir="~/Missing/" />
	<rad:RadMaskedTextBox ID="BadLicense" runat="server" LicenseFile="~/BadLicense.xml" />
</form></body></html>
