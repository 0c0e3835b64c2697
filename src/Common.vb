Imports System.Configuration
Imports System.Text
Imports System.Web
Imports System.Web.Security
Imports Mono.Data.Sqlite

Namespace Passwordstate

    ''' <summary>
    ''' The data functions the pages call, against the SQLite database in App_Data.
    ''' </summary>
    Public Module Common

        Private Function OpenCommand(strSQL As String, values As Object()) As SqliteCommand
            Dim conn As New SqliteConnection(ConfigurationManager.ConnectionStrings("App").ConnectionString)
            conn.Open()
            Dim cmd As New SqliteCommand(strSQL, conn)
            For i As Integer = 0 To values.Length - 1
                ' Nothing is bound as DBNull.Value, so it reaches SQLite as NULL. For example,
                ' LinkPasswordListToTemplate clears LinkedTemplateID this way.
                cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
            Next
            Return cmd
        End Function

        ' Each value is bound to @p0, @p1 ... in the order given.
        Private Function QueryTable(strSQL As String, ParamArray values As Object()) As DataTable
            Dim dt As New DataTable
            ' Disposing the connection together with the command closes it as each call ends.
            ' DataTable.Load has read every row by then, so the returned table stands on its own.
            Using cmd As SqliteCommand = OpenCommand(strSQL, values), conn As SqliteConnection = cmd.Connection
                dt.Load(cmd.ExecuteReader())
            End Using
            Return dt
        End Function

        Private Function QueryScalar(strSQL As String, ParamArray values As Object()) As Object
            ' Returns the first column of the first row, or Nothing when there are no rows.
            ' Callers that end their SQL with "; SELECT last_insert_rowid()" read the new row's ID
            ' from here.
            Using cmd As SqliteCommand = OpenCommand(strSQL, values), conn As SqliteConnection = cmd.Connection
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Private Sub ExecuteSQL(strSQL As String, ParamArray values As Object())
            Using cmd As SqliteCommand = OpenCommand(strSQL, values), conn As SqliteConnection = cmd.Connection
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ' The folder or root (0) that a tree node sits under.
        Private Function ParentNodeOf(NodeID As Object) As Long
            ' Nothing (no TreeView row) and DBNull (NULL parent) both give 0, the root. This ends
            ' the upward walks in SynchronizeFolderAccess and UpdateTreePath. Example: a list
            ' under folder 5 gives 5, and folder 5 at the top gives 0.
            Dim parent As Object = QueryScalar("SELECT ParentNodeID FROM TreeView WHERE NodeID = @p0", NodeID)
            Return If(parent Is Nothing OrElse IsDBNull(parent), 0, CLng(parent))
        End Function

        Public Sub QuerySessionStatus(strPage As String)
            ' A session that already holds UserID is taken as loaded and returns at once. This
            ' means user details and settings are read only once per session.
            Dim context As HttpContext = HttpContext.Current
            If context.Session("UserID") IsNot Nothing Then Return

            Dim dt As New DataTable
            ' The user row is looked up only for an authenticated identity whose name is a UserID
            ' with AccountEnabled = 1. An unknown, disabled or anonymous user leaves dt empty.
            If context.User IsNot Nothing AndAlso context.User.Identity.IsAuthenticated Then
                dt = QueryTable("SELECT u.UserID, u.FirstName, u.Surname, u.SiteID, s.SiteLocation FROM UserAccounts u " &
                    "LEFT JOIN SiteLocations s ON s.SiteID = u.SiteID WHERE u.UserID = @p0 AND u.AccountEnabled = 1", context.User.Identity.Name)
            End If
            If dt.Rows.Count = 0 Then
                ' On redirect, the login page receives the page to come back to, URL-encoded.
                context.Response.Redirect(FormsAuthentication.LoginUrl & "?ReturnUrl=" & HttpUtility.UrlEncode(strPage))
                Return
            End If

            For Each column As String In {"UserID", "FirstName", "Surname", "SiteID", "SiteLocation"}
                ' SiteLocation comes from a LEFT JOIN and may be DBNull; DBNull.ToString() stores
                ' "" in the session.
                context.Session(column) = dt.Rows(0)(column).ToString()
            Next
            ' Every SystemSettings row becomes a session entry named after its Setting. These rows
            ' are copied after the user columns, so a setting with the same name as one of those
            ' columns would replace it.
            For Each dr As DataRow In QueryTable("SELECT Setting, Value FROM SystemSettings").Rows
                context.Session(dr("Setting").ToString()) = dr("Value").ToString()
            Next
        End Sub

        Public Function ReturnCSSStyling() As String
            ' VirtualPathUtility resolves "~/" against the application root. An application at
            ' /pw, for example, links /pw/styles.css.
            Return "<link href=""" & VirtualPathUtility.ToAbsolute("~/styles.css") & """ rel=""stylesheet"" type=""text/css"" />"
        End Function

        Public Function QueryPasswordListsACL(alParameters As String()) As DataTable
            ' Returns one row per ACL entry of the list in alParameters(0). For a user entry,
            ' UserSecurityGroup is "FirstName Surname". For a group entry, UserID is '' and the
            ' group name is shown. SiteID is taken from the user, or from the group when there is
            ' no user.
            Return QueryTable("SELECT IFNULL(a.UserID, '') AS UserID, " &
                "CASE WHEN IFNULL(a.UserID, '') <> '' THEN u.FirstName || ' ' || u.Surname ELSE g.SecurityGroupName END AS UserSecurityGroup, " &
                "a.SecurityGroupID, g.ADSecurityGroup, IFNULL(u.SiteID, g.SiteID) AS SiteID, a.Permissions FROM PasswordListsACL a " &
                "LEFT JOIN UserAccounts u ON u.UserID = a.UserID LEFT JOIN SecurityGroups g ON g.SecurityGroupID = a.SecurityGroupID " &
                "WHERE a.PasswordListID = @p0", alParameters(0))
        End Function

        Public Function QuerySiteLocations(alParameters As String()) As DataTable
            ' Sites are returned ordered by SiteID.
            Return QueryTable("SELECT SiteID, SiteLocation FROM SiteLocations ORDER BY SiteID")
        End Function

        Public Function SearchForUsers(strSearch As String, strRestrictToCommonGroups As String, blnIncludeDisabledAccounts As Boolean) As DataTable
            ' The search text is wrapped in % so it matches anywhere in the first name, surname or
            ' UserID. For example, "an" matches Ann. @p1 true includes disabled accounts. Only the
            ' exact string "True" in @p2 limits results to users who share a security group with
            ' the session user; Nothing becomes "" and applies no limit.
            Return QueryTable("SELECT UserID, FirstName, Surname, SiteID FROM UserAccounts " &
                "WHERE (FirstName LIKE @p0 OR Surname LIKE @p0 OR UserID LIKE @p0) AND (@p1 OR AccountEnabled = 1) " &
                "AND (@p2 <> 'True' OR UserID IN (SELECT m.UserID FROM SecurityGroupMembership m JOIN SecurityGroupMembership mine " &
                "ON mine.SecurityGroupID = m.SecurityGroupID WHERE mine.UserID = @p3)) ORDER BY FirstName, Surname",
                "%" & strSearch & "%", blnIncludeDisabledAccounts, If(strRestrictToCommonGroups, ""), HttpContext.Current.Session("UserID"))
        End Function

        Public Function SearchForSecurityGroups(strSearch As String, strRestrictToCommonGroups As String) As DataTable
            ' As in SearchForUsers, only "True" restricts the result; here it keeps only the
            ' groups the session user belongs to.
            Return QueryTable("SELECT SecurityGroupID, SecurityGroupName, ADSecurityGroup, SiteID FROM SecurityGroups WHERE SecurityGroupName LIKE @p0 " &
                "AND (@p1 <> 'True' OR SecurityGroupID IN (SELECT SecurityGroupID FROM SecurityGroupMembership WHERE UserID = @p2)) ORDER BY SecurityGroupName",
                "%" & strSearch & "%", If(strRestrictToCommonGroups, ""), HttpContext.Current.Session("UserID"))
        End Function

        Public Function QueryIfUserExistsInSecurityGroupsMembership(SecurityGroupID As String, UserID As String) As Boolean
            ' COUNT(*) always yields one row, so the scalar is never Nothing. The result is true
            ' when at least one membership row exists.
            Return QueryScalar("SELECT COUNT(*) FROM SecurityGroupMembership WHERE SecurityGroupID = @p0 AND UserID = @p1", SecurityGroupID, UserID) > 0
        End Function

        ''' <summary>
        ''' The trailing space lets a WHERE clause be appended directly.
        ''' </summary>
        Private Const TemplateColumns As String = "SELECT PasswordListTemplateID, PasswordList, Description, ImageFileName, Inbuilt FROM PasswordListTemplates "

        Public Function QueryAllPasswordListTemplates(alParameters As String()) As DataTable
            Return QueryTable(TemplateColumns)
        End Function

        Public Function QueryPasswordListTemplates(alParameters As String()) As DataTable
            ' The owner's UserID is the second element of alParameters.
            Return QueryTable(TemplateColumns & "WHERE UserID = @p0", alParameters(1))
        End Function

        Public Function QueryStandardPasswordListTemplate() As DataTable
            Return QueryTable(TemplateColumns & "WHERE Inbuilt = 1 AND PasswordList = 'Standard Password List'")
        End Function

        Public Sub UpdatePasswordListWizardSetting(blnValue As Boolean)
            ' Stores the wizard preference for the signed-in user from the session.
            ExecuteSQL("UPDATE UserAccounts SET PasswordListWizard = @p0 WHERE UserID = @p1", blnValue, HttpContext.Current.Session("UserID"))
        End Sub

        Public Function AddPasswordListFromWizard(blnPrivatePasswordList As Boolean, PasswordListTemplateID As String, PasswordList As String, Description As String,
                ImageFileName As String, FirstName As String, Surname As String, UserID As String, ParentSiteID As String) As Integer
            ' An empty or Nothing ParentSiteID stores site "0". AllowExport is copied from the
            ' chosen template and is NULL when no template has that ID. AddedBy reads like "Bob
            ' Smith (bob)". The new PasswordListID comes from last_insert_rowid and is narrowed to
            ' Integer on return.
            Return QueryScalar("INSERT INTO PasswordLists (PasswordList, Description, ImageFileName, PrivatePasswordList, SiteID, AllowExport, AddedBy) " &
                "VALUES (@p0, @p1, @p2, @p3, @p4, (SELECT AllowExport FROM PasswordListTemplates WHERE PasswordListTemplateID = @p5), @p6); SELECT last_insert_rowid()",
                PasswordList, Description, ImageFileName, blnPrivatePasswordList, If(String.IsNullOrEmpty(ParentSiteID), "0", ParentSiteID),
                PasswordListTemplateID, FirstName & " " & Surname & " (" & UserID & ")")
        End Function

        Public Sub AddAdminAccessForSecurityAdmins(PasswordListID As Integer, PasswordList As String)
            ' Each enabled security administrator gets "A" through GrantListAccessFromAddWizard,
            ' which replaces any grant that administrator already had on the list.
            For Each dr As DataRow In QueryTable("SELECT UserID FROM UserAccounts WHERE SecurityAdministrator = 1 AND AccountEnabled = 1").Rows
                GrantListAccessFromAddWizard("User Account", dr("UserID").ToString(), PasswordListID, PasswordList, "", "A")
            Next
        End Sub

        ' A later grant to the same member replaces the earlier one.
        Public Sub GrantListAccessFromAddWizard(MemberType As String, ID As String, PasswordListID As String, PasswordList As String, strValue As String, Permission As String)
            ' Any MemberType other than exactly "User Account" is taken as a security group. The
            ' column name is one of these two fixed strings, so only it is concatenated into the
            ' SQL.
            Dim column As String = If(MemberType = "User Account", "UserID", "SecurityGroupID")
            ' Deleting before inserting keeps at most one ACL row per member per list.
            ExecuteSQL("DELETE FROM PasswordListsACL WHERE PasswordListID = @p0 AND " & column & " = @p1", PasswordListID, ID)
            ExecuteSQL("INSERT INTO PasswordListsACL (PasswordListID, " & column & ", Permissions) VALUES (@p0, @p1, @p2)", PasswordListID, ID, Permission)
        End Sub

        Public Sub SetPasswordListInheritPermissions(PasswordListID As Integer)
            ExecuteSQL("UPDATE PasswordLists SET InheritPermissions = 1 WHERE PasswordListID = @p0", PasswordListID)
        End Sub

        Public Sub AddTreeViewStateRecord(PasswordListID As Integer, NodeID As String)
            ' The list's own ID becomes its NodeID, so ParentNodeOf can walk upward from it. An
            ' empty or Nothing NodeID places it at the root (0), and it starts collapsed.
            ExecuteSQL("INSERT INTO TreeView (NodeID, ParentNodeID, Expanded) VALUES (@p0, @p1, 0)", PasswordListID, If(String.IsNullOrEmpty(NodeID), "0", NodeID))
        End Sub

        ' Each folder above the list gains View for every member of the list's ACL that it lacks.
        Public Sub SynchronizeFolderAccess(PasswordListID As Integer)
            ' Walks up from the list's parent until the root. At each folder, it copies as 'V'
            ' every ACL member of the list that the folder lacks. IS treats two NULLs as equal, so
            ' a user row (NULL group) or a group row (NULL user) is matched exactly. Rows already
            ' on a folder keep their permission. Example: a list in folder 5, under folder 3, at
            ' the root fills 5 and then 3. The list's ACL and TreeView row must exist first.
            Dim folderID As Long = ParentNodeOf(PasswordListID)
            Do While folderID <> 0
                ExecuteSQL("INSERT INTO PasswordListsACL (PasswordListID, UserID, SecurityGroupID, Permissions) SELECT @p0, a.UserID, a.SecurityGroupID, 'V' " &
                    "FROM PasswordListsACL a WHERE a.PasswordListID = @p1 AND NOT EXISTS (SELECT 1 FROM PasswordListsACL f WHERE f.PasswordListID = @p0 " &
                    "AND f.UserID IS a.UserID AND f.SecurityGroupID IS a.SecurityGroupID)", folderID, PasswordListID)
                folderID = ParentNodeOf(folderID)
            Loop
        End Sub

        Public Sub UpdateTreePath(PasswordListID As Integer)
            Dim strTreePath As String = ""
            Dim nodeID As Long = PasswordListID
            Do While nodeID <> 0
                ' Each step prepends "\Name", so a list "Web" in folder "Servers" at the root gets
                ' "\Servers\Web". Every node on the way needs a PasswordLists row.
                strTreePath = "\" & QueryScalar("SELECT PasswordList FROM PasswordLists WHERE PasswordListID = @p0", nodeID).ToString() & strTreePath
                nodeID = ParentNodeOf(nodeID)
            Loop
            ExecuteSQL("UPDATE PasswordLists SET TreePath = @p0 WHERE PasswordListID = @p1", strTreePath, PasswordListID)
        End Sub

        Public Sub UpdateTreeViewExpandStatus(NodeID As String, blnExpanded As Boolean)
            ' Persists the expanded or collapsed state of one tree node.
            ExecuteSQL("UPDATE TreeView SET Expanded = @p0 WHERE NodeID = @p1", blnExpanded, NodeID)
        End Sub

        Public Sub LinkPasswordListToTemplate(PasswordListTemplateID As String, PasswordListID As Integer, PasswordList As String, blnLink As Boolean, blnPrivatePasswordList As Boolean)
            ExecuteSQL("UPDATE PasswordLists SET LinkedTemplateID = @p0 WHERE PasswordListID = @p1", If(blnLink, PasswordListTemplateID, Nothing), PasswordListID)
        End Sub

        Public Function TrimRightCharacters(str As String, intCharacters As Integer) As String
            ' Drops the last intCharacters characters: ("a, b, ", 2) gives "a, b". A string
            ' shorter than the count gives "", and one of exactly that length gives "" through
            ' Substring(0, 0).
            Return If(str.Length < intCharacters, "", str.Substring(0, str.Length - intCharacters))
        End Function

    End Module

    Public Class Crypto

        ' Each character of the value XOR the key's character at the same place (the key repeats),
        ' as two hex digits a character.
        Public Shared Function XOREncryption(strKey As String, strValue As String) As String
            Dim sb As New StringBuilder
            ' "X2" is a minimum width, so a result above FF yields more than two digits. An empty
            ' value gives "". Example: key "k" (6B) and value "A" (41) give "2A".
            For i As Integer = 0 To strValue.Length - 1
                sb.Append((AscW(strValue(i)) Xor AscW(strKey(i Mod strKey.Length))).ToString("X2"))
            Next
            Return sb.ToString()
        End Function

    End Class

End Namespace
