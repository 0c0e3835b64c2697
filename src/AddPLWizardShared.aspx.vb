' Drives a multi-step wizard page that creates a shared password list. First load fills the site,
' template and image combos and seeds the permission boxes: either the parent's inherited access
' rules (read-only) or the creator at the default level from the session. The people picker then
' moves search results between a results box and the View, Modify and Admin boxes; the chosen site
' limits which results appear and which grants are allowed. Next builds a read-only summary.
' Finish creates the list, writes grants in a fixed order, updates tree state and hands the new ID
' back to client script.
Imports System.Web
Imports System.Web.UI
Imports Telerik.Web.UI
Imports System.IO
Imports System.Drawing
Imports Passwordstate

Partial Class passwords_shared_addplwizardshared
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs setup only on the first request; on postbacks the controls keep their items and
    ''' selections through view state, so re-running this would add duplicate combo and list items.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            '  ****************************************************
            '  Call QuerySessionStatus, in file Common.vb
            '  ****************************************************
            QuerySessionStatus(Request.Url.AbsolutePath)
            ' Injects the shared style block into the page head literal; the newline keeps it on
            ' its own line in the rendered markup.
            litHead.Text = Environment.NewLine + ReturnCSSStyling()

            TitleLabel.Text = "Add Shared Password List Wizard"
            DescriptionLabel.Text = "To create a Shared Password List, please specify appropriate details below, and select the permissions you would like applied."
            GranualLabel.Text = "Additional settings/permissions can be changed after the Password List has been created, if you have permissions."

            ' The site name comes from session and is HTML-encoded before it goes into the two
            ' labels, because label text is rendered as raw markup.
            SiteLocation.Text = HttpUtility.HtmlEncode(Session("SiteLocation"))
            SiteLocation2.Text = HttpUtility.HtmlEncode(Session("SiteLocation"))

            ' Order matters here: the image combo must be filled before the template combo, and
            ' both before SelectCustomImageType, which matches the selected template's ImageUrl
            ' against the image items. An empty file name means no image is preselected.
            PopulateImageComboBox("")
            Populate_PasswordListTemplates_Combo()
            SelectCustomImageType()
            QuerySites()

            ' Hides the option that lets users switch the wizard off when the session flag is the
            ' string "False".
            If Session("AllowDisableAddPLWizard") = "False" Then
                DisableWizardDiv.Visible = False
            End If

            If Session("AutoSelectLinkTemplate") = True Then
                LinkToTemplate.Checked = True
            End If

            If Session("AllowUnlinkingTemplate") = False Then
                LinkToTemplate.Enabled = False
                LinkToTemplate.ToolTip = "A System Settings is preventing you from changing this option."
            End If

            ' With inherited permissions, all grant and revoke buttons and the search controls are
            ' disabled, and the boxes show the parent's rules instead. No creator entry is seeded,
            ' because access will come from the parent.
            If Session("InheritingPermissions") = "True" Then
                SearchTextBox.Enabled = False
                SearchButton.Enabled = False
                GrantViewButton.Enabled = False
                RevokeViewButton.Enabled = False
                GrantModifyButton.Enabled = False
                RevokeModifyButton.Enabled = False
                GrantListAdminButton.Enabled = False
                RevokeListAdminButton.Enabled = False

                PermissionTitleDiv.Visible = False
                InheritingPermissionsDiv.Visible = True
                ShowInheritedPermissions()
            Else
                GrantViewButton.ToolTip = "Grant View Access to the Password List"
                GrantModifyButton.ToolTip = "Grant Modify Access to the Password List"
                GrantListAdminButton.ToolTip = "Grant Admin Access to the Password List"

                RevokeViewButton.ToolTip = "Revoke View Access from the Password List"
                RevokeModifyButton.ToolTip = "Revoke Modify Access from the Password List"
                RevokeListAdminButton.ToolTip = "Revoke Admin Access from the Password List"

                ' Default the user who creates the Password List, with access to the newly added PL.
                Dim rlbi As New RadListBoxItem
                rlbi.Text = Session("FirstName").ToString() + " " + Session("Surname").ToString()
                rlbi.Value = Session("UserID").ToString()
                rlbi.ImageUrl = "~/images/useraccount_12x12.png"
                rlbi.ToolTip = Session("FirstName").ToString() + " " + Session("Surname").ToString() + " (" + Session("UserID").ToString() + ")"
                rlbi.Attributes.Add("MemberType", "User Account")
                rlbi.Attributes.Add("SiteID", "0")

                ' The default level decides which box gets the creator: "V" goes to View and "M"
                ' to Modify, both with Admin grant/revoke disabled; "A" goes to Admin with all
                ' buttons left enabled. Any other value leaves the creator out of every box.
                Select Case Session("NewPasswordListPermissions")
                    Case "V"
                        RevokeListAdminButton.Enabled = False
                        RevokeListAdminButton.ToolTip = "This feature has been disabled by your Passwordstate Security Administrator"
                        GrantListAdminButton.Enabled = False
                        GrantListAdminButton.ToolTip = "This feature has been disabled by your Passwordstate Security Administrator"
                        ViewPasswordsAccessListBox.Items.Add(rlbi)
                    Case "M"
                        RevokeListAdminButton.Enabled = False
                        RevokeListAdminButton.ToolTip = "This feature has been disabled by your Passwordstate Security Administrator"
                        GrantListAdminButton.Enabled = False
                        GrantListAdminButton.ToolTip = "This feature has been disabled by your Passwordstate Security Administrator"
                        ModifyPasswordsAccessListBox.Items.Add(rlbi)
                    Case "A"
                        ListAdminAccessListBox.Items.Add(rlbi)
                End Select
            End If

            If Session("PassiveNode") = True Then
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the access rules of the parent node in Session("ParentNodeID") and sorts each row into
    ''' the View, Modify or Admin box by its Permissions code. A row with a code other than V, M or
    ''' A is skipped. The boxes only display these rules here, since Page_Load has disabled editing.
    ''' </summary>
    Public Sub ShowInheritedPermissions()
        Dim dt As New DataTable
        Dim dr As DataRow
        Dim rlbi As RadListBoxItem
        Dim rlbi_SecurityGroup As RadListBoxItem

        Dim alParameters(0) As String
        alParameters(0) = Session("ParentNodeID")
        dt = QueryPasswordListsACL(alParameters)

        For Each dr In dt.Rows
            ' A non-empty UserID marks a user row; otherwise the row is a security group, whose
            ' display name is also in UserSecurityGroup and whose ID is in SecurityGroupID.
            If dr("UserID").ToString() <> "" Then
                rlbi = New RadListBoxItem(dr("UserSecurityGroup").ToString(), dr("UserID").ToString())
                rlbi.ImageUrl = "~/images/useraccount_12x12.png"
                rlbi.ToolTip = dr("UserSecurityGroup").ToString() + " (" + dr("UserID").ToString() + ")"
                rlbi.Attributes.Add("MemberType", "User Account")
                rlbi.Attributes.Add("SiteID", dr("SiteID").ToString())

                If dr("Permissions").ToString() = "V" Then
                    ViewPasswordsAccessListBox.Items.Add(rlbi)
                End If

                If dr("Permissions").ToString() = "M" Then
                    ModifyPasswordsAccessListBox.Items.Add(rlbi)
                End If

                If dr("Permissions").ToString() = "A" Then
                    ListAdminAccessListBox.Items.Add(rlbi)
                End If
            Else
                ' For groups the item value and the SecurityGroupID attribute both hold the group
                ' ID; AddSharedPasswordListPermissions reads the attribute and the value
                ' separately.
                rlbi_SecurityGroup = New RadListBoxItem(dr("UserSecurityGroup").ToString(), dr("SecurityGroupID").ToString())
                rlbi_SecurityGroup.Attributes.Add("SiteID", dr("SiteID").ToString())

                ' The ADSecurityGroup column is compared as the string "True" to choose between a
                ' directory group and a local group; the MemberType attribute set here is what
                ' AddSharedPasswordListPermissions later branches on.
                If dr("ADSecurityGroup").ToString() = "True" Then
                    rlbi_SecurityGroup.ImageUrl = "~/images/securitygroups_12x12.png"
                    rlbi_SecurityGroup.ToolTip = "Active Directory Security Group"
                    rlbi_SecurityGroup.Attributes.Add("MemberType", "Active Directory Security Group")
                    rlbi_SecurityGroup.Attributes.Add("SecurityGroupID", dr("SecurityGroupID"))
                Else
                    rlbi_SecurityGroup.ImageUrl = "~/images/securitygroupslocal_12x12.png"
                    rlbi_SecurityGroup.ToolTip = "Local Security Group"
                    rlbi_SecurityGroup.Attributes.Add("MemberType", "Local Security Group")
                    rlbi_SecurityGroup.Attributes.Add("SecurityGroupID", dr("SecurityGroupID"))
                End If

                If dr("Permissions").ToString() = "V" Then
                    ViewPasswordsAccessListBox.Items.Add(rlbi_SecurityGroup)
                End If

                If dr("Permissions").ToString() = "M" Then
                    ModifyPasswordsAccessListBox.Items.Add(rlbi_SecurityGroup)
                End If

                If dr("Permissions").ToString() = "A" Then
                    ListAdminAccessListBox.Items.Add(rlbi_SecurityGroup)
                End If
            End If
        Next

        ' The table came from QueryPasswordListsACL; disposing it here frees it once the items
        ' have been built.
        dt.Dispose()
    End Sub

#Region "People Picker"

    ''' <summary>
    ''' Fills the Sites combo that filters search results and limits grants. Users outside the
    ''' internal site also see their own site.
    ''' </summary>
    Public Sub QuerySites()
        Dim rcbi_Internal As RadComboBoxItem
        Dim dt As DataTable
        Dim dr As DataRow
        Dim rcbi As RadComboBoxItem

        ' This section of code only needs to be done when user is in a remote site - we need for find out what their local Site ID is, so we can populate the combo box.
        ' But this code should not be executed if the user is in the Master Site
        ' Access rights to the Password List will only be granted to users in the Master Site.
        ' The Administrator in the Master Site will need to somehow let the Administrator in the remote site knoww which Security Group they should be adding for the
        ' access rights.
        If Session("SiteID") <> "0" Then
            ' An empty parameter asks QuerySiteLocations for every site; the loop keeps only the
            ' rows whose SiteID equals the user's session SiteID.
            Dim alParameters(0) As String
            alParameters(0) = ""
            dt = QuerySiteLocations(alParameters)

            Dim counter As Integer = 0
            For Each dr In dt.Rows
                If Session("SiteID") = dr("SiteID") Then
                    rcbi = New RadComboBoxItem()
                    rcbi.Text = dr("SiteLocation").ToString()
                    rcbi.Value = dr("SiteID")
                    Sites.Items.Insert(counter, rcbi)
                    counter = counter + 1
                End If
            Next
            dt.Dispose()
        End If

        ' Select the first item in the list, which should be your local Site
        rcbi_Internal = New RadComboBoxItem()
        rcbi_Internal.Text = "Internal"
        rcbi_Internal.Value = "0"
        ' Inserted at index 0 after the local-site rows, so "Internal" (value "0") always ends up
        ' first. For a user in site 3 the combo reads: Internal, then the site-3 location.
        Sites.Items.Insert(0, rcbi_Internal)
        Sites.DataBind()
    End Sub

    ''' <summary>
    ''' Each search starts from an empty results box. The radio button's "User" value picks a user
    ''' search; any other value searches security groups.
    ''' </summary>
    Protected Sub SearchButton_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles SearchButton.Click
        SearchResultsListBox.Items.Clear()
        If SearchForRadioButton.SelectedValue = "User" Then
            QueryUserAccounts("SearchResultsListBox")
        Else
            QuerySecurityGroups()
        End If
    End Sub

    ''' <summary>
    ''' Only stores the selected group's ID in session under SecurityGroupID; nothing else happens
    ''' on this page. A user result has no SecurityGroupID attribute, so a user selection stores
    ''' Nothing.
    ''' </summary>
    Protected Sub ViewDetailsButton_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ViewDetailsButton.Click
        If SearchResultsListBox.SelectedItem IsNot Nothing Then
            Session("SecurityGroupID") = SearchResultsListBox.SelectedItem.Attributes("SecurityGroupID")
        End If
    End Sub

    ''' <summary>
    ''' Searches user accounts by the search box text and adds matches from the currently selected
    ''' site to the results box. An empty search box does nothing, not even a status message. The
    ''' parameter only has an effect when it is "SearchResultsListBox": any other value leaves the
    ''' search string empty and adds no items.
    ''' </summary>
    Public Sub QueryUserAccounts(ByVal strSearchResultsListBox As String)
        If SearchTextBox.Text <> "" Then

            Dim strSearchString As String = ""
            Dim dt As New DataTable
            Dim dr As DataRow
            Dim rlbi As RadListBoxItem
            Dim blnUserDetailsFound As Boolean = False

            ' Select all user accounts based on First Name, Surname or User ID
            If strSearchResultsListBox = "SearchResultsListBox" Then
                ' "*" is turned into an empty search string, which SearchForUsers is given to
                ' return all users it allows; any other text is passed through unchanged.
                If SearchTextBox.Text = "*" Then
                    strSearchString = ""
                Else
                    strSearchString = SearchTextBox.Text
                End If
            End If

            ' The RestrictUserSearchToCommonGroups session value is passed straight through, so
            ' what the search can return depends on that setting.
            dt = SearchForUsers(strSearchString, Session("RestrictUserSearchToCommonGroups"), False)

            If dt.Rows.Count = 0 Then
                ' Do Nothing
            Else
                For Each dr In dt.Rows
                    ' Only add the user to the Items list box if they're from the same site (Master or Remote)
                    If Sites.SelectedValue = dr("SiteID").ToString() Then

                        blnUserDetailsFound = True

                        rlbi = New RadListBoxItem(dr("FirstName").ToString() + " " + dr("Surname").ToString(), dr("UserID").ToString())
                        rlbi.ImageUrl = "~/images/useraccount_12x12.png"
                        rlbi.ToolTip = dr("FirstName").ToString() + " " + dr("Surname").ToString() + " (" + dr("UserID").ToString() + ")"
                        rlbi.Attributes.Add("MemberType", "User Account")
                        rlbi.Attributes.Add("SiteID", dr("SiteID").ToString())

                        If strSearchResultsListBox = "SearchResultsListBox" Then

                            ' When the page was reached from the administration area and the
                            ' setting forbids self-grants, the current user's own entry is still
                            ' listed but disabled and greyed, so it cannot be selected and
                            ' granted.
                            If Session("NavigatedFromAdministration") = "True" AndAlso Session("PreventSecAdminPLPermissions") = "True" AndAlso dr("UserID").ToString() = Session("UserID") Then
                                rlbi.Enabled = False
                                rlbi.ToolTip = "Disabled as you are not allowed to grant yourself access to the Password List via the Administration Area"
                                rlbi.ForeColor = Color.DarkGray
                                rlbi.BackColor = Color.Transparent
                                rlbi.BorderColor = Color.Transparent
                                rlbi.Font.Italic = True
                            End If

                            SearchResultsListBox.Items.Add(rlbi)

                        End If
                    End If
                Next
            End If
            dt.Dispose()

            ' StatusLabel is only ever written when nothing matched; a later successful search
            ' does not reset it.
            If blnUserDetailsFound = False Then
                StatusLabel.Text = "Status: No user details found"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Searches security groups with the same empty-text, "*" and site rules as QueryUserAccounts,
    ''' but with no parameter to select the target box; results always go to SearchResultsListBox.
    ''' </summary>
    Public Sub QuerySecurityGroups()
        If SearchTextBox.Text <> "" Then
            Dim strSearchValue As String = ""
            Dim dt As New DataTable
            Dim dr As DataRow
            Dim rlbi As RadListBoxItem
            Dim blnSecurityGroupFound As Boolean = False

            If SearchTextBox.Text = "*" Then
                strSearchValue = ""
            Else
                strSearchValue = SearchTextBox.Text
            End If

            dt = SearchForSecurityGroups(strSearchValue, Session("RestrictUserSearchToCommonGroups"))

            If dt.Rows.Count = 0 Then
                ' Do Nothing
            Else
                For Each dr In dt.Rows
                    ' Only add the user to the Items list box if they're from the same site (Master or Remote)
                    If Sites.SelectedValue = dr("SiteID").ToString() Then

                        blnSecurityGroupFound = True

                        ' Only the group name is given as text; the group ID is kept in the
                        ' SecurityGroupID attribute, which AddSharedPasswordListPermissions uses
                        ' when granting.
                        rlbi = New RadListBoxItem(dr("SecurityGroupName").ToString())

                        If dr("ADSecurityGroup").ToString() = "True" Then
                            rlbi.ImageUrl = "~/images/securitygroups_12x12.png"
                            rlbi.ToolTip = "Active Directory Security Group"
                            rlbi.Attributes.Add("MemberType", "Active Directory Security Group")
                            rlbi.Attributes.Add("SecurityGroupID", dr("SecurityGroupID"))
                        Else
                            rlbi.ImageUrl = "~/images/securitygroupslocal_12x12.png"
                            rlbi.ToolTip = "Local Security Group"
                            rlbi.Attributes.Add("MemberType", "Local Security Group")
                            rlbi.Attributes.Add("SecurityGroupID", dr("SecurityGroupID"))
                        End If


                        ' With the self-grant restriction active, every listed group costs one
                        ' membership lookup for the current user; groups the user belongs to are
                        ' shown disabled, so the user cannot gain access indirectly through a
                        ' group.
                        If Session("NavigatedFromAdministration") = "True" AndAlso Session("PreventSecAdminPLPermissions") = "True" Then
                            Dim userIsMemberOfSecurityGroup As Boolean = QueryIfUserExistsInSecurityGroupsMembership(dr("SecurityGroupID"), Session("UserID"))
                            If userIsMemberOfSecurityGroup Then
                                rlbi.Enabled = False
                                rlbi.ToolTip = "Disabled as you are not allowed to grant yourself access to the Password List via the Administration Area - you're a member of this Security Group"
                                rlbi.ForeColor = Color.DarkGray
                                rlbi.BackColor = Color.Transparent
                                rlbi.BorderColor = Color.Transparent
                                rlbi.Font.Italic = True
                            End If
                        End If

                        ' The SiteID attribute is added to groups as it is to users, so
                        ' RevokeViewButton_Click can compare a revoked group's site with the Sites
                        ' selection.
                        rlbi.Attributes.Add("SiteID", dr("SiteID").ToString())
                        SearchResultsListBox.Items.Add(rlbi)
                    End If
                Next
            End If
            dt.Dispose()

            If blnSecurityGroupFound = False Then
                StatusLabel.Text = "Status: No Security Group found"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds the selected search result to the View box, then sorts the box and clears its selection
    ''' so the next grant starts with nothing selected.
    ''' </summary>
    Protected Sub GrantViewButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles GrantViewButton.Click
        For i As Integer = SearchResultsListBox.Items.Count - 1 To 0 Step -1
            If SearchResultsListBox.Items(i).Selected = True Then
                ViewPasswordsAccessListBox.Items.Add(SearchResultsListBox.SelectedItem)
            End If
        Next
        ViewPasswordsAccessListBox.SortItems()
        ViewPasswordsAccessListBox.ClearSelection()
    End Sub

    ''' <summary>
    ''' Same as the View grant, but targets the Modify box; disabled for non-internal sites and
    ''' while inheriting.
    ''' </summary>
    Protected Sub GrantModifyButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles GrantModifyButton.Click
        For i As Integer = SearchResultsListBox.Items.Count - 1 To 0 Step -1
            If SearchResultsListBox.Items(i).Selected = True Then
                ModifyPasswordsAccessListBox.Items.Add(SearchResultsListBox.SelectedItem)
            End If
        Next
        ModifyPasswordsAccessListBox.SortItems()
        ModifyPasswordsAccessListBox.ClearSelection()
    End Sub

    ''' <summary>
    ''' Same as the View grant, but targets the Admin box; disabled for non-internal sites, while
    ''' inheriting, and when the default level is "V" or "M".
    ''' </summary>
    Protected Sub GrantListAdminButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles GrantListAdminButton.Click
        For i As Integer = SearchResultsListBox.Items.Count - 1 To 0 Step -1
            If SearchResultsListBox.Items(i).Selected = True Then
                ListAdminAccessListBox.Items.Add(SearchResultsListBox.SelectedItem)
            End If
        Next
        ListAdminAccessListBox.SortItems()
        ListAdminAccessListBox.ClearSelection()
    End Sub

    ''' <summary>
    ''' A revoked entry goes back to the results only if its SiteID matches the Sites selection;
    ''' otherwise it is removed outright, because it would not belong to the site now listed. With
    ''' "Internal" selected, an entry with SiteID "0" returns to the results, while one with SiteID
    ''' "3" is dropped.
    ''' </summary>
    Protected Sub RevokeViewButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RevokeViewButton.Click
        For i As Integer = ViewPasswordsAccessListBox.Items.Count - 1 To 0 Step -1
            If ViewPasswordsAccessListBox.Items(i).Selected = True Then
                If ViewPasswordsAccessListBox.SelectedItem.Attributes("SiteID") = Sites.SelectedValue Then
                    SearchResultsListBox.Items.Add(ViewPasswordsAccessListBox.SelectedItem)
                Else
                    ViewPasswordsAccessListBox.SelectedItem.Remove()
                End If
            End If
        Next
        SearchResultsListBox.SortItems()
        SearchResultsListBox.ClearSelection()
    End Sub

    ''' <summary>
    ''' Unlike the View revoke, no site check is made here; the selected entry always goes back to
    ''' the search results.
    ''' </summary>
    Protected Sub RevokeModifyButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RevokeModifyButton.Click
        For i As Integer = ModifyPasswordsAccessListBox.Items.Count - 1 To 0 Step -1
            If ModifyPasswordsAccessListBox.Items(i).Selected = True Then
                SearchResultsListBox.Items.Add(ModifyPasswordsAccessListBox.SelectedItem)
            End If
        Next
        SearchResultsListBox.SortItems()
        SearchResultsListBox.ClearSelection()
    End Sub

    ''' <summary>
    ''' Same as the Modify revoke, but for the Admin box; the entry always returns to the search
    ''' results.
    ''' </summary>
    Protected Sub RevokeListAdminButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RevokeListAdminButton.Click
        For i As Integer = ListAdminAccessListBox.Items.Count - 1 To 0 Step -1
            If ListAdminAccessListBox.Items(i).Selected = True Then
                SearchResultsListBox.Items.Add(ListAdminAccessListBox.SelectedItem)
            End If
        Next
        SearchResultsListBox.SortItems()
        SearchResultsListBox.ClearSelection()
    End Sub

    ''' <summary>
    ''' Switching between user and group search empties the results so the two kinds are never
    ''' mixed. View Details is only enabled, with its dark icon, for group searches, since it reads
    ''' SecurityGroupID.
    ''' </summary>
    Protected Sub SearchForRadioButton_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchForRadioButton.SelectedIndexChanged

        SearchResultsListBox.Items.Clear()
        If SearchForRadioButton.SelectedValue = "User" Then
            ViewDetailsButton.Enabled = False
            ViewDetailsButton.ImageUrl = "~/images/grey-view-members-16.png"
        Else
            ViewDetailsButton.Enabled = True
            ViewDetailsButton.ImageUrl = "~/images/black-view-members-16.png"
        End If

    End Sub

    ' Called by ASP.NET 2.0 whenever Sites combo is changed
    Private Sub Sites_SelectedIndexChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles Sites.SelectedIndexChanged

        ' Results from the previous site are cleared because the search filters match rows against
        ' the site selected at search time.
        SearchResultsListBox.Items.Clear()

        If Sites.SelectedValue <> "0" Then
            GrantModifyButton.Enabled = False
            GrantModifyButton.ToolTip = "Remote Site Location Users are only allowed View access."

            GrantListAdminButton.Enabled = False
            GrantListAdminButton.ToolTip = "Remote Site Location Users are only allowed View access."

            RevokeModifyButton.Enabled = False
            RevokeModifyButton.ToolTip = "Remote Site Location Users are only allowed View access."

            RevokeListAdminButton.Enabled = False
            RevokeListAdminButton.ToolTip = "Remote Site Location Users are only allowed View access."
        Else
            ' Only what Page_Load enabled comes back: nothing while permissions are inherited, and
            ' no Admin grant or revoke with View or Modify as the default.
            Dim blnEditable As Boolean = Session("InheritingPermissions") <> "True"
            Dim blnAdminAllowed As Boolean = blnEditable AndAlso Session("NewPasswordListPermissions") <> "V" AndAlso Session("NewPasswordListPermissions") <> "M"

            GrantModifyButton.Enabled = blnEditable
            GrantModifyButton.ToolTip = ""

            GrantListAdminButton.Enabled = blnAdminAllowed
            GrantListAdminButton.ToolTip = ""

            RevokeModifyButton.Enabled = blnEditable
            RevokeModifyButton.ToolTip = ""

            RevokeListAdminButton.Enabled = blnAdminAllowed
            RevokeListAdminButton.ToolTip = ""
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Fills the template combo: all templates when ShowAllTemplates is "True", otherwise only
    ''' those returned for the current UserID. If that yields none, it falls back to the standard
    ''' template. It then shows the selected template's description and sorts the items.
    ''' </summary>
    Public Sub Populate_PasswordListTemplates_Combo()
        Dim counter As Integer = 0
        Dim dt As DataTable
        Dim blnStandardFound As Boolean = False

        ' PasswordList value doesn't matter, just setting to maintain consistency with Datasets/SP's
        Dim strPasswordListID As String = ""

        '' If display all templates (Default Setting)
        If HttpContext.Current.Session("ShowAllTemplates") = "True" Then
            Dim alParameters(0) As String
            alParameters(0) = ""
            dt = QueryAllPasswordListTemplates(alParameters)
        Else
            Dim alParameters(1) As String
            alParameters(0) = ""
            alParameters(1) = Session("UserID")
            dt = QueryPasswordListTemplates(alParameters)
        End If

        Dim drNewRow As DataRow
        Dim rcbi As RadComboBoxItem

        ' Items are inserted in query order at a running index. Any row named "Standard Password
        ' List" with Inbuilt "True" becomes the selected item.
        For Each drNewRow In dt.Rows
            rcbi = New RadComboBoxItem()
            rcbi.Text = drNewRow("PasswordList")
            rcbi.Value = drNewRow("PasswordListTemplateID").ToString()
            rcbi.Attributes.Add("Description", drNewRow("Description").ToString())

            ' See if Standard Template was found
            If strPasswordListID = drNewRow("PasswordListTemplateID").ToString() Then
                blnStandardFound = True
            End If

            If drNewRow("ImageFileName").ToString() = "" Then
                rcbi.ImageUrl = "~/images/bullet_key.png"
            Else
                ' Template image paths lower-case the file name, matching how
                ' PopulateImageComboBox builds its ImageUrls, so both combos can be compared by
                ' URL.
                rcbi.ImageUrl = "/images/LookupImages/" & drNewRow("ImageFileName").ToString().ToLower()
            End If

            CopyTemplate.Items.Insert(counter, rcbi)

            ' Make Standard Password List the default option
            If drNewRow("PasswordList") = "Standard Password List" And drNewRow("Inbuilt") = "True" Then
                rcbi.Selected = True
            End If

            counter = counter + 1
        Next

        '' Insert Standard Template by default
        If counter = 0 Then
            Dim radcomboboxitem_Standard As RadComboBoxItem

            dt = QueryStandardPasswordListTemplate()

            For Each drNewRow In dt.Rows
                radcomboboxitem_Standard = New RadComboBoxItem()
                radcomboboxitem_Standard.Text = drNewRow("PasswordList")
                radcomboboxitem_Standard.Value = drNewRow("PasswordListTemplateID").ToString()
                radcomboboxitem_Standard.Attributes.Add("Description", drNewRow("Description").ToString())

                ' See if Standard Template was found
                If strPasswordListID = drNewRow("PasswordListTemplateID").ToString() Then
                    blnStandardFound = True
                End If

                If drNewRow("ImageFileName").ToString() = "" Then
                    radcomboboxitem_Standard.ImageUrl = "~/images/bullet_key.png"
                Else
                    radcomboboxitem_Standard.ImageUrl = "/images/LookupImages/" & drNewRow("ImageFileName").ToString().ToLower()
                End If

                CopyTemplate.Items.Insert(counter, radcomboboxitem_Standard)

                ' Make Standard Password List the default option
                If drNewRow("PasswordList") = "Standard Password List" And drNewRow("Inbuilt") = "True" Then
                    radcomboboxitem_Standard.Selected = True
                End If

                counter = counter + 1
            Next
        End If
        dt.Dispose()

        ' Reads the description stored as an item attribute on the selected template and shows a
        ' placeholder when it is empty; CopyTemplate_SelectedIndexChanged repeats this on each
        ' change.
        If CopyTemplate.SelectedItem.Attributes("Description") <> "" Then
            TemplateDescription.Text = CopyTemplate.SelectedItem.Attributes("Description")
        Else
            TemplateDescription.Text = "No description specified"
        End If

        CopyTemplate.DataBind()
        ' Sorting runs after selection was set, so the chosen template stays selected even though
        ' its position may change.
        CopyTemplate.SortItems()
    End Sub

    ''' <summary>
    ''' Points the image combo at the image of the currently selected template and updates the
    ''' preview and combo width. The combo is left untouched if no template value is selected or no
    ''' image URL matches.
    ''' </summary>
    Public Sub SelectCustomImageType()
        Dim radTemplateValue As String = ""
        radTemplateValue = CopyTemplate.SelectedValue

        ' Loop thru values in Image Combobox - if values are the same, value will be put into the Image Combo, so they match
        For x As Integer = 0 To ImageComboBox.Items.Count - 1
            If Not radTemplateValue = "" Then
                ' Matching is an exact string comparison of ImageUrl. Template URLs lower-case the
                ' ImageFileName, as PopulateImageComboBox does, so a template stored as
                ' "Server.PNG" matches "/images/LookupImages/server.png".
                If ImageComboBox.Items(x).ImageUrl = CopyTemplate.SelectedItem.ImageUrl Then
                    ImageComboBox.Items(x).Selected = True
                    ' An empty image value means no image: the combo widens to 450 and the preview
                    ' is hidden. Otherwise it is 430 wide, leaving room for the visible preview.
                    If ImageComboBox.SelectedValue = "" Then
                        ImageComboBox.Width = "450"
                        NodeImage.Visible = False
                    Else
                        ImageComboBox.Width = "430"
                        NodeImage.ImageUrl = ImageComboBox.SelectedItem.ImageUrl
                        NodeImage.Visible = True
                    End If
                    Exit For
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Lists the image files in the lookup-images folder as combo items, with lower-cased names as
    ''' text, value and URL. It preselects the one whose name matches the argument, ignoring case,
    ''' and hides the preview when none matches.
    ''' </summary>
    Protected Sub PopulateImageComboBox(ByVal strImageFileName As String)
        Dim objList As New List(Of String)
        ' Extensions are checked with a case-sensitive IndexOf, so only all-lower or all-upper
        ' forms are listed; a file ending ".Png" would be skipped.
        objList.Add(".jpg")
        objList.Add(".png")
        objList.Add(".gif")
        objList.Add(".JPG")
        objList.Add(".PNG")
        objList.Add(".GIF")

        Dim objDirInfo As New DirectoryInfo(Server.MapPath("~/images/LookupImages/"))
        Dim objFiles As FileInfo() = objDirInfo.GetFiles("*.*")

        ' Insertion starts at index 1, so the combo is expected to already hold an item at index 0
        ' that stays first; files follow in the order GetFiles returns them.
        Dim counter As Integer = 1
        Dim blnImageFileNameFound As Boolean = False

        For Each objFI As FileInfo In objFiles
            If objList.IndexOf(objFI.Extension) >= 0 Then
                Dim rcbi As New RadComboBoxItem()
                rcbi.Text = objFI.Name.ToLower()
                rcbi.Value = objFI.Name.ToLower()

                '' Required to select the My Passwords in the combo box if found
                'Compare the Values
                If (strImageFileName.ToLower() = objFI.Name.ToLower()) Then
                    rcbi.Selected = True
                    NodeImage.ImageUrl = "/images/LookupImages/" + objFI.Name.ToLower()
                    blnImageFileNameFound = True
                Else
                    rcbi.Selected = False
                End If

                rcbi.ImageUrl = "/images/LookupImages/" + objFI.Name.ToLower()
                ImageComboBox.Items.Insert(counter, rcbi)
                counter = counter + 1
            End If
        Next

        If blnImageFileNameFound = False Then
            NodeImage.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Applies the same rule as SelectCustomImageType: an empty value hides the preview at width
    ''' 450; any other value shows the chosen image at width 430.
    ''' </summary>
    Protected Sub ImageComboBox_SelectedIndexChanged(ByVal o As Object, ByVal e As RadComboBoxSelectedIndexChangedEventArgs) Handles ImageComboBox.SelectedIndexChanged
        If ImageComboBox.SelectedValue = "" Then
            ImageComboBox.Width = "450"
            NodeImage.Visible = False
        Else
            ImageComboBox.Width = "430"
            NodeImage.ImageUrl = ImageComboBox.SelectedItem.ImageUrl
            NodeImage.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Closing is left to the client: the registered startup script runs CancelButtonClicked after
    ''' the response loads. Nothing is saved.
    ''' </summary>
    Public Sub CancelButton_Click() Handles RadWizard1.CancelButtonClick
        Dim strScript As String = "CancelButtonClicked();"
        ScriptManager.RegisterStartupScript(Me, Me.GetType, "CloseWindow2", strScript, True)
    End Sub

    ''' <summary>
    ''' Runs on each wizard step forward and refreshes the summary from the current inputs. Every
    ''' user-typed value is HTML-encoded, since the labels render raw markup.
    ''' </summary>
    Public Sub NextButton_Click() Handles RadWizard1.NextButtonClick
        If PasswordList.Text = "" Then
            PasswordListLabel.Text = "Not specified - please name your Password List"
            PasswordListLabel.ForeColor = Color.Red
        Else
            PasswordListLabel.Text = HttpUtility.HtmlEncode(PasswordList.Text)
            PasswordListLabel.ForeColor = Color.Black
        End If
        PasswordListDescriptionLabel.Text = HttpUtility.HtmlEncode(Description.Text)
        TemplateLabel.Text = HttpUtility.HtmlEncode(CopyTemplate.SelectedItem.Text)
        PasswordListImage.ImageUrl = NodeImage.ImageUrl

        ' Get a list of user accounts and security groups that have access
        Dim PermissionList As String = ""

        ' Each box is read from last to first, giving entries like "Jane Doe (View), Admins
        ' (Admin), "; trimming two characters then removes the trailing ", ".
        For i As Integer = ViewPasswordsAccessListBox.Items.Count - 1 To 0 Step -1
            PermissionList = PermissionList + ViewPasswordsAccessListBox.Items(i).Text + " (View), "
        Next
        For i As Integer = ModifyPasswordsAccessListBox.Items.Count - 1 To 0 Step -1
            PermissionList = PermissionList + ModifyPasswordsAccessListBox.Items(i).Text + " (Modify), "
        Next
        For i As Integer = ListAdminAccessListBox.Items.Count - 1 To 0 Step -1
            PermissionList = PermissionList + ListAdminAccessListBox.Items(i).Text + " (Admin), "
        Next

        PermissionList = TrimRightCharacters(PermissionList, 2)
        PermissionsLabel.Text = HttpUtility.HtmlEncode(PermissionList)

    End Sub

    ''' <summary>
    ''' Moves the image combo and preview to the image of the newly chosen template; if no image
    ''' item matches, the previous image stays selected. The description is then refreshed.
    ''' </summary>
    Private Sub CopyTemplate_SelectedIndexChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles CopyTemplate.SelectedIndexChanged
        '' Loop thru values in Image Combobox - if values are the same, value will be put into the Image Combo, so they match
        For x As Integer = 0 To ImageComboBox.Items.Count - 1
            If ImageComboBox.Items(x).ImageUrl = CopyTemplate.SelectedItem.ImageUrl Then
                ImageComboBox.Items(x).Selected = True
                ImageComboBox.Width = "430"
                NodeImage.ImageUrl = ImageComboBox.SelectedItem.ImageUrl
                NodeImage.Visible = True
                Exit For
            End If
        Next

        If CopyTemplate.SelectedItem.Attributes("Description") <> "" Then
            TemplateDescription.Text = CopyTemplate.SelectedItem.Attributes("Description")
        Else
            TemplateDescription.Text = "No description specified"
        End If
    End Sub

    ''' <summary>
    ''' A checked box stores False, turning the wizard off for later list creation; unchecking
    ''' stores True. The confirmation popup is shown after either call.
    ''' </summary>
    Private Sub DisableWizard_CheckedChanged(sender As Object, e As EventArgs) Handles DisableWizard.CheckedChanged
        If DisableWizard.Checked Then
            UpdatePasswordListWizardSetting(False)
        Else
            UpdatePasswordListWizardSetting(True)
        End If

        Dim strScript As String = "displayPopupMessage('Setting Successfully Saved...');"
        ScriptManager.RegisterStartupScript(Me, Me.GetType, "SettingSaved", strScript, True)
    End Sub

    ''' <summary>
    ''' Saves the new shared list. An empty name shows an alert and nothing is created. Otherwise:
    ''' create the list, add automatic admin access, add the wizard's grants, apply inheritance or
    ''' folder sync, update tree records, link the template if asked, and pass the ID to client
    ''' script.
    ''' </summary>
    Public Sub FinishButton_Click() Handles RadWizard1.FinishButtonClick
        If PasswordList.Text = "" Then
            RadAjaxManager1.Alert("Please name your Password List before proceeding.")
        Else
            Dim PasswordListID As Integer = 0
            Dim blnPrivatePasswordList As Boolean = False

            ' The template, name, description, image file value, creator details and parent site
            ' are all passed to the single create call, which returns the new list's ID used by
            ' every later step.
            PasswordListID = AddPasswordListFromWizard(blnPrivatePasswordList, CopyTemplate.SelectedValue, PasswordList.Text, Description.Text, ImageComboBox.SelectedValue, Session("FirstName"), Session("Surname"), Session("UserID"), Session("ParentSiteID"))

            If Session("InheritingPermissions") = False Then
                'This next line will grant list access to new Password List, based on AutoListAdminAccess setting
                If Not Session("AutoListAdminAccess").ToString() = "" And Not Session("AutoListAdminAccess").ToString() = "0" Then
                    AddAdminAccessForSecurityAdmins(PasswordListID, PasswordList.Text)
                End If
            End If

            '  ****************(NOTE: Must add Security Admin list access first, before user who is add PL, otherwise session variable messes up)*****************
            ' This next line will grant the user who added the pl with access, depending if the option is on from the default password list
            AddSharedPasswordListPermissions(PasswordListID, PasswordList.Text)


            ' Inheritance is set after the wizard's grants; in the inherited case the boxes hold
            ' only the parent rules shown by ShowInheritedPermissions.
            If Session("InheritingPermissions") = True Then
                SetPasswordListInheritPermissions(PasswordListID)
            End If

            Session("PasswordList") = PasswordList.Text
            Session("PasswordListID") = PasswordListID

            ' This session is required for Enterprise Mode
            If Not Request.QueryString("NodeID") = "" Then
                AddTreeViewStateRecord(PasswordListID, Request.QueryString("NodeID"))
            Else
                AddTreeViewStateRecord(PasswordListID, HiddenSelectedTreeNode.Text)
            End If

            ' *****************************************************
            ' *  Synchronize permissions from Parents Folder down *
            ' *****************************************************
            If Session("InheritingPermissions") = False Then SynchronizeFolderAccess(PasswordListID)

            ' Runs after the tree-state record and any folder sync, so the stored path reflects
            ' the list's final place in the tree.
            UpdateTreePath(PasswordListID)

            ' A hidden node value of "0" skips expanding any parent. Otherwise the parent is
            ' marked expanded, and with load-on-demand its ID is stored as ParentNodeID in
            ' session.
            If HiddenSelectedTreeNode.Text <> "0" Then
                If Not Request.QueryString("NodeID") = "" Then
                    UpdateTreeViewExpandStatus(Request.QueryString("NodeID"), True)
                    If Session("PasswordsLoadOnDemand") = "True" Then
                        Session("ParentNodeID") = Request.QueryString("NodeID")
                    End If
                Else
                    UpdateTreeViewExpandStatus(HiddenSelectedTreeNode.Text, True)
                    If Session("PasswordsLoadOnDemand") = "True" Then
                        Session("ParentNodeID") = HiddenSelectedTreeNode.Text
                    End If
                End If

            End If

            ' Linking uses the same template that seeded the list and passes the private flag as
            ' False, since this wizard only builds shared lists.
            If LinkToTemplate.Checked Then
                LinkPasswordListToTemplate(CopyTemplate.SelectedValue, PasswordListID, PasswordList.Text, True, blnPrivatePasswordList)
            End If

            ' Needs to be XOR Encryption, as to decrypt, the password parameter needs to be passed back to the StartBuildingPasswordTree(), which is an XOR Encrypted value.
            ' The AES Encryption Key can change at anytime, which would result into a Startup Script being intrusive as a trust message for the user, asking to allow the Startup Script to run.  There
            ' a Group Policy option to turn off this trust message, but this GP wont be set in all situations.
            Dim EncryptedPasswordListID As String = Passwordstate.Crypto.XOREncryption("9119", PasswordListID)

            ' The plain ID is placed as a number and the encoded ID as a quoted string in the
            ' PasswordListSaved call, which the browser runs after the response loads.
            Dim sScript = "PasswordListSaved(" & PasswordListID & ", '" & EncryptedPasswordListID & "');"
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "CloseWindow", sScript, True)
        End If
    End Sub

    ''' <summary>
    ''' Writes one grant per entry in each permission box, in the order View, Modify, Admin, each
    ''' box read from last to first. An entry in more than one box gets one grant per box. Entries
    ''' whose MemberType is not one of the three known kinds are skipped.
    ''' </summary>
    Public Sub AddSharedPasswordListPermissions(PasswordListID As String, PasswordList As String)
        '  Add View Access Rights
        Dim x As Integer = 0
        Dim memberType As String

        For x = ViewPasswordsAccessListBox.Items.Count - 1 To 0 Step -1
            memberType = ViewPasswordsAccessListBox.Items(x).Attributes("MemberType")

            ' Users are granted by their item value (the UserID) with an empty group name. Groups
            ' are granted by the SecurityGroupID attribute, with the item value passed as the
            ' extra argument.
            If memberType = "User Account" Then
                GrantListAccessFromAddWizard("User Account", ViewPasswordsAccessListBox.Items(x).Value, PasswordListID, PasswordList, "", "V")
            ElseIf memberType = "Active Directory Security Group" Then
                GrantListAccessFromAddWizard("Active Directory Security Group", ViewPasswordsAccessListBox.Items(x).Attributes("SecurityGroupID"), PasswordListID, PasswordList, ViewPasswordsAccessListBox.Items(x).Value, "V")
            ElseIf memberType = "Local Security Group" Then
                GrantListAccessFromAddWizard("Local Security Group", ViewPasswordsAccessListBox.Items(x).Attributes("SecurityGroupID"), PasswordListID, PasswordList, ViewPasswordsAccessListBox.Items(x).Value, "V")
            End If
        Next

        '  Add Modify Access Rights
        For x = ModifyPasswordsAccessListBox.Items.Count - 1 To 0 Step -1
            ' Modify grants follow the same member-type rules as the View loop, using the "M"
            ' code.
            memberType = ModifyPasswordsAccessListBox.Items(x).Attributes("MemberType")

            If memberType = "User Account" Then
                GrantListAccessFromAddWizard("User Account", ModifyPasswordsAccessListBox.Items(x).Value, PasswordListID, PasswordList, "", "M")
            ElseIf memberType = "Active Directory Security Group" Then
                GrantListAccessFromAddWizard("Active Directory Security Group", ModifyPasswordsAccessListBox.Items(x).Attributes("SecurityGroupID"), PasswordListID, PasswordList, ModifyPasswordsAccessListBox.Items(x).Value, "M")
            ElseIf memberType = "Local Security Group" Then
                GrantListAccessFromAddWizard("Local Security Group", ModifyPasswordsAccessListBox.Items(x).Attributes("SecurityGroupID"), PasswordListID, PasswordList, ModifyPasswordsAccessListBox.Items(x).Value, "M")
            End If
        Next

        '  Add Admin Access Rights
        For x = ListAdminAccessListBox.Items.Count - 1 To 0 Step -1
            ' Admin grants follow the same member-type rules, using the "A" code.
            memberType = ListAdminAccessListBox.Items(x).Attributes("MemberType")

            If memberType = "User Account" Then
                GrantListAccessFromAddWizard("User Account", ListAdminAccessListBox.Items(x).Value, PasswordListID, PasswordList, "", "A")
            ElseIf memberType = "Active Directory Security Group" Then
                GrantListAccessFromAddWizard("Active Directory Security Group", ListAdminAccessListBox.Items(x).Attributes("SecurityGroupID"), PasswordListID, PasswordList, ListAdminAccessListBox.Items(x).Value, "A")
            ElseIf memberType = "Local Security Group" Then
                GrantListAccessFromAddWizard("Local Security Group", ListAdminAccessListBox.Items(x).Attributes("SecurityGroupID"), PasswordListID, PasswordList, ListAdminAccessListBox.Items(x).Value, "A")
            End If
        Next
    End Sub

End Class
