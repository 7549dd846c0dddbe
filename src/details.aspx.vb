Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Configuration
Namespace Prototype
Public Class Details
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
    ''' <summary>
    ''' Inserts one comment row linked to the book whose ID arrives with the request, then reloads
    ''' that book's details page.
    ''' </summary>
    Protected Sub Btn_SubmitComment_Click(sender As Object, e As EventArgs) Handles Btn_SubmitComment.Click

        'connection
        Dim dbconn As OleDbConnection = New System.Data.OleDb.OleDbConnection(ConfigurationManager.ConnectionStrings("booksConn").ConnectionString)

        'insert command/query string
        Dim cmdstring As String
        cmdstring = "Insert into BookComments(BookFkId,Title,UserComments) Values (@f1,@f2,@f3)"

        'command object
        Dim dbcommand As OleDbCommand
        dbcommand = New OleDbCommand(cmdstring, dbconn)
        dbcommand.CommandType = Data.CommandType.Text

        'parameters
        dbcommand.Parameters.AddWithValue("@f1", Request.Params("ID"))
        dbcommand.Parameters.AddWithValue("@f2", TB_CommentTitle.Text)
        dbcommand.Parameters.AddWithValue("@f3", TB_Comment.Text)

        dbconn.Open()
        Try
            dbcommand.ExecuteNonQuery()
        Finally
            dbconn.Close()
        End Try
        ' Redirecting after the post means a browser refresh reloads the page instead of
        ' resubmitting the comment.
        Response.Redirect("details.aspx?ID=" + Request.Params("ID"))

    End Sub
    ''' <summary>
    ''' Links the book to every checked existing tag, then creates each comma-separated new tag and
    ''' links it as well, all over one connection opened once.
    ''' </summary>
    Protected Sub Btn_tag_Click(sender As Object, e As EventArgs) Handles Btn_tag.Click
        'connection
        Dim dbconn As OleDbConnection = New System.Data.OleDb.OleDbConnection(ConfigurationManager.ConnectionStrings("booksConn").ConnectionString)

        'insert command/query string
        Dim cmdstring As String
        cmdstring = "Insert into BookTagJunction(BookFkId,BookTagFkId) Values (@f1,@f2)"

        'command object
        Dim dbcommand As OleDbCommand
        dbconn.Open()
        Try
            For Each Item As ListItem In CheckBoxList1.Items
                If Item.Selected Then
                    ' Each checked item gets a fresh command because its tag ID, taken from the
                    ' item's Value, differs.
                    dbcommand = New OleDbCommand(cmdstring, dbconn)
                    dbcommand.CommandType = Data.CommandType.Text

                    'parameters
                    dbcommand.Parameters.AddWithValue("@f1", Request.Params("ID"))
                    dbcommand.Parameters.AddWithValue("@f2", CStr(Item.Value))
                    dbcommand.ExecuteNonQuery()
                End If

            Next
            Dim newTags As String()
            If TextBox1.Text = "" Then
                'do nothing
            Else
                ' The split does not trim, so "a, b" yields "a" and " b". Empty pieces, such as
                ' the one from "a,,b", are inserted as tags too.
                newTags = TextBox1.Text.Split(",")
                For Each tag As String In newTags
                    Dim tagCmdString As String = "INSERT INTO BookTag(Tag) Values (@f1)"
                    Dim tagCommand As OleDbCommand = New OleDbCommand(tagCmdString, dbconn)
                    tagCommand.CommandType = Data.CommandType.Text
                    tagCommand.Parameters.AddWithValue("@f1", tag)
                    tagCommand.ExecuteNonQuery()

                    ' The new tag's ID is read back as the highest ID in bookTag. That matches the
                    ' row just inserted only while IDs keep increasing and no other insert lands
                    ' in between.
                    Dim lastTagCommand As OleDbCommand = New OleDbCommand("Select Top 1 ID from bookTag ORDER BY ID Desc", dbconn)
                    Dim reader As OleDbDataReader = lastTagCommand.ExecuteReader()
                    reader.Read()
                    Dim TagId = reader.GetValue(0)
                    reader.Close()
                    ' Reuses the junction insert from above to link the book to the tag just
                    ' created.
                    Dim junctionCommand As OleDbCommand = New OleDbCommand(cmdstring, dbconn)
                    junctionCommand.CommandType = Data.CommandType.Text
                    junctionCommand.Parameters.AddWithValue("@f1", Request.Params("ID"))
                    junctionCommand.Parameters.AddWithValue("@f2", TagId)
                    junctionCommand.ExecuteNonQuery()
                Next
            End If
        Finally
            ' Closes the connection even after a failed insert. Rows already inserted stay,
            ' because no transaction wraps the loop.
            dbconn.Close()
        End Try
        Response.Redirect("details.aspx?ID=" + Request.Params("ID"))
    End Sub
End Class
End Namespace
