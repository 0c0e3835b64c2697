<%@ Page Language="C#" AutoEventWireup="false" Inherits="passwords_shared_addplwizardshared" %>
<%@ Register TagPrefix="telerik" Namespace="Telerik.Web.UI" Assembly="Telerik.Web.UI" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>Add Shared Password List</title>
    <asp:Literal ID="litHead" runat="server" />
    <telerik:RadCodeBlock ID="RadCodeBlock1" runat="server">
        <script type="text/javascript">
            function displayPopupMessage(message) { alert(message); }
            function CancelButtonClicked() { window.close(); }
            function PasswordListSaved(passwordListID, key) { window.close(); }
        </script>
    </telerik:RadCodeBlock>
</head>
<body>
    <form id="form1" runat="server">
        <telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
        <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
        <telerik:RadAjaxPanel ID="MainPanel" runat="server">
            <div class="header">
                <asp:Image ID="Image2" runat="server" ImageUrl="~/images/passwordlist_32x32.png" />
                <asp:Label ID="TitleLabel" runat="server" CssClass="title" /><br />
                <asp:Label ID="DescriptionLabel" runat="server" />
            </div>
            <telerik:RadWizard ID="RadWizard1" runat="server">
                <telerik:RadWizardStep ID="DetailsStep" runat="server" Title="Password List Details">
                    <table>
                        <tr><td><asp:Label ID="Label12" runat="server" Text="Site Location:" /></td>
                            <td><asp:ImageButton ID="SitesImage" runat="server" ImageUrl="~/images/sites_16x16.png" /> <asp:Label ID="SiteLocation" runat="server" /></td></tr>
                        <tr><td><asp:Label ID="Label1" runat="server" Text="Password List:" /></td>
                            <td><asp:TextBox ID="PasswordList" runat="server" Width="450" /></td></tr>
                        <tr><td><asp:Label ID="Label3" runat="server" Text="Description:" /></td>
                            <td><asp:TextBox ID="Description" runat="server" Width="450" /></td></tr>
                        <tr><td><asp:Label ID="Label2" runat="server" Text="Template:" /></td>
                            <td><telerik:RadComboBox ID="CopyTemplate" runat="server" AutoPostBack="true" Width="450" /></td></tr>
                        <tr><td><asp:Label ID="Label4" runat="server" Text="Image:" /></td>
                            <td><telerik:RadAjaxPanel ID="NodeImagePanel" runat="server">
                                <asp:Image ID="NodeImage" runat="server" />
                                <telerik:RadComboBox ID="ImageComboBox" runat="server" AutoPostBack="true" Width="450">
                                    <Items><telerik:RadComboBoxItem Text="No image" Value="" /></Items>
                                </telerik:RadComboBox>
                            </telerik:RadAjaxPanel></td></tr>
                        <tr><td><asp:Label ID="Label5" runat="server" Text="Template Description:" /></td>
                            <td><asp:Label ID="TemplateDescription" runat="server" /></td></tr>
                        <tr><td></td>
                            <td><asp:CheckBox ID="LinkToTemplate" runat="server" Text="Link this Password List to the selected Template" />
                                <asp:CheckBox ID="PrivatePasswordList" runat="server" Visible="false" /></td></tr>
                    </table>
                    <div id="DisableWizardDiv" runat="server">
                        <asp:CheckBox ID="DisableWizard" runat="server" AutoPostBack="true" Text="Do not use this wizard when adding Password Lists" />
                    </div>
                    <div id="PermissionTitleDiv" runat="server" class="subtitle">Permissions</div>
                    <div id="InheritingPermissionsDiv" runat="server" visible="false" class="subtitle">
                        <asp:Image ID="Image1" runat="server" ImageUrl="~/images/inherit_16x16.png" />
                        Permissions are inherited from the parent folder
                    </div>
                    <table>
                        <tr><td colspan="3">
                            <asp:Label ID="Label9" runat="server" Text="Site:" />
                            <telerik:RadComboBox ID="Sites" runat="server" AutoPostBack="true" Width="150" />
                            <asp:TextBox ID="SearchTextBox" runat="server" />
                            <asp:ImageButton ID="SearchButton" runat="server" ImageUrl="~/images/search_16x16.png" ToolTip="Search" />
                            <asp:RadioButtonList ID="SearchForRadioButton" runat="server" AutoPostBack="true" RepeatDirection="Horizontal" RepeatLayout="Flow">
                                <asp:ListItem Text="User" Value="User" Selected="True" />
                                <asp:ListItem Text="Security Group" Value="Security Group" />
                            </asp:RadioButtonList>
                            <asp:ImageButton ID="ViewDetailsButton" runat="server" Enabled="false" ImageUrl="~/images/grey-view-members-16.png" ToolTip="View Security Group members" />
                        </td></tr>
                        <tr><td rowspan="3"><telerik:RadListBox ID="SearchResultsListBox" runat="server" Width="250" /></td>
                            <td><telerik:RadAjaxPanel ID="RadAjaxPanel1" runat="server">
                                <telerik:RadButton ID="GrantViewButton" runat="server" Text="&gt;" /><br />
                                <telerik:RadButton ID="RevokeViewButton" runat="server" Text="&lt;" /></telerik:RadAjaxPanel></td>
                            <td>View<br /><telerik:RadListBox ID="ViewPasswordsAccessListBox" runat="server" Width="250" /></td></tr>
                        <tr><td><telerik:RadAjaxPanel ID="RadAjaxPanel2" runat="server">
                                <telerik:RadButton ID="GrantModifyButton" runat="server" Text="&gt;" /><br />
                                <telerik:RadButton ID="RevokeModifyButton" runat="server" Text="&lt;" /></telerik:RadAjaxPanel></td>
                            <td>Modify<br /><telerik:RadListBox ID="ModifyPasswordsAccessListBox" runat="server" Width="250" /></td></tr>
                        <tr><td><telerik:RadAjaxPanel ID="RadAjaxPanel3" runat="server">
                                <telerik:RadButton ID="GrantListAdminButton" runat="server" Text="&gt;" /><br />
                                <telerik:RadButton ID="RevokeListAdminButton" runat="server" Text="&lt;" /></telerik:RadAjaxPanel></td>
                            <td>Admin<br /><telerik:RadListBox ID="ListAdminAccessListBox" runat="server" Width="250" /></td></tr>
                    </table>
                    <telerik:RadAjaxPanel ID="RadAjaxPanel4" runat="server"><asp:Label ID="StatusLabel" runat="server" /></telerik:RadAjaxPanel>
                    <asp:Label ID="GranualLabel" runat="server" CssClass="note" />
                    <asp:TextBox ID="HiddenSelectedTreeNode" runat="server" Text="0" style="display:none" />
                </telerik:RadWizardStep>
                <telerik:RadWizardStep ID="SummaryStep" runat="server" Title="Summary">
                    <table>
                        <tr><td><asp:Label ID="Label6" runat="server" Text="Site Location:" /></td>
                            <td><asp:ImageButton ID="ImageButton1" runat="server" ImageUrl="~/images/sites_16x16.png" /> <asp:Label ID="SiteLocation2" runat="server" /></td></tr>
                        <tr><td><asp:Label ID="Label8" runat="server" Text="Password List:" /></td>
                            <td><asp:Image ID="PasswordListImage" runat="server" /> <asp:Label ID="PasswordListLabel" runat="server" /></td></tr>
                        <tr><td><asp:Label ID="Label10" runat="server" Text="Description:" /></td>
                            <td><asp:Label ID="PasswordListDescriptionLabel" runat="server" /></td></tr>
                        <tr><td><asp:Label ID="Label13" runat="server" Text="Template:" /></td>
                            <td><asp:Label ID="TemplateLabel" runat="server" /></td></tr>
                        <tr><td><asp:Label ID="Label7" runat="server" Text="Permissions:" /></td>
                            <td><asp:Label ID="PermissionsLabel" runat="server" /></td></tr>
                    </table>
                </telerik:RadWizardStep>
            </telerik:RadWizard>
        </telerik:RadAjaxPanel>
        <telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" style="display:none">
            <asp:Image ID="loadingImage1" runat="server" ImageUrl="~/images/loading.png" />
        </telerik:RadAjaxLoadingPanel>
        <telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel2" runat="server" style="display:none">
            <asp:Image ID="loadingImage2" runat="server" ImageUrl="~/images/loading.png" />
        </telerik:RadAjaxLoadingPanel>
    </form>
</body>
</html>
