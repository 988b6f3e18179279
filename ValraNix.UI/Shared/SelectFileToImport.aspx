<%@ Page Language="C#" Inherits="ValraNix.UI.SelectFileToImport" MasterPageFile="../Master Pages/Default.master" Title="Import" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<div class="title"><asp:Literal ID="PageTitle" runat="server" /></div>
<p>A CSV file whose first row names the table's columns:</p>
<asp:FileUpload ID="ImportFile" runat="server" />
<asp:Button ID="ImportButton" runat="server" Text="Import" />
<asp:Button ID="BackButton" runat="server" Text="Back" CausesValidation="false" />
<p><asp:Literal ID="Result" runat="server" /></p>
</asp:Content>
