<%@ Page Inherits="DotNetNuke.DefaultPage" %>
<%-- Stand-in for the DotNetNuke portal host: its page, which DefaultPage (DefaultPage.vb) fills with the modules of ?tabid=N. --%>
<!DOCTYPE html>
<html>
<head runat="server"><meta charset="utf-8" /><title></title></head>
<body>
<form id="Form" runat="server">
<asp:PlaceHolder ID="phPane" runat="server" />
</form>
</body>
</html>
