<%@ Application Inherits="DbSelectedDateVBNet1.Global" %>
