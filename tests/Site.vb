Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

''' <summary>The started site and its database: created anew, with the tests' own rows, once a run.</summary>
Public Module Site
    ''' <summary>
    ''' Browser resolves every relative URL against this base.
    ''' </summary>
    Public Const Address As String = "http://127.0.0.1:8080/"
    ''' <summary>
    ''' Climbs from the test binaries' folder to the first folder holding start.sh. If none is
    ''' found, GetDirectoryName returns Nothing at the drive root and Path.Combine throws.
    ''' </summary>
    Public ReadOnly Root As String = FindRoot()
    ''' <summary>
    ''' Lazy runs Start at most once per process, thread-safe by default, however many tests call
    ''' EnsureStarted.
    ''' </summary>
    Private ReadOnly Started As New Lazy(Of Boolean)(AddressOf Start)

    Private Function FindRoot() As String
        Dim folder As String = AppContext.BaseDirectory
        Do Until File.Exists(Path.Combine(folder, "start.sh"))
            folder = Path.GetDirectoryName(folder)
        Loop
        Return folder
    End Function

    Private Function Start() As Boolean
        ' Deleting the database (File.Delete ignores a missing file) makes the run start from an
        ' empty file. The rows below are inserted only after start.sh has exited, so its tables
        ' must exist by then.
        File.Delete(Path.Combine(Root, "src", "App_Data", "App.db"))
        Dim script As Process = Process.Start(New ProcessStartInfo("bash", "start.sh") With {.WorkingDirectory = Root})
        script.WaitForExit()
        ' The fixtures cover a remote-site user (rita), a disabled one (dave), a security
        ' administrator (sec), the Helpdesk group shared by admin and ann, and a non-inbuilt
        ' template owned by ann.
        Sql("INSERT INTO SiteLocations VALUES (1, 'Remote');
            INSERT INTO UserAccounts (UserID, FirstName, Surname, SiteID, AccountEnabled, SecurityAdministrator) VALUES
                ('bob', 'Bob', 'Smith', 0, 1, 0), ('ann', 'Ann', 'Lee', 0, 1, 0), ('rita', 'Rita', 'Remote', 1, 1, 0),
                ('dave', 'Dave', 'Disabled', 0, 0, 0), ('sec', 'Sam', 'Secure', 0, 1, 1);
            INSERT INTO SecurityGroups VALUES (1, 'Domain Admins', 1, 0), (2, 'Helpdesk', 0, 0);
            INSERT INTO SecurityGroupMembership VALUES (2, 'admin'), (2, 'ann');
            INSERT INTO PasswordListTemplates VALUES (2, 'Server Template', '', 'server.png', 0, 'ann', 0);")
        Return True
    End Function

    Public Sub EnsureStarted()
        ' Reading Value forces the one-time start. The settings are then reset on every call:
        ' NewPasswordListPermissions becomes 'A', the four named settings 'True', and all others
        ' 'False'. The session copies settings only when it has no UserID, so a Browser signed in
        ' after this sees them.
        Dim unused As Boolean = Started.Value
        Sql("UPDATE SystemSettings SET Value = CASE WHEN Setting = 'NewPasswordListPermissions' THEN 'A'
            WHEN Setting IN ('AllowDisableAddPLWizard', 'AllowUnlinkingTemplate', 'ShowAllTemplates', 'AutoListAdminAccess') THEN 'True' ELSE 'False' END")
    End Sub

    Public Function Sql(query As String, ParamArray values As Object()) As Object
        ' With Pooling=False, each call really closes its connection, so the database file is not
        ' held between calls.
        Using conn As New SqliteConnection("Data Source=" & Path.Combine(Root, "src", "App_Data", "App.db") & ";Pooling=False")
            conn.Open()
            Dim cmd As SqliteCommand = conn.CreateCommand()
            cmd.CommandText = query
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>A folder in the tree under parentID (0: the root); returns its ID.</summary>
    Public Function Folder(name As String, parentID As Long) As Long
        ' Returns the new row's ID from the trailing SELECT. The TreeView insert is positional
        ' (NodeID, ParentNodeID, Expanded), so it starts collapsed.
        Dim id As Long = Sql("INSERT INTO PasswordLists (PasswordList) VALUES (@p0); SELECT last_insert_rowid()", name)
        Sql("INSERT INTO TreeView VALUES (@p0, @p1, 0)", id, parentID)
        Return id
    End Function
End Module

''' <summary>A browser's view of the wizard: signs in through SignIn.axd and posts the form back as it stands.</summary>
Public Class Browser
    ''' <summary>
    ''' The cookie container carries the forms-authentication and session cookies across requests.
    ''' HttpClientHandler follows redirects by default.
    ''' </summary>
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri(Address)}
    Public Html As String
    Public Location As String

    Public Sub New(Optional userID As String = "admin", Optional context As String = "")
        ' context is appended unencoded, so "&ParentNodeID=5" becomes a query value of SignIn.axd
        ' itself, which SignIn stores in the session.
        [Get]("SignIn.axd?UserID=" & userID & "&ReturnUrl=/AddPLWizardShared.aspx" & context)
    End Sub

    Public Sub [Get](url As String)
        Dim response As HttpResponseMessage = client.GetAsync(url).Result
        Html = response.Content.ReadAsStringAsync().Result
        ' This is the path after any redirects, for example the login page when QuerySessionStatus
        ' turns the request away.
        Location = response.RequestMessage.RequestUri.AbsolutePath
    End Sub

    ''' <summary>Posts every field as the page holds it, with the given name/value pairs changed (values "a,b" for several).</summary>
    Public Sub Post(ParamArray changes As String())
        Dim fields As New Dictionary(Of String, String())
        For Each tag As Match In Regex.Matches(Html, "<input\b[^<]*")
            Dim type As String = Attr(tag.Value, "type"), name As String = Attr(tag.Value, "name")
            ' As a browser does, this skips unnamed and disabled inputs and buttons. Button clicks
            ' are added through changes instead.
            If name Is Nothing OrElse Attr(tag.Value, "disabled") IsNot Nothing OrElse {"submit", "image", "button"}.Contains(type) Then Continue For
            Dim checkable As Boolean = {"checkbox", "radio"}.Contains(type)
            If checkable AndAlso Attr(tag.Value, "checked") Is Nothing Then Continue For
            ' A checked box with no value posts "on", as browsers do. A later input with the same
            ' name replaces an earlier one.
            fields(name) = {If(Attr(tag.Value, "value"), If(checkable, "on", ""))}
        Next
        For Each list As Match In Regex.Matches(Html, "<select\b([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            Dim options As List(Of Match) = Regex.Matches(list.Groups(2).Value, "<option\b[^>]*>").ToList()
            Dim chosen As String() = options.Where(Function(o) Attr(o.Value, "selected") IsNot Nothing).Select(Function(o) Attr(o.Value, "value")).ToArray()
            ' A single-choice list with nothing selected posts its first option, as a browser
            ' would. A multiple list with nothing selected posts nothing.
            If chosen.Length = 0 AndAlso Attr(list.Groups(1).Value, "multiple") Is Nothing AndAlso options.Count > 0 Then chosen = {Attr(options(0).Value, "value")}
            fields(Attr(list.Groups(1).Value, "name")) = chosen
        Next
        For i As Integer = 0 To changes.Length - 1 Step 2
            ' Changes override the page's fields. "" removes the field, and "0,2" posts two values
            ' under one name.
            fields(changes(i)) = If(changes(i + 1) = "", New String() {}, changes(i + 1).Split(","c))
        Next
        Dim content As New FormUrlEncodedContent(fields.SelectMany(Function(f) f.Value.Select(Function(v) New KeyValuePair(Of String, String)(f.Key, v))))
        Dim response As HttpResponseMessage = client.PostAsync("AddPLWizardShared.aspx", content).Result
        Html = response.Content.ReadAsStringAsync().Result
    End Sub

    Public Sub Search(text As String, ParamArray changes As String())
        ' ASP.NET recognises an ImageButton click from the name.x and name.y fields a browser
        ' posts for it.
        Post(changes.Concat({"SearchTextBox", text, "SearchButton.x", "1", "SearchButton.y", "1"}).ToArray())
    End Sub

    Public Sub Wizard(command As String, ParamArray changes As String())
        ' The event fields come after the changes, so they win. They route the post to
        ' RadWizard.RaisePostBackEvent with a command such as "Next".
        Post(changes.Concat({"__EVENTTARGET", "RadWizard1", "__EVENTARGUMENT", command}).ToArray())
    End Sub

    Private Shared Function Attr(tag As String, name As String) As String
        ' Only double-quoted attributes preceded by whitespace are found. A bare attribute without
        ' ="..." returns Nothing.
        Dim m As Match = Regex.Match(tag, "\s" & name & "=""([^""]*)""")
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function

    ''' <summary>The option tags of a combo or list box, each as (text, tag).</summary>
    Private Function OptionTags(id As String) As IEnumerable(Of (Text As String, Tag As String))
        ' Option texts are trimmed and HTML-decoded.
        Dim list As String = Regex.Match(Html, "<select\b[^>]*id=""" & id & """[^>]*>(.*?)</select>", RegexOptions.Singleline).Groups(1).Value
        Return Regex.Matches(list, "(<option\b[^>]*>)(.*?)</option>", RegexOptions.Singleline).Select(Function(m) (WebUtility.HtmlDecode(m.Groups(2).Value.Trim()), m.Groups(1).Value))
    End Function

    Public Function Items(id As String) As String()
        Return OptionTags(id).Select(Function(o) o.Text).ToArray()
    End Function

    Public Function Selected(id As String) As String
        ' Throws when no option is marked selected.
        Return OptionTags(id).First(Function(o) o.Tag.Contains("selected")).Text
    End Function

    ''' <summary>The index to post to choose these items.</summary>
    Public Function IndexOf(id As String, ParamArray texts As String()) As String
        ' Example: with items {"Ann Lee", "Bob Smith"}, ("Bob Smith") gives "1". An unknown text
        ' gives "-1", which RadComboBox.LoadPostData ignores as out of range.
        Return String.Join(",", texts.Select(Function(t) Array.IndexOf(Items(id), t)))
    End Function

    ''' <summary>Chooses these items of a combo or list box, posting the page back.</summary>
    Public Sub Choose(id As String, ParamArray texts As String())
        Post(id, IndexOf(id, texts))
    End Sub

    Public Function ItemDisabled(id As String, text As String) As Boolean
        Return OptionTags(id).First(Function(o) o.Text = text).Tag.Contains("disabled")
    End Function

    Public Function Tag(id As String) As String
        ' Matches from the '<' of the element with this id up to the next '<': its opening tag
        ' plus any text before a child tag.
        Return Regex.Match(Html, "<[^<]*\sid=""" & id & """[^<]*").Value
    End Function

    Public Function Enabled(id As String) As Boolean
        ' Any "disabled" in that span, in any case and including text content, counts as disabled.
        Return Not Tag(id).ToLower().Contains("disabled")
    End Function

    Public Function Text(id As String) As String
        ' Takes the content up to the first "</span>" after the id, so it fits elements rendered
        ' as spans.
        Return WebUtility.HtmlDecode(Regex.Match(Html, "id=""" & id & """[^>]*>(.*?)</span>", RegexOptions.Singleline).Groups(1).Value)
    End Function
End Class
