Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Configuration

Namespace Prototype
''' <summary>
''' Handles the add-book form. When the add button is clicked, it saves an uploaded picture under a
''' random file name if one was sent. It then inserts one row into books from the form fields and
''' sends the browser to the confirmation page. The stored picture path uses the same generated name
''' as the saved file, so the row points to that file.
''' </summary>
Public Class AddBook
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Protected Sub Btn_add_Click(sender As Object, e As EventArgs) Handles Btn_add.Click


        ' The name is generated even when no file is uploaded. It is used at both the save and the
        ' @f5 parameter, so the stored path matches the saved file, and it always ends in .jpg.
        Dim newFileName As String = Guid.NewGuid().ToString() & ".jpg"

        If f_picture.HasFile Then

            Dim newFilePath As String = Request.MapPath("pictures") + "/" + newFileName
            f_picture.SaveAs(newFilePath)

        End If


        'connection
        Dim dbconn As OleDbConnection = New System.Data.OleDb.OleDbConnection(ConfigurationManager.ConnectionStrings("booksConn").ConnectionString)

        'insert command/query string
        Dim cmdstring As String
        ' OleDb binds parameters by position, not name, so the AddWithValue calls below must
        ' follow this column order.
        cmdstring = "Insert into books(BookName,Author,YearPublished,Series,Picture,Description,Stars,MainCharacters,Pages,WikipediaPage) Values (@f1,@f2,@f3,@f4,@f5,@f6,@f7,@f8,@f9,@f10)"

        'command object
        Dim dbcommand As OleDbCommand
        dbcommand = New OleDbCommand(cmdstring, dbconn)
        dbcommand.CommandType = Data.CommandType.Text

        'parameters
        dbcommand.Parameters.AddWithValue("@f1", TB_BookName.Text)
        dbcommand.Parameters.AddWithValue("@f2", TB_Author.Text)
        dbcommand.Parameters.AddWithValue("@f3", TB_Year.Text)
        dbcommand.Parameters.AddWithValue("@f4", TB_Series.Text)
        ' Stores a relative path such as pictures/<guid>.jpg, or an empty string when nothing was
        ' uploaded.
        dbcommand.Parameters.AddWithValue("@f5", If(f_picture.HasFile, "pictures/" + newFileName, ""))
        dbcommand.Parameters.AddWithValue("@f6", TB_Desc.Text)
        dbcommand.Parameters.AddWithValue("@f7", rbl_stars.SelectedValue)
        dbcommand.Parameters.AddWithValue("@f8", TB_MainCh.Text)
        Dim pages As Integer
        ' CObj gives both branches the Object type. For example, "320" stores 320, while a blank
        ' or "abc" stores DBNull.
        dbcommand.Parameters.AddWithValue("@f9", If(Int32.TryParse(TB_Pages.Text, pages), CObj(pages), DBNull.Value))
        dbcommand.Parameters.AddWithValue("@f10", TB_WikiLink.Text)

        dbconn.Open()
        Try
            dbcommand.ExecuteNonQuery()
        Finally
            ' The connection closes even if the insert throws. In that case the exception
            ' propagates and the redirect below never runs.
            dbconn.Close()
        End Try

        Response.Redirect("confirmation.aspx")

    End Sub
End Class
End Namespace
