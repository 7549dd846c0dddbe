<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="Confirmation.aspx.vb" Inherits="Prototype.Confirmation" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Book added</title></head>
<body>
    <form id="form1" runat="server">
        <h1>The book was added.</h1>
        <asp:HyperLink ID="HyperLink1" runat="server" NavigateUrl="AddBook.aspx">Add another book</asp:HyperLink>
    </form>
</body>
</html>
