Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports Mono.Data.Sqlite
Imports Xunit

''' <summary>Drives the running site (test.sh starts it) over HTTP and reads its database.</summary>
Public Class PageTests

    Private Const PagePath As String = "/passwords/shared/convertpermissionmodel2.aspx"
    Private ReadOnly Site As String = "http://127.0.0.1:" & Environment.GetEnvironmentVariable("PORT")
    Private Shared ReadOnly SiteFolder As String = Environment.GetEnvironmentVariable("SITE_FOLDER")
    ''' <summary>
    ''' Each test gets a fresh instance, so the cookie container starts empty per test. Every Send
    ''' in one test shares it, so the session cookie set by editfolder.aspx reaches the page under
    ''' test.
    ''' </summary>
    Private ReadOnly Cookies As New CookieContainer()
    Private Page As String
    ''' <summary>
    ''' Holds the body of the latest response and is overwritten by every Send.
    ''' </summary>
    Private Answer As String

    Private Function Send(ByVal path As String, Optional ByVal form As String = Nothing) As HttpWebResponse
        Dim request As HttpWebRequest = WebRequest.Create(Site & path)
        request.CookieContainer = Cookies
        ' Redirects are not followed, so a 302 comes back with its Location header readable.
        request.AllowAutoRedirect = False
        If form IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Using writer As New StreamWriter(request.GetRequestStream())
                writer.Write(form)
            End Using
        End If
        Dim response As HttpWebResponse = request.GetResponse()
        Using reader As New StreamReader(response.GetResponseStream())
            Answer = reader.ReadToEnd()
        End Using
        Return response
    End Function

    ''' <summary>Opens the page for a folder as a user does: through editfolder.aspx.</summary>
    Private Function OpenPage(ByVal folderID As Integer) As HttpWebResponse
        ' This call only stores FolderID in the session; its body is dropped.
        Send("/passwords/shared/editfolder.aspx?FolderID=" & folderID)
        Dim response As HttpWebResponse = Send(PagePath)
        ' A copy is kept because PostBack reads its hidden fields after Answer has changed.
        Page = Answer
        Return response
    End Function

    ''' <summary>Posts the page back as a click on the given link button.</summary>
    Private Function PostBack(ByVal target As String) As HttpWebResponse
        Dim form As String = "__EVENTTARGET=" & target
        ' This only matches hidden inputs whose attributes come in the order type, name, id,
        ' value. Their values are sent back escaped so the form fields round-trip; for example,
        ' "/wE+" is sent as "%2FwE%2B".
        For Each field As Match In Regex.Matches(Page, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            If field.Groups(1).Value <> "__EVENTTARGET" Then form &= "&" & field.Groups(1).Value & "=" & Uri.EscapeDataString(field.Groups(2).Value)
        Next
        Return Send(PagePath, form)
    End Function

    ''' <summary>Runs one statement with its values bound as @0, @1, ...; returns the first column of the first row.</summary>
    Private Shared Function Query(ByVal sql As String, ParamArray values As Object()) As Object
        Using connection As New SqliteConnection("Data Source=" & Path.Combine(SiteFolder, "App_Data", "passwords.db"))
            connection.Open()
            Dim command As New SqliteCommand(sql, connection)
            For index As Integer = 0 To values.Length - 1
                command.Parameters.AddWithValue("@" & index, values(index))
            Next
            ' For the INSERT calls the result is ignored.
            Return command.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Makes folders under new ids: parent 0 is the top; returns the first id.</summary>
    Private Shared Function AddFolders(ParamArray parentOffsets As Integer()) As Integer
        ' The first new id is one above the largest existing id, or 1 on an empty table, so new
        ' rows never collide with existing ones.
        Dim first As Integer = CInt(Query("SELECT IFNULL(MAX(FolderID), 0) + 1 FROM Folders"))
        For index As Integer = 0 To parentOffsets.Length - 1
            ' Offsets count from the first new id, and a negative offset means a top folder. With
            ' first = 10, the call (-1, 0, 1, -1) gives 10 at the top, 11 under 10, 12 under 11,
            ' and 13 at the top.
            Dim parent As Integer = If(parentOffsets(index) < 0, 0, first + parentOffsets(index))
            Query("INSERT INTO Folders (FolderID, ParentID, FolderName) VALUES (@0, @1, @2)", first + index, parent, "Folder " & (first + index))
        Next
        Return first
    End Function

    Private Shared Function InheritsPermissions(ByVal folderID As Integer) As Boolean
        ' If no row matches, Query returns Nothing, CInt gives 0, and the result is False.
        Return CInt(Query("SELECT InheritPermissions FROM Folders WHERE FolderID = @0", folderID)) = 1
    End Function

    <Fact>
    Public Sub ShowsBothStepsWithTheSiteStyling()
        Dim styling As String = XDocument.Load(Path.Combine(SiteFolder, "web.config")).Descendants("add").First(Function(add) add.@key = "CSSStyling").@value
        Assert.Equal(HttpStatusCode.OK, OpenPage(AddFolders(-1)).StatusCode)
        Assert.Contains("Step 1 - Review Changes", Page)
        Assert.Contains("Step 2 - Convert Permission Model", Page)
        Assert.Contains("id=""ConvertPermissionsButton""", Page)
        ' Only the text before </head> is searched, so the styling must be inside the head.
        Assert.Contains("<style type=""text/css"">" & styling & "</style>", Page.Substring(0, Page.IndexOf("</head>")))
    End Sub

    <Fact>
    Public Sub ConvertsTheFolderAndEveryNestedFolder()
        ' A folder, its child and grandchild, and a folder beside them.
        Dim folder As Integer = AddFolders(-1, 0, 1, -1)
        OpenPage(folder)
        PostBack("ConvertPermissionsButton")
        ' The "SaveComplete();" script in the postback answer is the sign that the save succeeded.
        Assert.Contains("SaveComplete();", Answer)
        Assert.True(InheritsPermissions(folder) AndAlso InheritsPermissions(folder + 1) AndAlso InheritsPermissions(folder + 2))
        ' The top folder beside the tree stays unchanged, since the update follows ParentID links
        ' only.
        Assert.False(InheritsPermissions(folder + 3))
    End Sub

    <Fact>
    Public Sub ConvertingAnIdWithNoFolderChangesNothing()
        Dim folder As Integer = AddFolders(-1)
        ' One past the largest id matches no folder.
        OpenPage(folder + 1)
        PostBack("ConvertPermissionsButton")
        Assert.Contains("SaveComplete();", Answer)
        ' The neighbouring real folder must still not inherit permissions.
        Assert.False(InheritsPermissions(folder))
    End Sub

    <Fact>
    Public Sub CancelReturnsToEditFolder()
        OpenPage(AddFolders(-1))
        Dim response As HttpWebResponse = PostBack("CancelButton")
        ' Found is HTTP 302.
        Assert.Equal(HttpStatusCode.Found, response.StatusCode)
        Assert.EndsWith("/editfolder.aspx", response.Headers("Location"))
    End Sub

    <Fact>
    Public Sub SendsARequestWithNoSessionToTheRoot()
        ' No earlier request was made with this empty cookie container, so the session is new and
        ' QuerySessionStatus redirects.
        Dim response As HttpWebResponse = Send(PagePath)
        Assert.Equal(HttpStatusCode.Found, response.StatusCode)
        ' Case is ignored because HttpUtility.UrlEncode writes "%2f" while Uri.EscapeDataString
        ' writes "%2F".
        Assert.Equal("/?ReturnUrl=" & Uri.EscapeDataString(PagePath), response.Headers("Location"), ignoreCase:=True)
    End Sub

End Class
