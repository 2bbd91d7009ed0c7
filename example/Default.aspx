<%@ Page Inherits="example.HostPage" %>
<html><body><form runat="server">
<h3>Field options</h3>
<asp:PlaceHolder id="defHolder" runat="server" />
<asp:ImageButton id="btnSave" runat="server" AlternateText="Save options" CausesValidation="false" />
<pre><asp:Literal id="litXml" runat="server" /></pre>
<h3>Form</h3>
<asp:PlaceHolder id="fieldHolder" runat="server" />
<asp:Button id="btnSubmit" runat="server" Text="Submit" />
Valid: <asp:Literal id="litValid" runat="server" />
</form></body></html>
