<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="viewpasswordlistpermissions.aspx.vb" Inherits="passwords_Shared_viewpasswordlistpermissions" %>
<%@ Register Assembly="Telerik.Web.UI" Namespace="Telerik.Web.UI" TagPrefix="telerik" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>Password List Permissions</title>
    <asp:Literal ID="litHead" runat="server" />
    <telerik:RadCodeBlock ID="RadCodeBlock2" runat="server">
        <script type="text/javascript">
            function displayPopupMessage(text) {
                document.getElementById('PopupMessage').textContent = text;
            }
            // called by the entry dialogs when they close
            function refreshGrid() {
                __doPostBack('<%= RadAjaxManager1.UniqueID %>', 'Rebind');
            }
            if (!top.openMyRadWindow) {
                top.openMyRadWindow = function (url, width, height) {
                    window.open(url, '_blank', 'width=' + width + ',height=' + height);
                };
            }
        </script>
    </telerik:RadCodeBlock>
</head>
<body>
    <form id="form1" runat="server">
        <asp:HiddenField ID="hdnBtnPostback" runat="server" />
        <telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
        <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
        <div id="NormalPermissiondDiv" runat="server">
            <asp:Image ID="Image2" runat="server" ImageUrl="~/images/permissions.png" />
            Permissions are set on this Password List.
        </div>
        <div id="PropPermissionsDiv" runat="server" visible="false">
            <asp:Image ID="Image5" runat="server" ImageUrl="~/images/inherited.png" />
            This Password List inherits its permissions from its folder, so they can't be changed here.
        </div>
        <telerik:RadCodeBlock ID="RadCodeBlock1" runat="server">
            <h2><asp:Image ID="PasswordListImage" runat="server" /> <%: Session["PasswordList"] %></h2>
        </telerik:RadCodeBlock>
        <div>
            <asp:Image ID="Image1" runat="server" ImageUrl="~/images/user.png" /> User Account
            <asp:Image ID="Image3" runat="server" ImageUrl="~/images/localgroup.png" /> Local Security Group
            <span id="AD_UI1" runat="server"><asp:Image ID="Image4" runat="server" ImageUrl="~/images/adgroup.png" /> Active Directory Security Group</span>
        </div>
        <span id="PopupMessage"></span>
        <telerik:RadAjaxPanel ID="MainPanel" runat="server">
            <telerik:RadGrid ID="RadGrid1" runat="server" AllowPaging="true" AllowSorting="true" AllowFilteringByColumn="true">
                <MasterTableView DataKeyNames="PasswordListACLID,Permissions,SecurityGroupID,ADSecurityGroup,UserID,UserSecurityGroup,AccessExpiresAt,MobileAccess,PropagatePermissions,SiteID">
                    <Columns>
                        <telerik:GridTemplateColumn UniqueName="Actions" HeaderText="Actions">
                            <ItemTemplate>
                                <telerik:RadMenu ID="RadMenu1" runat="server" OnItemClick="RadMenu1_ItemClick">
                                    <Items>
                                        <telerik:RadMenuItem Text="Change Access to 'View'" />
                                        <telerik:RadMenuItem Text="Change Access to 'Modify'" />
                                        <telerik:RadMenuItem Text="Change Access to 'Admin'" />
                                        <telerik:RadMenuItem Text="Enable/Disable Mobile Access" />
                                        <telerik:RadMenuItem Text="Modify Expiry Time" />
                                        <telerik:RadMenuItem Text="View Local Security Group Membership" Visible="false" />
                                        <telerik:RadMenuItem Text="View Active Directory Security Group Membership" Visible="false" />
                                        <telerik:RadMenuItem Text="Update Access Notes" />
                                        <telerik:RadMenuItem Text="Remove Access" />
                                    </Items>
                                </telerik:RadMenu>
                            </ItemTemplate>
                        </telerik:GridTemplateColumn>
                        <telerik:GridBoundColumn DataField="UserSecurityGroup" HeaderText="User / Security Group" />
                        <telerik:GridBoundColumn DataField="Permissions" HeaderText="Access" />
                        <telerik:GridBoundColumn DataField="MobileAccess" HeaderText="Mobile Access" />
                        <telerik:GridTemplateColumn UniqueName="AccessExpiresAt" HeaderText="Access Expires">
                            <ItemTemplate>
                                <asp:Image ID="ExpiresAtImage" runat="server" ImageUrl="~/images/clock.png" /> <%# Eval("AccessExpiresAt") %>
                            </ItemTemplate>
                        </telerik:GridTemplateColumn>
                    </Columns>
                    <NestedViewTemplate>
                        Notes: <asp:Label ID="Label1" runat="server" Text='<%# Eval("Notes") %>' />
                    </NestedViewTemplate>
                </MasterTableView>
            </telerik:RadGrid>
            <asp:SqlDataSource ID="SqlDataSource2" runat="server" />
            <asp:LinkButton ID="BackButton" runat="server" Text="Back" />
            <div id="ReturnPasswordListsDIV" runat="server" visible="false">
                <asp:LinkButton ID="ReturnPasswordListsButton" runat="server" Text="Return to Password Lists" />
            </div>
            <asp:LinkButton ID="GrantPermissionsButton" runat="server" CssClass="stLink" Text="Grant Permissions" />
            <div id="GridActions" runat="server">
                <telerik:RadComboBox ID="GridActionsComboBox" runat="server" AutoPostBack="true">
                    <asp:ListItem Value="Grid Layout Actions..." />
                    <asp:ListItem Value="Save" Text="Save Grid Layout" />
                    <asp:ListItem Value="10" Text="Show 10 rows a page" />
                    <asp:ListItem Value="20" Text="Show 20 rows a page" />
                    <asp:ListItem Value="50" Text="Show 50 rows a page" />
                    <asp:ListItem Value="0" Text="Show all rows" />
                </telerik:RadComboBox>
            </div>
        </telerik:RadAjaxPanel>
    </form>
</body>
</html>
