<%@ Control Inherits="MelmeTra.DNN.Modules.HouseIndex.HouseIndexOptions" %>
<asp:CheckBox ID="chkShowHidden" runat="server" Text="Show hidden pages" /><br />
<asp:CheckBox ID="chkShowAdmin" runat="server" Text="Show admin pages" /><br />
<asp:CheckBox ID="chkDescriptionsVisible" runat="server" Text="Show descriptions" /><br />
<asp:CheckBox ID="chkKeywordsVisible" runat="server" Text="Show keywords" /><br />
<asp:CheckBox ID="chkModulesVisible" runat="server" Text="Show module titles" /><br />
<asp:CheckBox ID="chkSortByTabName" runat="server" Text="Sort by page name" /><br />
<label>CSS class prefix <asp:TextBox ID="txtCssClassPrefix" runat="server" /></label><br />
