<%@ Control Inherits="textboxII.TextBoxIIControl" %>
<asp:Literal id="tbClass" runat="server" />
<asp:TextBox id="txtText" runat="server" />
<asp:RegularExpressionValidator id="regexValidator" runat="server" ControlToValidate="txtText" Enabled="false" />
