<%@ Control Inherits="textboxII.TextBoxIIDef" %>
<asp:Label runat="server" AssociatedControlID="txtSize" Text="Size" /> <asp:TextBox id="txtSize" runat="server" /><br />
<asp:Label runat="server" AssociatedControlID="txtMaxLength" Text="Maximum length" /> <asp:TextBox id="txtMaxLength" runat="server" /><br />
<asp:Label runat="server" AssociatedControlID="txtStyle" Text="Style" /> <asp:TextBox id="txtStyle" runat="server" /><br />
<asp:Label runat="server" AssociatedControlID="txtRegExp" Text="Pattern" /> <asp:TextBox id="txtRegExp" runat="server" />
