Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

' Drives the book site as served by site/site.sh (SITE_URL, else http://127.0.0.1:8080/).
Public Class SiteTests
    Private Shared ReadOnly Site As New Uri(If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/"))
    Private Shared ReadOnly Client As New HttpClient() With {.BaseAddress = Site}

    Private Shared Function Field(page As String, name As String) As String
        Return Regex.Match(page, "id=""" & name & """ value=""([^""]*)""").Groups(1).Value
    End Function

    ' Posts a page's form back as a browser would, with its view state and the given fields.
    Private Shared Function PostBack(path As String, fields As IDictionary(Of String, String), Optional picture As Byte() = Nothing) As HttpResponseMessage
        Dim page = Client.GetStringAsync(path).Result
        Dim form As New MultipartFormDataContent()
        form.Add(New StringContent(Field(page, "__VIEWSTATE")), "__VIEWSTATE")
        form.Add(New StringContent(Field(page, "__EVENTVALIDATION")), "__EVENTVALIDATION")
        For Each pair In fields
            form.Add(New StringContent(pair.Value), pair.Key)
        Next
        If picture IsNot Nothing Then form.Add(New ByteArrayContent(picture), "f_picture", "cover.jpg")
        Return Client.PostAsync(path, form).Result
    End Function

    ' Adds a book named after a new Guid and returns its details.aspx?ID= path.
    Private Shared Function AddBook(Optional picture As Byte() = Nothing, Optional pages As String = "321") As String
        Dim name = "Book " & Guid.NewGuid().ToString()
        Dim response = PostBack("AddBook.aspx", New Dictionary(Of String, String) From {
            {"TB_BookName", name}, {"TB_Author", "An Author"}, {"TB_Year", "1999"}, {"rbl_stars", "4"},
            {"TB_Series", "A Series"}, {"TB_Desc", "About it"}, {"TB_MainCh", "Someone"},
            {"TB_Pages", pages}, {"TB_WikiLink", "https://wiki.invalid/x"}, {"Btn_add", "Add book"}}, picture)
        Assert.Equal("/confirmation.aspx", response.RequestMessage.RequestUri.AbsolutePath)
        Assert.Contains("HyperLink1", response.Content.ReadAsStringAsync().Result)
        ' The site does not say the new ID: the newest book with that name is found from the top.
        Dim id = 1
        While Client.GetStringAsync("details.aspx?ID=" & id).Result.Contains("<h1>")
            id += 1
        End While
        Do
            id -= 1
            Assert.True(id > 0, name & " is on no details page")
        Loop Until Client.GetStringAsync("details.aspx?ID=" & id).Result.Contains("<h1>" & name & "</h1>")
        Return "details.aspx?ID=" & id
    End Function

    <Fact>
    Public Sub AddedBookWithPictureShowsItsSavedPicture()
        Dim picture = New Byte() {&HFF, &HD8, &HFF, &HE0, 1, 2, 3}
        Dim details = Client.GetStringAsync(AddBook(picture)).Result
        Assert.Contains("Author: An Author", details)
        Assert.Contains("Pages: 321", details)
        Dim src = Regex.Match(details, "<img src='(pictures/[0-9a-f-]+\.jpg)'").Groups(1).Value
        Assert.Equal(picture, Client.GetByteArrayAsync(src).Result)
    End Sub

    ' A book needs neither a picture nor a number of pages: it names no picture file, and no pages.
    <Fact>
    Public Sub AddedBookWithoutPictureOrPagesShows()
        Dim details = Client.GetStringAsync(AddBook(pages:="")).Result
        Assert.Contains("Stars: 4", details)
        Assert.Contains("<img src=''", details)
        Assert.Contains("<p>Pages: </p>", details)
    End Sub

    <Fact>
    Public Sub SubmittedCommentShowsOnItsBookOnly()
        Dim book = AddBook()
        Dim other = AddBook()
        Dim response = PostBack(book, New Dictionary(Of String, String) From {
            {"TB_CommentTitle", "Worth it"}, {"TB_Comment", "Read it twice."}, {"Btn_SubmitComment", "Submit comment"}})
        Dim page = response.Content.ReadAsStringAsync().Result
        Assert.Contains("<h3>Worth it</h3>", page)
        Assert.Contains("Read it twice.", page)
        Assert.Contains("No comments yet.", Client.GetStringAsync(other).Result)
    End Sub

    <Fact>
    Public Sub NewAndCheckedTagsShowForTheBook()
        Dim first = AddBook()
        Dim tag = "t" & Guid.NewGuid().ToString("N")
        Dim page = PostBack(first, New Dictionary(Of String, String) From {
            {"TextBox1", tag & "a," & tag & "b"}, {"Btn_tag", "Tag"}}).Content.ReadAsStringAsync().Result
        Assert.Matches("Tags: (" & tag & "a, " & tag & "b|" & tag & "b, " & tag & "a)</p>", page)

        ' Checking an existing tag, with no new one, tags a second book with it alone.
        Dim second = AddBook()
        page = Client.GetStringAsync(second).Result
        Dim box = Regex.Match(page, "name=""(CheckBoxList1\$\d+)"" value=""(\d+)"" /><label for=""[^""]+"">" & tag & "b<")
        page = PostBack(second, New Dictionary(Of String, String) From {
            {box.Groups(1).Value, box.Groups(2).Value}, {"TextBox1", ""}, {"Btn_tag", "Tag"}}).Content.ReadAsStringAsync().Result
        Assert.Contains("Tags: " & tag & "b</p>", page)
    End Sub
End Class
