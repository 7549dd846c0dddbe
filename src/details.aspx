<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="details.aspx.vb" Inherits="Prototype.Details" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Book details</title></head>
<body>
    <form id="form1" runat="server">
        <asp:DataList ID="DataList1" runat="server" DataSourceID="SqlDataSource1">
            <ItemTemplate>
                <h1><%# Eval("BookName") %></h1>
                <img src='<%# Eval("Picture") %>' alt="" width="150" />
                <p>Author: <%# Eval("Author") %></p>
                <p>Year published: <%# Eval("YearPublished") %></p>
                <p>Series: <%# Eval("Series") %></p>
                <p>Stars: <%# Eval("Stars") %></p>
                <p>Pages: <%# Eval("Pages") %></p>
                <p>Main characters: <%# Eval("MainCharacters") %></p>
                <p><%# Eval("Description") %></p>
                <p><a href='<%# Eval("WikipediaPage") %>'>Wikipedia</a></p>
                <p>Tags: <%# Eval("Tags") %></p>
            </ItemTemplate>
        </asp:DataList>
        <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:booksConn %>" ProviderName="Mono.Data.Sqlite"
            SelectCommand="SELECT books.*, (SELECT group_concat(BookTag.Tag, ', ') FROM BookTagJunction JOIN BookTag ON BookTag.ID = BookTagJunction.BookTagFkId WHERE BookTagJunction.BookFkId = books.ID) AS Tags FROM books WHERE ID = @ID">
            <SelectParameters>
                <asp:QueryStringParameter Name="ID" QueryStringField="ID" />
            </SelectParameters>
        </asp:SqlDataSource>

        <h2>Tag this book</h2>
        <asp:CheckBoxList ID="CheckBoxList1" runat="server" DataSourceID="tagDataSource" DataTextField="Tag" DataValueField="ID" RepeatDirection="Horizontal" />
        <asp:SqlDataSource ID="tagDataSource" runat="server" ConnectionString="<%$ ConnectionStrings:booksConn %>" ProviderName="Mono.Data.Sqlite"
            SelectCommand="SELECT ID, Tag FROM BookTag ORDER BY Tag" />
        <p>New tags, comma-separated: <asp:TextBox ID="TextBox1" runat="server" /></p>
        <asp:Button ID="Btn_tag" runat="server" Text="Tag" />

        <h2>Comments</h2>
        <asp:ListView ID="ListView1" runat="server" DataSourceID="SqlDataSource2">
            <LayoutTemplate><div runat="server" id="itemPlaceholder" /></LayoutTemplate>
            <ItemTemplate>
                <h3><%# Eval("Title") %></h3>
                <p><%# Eval("UserComments") %></p>
            </ItemTemplate>
            <EmptyDataTemplate><p>No comments yet.</p></EmptyDataTemplate>
        </asp:ListView>
        <asp:SqlDataSource ID="SqlDataSource2" runat="server" ConnectionString="<%$ ConnectionStrings:booksConn %>" ProviderName="Mono.Data.Sqlite"
            SelectCommand="SELECT Title, UserComments FROM BookComments WHERE BookFkId = @ID ORDER BY ID">
            <SelectParameters>
                <asp:QueryStringParameter Name="ID" QueryStringField="ID" />
            </SelectParameters>
        </asp:SqlDataSource>
        <p>Title: <asp:TextBox ID="TB_CommentTitle" runat="server" /></p>
        <p>Comment: <asp:TextBox ID="TB_Comment" runat="server" TextMode="MultiLine" /></p>
        <asp:Button ID="Btn_SubmitComment" runat="server" Text="Submit comment" />
    </form>
</body>
</html>
