Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports MySql.Data.MySqlClient
Imports Xunit

''' <summary>
''' Drives the page over HTTP as the README's test command serves it; each test writes its own rows
''' first. The tests of one class run one at a time, so they may share the productlevel table.
''' </summary>
Public Class PageTests

    ''' <summary>
    ''' The page address and both database names come from the environment. The HQ database is
    ''' reached only through the ipconnection row a test writes.
    ''' </summary>
    Private Shared ReadOnly PageUrl As String = Environment.GetEnvironmentVariable("PAGE_URL")
    Private Shared ReadOnly BranchDB As String = Environment.GetEnvironmentVariable("BRANCH_DB")
    Private Shared ReadOnly HQDB As String = Environment.GetEnvironmentVariable("HQ_DB")
    Private Shared ReadOnly Client As New HttpClient
    ''' <summary>
    ''' This is the exact script text the page emits after a save. Tests look for it as a substring
    ''' of the response.
    ''' </summary>
    Private Const Saved As String = "alert('ปรับปรุ่งข้อมูลเรียบร้อยแล้ว');"
    Private Const SaveFailed As String = "alert('!! เกิดข้อผิดพลาดในการปรับปรุ่งข้อมูล');"

    ''' <summary>
    ''' Opens a fresh connection for each call and returns the first column of the first row. The
    ''' setup helpers send several ';'-joined statements through it in one call.
    ''' </summary>
    Private Shared Function Query(db As String, sql As String) As Object
        Using cnn As New MySqlConnection("Server=127.0.0.1;SslMode=None;CharSet=utf8mb4;Database=" & db &
                                         ";User Id=" & Environment.GetEnvironmentVariable("DB_USER") &
                                         ";Password=" & Environment.GetEnvironmentVariable("DB_PASSWORD"))
            cnn.Open()
            Using cmd As New MySqlCommand(sql, cnn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Private Shared Function GetPage(query As String) As String
        ' .Result blocks until the request finishes. GetStringAsync throws on a non-success
        ' status, so a page error fails the test here.
        Return Client.GetStringAsync(PageUrl & "?" & query).Result
    End Function

    ''' <summary>Loads the page, then posts it back through the update button with the checked values.</summary>
    Private Shared Function Save(query As String, ParamArray checkedValues As String()) As String
        Dim fields As New List(Of KeyValuePair(Of String, String))
        ' Copies every hidden field from the GET response so the postback carries the page's own
        ' state. The pattern only matches attributes written in type, name, id, value order.
        For Each hidden As Match In Regex.Matches(GetPage(query), "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            ' Values are HTML-decoded because the page renders them encoded, and
            ' FormUrlEncodedContent encodes them again for the post.
            fields.Add(New KeyValuePair(Of String, String)(hidden.Groups(1).Value, WebUtility.HtmlDecode(hidden.Groups(2).Value)))
        Next
        fields.Add(New KeyValuePair(Of String, String)("btnupdate", "ปรับปรุงข้อมูล"))
        ' Each checked value becomes another "chk" field, as a browser posts checkboxes that share
        ' one name. With no values, no chk field is sent.
        For Each value In checkedValues
            fields.Add(New KeyValuePair(Of String, String)("chk", value))
        Next
        Dim response = Client.PostAsync(PageUrl & "?" & query, New FormUrlEncodedContent(fields)).Result
        ' Unlike GetPage, this does not check the status, so an error page's body is returned as
        ' is.
        Return response.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>The drawn rows in order, each as "id:checked:name".</summary>
    Private Shared Function Rows(html As String) As String()
        ' Group 2 is empty for an unchecked box, so such a row reads like "1::Beta". Names stay
        ' HTML-encoded as drawn.
        Return Regex.Matches(html, "value=""(\d+)"" (?:(checked)=""checked"")?></td><td[^>]*>([^<]*)</td>").
            Select(Function(m) m.Groups(1).Value & ":" & m.Groups(2).Value & ":" & m.Groups(3).Value).ToArray()
    End Function

    Private Shared Function Links(templateID As Integer) As String
        ' GROUP_CONCAT returns NULL when there are no link rows, and Convert.ToString turns that
        ' into "".
        Return Convert.ToString(Query(BranchDB, "SELECT GROUP_CONCAT(InventoryID ORDER BY InventoryID) FROM DocumentTemplateShopLink WHERE TemplateShopID=1 AND TemplateID=" & templateID))
    End Function

    Private Shared Function UpdatedJustNow(templateID As Integer) As Boolean
        ' The comparison yields 1 or 0. The 2000 date that Template writes fails it unless a save
        ' touched the row.
        Return CInt(Query(BranchDB, "SELECT ABS(TIMESTAMPDIFF(SECOND, updatedate, NOW())) < 60 FROM documenttemplate WHERE TemplateShopID=1 AND TemplateID=" & templateID)) = 1
    End Function

    Private Shared Sub ThreeBranches()
        ' Rows 4 and 5 differ only in the last two columns and never appear in any expected list.
        ' Row 2 has a NULL name and is expected to be drawn with its id as text.
        Query(BranchDB, "DELETE FROM productlevel; DELETE FROM documenttype; DELETE FROM ipconnection;" &
              "INSERT INTO productlevel VALUES (1,'Beta',1,0),(2,NULL,1,0),(3,'Alpha',1,0),(4,'Deleted',1,1),(5,'NotInventory',0,0)")
    End Sub

    ''' <summary>Template id of shop 1, last updated in 2000, with the given link rows.</summary>
    Private Shared Sub Template(templateID As Integer, linkRows As String)
        ThreeBranches()
        ' Clears only this template's rows, so tests using different template ids leave each
        ' other's links alone.
        Query(BranchDB, "DELETE FROM DocumentTemplateShopLink WHERE TemplateID=" & templateID & "; DELETE FROM documenttemplate WHERE TemplateID=" & templateID &
              "; INSERT INTO documenttemplate VALUES (" & templateID & ",1,'2000-01-01'); INSERT INTO DocumentTemplateShopLink VALUES " & linkRows)
    End Sub

    <Fact>
    Public Sub ListsTheBranchDatabaseFilteredAndOrderedByName()
        ThreeBranches()
        Query(BranchDB, "DELETE FROM DocumentTemplateShopLink; INSERT INTO DocumentTemplateShopLink VALUES (11,1,3),(12,1,1),(11,2,1);" &
              "INSERT INTO productlevel VALUES (6,'Central <B&C>',1,0)")

        ' The NULL-named row sorts first. Row 3 is checked through (11,1,3); (12,1,1) belongs to
        ' another document and (11,2,1) to another shop.
        Assert.Equal({"2::2", "3:checked:Alpha", "1::Beta", "6::Central &lt;B&amp;C&gt;"}, Rows(GetPage("documenttypeid=3&DocumentID=11&DocumentShopID=1")))
    End Sub

    <Fact>
    Public Sub ListsHeadOfficeWhenOnlineModeIsOnAndTheBranchDatabaseWhenOff()
        ThreeBranches()
        ' Type 1002 is online, and shop 1's ipconnection row points at the HQ database.
        Query(BranchDB, "DELETE FROM DocumentTemplateShopLink; INSERT INTO documenttype VALUES (17,1),(1002,1);" &
              "INSERT INTO ipconnection VALUES (2,'127.0.0.1','none'),(1,'127.0.0.1','" & HQDB & "')")
        Query(HQDB, "DELETE FROM productlevel; DELETE FROM DocumentTemplateShopLink;" &
              "INSERT INTO productlevel VALUES (7,'Head shop',1,0),(8,'Head branch',1,0),(9,'Head gone',1,1);" &
              "INSERT INTO DocumentTemplateShopLink VALUES (21,1,7)")

        ' With online mode on, the list comes from HQ. Its level 9 is left out, and level 7 is
        ' checked by HQ's link row.
        Assert.Equal({"8::Head branch", "7:checked:Head shop"}, Rows(GetPage("documenttypeid=1002&DocumentID=21&DocumentShopID=1")))
        ' Adding InvenID makes the page read the branch, even for an online type.
        Assert.Equal({"2::2", "3::Alpha", "1::Beta"}, Rows(GetPage("documenttypeid=1002&InvenID=1&DocumentID=21&DocumentShopID=1")))

        ' With OnlineMode 0, the branch is read even though shop 1 still has an ipconnection row.
        Query(BranchDB, "UPDATE documenttype SET OnlineMode=0 WHERE DocumentTypeID=17")
        Assert.Equal({"2::2", "3::Alpha", "1::Beta"}, Rows(GetPage("documenttypeid=17&DocumentID=21&DocumentShopID=1")))
    End Sub

    <Fact>
    Public Sub UnreachableHeadOfficeDisablesUpdateAndDrawsNoList()
        ThreeBranches()
        ' The row names a database that does not exist, so the HQ connection cannot open.
        Query(BranchDB, "INSERT INTO documenttype VALUES (17,1); INSERT INTO ipconnection VALUES (1,'127.0.0.1','no_such_database')")

        Dim html = GetPage("documenttypeid=17&DocumentID=21&DocumentShopID=1")

        Assert.Empty(Rows(html))
        Assert.Matches("<input [^>]*name=""btnupdate""[^>]*disabled=""disabled""", html)
        Assert.Contains("<span id=""msgError"" style=""color:Red;"">ไม่สามารถเชื้อมต่อกับสำนักงานใหญ่</span>", html)
    End Sub

    <Fact>
    Public Sub SaveReplacesTheLinksOfTheTemplate()
        Template(31, "(31,1,1),(31,2,1)")

        Dim html = Save("documenttypeid=3&DocumentID=31&DocumentShopID=1", "2", "3")

        Assert.Equal("2,3", Links(31))
        ' Shop 2's link to the same template survives, because only shop 1's links are replaced.
        Assert.Equal(1L, CLng(Query(BranchDB, "SELECT COUNT(*) FROM DocumentTemplateShopLink WHERE TemplateID=31 AND TemplateShopID=2")))
        Assert.True(UpdatedJustNow(31))
        Assert.Contains(Saved, html)
        ' After the save, the page redraws with the new links checked.
        Assert.Equal({"2:checked:2", "3:checked:Alpha", "1::Beta"}, Rows(html))
    End Sub

    <Fact>
    Public Sub SaveWithNothingCheckedRemovesEveryLink()
        Template(41, "(41,1,1),(41,1,2)")

        ' No values are given, so the post carries no chk field at all.
        Dim html = Save("documenttypeid=3&DocumentID=41&DocumentShopID=1")

        Assert.Equal("", Links(41))
        Assert.True(UpdatedJustNow(41))
        Assert.Contains(Saved, html)
    End Sub

    <Fact>
    Public Sub SaveOfAValueThatIsNotANumberChangesNothing()
        Template(51, "(51,1,1)")

        ' The valid "2" is not written either, and updatedate stays put. The save is therefore all
        ' or nothing.
        Dim html = Save("documenttypeid=3&DocumentID=51&DocumentShopID=1", "2", "x")

        Assert.Equal("1", Links(51))
        Assert.False(UpdatedJustNow(51))
        Assert.Contains(SaveFailed, html)
    End Sub

End Class
