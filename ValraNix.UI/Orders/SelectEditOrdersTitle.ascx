<%@ Control Language="C#" %>
<%-- The employee's Title box: a control of that ID cannot sit on the page itself, whose Title property it would meet. --%>
<asp:TextBox ID="Title" runat="server" />
