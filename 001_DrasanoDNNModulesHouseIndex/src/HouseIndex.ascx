<%@ Control Inherits="Drasano.DNN.Modules.HouseIndex.HouseIndex" %>
<asp:Literal ID="litIndex" runat="server" />
