<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="Default.aspx.vb" Inherits="Prototype._Default1" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Books</title></head>
<body>
    <form id="form1" runat="server">
        <h1>Books</h1>
        <a href="AddBook.aspx">Add a book</a> | <a href="EditProfile.aspx">Edit profile</a>
    </form>
</body>
</html>
