Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Configuration
Namespace Prototype
Public Class Details
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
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
        Response.Redirect("details.aspx?ID=" + Request.Params("ID"))

    End Sub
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
                    dbcommand = New OleDbCommand(cmdstring, dbconn)
                    dbcommand.CommandType = Data.CommandType.Text

                    'parameters
                    dbcommand.Parameters.AddWithValue("@f1", Request.Params("ID"))
                    dbcommand.Parameters.AddWithValue("@f2", CStr(Item.Value))
                    dbcommand.ExecuteNonQuery()
                End If

            Next
            Dim tagA As String()
            If TextBox1.Text = "" Then
                'do nothing
            Else
                tagA = TextBox1.Text.Split(",")
                For Each tags As String In tagA
                    Dim cmdstring2 As String = "INSERT INTO BookTag(Tag) Values (@f1)"
                    Dim cmdstring3 As OleDbCommand = New OleDbCommand(cmdstring2, dbconn)
                    cmdstring3.CommandType = Data.CommandType.Text
                    cmdstring3.Parameters.AddWithValue("@f1", tags)
                    cmdstring3.ExecuteNonQuery()

                    Dim cmdstring6 As OleDbCommand = New OleDbCommand("Select Top 1 ID from bookTag ORDER BY ID Desc", dbconn)
                    Dim reader As OleDbDataReader = cmdstring6.ExecuteReader()
                    reader.Read()
                    Dim TagId = reader.GetValue(0)
                    reader.Close()
                    Dim cmdstring4 As OleDbCommand = New OleDbCommand(cmdstring, dbconn)
                    cmdstring4.CommandType = Data.CommandType.Text
                    cmdstring4.Parameters.AddWithValue("@f1", Request.Params("ID"))
                    cmdstring4.Parameters.AddWithValue("@f2", TagId)
                    cmdstring4.ExecuteNonQuery()
                Next
            End If
        Finally
            dbconn.Close()
        End Try
        Response.Redirect("details.aspx?ID=" + Request.Params("ID"))
    End Sub
End Class
End Namespace
