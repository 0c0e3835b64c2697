Imports Xunit

''' <summary>The wizard's tests, each driving the started site: one for each thing it does, then the rules those rest on.</summary>
Public Class WizardTests
    ''' <summary>
    ''' xUnit builds a new instance of this class for every test, so this runs before each one; each
    ''' test expects the site to be up before its first request.
    ''' </summary>
    Public Sub New()
        EnsureStarted()
    End Sub

    <Fact>
    Public Sub SigningIn_SendsStrangersToSignInAndLetsOnlyKnownAccountsIn()
        ' An account the site doesn't know is sent to the sign-in page on first load. Asking for
        ' the wizard page directly still lands there and shows the "no UserID" message, so a
        ' direct request does not get past sign-in.
        Dim stranger As New Browser("nobody")
        Assert.Equal("/SignIn.axd", stranger.Location)
        stranger.Get("AddPLWizardShared.aspx")
        Assert.Equal("/SignIn.axd", stranger.Location)
        Assert.Contains("no UserID", stranger.Html)
        ' With no account given, the browser uses the default account, which reaches the wizard
        ' page itself.
        Assert.Equal("/AddPLWizardShared.aspx", New Browser().Location)
    End Sub

    <Fact>
    Public Sub Open_ShowsIconsTemplatesSitesAndPlacesTheCreatorByTheDefaultPermission()
        Dim page As New Browser()
        Assert.Equal("Add Shared Password List Wizard", page.Text("TitleLabel"))
        ' The icons are sorted ordinally because the test does not rely on the order the site
        ' uses. Ordinal order puts "No image" first, since uppercase 'N' sorts before the
        ' lowercase file names.
        Assert.Equal({"No image", "folder.png", "key.png", "server.png"}, page.Items("ImageComboBox").OrderBy(Function(i) i, StringComparer.Ordinal))
        Assert.Equal("Standard Password List", page.Selected("CopyTemplate"))
        Assert.Equal("The default settings for a new Password List", page.Text("TemplateDescription"))
        Assert.Equal({"Internal"}, page.Items("Sites"))
        ' Under the starting permission setting, the creator is placed in the admin list and can
        ' still grant admin.
        Assert.Equal({"Site Administrator"}, page.Items("ListAdminAccessListBox"))
        Assert.True(page.Enabled("GrantListAdminButton"))

        ' Setting the new-list permission to 'M' moves the creator into the modify list and
        ' disables both admin buttons. The page is opened again so the assertions see a fresh load
        ' under the changed setting.
        Sql("UPDATE SystemSettings SET Value = 'M' WHERE Setting = 'NewPasswordListPermissions'")
        page = New Browser()
        Assert.Equal({"Site Administrator"}, page.Items("ModifyPasswordsAccessListBox"))
        Assert.Empty(page.Items("ListAdminAccessListBox"))
        Assert.False(page.Enabled("GrantListAdminButton"))
        Assert.False(page.Enabled("RevokeListAdminButton"))
    End Sub

    <Fact>
    Public Sub Open_WithoutShowAllTemplates_OffersTheUsersOwnTemplatesOrElseTheStandardOne()
        ' With ShowAllTemplates off, the template list depends on the account. The default account
        ' is offered only the standard template, and the second account only its own.
        Sql("UPDATE SystemSettings SET Value = 'False' WHERE Setting = 'ShowAllTemplates'")
        Assert.Equal({"Standard Password List"}, New Browser().Items("CopyTemplate"))
        Assert.Equal({"Server Template"}, New Browser("ann").Items("CopyTemplate"))
    End Sub

    <Fact>
    Public Sub Open_UnderAnInheritingFolder_ShowsItsAclReadOnly()
        Dim folderID As Long = Folder("Inherited", 0)
        ' @p0 binds the same folder ID in all three rows: one user with 'V', security group 2 with
        ' 'M', and one user with 'A'. Each row should land in the list box that matches its
        ' letter.
        Sql("INSERT INTO PasswordListsACL (PasswordListID, UserID, SecurityGroupID, Permissions) VALUES (@p0, 'bob', NULL, 'V'), (@p0, NULL, 2, 'M'), (@p0, 'ann', NULL, 'A')", folderID)
        ' The context passes the parent folder and InheritingPermissions=True. Under them the
        ' wizard shows the folder's ACL with search and grant disabled.
        Dim page As New Browser(context:="&ParentNodeID=" & folderID & "&InheritingPermissions=True")
        Assert.Equal({"Bob Smith"}, page.Items("ViewPasswordsAccessListBox"))
        Assert.Equal({"Helpdesk"}, page.Items("ModifyPasswordsAccessListBox"))
        Assert.Equal({"Ann Lee"}, page.Items("ListAdminAccessListBox"))
        Assert.False(page.Enabled("SearchButton"))
        Assert.False(page.Enabled("GrantViewButton"))
        Assert.Contains("Permissions are inherited", page.Html)
    End Sub

    <Fact>
    Public Sub SearchUsers_FindsEnabledAccountsOfTheChosenSite()
        Dim page As New Browser()
        page.Search("*")
        ' The results are sorted before comparing because their order isn't pinned. "*" returns
        ' every enabled account of the chosen site; "smi" narrows the results to a single match.
        Assert.Equal({"Ann Lee", "Bob Smith", "Sam Secure", "Site Administrator"}, page.Items("SearchResultsListBox").OrderBy(Function(i) i))
        page.Search("smi")
        Assert.Equal({"Bob Smith"}, page.Items("SearchResultsListBox"))
        page.Search("zzz")
        Assert.Equal("Status: No user details found", page.Text("StatusLabel"))

        ' Both settings are turned on and the page is reached from administration. The results
        ' shrink to two accounts, and the site administrator's entry stays listed but cannot be
        ' chosen.
        Sql("UPDATE SystemSettings SET Value = 'True' WHERE Setting IN ('RestrictUserSearchToCommonGroups', 'PreventSecAdminPLPermissions')")
        page = New Browser(context:="&NavigatedFromAdministration=True")
        page.Search("*")
        Assert.Equal({"Ann Lee", "Site Administrator"}, page.Items("SearchResultsListBox").OrderBy(Function(i) i))
        Assert.True(page.ItemDisabled("SearchResultsListBox", "Site Administrator"))
        Assert.False(page.ItemDisabled("SearchResultsListBox", "Ann Lee"))
    End Sub

    <Fact>
    Public Sub SearchGroups_FindsAdAndLocalGroups()
        Dim page As New Browser()
        page.Search("*", "SearchForRadioButton", "Security Group")
        Assert.Equal({"Domain Admins", "Helpdesk"}, page.Items("SearchResultsListBox"))
        ' No radio value is posted here, so the previous group mode carries over; the
        ' group-specific status text shows this.
        page.Search("zzz")
        Assert.Equal("Status: No Security Group found", page.Text("StatusLabel"))

        ' With PreventSecAdminPLPermissions on and the page reached from administration, one group
        ' is listed but disabled while the other stays selectable.
        Sql("UPDATE SystemSettings SET Value = 'True' WHERE Setting = 'PreventSecAdminPLPermissions'")
        page = New Browser(context:="&NavigatedFromAdministration=True")
        page.Search("*", "SearchForRadioButton", "Security Group")
        Assert.True(page.ItemDisabled("SearchResultsListBox", "Helpdesk"))
        Assert.False(page.ItemDisabled("SearchResultsListBox", "Domain Admins"))
    End Sub

    <Fact>
    Public Sub Grant_MovesTheChosenResultsIntoEachListSorted()
        Dim page As New Browser()
        page.Search("*")
        ' IndexOf turns the two names into the multi-select value. Names are given out of
        ' alphabetical order, and the view list must still come back sorted.
        page.Post("SearchResultsListBox", page.IndexOf("SearchResultsListBox", "Bob Smith", "Ann Lee"), "GrantViewButton", ">")
        Assert.Equal({"Ann Lee", "Bob Smith"}, page.Items("ViewPasswordsAccessListBox"))
        page.Post("SearchResultsListBox", page.IndexOf("SearchResultsListBox", "Sam Secure"), "GrantModifyButton", ">")
        Assert.Equal({"Sam Secure"}, page.Items("ModifyPasswordsAccessListBox"))
        page.Search("*", "SearchForRadioButton", "Security Group")
        ' Granting a group works the same way as granting users. The group is sorted ahead of the
        ' creator in the admin list and removed from the results.
        page.Post("SearchResultsListBox", page.IndexOf("SearchResultsListBox", "Helpdesk"), "GrantListAdminButton", ">")
        Assert.Equal({"Helpdesk", "Site Administrator"}, page.Items("ListAdminAccessListBox"))
        Assert.Equal({"Domain Admins"}, page.Items("SearchResultsListBox"))
    End Sub

    <Fact>
    Public Sub Revoke_ReturnsEntriesToTheResultsAndDropsThoseOfAnotherSite()
        Dim page As New Browser()
        ' Index "0" is the creator, the only admin entry when the page opens. Revoking it moves it
        ' back into the search results.
        page.Post("ListAdminAccessListBox", "0", "RevokeListAdminButton", "<")
        Assert.Empty(page.Items("ListAdminAccessListBox"))
        Assert.Equal({"Site Administrator"}, page.Items("SearchResultsListBox"))

        ' With 'V' as the default, the creator starts in the view list. After the other site is
        ' chosen, revoking that entry removes it without adding it to the results.
        Sql("UPDATE SystemSettings SET Value = 'V' WHERE Setting = 'NewPasswordListPermissions'")
        page = New Browser("rita")
        page.Choose("Sites", "Remote")
        page.Post("ViewPasswordsAccessListBox", "0", "RevokeViewButton", "<")
        Assert.Empty(page.Items("ViewPasswordsAccessListBox"))
        Assert.Empty(page.Items("SearchResultsListBox"))
    End Sub

    <Fact>
    Public Sub SwitchSearchType_ClearsResultsAndEnablesViewDetailsForGroupsOnly()
        Dim page As New Browser()
        page.Search("*")
        ' Posting only the radio value switches the search type. This clears the current results
        ' and enables View Details for groups.
        page.Post("SearchForRadioButton", "Security Group")
        Assert.Empty(page.Items("SearchResultsListBox"))
        Assert.True(page.Enabled("ViewDetailsButton"))
        ' The image button is posted as .x/.y coordinates with no result selected. The wizard page
        ' must render again rather than fail.
        page.Post("ViewDetailsButton.x", "1", "ViewDetailsButton.y", "1") ' with no result chosen
        Assert.Equal("Add Shared Password List Wizard", page.Text("TitleLabel"))
        page.Post("SearchForRadioButton", "User")
        Assert.False(page.Enabled("ViewDetailsButton"))
    End Sub

    <Fact>
    Public Sub SwitchSite_LimitsARemoteSiteToView()
        Dim page As New Browser("rita")
        Assert.Equal({"Internal", "Remote"}, page.Items("Sites"))
        ' The site is chosen by index in the same post as the search. Only that site's accounts
        ' come back, and the remote site allows view grants only.
        page.Search("*", "Sites", page.IndexOf("Sites", "Remote"))
        Assert.Equal({"Rita Remote"}, page.Items("SearchResultsListBox"))
        Assert.False(page.Enabled("GrantModifyButton"))
        Assert.False(page.Enabled("RevokeListAdminButton"))
        ' Going back to the first site re-enables the modify and admin buttons.
        page.Choose("Sites", "Internal")
        Assert.True(page.Enabled("GrantModifyButton"))
        Assert.True(page.Enabled("RevokeListAdminButton"))

        ' Under 'M', a round trip through the remote site leaves modify grants on but admin grants
        ' off, matching what the page showed on open.
        Sql("UPDATE SystemSettings SET Value = 'M' WHERE Setting = 'NewPasswordListPermissions'")
        page = New Browser("rita")
        page.Choose("Sites", "Remote")
        page.Choose("Sites", "Internal")
        Assert.True(page.Enabled("GrantModifyButton"))
        Assert.False(page.Enabled("GrantListAdminButton"))

        ' When the list inherits from a folder, the read-only state survives a round trip between
        ' sites.
        page = New Browser("rita", "&ParentNodeID=" & Folder("Inherited by Rita", 0) & "&InheritingPermissions=True")
        page.Choose("Sites", "Remote")
        page.Choose("Sites", "Internal")
        Assert.False(page.Enabled("GrantModifyButton"))
    End Sub

    <Fact>
    Public Sub ChooseIcon_ShowsItOrHidesThePreview()
        Dim page As New Browser()
        page.Choose("ImageComboBox", "key.png")
        ' Choosing an icon puts its path into the preview tag; "No image" empties the tag
        ' altogether.
        Assert.Contains("images/LookupImages/key.png", page.Tag("NodeImage"))
        page.Choose("ImageComboBox", "No image")
        Assert.Equal("", page.Tag("NodeImage"))
    End Sub

    <Fact>
    Public Sub ChooseTemplate_TakesItsIconAndDescription()
        Dim page As New Browser()
        ' Choosing a template also selects its icon. A template with no description shows the
        ' placeholder text, and switching back restores the standard description.
        page.Choose("CopyTemplate", "Server Template")
        Assert.Equal("server.png", page.Selected("ImageComboBox"))
        Assert.Equal("No description specified", page.Text("TemplateDescription"))
        page.Choose("CopyTemplate", "Standard Password List")
        Assert.Equal("The default settings for a new Password List", page.Text("TemplateDescription"))
    End Sub

    <Fact>
    Public Sub DisableWizard_SavesTheUsersSetting()
        Dim page As New Browser()
        ' Setting __EVENTTARGET makes the checkbox post behave like an autopostback. Checked
        ' stores 0 in PasswordListWizard; an empty value stores 1 again.
        page.Post("DisableWizard", "on", "__EVENTTARGET", "DisableWizard")
        Assert.Equal(0L, CLng(Sql("SELECT PasswordListWizard FROM UserAccounts WHERE UserID = 'admin'")))
        Assert.Contains("displayPopupMessage('Setting Successfully Saved...');", page.Html)
        page.Post("DisableWizard", "", "__EVENTTARGET", "DisableWizard")
        Assert.Equal(1L, CLng(Sql("SELECT PasswordListWizard FROM UserAccounts WHERE UserID = 'admin'")))
    End Sub

    <Fact>
    Public Sub Next_SummarisesTheList()
        Dim page As New Browser()
        ' Moving on with no name is not blocked. Instead, the summary shows a red prompt to name
        ' the list.
        page.Wizard("Next")
        Assert.Contains("Not specified - please name your Password List", page.Text("PasswordListLabel"))
        Assert.Contains("color:Red", page.Tag("PasswordListLabel"))

        page = New Browser()
        page.Search("*")
        page.Post("SearchResultsListBox", page.IndexOf("SearchResultsListBox", "Bob Smith", "Ann Lee"), "GrantViewButton", ">")
        page.Wizard("Next", "PasswordList", "R&D Servers", "Description", "Front end")
        Assert.Equal("R&D Servers", page.Text("PasswordListLabel"))
        Assert.Equal("Front end", page.Text("PasswordListDescriptionLabel"))
        Assert.Equal("Standard Password List", page.Text("TemplateLabel"))
        ' The summary lists the viewers in a different order from the sorted list box and puts the
        ' creator last, each with its permission word.
        Assert.Equal("Bob Smith (View), Ann Lee (View), Site Administrator (Admin)", page.Text("PermissionsLabel"))
        Assert.Contains("display:block", page.Tag("SummaryStep"))
    End Sub

    <Fact>
    Public Sub Finish_SavesTheListItsAccessAndItsPlaceInTheTree()
        Sql("INSERT INTO PasswordLists (PasswordListID, PasswordList) VALUES (120, 'Archive')") ' so the new ID has several digits to encode
        Dim topID As Long = Folder("Infrastructure", 0)
        Dim folderID As Long = Folder("Web", topID)
        Dim page As New Browser()
        page.Search("bob")
        page.Post("SearchResultsListBox", "0", "GrantViewButton", ">")
        ' LinkToTemplate is checked and the hidden tree field chooses the nested folder as parent.
        ' Finish is then posted from the summary step.
        page.Wizard("Next", "PasswordList", "Servers", "LinkToTemplate", "on", "HiddenSelectedTreeNode", folderID.ToString())
        page.Wizard("Finish")

        Dim listID As Long = Sql("SELECT PasswordListID FROM PasswordLists WHERE PasswordList = 'Servers'")
        ' Each digit of the ID is XORed with the character at the same position in "9119", cycling
        ' every four, and written as two hex digits. For example, 121 becomes 08 ('1' xor '9'), 03
        ' ('2' xor '1') and 00, giving "080300".
        Dim key As String = String.Concat(listID.ToString().Select(Function(c, i) (AscW(c) Xor AscW("9119"(i Mod 4))).ToString("X2")))
        Assert.Contains("PasswordListSaved(" & listID & ", '" & key & "');", page.Html)
        ' The tree path joins the ancestor folder names and the list name with backslashes,
        ' starting from the top folder.
        Assert.Equal("\Infrastructure\Web\Servers", Sql("SELECT TreePath FROM PasswordLists WHERE PasswordListID = @p0", listID).ToString())
        ' SQLite gives 1 for a true comparison, so this single value is 1 only when all three
        ' columns hold the expected values.
        Assert.Equal(1L, CLng(Sql("SELECT AllowExport = 1 AND LinkedTemplateID = 1 AND InheritPermissions = 0 FROM PasswordLists WHERE PasswordListID = @p0", listID)))
        ' The list's ACL holds the creator and the granted viewer. It also holds the "sec" account
        ' with 'A', although the wizard never granted it.
        Assert.Equal("admin:A,bob:V,sec:A", Sql("SELECT group_concat(UserID || ':' || Permissions) FROM (SELECT * FROM PasswordListsACL WHERE PasswordListID = @p0 ORDER BY UserID)", listID).ToString())
        Assert.Equal(folderID, CLng(Sql("SELECT ParentNodeID FROM TreeView WHERE NodeID = @p0", listID)))
        ' The parent folder is marked as expanded so the new list shows in the tree.
        Assert.Equal(1L, CLng(Sql("SELECT Expanded FROM TreeView WHERE NodeID = @p0", folderID)))
        For Each id As Long In {folderID, topID}
            ' Each ancestor folder receives a 'V' entry for every account on the new list's ACL.
            Assert.Equal("admin:V,bob:V,sec:V", Sql("SELECT group_concat(UserID || ':' || Permissions) FROM (SELECT * FROM PasswordListsACL WHERE PasswordListID = @p0 ORDER BY UserID)", id).ToString())
        Next

        page = New Browser()
        ' Finish with an empty name shows an alert and saves nothing. The count of 1 is only the
        ' list saved earlier in this test.
        page.Wizard("Finish", "PasswordList", "")
        Assert.Contains("alert('Please name your Password List before proceeding.');", page.Html)
        Assert.Equal(1L, CLng(Sql("SELECT COUNT(*) FROM PasswordLists WHERE PasswordList IN ('', 'Servers')")))
    End Sub

    <Fact>
    Public Sub Finish_WhenInheriting_CopiesTheParentsAclAndLeavesTheFolderAlone()
        Dim folderID As Long = Folder("Shared", 0)
        ' The folder's ACL holds security group 1 with 'M' and one user with 'A'.
        Sql("INSERT INTO PasswordListsACL (PasswordListID, UserID, SecurityGroupID, Permissions) VALUES (@p0, NULL, 1, 'M'), (@p0, 'ann', NULL, 'A')", folderID)
        Dim page As New Browser(context:="&ParentNodeID=" & folderID & "&InheritingPermissions=True")
        page.Wizard("Finish", "PasswordList", "Inheritor", "HiddenSelectedTreeNode", folderID.ToString())

        Dim listID As Long = Sql("SELECT PasswordListID FROM PasswordLists WHERE PasswordList = 'Inheritor' AND InheritPermissions = 1")
        ' IFNULL shows the group ID where UserID is NULL. SQLite sorts NULL first, which is why
        ' the group entry comes before the user.
        Dim acl As String = "SELECT group_concat(IFNULL(UserID, SecurityGroupID) || ':' || Permissions) FROM (SELECT * FROM PasswordListsACL WHERE PasswordListID = @p0 ORDER BY UserID)"
        Assert.Equal("1:M,ann:A", Sql(acl, listID).ToString())
        ' Unlike the non-inheriting case, the folder's ACL is left as it was, with no 'V' entries
        ' added.
        Assert.Equal("1:M,ann:A", Sql(acl, folderID).ToString())
    End Sub

    <Fact>
    Public Sub Finish_TheCreatorsGrantReplacesTheSecurityAdministratorsAdmin()
        Sql("UPDATE SystemSettings SET Value = 'V' WHERE Setting = 'NewPasswordListPermissions'")
        Dim page As New Browser()
        page.Wizard("Finish", "PasswordList", "Viewable")
        ' group_concat gives a single "V", so the creator holds exactly one row, with the chosen
        ' permission instead of admin. The "sec" account keeps its 'A'.
        Assert.Equal("V", Sql("SELECT group_concat(Permissions) FROM PasswordListsACL a JOIN PasswordLists l ON l.PasswordListID = a.PasswordListID WHERE l.PasswordList = 'Viewable' AND a.UserID = 'admin'").ToString())
        Assert.Equal("A", Sql("SELECT Permissions FROM PasswordListsACL a JOIN PasswordLists l ON l.PasswordListID = a.PasswordListID WHERE l.PasswordList = 'Viewable' AND a.UserID = 'sec'").ToString())
    End Sub

    <Fact>
    Public Sub Cancel_ClosesTheWizard()
        Dim page As New Browser()
        ' Cancel answers with the client-side call that closes the wizard.
        page.Wizard("Cancel")
        Assert.Contains("CancelButtonClicked();", page.Html)
    End Sub
End Class
