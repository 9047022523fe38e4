<%@ Control Inherits="MelmeTra.DNN.Modules.HouseIndex.HouseIndex" %>
<asp:Literal ID="litIndex" runat="server" />
