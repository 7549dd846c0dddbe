<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="EditProfile.aspx.vb" Inherits="Prototype.editProfile" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Edit profile</title></head>
<body>
    <form id="form1" runat="server">
        <h1>Edit profile</h1>
        <a href="Default.aspx">Home</a>
    </form>
</body>
</html>
