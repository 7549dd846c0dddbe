<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="AddBook.aspx.vb" Inherits="Prototype.AddBook" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Add a book</title></head>
<body>
    <form id="form1" runat="server" enctype="multipart/form-data">
        <h1>Add a book</h1>
        <p>Name: <asp:TextBox ID="TB_BookName" runat="server" /></p>
        <p>Author: <asp:TextBox ID="TB_Author" runat="server" /></p>
        <p>Year published: <asp:TextBox ID="TB_Year" runat="server" /></p>
        <p>Stars:
            <asp:RadioButtonList ID="rbl_stars" runat="server" RepeatDirection="Horizontal">
                <asp:ListItem>1</asp:ListItem>
                <asp:ListItem>2</asp:ListItem>
                <asp:ListItem>3</asp:ListItem>
                <asp:ListItem>4</asp:ListItem>
                <asp:ListItem>5</asp:ListItem>
            </asp:RadioButtonList>
        </p>
        <p>Series: <asp:TextBox ID="TB_Series" runat="server" /></p>
        <p>Picture: <asp:FileUpload ID="f_picture" runat="server" /></p>
        <p>Description: <asp:TextBox ID="TB_Desc" runat="server" TextMode="MultiLine" /></p>
        <p>Main characters: <asp:TextBox ID="TB_MainCh" runat="server" /></p>
        <p>Pages: <asp:TextBox ID="TB_Pages" runat="server" /></p>
        <p>Wikipedia page: <asp:TextBox ID="TB_WikiLink" runat="server" /></p>
        <asp:Button ID="Btn_add" runat="server" Text="Add book" />
    </form>
</body>
</html>
