<%@ Page Inherits="DotNetNuke.DefaultPage" %>
<!DOCTYPE html>
<html>
<head runat="server"><meta charset="utf-8" /><title></title></head>
<body>
<form id="Form" runat="server">
<asp:PlaceHolder ID="phPane" runat="server" />
</form>
</body>
</html>
