Imports System.Web
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports Passwordstate

Partial Class passwords_Shared_viewpasswordlistpermissions
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Setup runs only on the first request; postbacks keep control state from view state. The
    ''' order matters: ApplyPasswordListOptions must run before the permission check further down,
    ''' because it rewrites Session("PasswordListPermissions") for the list being shown.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Page.IsPostBack = False Then

            ' This call takes the current path and runs before any session value below is read.
            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

            ' The shared styling markup goes into the head literal, after a leading newline.
            litHead.Text = Environment.NewLine & Common.ReturnCSSStyling()

            ' The saved layout is looked up under the key "PasswordListPermissions" for the
            ' session's screen resolution. GridActionsComboBox_SelectedIndexChanged saves under
            ' the same key, so the two strings must stay identical.
            GridSetting.LoadGridSettings("PasswordListPermissions", Session("ScreenResolution"), RadGrid1)

            ' When the page is opened from the context menu, the list ID arrives encoded in the
            ' SortSeed query value and replaces whatever PasswordListID the session held.
            ' Otherwise the session value set by the previous page is used as it is.
            If Request.QueryString("ContextMenu") = "True" Then
                Session("PasswordListID") = Crypto.XORDecryption("9119", Request.QueryString("SortSeed"))
            End If

            ' Loads the list row. It can redirect to the record-not-found page and end the
            ' request, in which case none of the control setup below runs.
            ApplyPasswordListOptions()

            ' The AD_UI1 control is hidden whenever the session flags forms-based authentication.
            If HttpContext.Current.Session("FormsBasedAuthentication") = True Then
                AD_UI1.Visible = False
            End If

            ' The link back to the Administration area appears only when the user arrived from
            ' there.
            If Session("NavigatedFromAdministration") = "True" Then
                ReturnPasswordListsDIV.Visible = True
            End If

            ' Both conditions must hold to disable the button. For example, permission "M" reached
            ' normally disables it, while "M" reached from Administration leaves it enabled. The
            ' same rule is repeated per row in RadGrid1_ItemDataBound and enforced again in
            ' RadMenu1_ItemClick.
            If Session("PasswordListPermissions") <> "A" And Session("NavigatedFromAdministration") <> "True" Then
                GrantPermissionsButton.Enabled = False
                GrantPermissionsButton.OnClientClick = Nothing
                GrantPermissionsButton.CssClass = "stLink_Disabled"
                GrantPermissionsButton.ToolTip = "You do not have the required permissions to access this feature"
            End If

            ' This runs after the permission check, so when both apply, this tooltip replaces the
            ' earlier one.
            If Session("ImpersonatingUser") = "True" Then
                GrantPermissionsButton.Enabled = False
                GrantPermissionsButton.OnClientClick = Nothing
                GrantPermissionsButton.CssClass = "stLink_Disabled"
                GrantPermissionsButton.ToolTip = "You cannot use this feature when impersonating another user's account"
            End If

            ' No tooltip is set here, so any tooltip left by the checks above stays on the
            ' disabled button. The grid layout combo is disabled as well, which blocks saving grid
            ' settings.
            If Session("PassiveNode") = True Then
                GrantPermissionsButton.Enabled = False
                GrantPermissionsButton.OnClientClick = Nothing
                GrantPermissionsButton.CssClass = "stLink_Disabled"
                GridActionsComboBox.Enabled = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Loads the access row for Session("PasswordListID") and caches the list name and the user's
    ''' permission code in session. RadMenu1_ItemClick and RadGrid1_ItemDataBound read both values
    ''' later. It also picks the list image and switches between the normal and
    ''' inherited-permissions panels.
    ''' </summary>
    Sub ApplyPasswordListOptions()

        ' get password list details ...
        Dim PasswordListAccess As New DataTable

        If Session("NavigatedFromAdministration") = "True" Then
            ' Arriving from Administration uses the _Admin query variant. Every other path uses
            ' the regular access query.
            PasswordListAccess = PasswordList.QueryPasswordListAccess_Admin(Session("PasswordListID"))
        Else
            PasswordListAccess = PasswordList.QueryPasswordListAccess(Session("PasswordListID"))
        End If

        ' An empty result means the list is missing for this caller.
        If PasswordListAccess.Rows.Count = 0 Then
            ' The error page can report where the failure happened, for example "Page = " followed
            ' by the request's absolute path and ", Method = ApplyPasswordListOptions".
            HttpContext.Current.Session("FunctionCall") = "Page = " & Page.Request.Url.AbsolutePath & ", Method = " & System.Reflection.MethodInfo.GetCurrentMethod.Name
            Session.Remove("PasswordListID")
            ' Passing True ends the response, so nothing after this line runs on this path,
            ' including the Dispose below.
            Response.Redirect("/error/recordnotfound.aspx", True)
        Else
            ' Each row overwrites the same session keys and controls, so if several rows come
            ' back, the last one decides.
            For Each Row As DataRow In PasswordListAccess.Rows

                Session("PasswordList") = Row("PasswordList").ToString
                ' The permission code is a single letter; the page only ever tests it against "A".
                Session("PasswordListPermissions") = Row("Permissions").ToString

                ' An empty ImageFileName, which also covers a DBNull column, falls back to the
                ' default key bullet image.
                If Row("ImageFileName").ToString <> "" Then
                    PasswordListImage.ImageUrl = "~/images/lookupimages/" & Row("ImageFileName").ToString
                Else
                    PasswordListImage.ImageUrl = "~/images/bullet_key.png"
                End If

                ' The column is compared as the string "True". Any other value, including empty,
                ' shows the normal panel and leaves the grant button as Page_Load sets it.
                If Row("PropagatePermissions").ToString = "True" Then
                    NormalPermissiondDiv.Visible = False
                    PropPermissionsDiv.Visible = True

                    GrantPermissionsButton.Enabled = False
                    GrantPermissionsButton.OnClientClick = Nothing
                    GrantPermissionsButton.CssClass = "stLink_Disabled"
                    GrantPermissionsButton.ToolTip = "As this Password List is inheriting permissions from its upper-level folder, you cannot change permissions here."
                Else
                    NormalPermissiondDiv.Visible = True
                    PropPermissionsDiv.Visible = False
                End If
            Next
        End If

        ' The table is disposed here, after the loop has finished reading its rows.
        PasswordListAccess.Dispose()

    End Sub

    ''' <summary>
    ''' Each menu item's Value holds seven fields joined by "¿", built per row in
    ''' RadGrid1_ItemDataBound. They are, in order: ACL ID, security group ID, user ID, IDType,
    ''' group name, expiry and mobile-access flag. Items are told apart by their Text, so the case
    ''' labels here must match the texts used in RadGrid1_ItemDataBound exactly.
    ''' </summary>
    Protected Sub RadMenu1_ItemClick(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadMenuEventArgs)

        Dim RadMenuItemValue As String = e.Item.Value
        ' For example, "17¿¿42¿User Account¿¿¿True" splits into split(0)="17", split(1)="",
        ' split(2)="42", split(3)="User Account" and split(6)="True". A field containing "¿" would
        ' shift every later index.
        Dim split As String() = RadMenuItemValue.Split("¿"c)
        Dim AccessType As String = ""
        Dim DeltaPermissionsReport As New DataTable

        '' only the list's administrators (or a Security Administrator) may use the options other than viewing group membership ...
        If Session("PasswordListPermissions") <> "A" And Session("NavigatedFromAdministration") <> "True" And e.Item.Text.EndsWith("Group Membership") = False Then
            ' Disabled items are also refused here on the server. A caller who is neither a list
            ' admin nor from Administration can run only the two items whose text ends in "Group
            ' Membership".
            Exit Sub
        End If

        ' The three Change Access cases only set AccessType here. The actual change happens after
        ' this Select, in the block that tests the same three texts.
        Select Case e.Item.Text

            Case "Change Access to 'View'"
                AccessType = "V"
            Case "Change Access to 'Modify'"
                AccessType = "M"
            Case "Change Access to 'Admin'"
                AccessType = "A"
            Case "Modify Expiry Time"

                ' The expiry editor popup reads the row's fields from these session keys rather
                ' than from its query string.
                Session("PasswordListACLID") = split(0)
                Session("SecurityGroupID") = split(1)
                Session("ForUserID") = split(2)
                Session("MemberType") = split(3)
                Session("SecurityGroupName") = split(4)
                Session("AccessExpiresAt") = split(5)

                Dim OpenWindow As String = "top.openMyRadWindow('/passwords/shared/edittbapasswordlist.aspx', 520, 440);"
                ' The startup script opens the popup in the top window once this response is
                ' rendered.
                System.Web.UI.ScriptManager.RegisterStartupScript(Page, Me.GetType(), "OpenWindow", OpenWindow, True)

            Case "Enable/Disable Mobile Access"

                ' Toggles the mobile flag on the ACL entry named by split(0). The rebind makes the
                ' grid show the new state.
                PasswordList.ToggleMobileAccess(split(0))
                RadGrid1.Rebind()

            Case "View Local Security Group Membership"

                ' The group ID travels through session, while the name and member type travel in
                ' the URL. The name is URL-encoded for the query string, then the whole URL is
                ' JavaScript-string-encoded because it sits inside a single-quoted script literal.
                Session("SecurityGroupID") = split(1)

                Dim URL As String = "/passwords/shared/viewsecuritygroupmembership.aspx?SecurityGroupName=" & Server.UrlEncode(split(4)) & "&MemberType=" & split(3)
                Dim Script As String = "top.openMyRadWindow('" & HttpUtility.JavaScriptStringEncode(URL) & "', 450, 550);"
                System.Web.UI.ScriptManager.RegisterStartupScript(Page, Me.GetType(), "OpenWindow", Script, True)

                ' Rebinding rebuilds the row menus from fresh data.
                RadGrid1.Rebind()

            Case "View Active Directory Security Group Membership"

                Session("SecurityGroupID") = split(1)

                ' This is the same URL and script as the local-group case; only the menu item text
                ' differs.
                Dim URL As String = "/passwords/shared/viewsecuritygroupmembership.aspx?SecurityGroupName=" & Server.UrlEncode(split(4)) & "&MemberType=" & split(3)
                Dim Script As String = "top.openMyRadWindow('" & HttpUtility.JavaScriptStringEncode(URL) & "', 450, 550);"
                System.Web.UI.ScriptManager.RegisterStartupScript(Page, Me.GetType(), "OpenWindow", Script, True)

                RadGrid1.Rebind()

            Case "Update Access Notes"

                ' Only the ACL ID is handed over; UpdateFor=PasswordList tells the notes page
                ' which kind of ACL it edits.
                Session("PasswordListACLID") = split(0)

                Dim Script As String = "top.openMyRadWindow('/passwords/shared/updateaccessnotes.aspx?UpdateFor=PasswordList', 620, 540);"
                System.Web.UI.ScriptManager.RegisterStartupScript(Page, Me.GetType(), "OpenWindow", Script, True)

            Case "Remove Access"

                ' When delta reports are on, the ACL is snapshotted before the change. This order
                ' is required: snapshot, change, rebind, then report, so
                ' GenerateDeltaPermissionsReport can compare the before and after states.
                If Session("Delta Permissions Report") = True Then
                    DeltaPermissionsReport = PasswordList.QueryPasswordListsACL(Session("PasswordListID"))
                End If

                ' IDType picks which ID is passed. A user account passes split(2), the user ID,
                ' with an empty name, while both group kinds pass split(1), the group ID, with
                ' split(4), the group name. AccessType is still "" here because this case never
                ' sets it.
                Select Case split(3)

                    Case "User Account"
                        PasswordList.RemoveListAccess(split(0), "User Account", split(2), Session("PasswordListID"), Session("PasswordList"), "", AccessType)
                        ' Every removal branch follows the ACL change with RecommendPasswordReset
                        ' for the same list.
                        Email.RecommendPasswordReset(Session("PasswordListID"), "", Session("PasswordList"), "", "")

                    Case "Active Directory Security Group"
                        PasswordList.RemoveListAccess(split(0), "Active Directory Security Group", split(1), Session("PasswordListID"), Session("PasswordList"), split(4), AccessType)
                        Email.RecommendPasswordReset(Session("PasswordListID"), "", Session("PasswordList"), "", "")

                    Case "Local Security Group"
                        PasswordList.RemoveListAccess(split(0), "Local Security Group", split(1), Session("PasswordListID"), Session("PasswordList"), split(4), AccessType)
                        Email.RecommendPasswordReset(Session("PasswordListID"), "", Session("PasswordList"), "", "")

                End Select

                RadGrid1.Rebind()

                If Session("Delta Permissions Report") = True Then
                    ' This runs after the rebind, comparing the snapshot taken before the removal
                    ' with the list's current ACL.
                    PasswordList.GenerateDeltaPermissionsReport(Session("PasswordListID"), "", Session("PasswordList"), "", DeltaPermissionsReport, False)
                End If

        End Select

        ' The three Change Access items reach here with AccessType already set to "V", "M" or "A".
        ' For example, "Change Access to 'Admin'" on a local group row calls ModifyListAccess with
        ' split(1), split(4), "A" and split(6), the mobile-access flag carried over unchanged.
        If e.Item.Text = "Change Access to 'View'" Or e.Item.Text = "Change Access to 'Modify'" Or e.Item.Text = "Change Access to 'Admin'" Then

            ' This uses the same snapshot, change, rebind and report order as Remove Access.
            If Session("Delta Permissions Report") = True Then
                DeltaPermissionsReport = PasswordList.QueryPasswordListsACL(Session("PasswordListID"))
            End If

            Select Case split(3)

                Case "User Account"
                    PasswordList.ModifyListAccess(split(0), "User Account", split(2), Session("PasswordListID"), Session("PasswordList"), "", AccessType, split(6))

                Case "Active Directory Security Group"
                    PasswordList.ModifyListAccess(split(0), "Active Directory Security Group", split(1), Session("PasswordListID"), Session("PasswordList"), split(4), AccessType, split(6))

                Case "Local Security Group"
                    PasswordList.ModifyListAccess(split(0), "Local Security Group", split(1), Session("PasswordListID"), Session("PasswordList"), split(4), AccessType, split(6))

            End Select

            RadGrid1.Rebind()

            If Session("Delta Permissions Report") = True Then
                PasswordList.GenerateDeltaPermissionsReport(Session("PasswordListID"), "", Session("PasswordList"), "", DeltaPermissionsReport, False)
            End If

        End If

        ' The snapshot table is released here, whichever item was clicked.
        DeltaPermissionsReport = Nothing

    End Sub

    ''' <summary>
    ''' Runs once per bound grid item; only data rows are handled. It reads the row's data keys,
    ''' derives IDType and writes the packed field string onto every menu item. It then applies
    ''' disabling rules in sequence. No rule re-enables an item, so an item disabled by any rule
    ''' stays disabled, and a later rule's tooltip overwrites an earlier one.
    ''' </summary>
    Protected Sub RadGrid1_ItemDataBound(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles RadGrid1.ItemDataBound

        If TypeOf e.Item Is GridDataItem Then

            Dim RadMenu1 As Telerik.Web.UI.RadMenu = e.Item.FindControl("RadMenu1")
            ' Each name read here must be listed among the grid's data keys. A DBNull value
            ' becomes "" through ToString, so an empty string means the column was null.
            Dim PasswordListACLID As String = CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("PasswordListACLID").ToString
            Dim Permissions As String = CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("Permissions").ToString
            Dim SecurityGroupID As String = CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("SecurityGroupID").ToString
            Dim ADSecurityGroup As String = CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("ADSecurityGroup").ToString
            Dim UserID As String = CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("UserID").ToString
            Dim UserSecurityGroup As String = CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("UserSecurityGroup").ToString
            Dim AccessExpiresAt As String = CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("AccessExpiresAt").ToString
            Dim MobileAccess As String = CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("MobileAccess").ToString
            Dim PropagatePermissions As String = CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("PropagatePermissions").ToString
            Dim IDType As String = ""
            Dim SiteID As String = CType(e.Item, GridDataItem).OwnerTableView.DataKeyValues(e.Item.ItemIndex)("SiteID").ToString

            ' Figure out if account is "User Account" Type
            If UserID <> "" Then
                ' A non-empty UserID marks an individual's row. Otherwise ADSecurityGroup = "True"
                ' separates AD groups from local groups. These three strings are the exact case
                ' labels RadMenu1_ItemClick matches on split(3).
                IDType = "User Account"
            Else
                ' Figure out if account is "Active Directory Security Group" or "Local Security Group" Type
                If ADSecurityGroup = "True" Then
                    IDType = "Active Directory Security Group"
                Else
                    IDType = "Local Security Group"
                End If
            End If

            ' Determine current permissions for user/group in this list ...
            Select Case Permissions
                ' The item matching the current level is disabled, so a change to the same level
                ' cannot be chosen. For example, "M" disables only the Modify item and leaves View
                ' and Admin available.
                Case "V"
                    CType(RadMenu1.FindItemByText("Change Access to 'View'"), Telerik.Web.UI.RadMenuItem).Enabled = False
                Case "M"
                    CType(RadMenu1.FindItemByText("Change Access to 'Modify'"), Telerik.Web.UI.RadMenuItem).Enabled = False
                Case "A"
                    CType(RadMenu1.FindItemByText("Change Access to 'Admin'"), Telerik.Web.UI.RadMenuItem).Enabled = False
            End Select

            ' Only group rows get a membership item made visible: the AD one when ADSecurityGroup
            ' is "True", otherwise the local one.
            If SecurityGroupID <> "" Then

                If ADSecurityGroup = "True" Then
                    CType(RadMenu1.FindItemByText("View Active Directory Security Group Membership"), Telerik.Web.UI.RadMenuItem).Visible = True
                Else
                    CType(RadMenu1.FindItemByText("View Local Security Group Membership"), Telerik.Web.UI.RadMenuItem).Visible = True
                End If
            End If

            ' The field order here fixes the split indices used in RadMenu1_ItemClick. For
            ' example, ACL 17 for user 42 with no group, no expiry and mobile "True" gives
            ' "17¿¿42¿User Account¿¿¿True".
            Dim RadMenuItemValue As String = PasswordListACLID & "¿" & SecurityGroupID & "¿" & UserID & "¿" & IDType & "¿" & UserSecurityGroup & "¿" & AccessExpiresAt & "¿" & MobileAccess

            ' Every item carries the same string, so whichever item is clicked, the handler knows
            ' which row it belongs to.
            CType(RadMenu1.FindItemByText("Change Access to 'View'"), Telerik.Web.UI.RadMenuItem).Value = RadMenuItemValue
            CType(RadMenu1.FindItemByText("Change Access to 'Modify'"), Telerik.Web.UI.RadMenuItem).Value = RadMenuItemValue
            CType(RadMenu1.FindItemByText("Change Access to 'Admin'"), Telerik.Web.UI.RadMenuItem).Value = RadMenuItemValue
            CType(RadMenu1.FindItemByText("Enable/Disable Mobile Access"), Telerik.Web.UI.RadMenuItem).Value = RadMenuItemValue
            CType(RadMenu1.FindItemByText("Modify Expiry Time"), Telerik.Web.UI.RadMenuItem).Value = RadMenuItemValue
            CType(RadMenu1.FindItemByText("View Local Security Group Membership"), Telerik.Web.UI.RadMenuItem).Value = RadMenuItemValue
            CType(RadMenu1.FindItemByText("View Active Directory Security Group Membership"), Telerik.Web.UI.RadMenuItem).Value = RadMenuItemValue
            CType(RadMenu1.FindItemByText("Update Access Notes"), Telerik.Web.UI.RadMenuItem).Value = RadMenuItemValue
            CType(RadMenu1.FindItemByText("Remove Access"), Telerik.Web.UI.RadMenuItem).Value = RadMenuItemValue

            If TypeOf e.Item Is GridDataItem Then

                ' get access expires images, and set tooltips ...
                Dim dataItem As GridDataItem = CType(e.Item, GridDataItem)
                ' The expiry icon sits inside the AccessExpiresAt column's cell.
                Dim Img As System.Web.UI.WebControls.Image = CType(dataItem("AccessExpiresAt").FindControl("ExpiresAtImage"), System.Web.UI.WebControls.Image)

                ' Rows without an expiry leave the icon's tooltip untouched.
                If dataItem.GetDataKeyValue("AccessExpiresAt").ToString <> "" Then

                    ' The user's own culture is preferred, falling back to the session
                    ' CultureInfo. The format string is assembled from that culture's short date
                    ' and short time patterns; en-US, for example, yields "{0:M/d/yyyy h:mm tt}".
                    ' Passing False means the machine's user overrides for that culture are
                    ' ignored.
                    If Session("UserCultureInfo").ToString <> "" Then
                        Dim DateTimeFormat As System.Globalization.DateTimeFormatInfo = New System.Globalization.CultureInfo(Session("UserCultureInfo").ToString, False).DateTimeFormat
                        Img.ToolTip = "Access will expire at " & String.Format("{0:" & DateTimeFormat.ShortDatePattern & " " & DateTimeFormat.ShortTimePattern & "}", CDate(dataItem.GetDataKeyValue("AccessExpiresAt")))
                    Else
                        Dim DateTimeFormat As System.Globalization.DateTimeFormatInfo = New System.Globalization.CultureInfo(Session("CultureInfo").ToString, False).DateTimeFormat
                        Img.ToolTip = "Access will expire at " & String.Format("{0:" & DateTimeFormat.ShortDatePattern & " " & DateTimeFormat.ShortTimePattern & "}", CDate(dataItem.GetDataKeyValue("AccessExpiresAt")))
                    End If

                End If

            End If

            '' if Mobile Access has been disabled, disable options ...
            If Session("MobileAccessEnabled") = "False" Then
                ' A global mobile-access switch turned off disables the toggle on every row,
                ' whatever the caller's rights.
                CType(RadMenu1.FindItemByText("Enable/Disable Mobile Access"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Enable/Disable Mobile Access"), Telerik.Web.UI.RadMenuItem).ToolTip = "Mobile Access has been disabled by your Security Administrator(s)"
            End If

            '' disable options if user does not have the required permissions to access this feature
            If Session("PasswordListPermissions") <> "A" And Session("NavigatedFromAdministration") <> "True" Then
                ' This mirrors the Page_Load and RadMenu1_ItemClick rule. Every change item is
                ' disabled, while the membership view items remain usable.
                CType(RadMenu1.FindItemByText("Change Access to 'View'"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Change Access to 'View'"), Telerik.Web.UI.RadMenuItem).ToolTip = "You do not have the required permissions to access this feature"
                CType(RadMenu1.FindItemByText("Change Access to 'Modify'"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Change Access to 'Modify'"), Telerik.Web.UI.RadMenuItem).ToolTip = "You do not have the required permissions to access this feature"
                CType(RadMenu1.FindItemByText("Change Access to 'Admin'"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Change Access to 'Admin'"), Telerik.Web.UI.RadMenuItem).ToolTip = "You do not have the required permissions to access this feature"
                CType(RadMenu1.FindItemByText("Enable/Disable Mobile Access"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Enable/Disable Mobile Access"), Telerik.Web.UI.RadMenuItem).ToolTip = "You do not have the required permissions to access this feature"
                CType(RadMenu1.FindItemByText("Modify Expiry Time"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Modify Expiry Time"), Telerik.Web.UI.RadMenuItem).ToolTip = "You do not have the required permissions to access this feature"
                CType(RadMenu1.FindItemByText("Update Access Notes"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Update Access Notes"), Telerik.Web.UI.RadMenuItem).ToolTip = "You do not have the required permissions to access this feature"
                CType(RadMenu1.FindItemByText("Remove Access"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Remove Access"), Telerik.Web.UI.RadMenuItem).ToolTip = "You do not have the required permissions to access this feature"
            End If

            ' With PreventSecAdminPLPermissions set, an administrator working from Administration
            ' cannot change a row that grants themselves access, unless that row already carries
            ' "A".
            If Session("NavigatedFromAdministration") = "True" Then

                If Session("PreventSecAdminPLPermissions") = "True" Then

                    '' if logged in as a Security Administrator, disable options for yourself if you want ...

                    If UserID <> "" Then

                        '' handle an individual's permissions ...
                        If UserID = Session("UserID") And Permissions <> "A" Then

                            ' This is the individual case: the row's UserID equals the signed-in
                            ' user's ID and the level is below "A". A row for the same user with
                            ' "A" stays editable.
                            CType(RadMenu1.FindItemByText("Change Access to 'View'"), Telerik.Web.UI.RadMenuItem).Enabled = False
                            CType(RadMenu1.FindItemByText("Change Access to 'View'"), Telerik.Web.UI.RadMenuItem).ToolTip = "Disabled as you are not allowed manage permissions for yourself via the Administration Area"
                            CType(RadMenu1.FindItemByText("Change Access to 'Modify'"), Telerik.Web.UI.RadMenuItem).Enabled = False
                            CType(RadMenu1.FindItemByText("Change Access to 'Modify'"), Telerik.Web.UI.RadMenuItem).ToolTip = "Disabled as you are not allowed manage permissions for yourself via the Administration Area"
                            CType(RadMenu1.FindItemByText("Change Access to 'Admin'"), Telerik.Web.UI.RadMenuItem).Enabled = False
                            CType(RadMenu1.FindItemByText("Change Access to 'Admin'"), Telerik.Web.UI.RadMenuItem).ToolTip = "Disabled as you are not allowed manage permissions for yourself via the Administration Area"
                            CType(RadMenu1.FindItemByText("Enable/Disable Mobile Access"), Telerik.Web.UI.RadMenuItem).Enabled = False
                            CType(RadMenu1.FindItemByText("Enable/Disable Mobile Access"), Telerik.Web.UI.RadMenuItem).ToolTip = "Disabled as you are not allowed manage permissions for yourself via the Administration Area"
                            CType(RadMenu1.FindItemByText("Modify Expiry Time"), Telerik.Web.UI.RadMenuItem).Enabled = False
                            CType(RadMenu1.FindItemByText("Modify Expiry Time"), Telerik.Web.UI.RadMenuItem).ToolTip = "Disabled as you are not allowed manage permissions for yourself via the Administration Area"
                            CType(RadMenu1.FindItemByText("Update Access Notes"), Telerik.Web.UI.RadMenuItem).Enabled = False
                            CType(RadMenu1.FindItemByText("Update Access Notes"), Telerik.Web.UI.RadMenuItem).ToolTip = "Disabled as you are not allowed manage permissions for yourself via the Administration Area"
                            CType(RadMenu1.FindItemByText("Remove Access"), Telerik.Web.UI.RadMenuItem).Enabled = False
                            CType(RadMenu1.FindItemByText("Remove Access"), Telerik.Web.UI.RadMenuItem).ToolTip = "Disabled as you are not allowed manage permissions for yourself via the Administration Area"

                        End If
                    Else
                        '' handle a Security Group's permissions ...
                        Dim UserExistsInSecurityGroup As Boolean = SecurityGroup.QueryIfUserExistsInSecurityGroupsMembership(SecurityGroupID, Session("UserID"))

                        ' This is the group case: membership is queried once for every group row
                        ' while the flag is on. A member's row is locked unless the group already
                        ' holds "A".
                        If UserExistsInSecurityGroup = True And Permissions <> "A" Then

                            CType(RadMenu1.FindItemByText("Change Access to 'View'"), Telerik.Web.UI.RadMenuItem).Enabled = False
                            CType(RadMenu1.FindItemByText("Change Access to 'View'"), Telerik.Web.UI.RadMenuItem).ToolTip = "Disabled as you are not allowed manage permissions for yourself via the Administration Area - you're a member of this Security Group"
                            CType(RadMenu1.FindItemByText("Change Access to 'Modify'"), Telerik.Web.UI.RadMenuItem).Enabled = False
                            CType(RadMenu1.FindItemByText("Change Access to 'Modify'"), Telerik.Web.UI.RadMenuItem).ToolTip = "Disabled as you are not allowed manage permissions for yourself via the Administration Area - you're a member of this Security Group"
                            CType(RadMenu1.FindItemByText("Change Access to 'Admin'"), Telerik.Web.UI.RadMenuItem).Enabled = False
                            CType(RadMenu1.FindItemByText("Change Access to 'Admin'"), Telerik.Web.UI.RadMenuItem).ToolTip = "Disabled as you are not allowed manage permissions for yourself via the Administration Area - you're a member of this Security Group"
                            CType(RadMenu1.FindItemByText("Enable/Disable Mobile Access"), Telerik.Web.UI.RadMenuItem).Enabled = False
                            CType(RadMenu1.FindItemByText("Enable/Disable Mobile Access"), Telerik.Web.UI.RadMenuItem).ToolTip = "Disabled as you are not allowed manage permissions for yourself via the Administration Area - you're a member of this Security Group"
                            CType(RadMenu1.FindItemByText("Modify Expiry Time"), Telerik.Web.UI.RadMenuItem).Enabled = False
                            CType(RadMenu1.FindItemByText("Modify Expiry Time"), Telerik.Web.UI.RadMenuItem).ToolTip = "Disabled as you are not allowed manage permissions for yourself via the Administration Area - you're a member of this Security Group"
                            CType(RadMenu1.FindItemByText("Update Access Notes"), Telerik.Web.UI.RadMenuItem).Enabled = False
                            CType(RadMenu1.FindItemByText("Update Access Notes"), Telerik.Web.UI.RadMenuItem).ToolTip = "Disabled as you are not allowed manage permissions for yourself via the Administration Area - you're a member of this Security Group"
                            CType(RadMenu1.FindItemByText("Remove Access"), Telerik.Web.UI.RadMenuItem).Enabled = False
                            CType(RadMenu1.FindItemByText("Remove Access"), Telerik.Web.UI.RadMenuItem).ToolTip = "Disabled as you are not allowed manage permissions for yourself via the Administration Area - you're a member of this Security Group"

                        End If

                    End If

                End If
            End If

            ' This is the per-row counterpart of the inherited-permissions panel in
            ' ApplyPasswordListOptions. Every change item is disabled; only the membership views
            ' are left alone.
            If PropagatePermissions = "True" Then
                CType(RadMenu1.FindItemByText("Change Access to 'View'"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Change Access to 'View'"), Telerik.Web.UI.RadMenuItem).ToolTip = "As this Password List is inheriting permissions from its upper-level folder, you cannot change permissions here"
                CType(RadMenu1.FindItemByText("Change Access to 'Modify'"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Change Access to 'Modify'"), Telerik.Web.UI.RadMenuItem).ToolTip = "As this Password List is inheriting permissions from its upper-level folder, you cannot change permissions here"
                CType(RadMenu1.FindItemByText("Change Access to 'Admin'"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Change Access to 'Admin'"), Telerik.Web.UI.RadMenuItem).ToolTip = "As this Password List is inheriting permissions from its upper-level folder, you cannot change permissions here"
                CType(RadMenu1.FindItemByText("Enable/Disable Mobile Access"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Enable/Disable Mobile Access"), Telerik.Web.UI.RadMenuItem).ToolTip = "As this Password List is inheriting permissions from its upper-level folder, you cannot change permissions here"
                CType(RadMenu1.FindItemByText("Modify Expiry Time"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Modify Expiry Time"), Telerik.Web.UI.RadMenuItem).ToolTip = "As this Password List is inheriting permissions from its upper-level folder, you cannot change permissions here"
                CType(RadMenu1.FindItemByText("Update Access Notes"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Update Access Notes"), Telerik.Web.UI.RadMenuItem).ToolTip = "As this Password List is inheriting permissions from its upper-level folder, you cannot change permissions here"
                CType(RadMenu1.FindItemByText("Remove Access"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Remove Access"), Telerik.Web.UI.RadMenuItem).ToolTip = "As this Password List is inheriting permissions from its upper-level folder, you cannot change permissions here"
            End If

            ' if impersonating another users account, don't allow any changes, just read-only ...

            If Session("ImpersonatingUser") = "True" Then

                ' Impersonation makes the grid read-only. Because this rule runs late, its tooltip
                ' replaces those of earlier rules.
                CType(RadMenu1.FindItemByText("Change Access to 'View'"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Change Access to 'View'"), Telerik.Web.UI.RadMenuItem).ToolTip = "You cannot use this feature when impersonating another user's account"
                CType(RadMenu1.FindItemByText("Change Access to 'Modify'"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Change Access to 'Modify'"), Telerik.Web.UI.RadMenuItem).ToolTip = "You cannot use this feature when impersonating another user's account"
                CType(RadMenu1.FindItemByText("Change Access to 'Admin'"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Change Access to 'Admin'"), Telerik.Web.UI.RadMenuItem).ToolTip = "You cannot use this feature when impersonating another user's account"
                CType(RadMenu1.FindItemByText("Enable/Disable Mobile Access"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Enable/Disable Mobile Access"), Telerik.Web.UI.RadMenuItem).ToolTip = "You cannot use this feature when impersonating another user's account"
                CType(RadMenu1.FindItemByText("Modify Expiry Time"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Modify Expiry Time"), Telerik.Web.UI.RadMenuItem).ToolTip = "You cannot use this feature when impersonating another user's account"
                CType(RadMenu1.FindItemByText("Update Access Notes"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Update Access Notes"), Telerik.Web.UI.RadMenuItem).ToolTip = "You cannot use this feature when impersonating another user's account"
                CType(RadMenu1.FindItemByText("Remove Access"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Remove Access"), Telerik.Web.UI.RadMenuItem).ToolTip = "You cannot use this feature when impersonating another user's account"

            End If

            ' Any SiteID other than "0", including an empty value from a null column, limits the
            ' row to View, so only Modify and Admin are disabled. View is still offered unless an
            ' earlier rule disabled it.
            If SiteID <> "0" Then
                CType(RadMenu1.FindItemByText("Change Access to 'Modify'"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Change Access to 'Modify'"), Telerik.Web.UI.RadMenuItem).ToolTip = "Users And Security Groups for non 'Internal' Site Locations can only have View access."
                CType(RadMenu1.FindItemByText("Change Access to 'Admin'"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Change Access to 'Admin'"), Telerik.Web.UI.RadMenuItem).ToolTip = "Users And Security Groups for non 'Internal' Site Locations can only have View access."
            End If

            ' Passive-node mode disables all change items without touching tooltips, so whatever
            ' reason an earlier rule gave stays visible.
            If Session("PassiveNode") = True Then

                CType(RadMenu1.FindItemByText("Change Access to 'View'"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Change Access to 'Modify'"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Change Access to 'Admin'"), Telerik.Web.UI.RadMenuItem).Enabled = False

                CType(RadMenu1.FindItemByText("Enable/Disable Mobile Access"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Modify Expiry Time"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Update Access Notes"), Telerik.Web.UI.RadMenuItem).Enabled = False
                CType(RadMenu1.FindItemByText("Remove Access"), Telerik.Web.UI.RadMenuItem).Enabled = False

            End If

        End If

    End Sub

    ''' <summary>
    ''' "0" turns paging off and saves "0". "Save" keeps the current layout and saves the current
    ''' page size; for example, a PageSize of 25 is saved as "25". Any other value is taken as a new
    ''' page size. The grid then returns to its first page and rebinds, and a confirmation popup is
    ''' shown.
    ''' </summary>
    Protected Sub GridActionsComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles GridActionsComboBox.SelectedIndexChanged

        Dim SelectedValue As String

        SelectedValue = GridActionsComboBox.SelectedValue

        If SelectedValue = "0" Then
            RadGrid1.AllowPaging = False
        ElseIf SelectedValue = "Save" Then
            SelectedValue = RadGrid1.PageSize
        Else
            RadGrid1.AllowPaging = True
            ' The string is converted implicitly to an integer, so a non-numeric value raises a
            ' conversion error here.
            RadGrid1.PageSize = SelectedValue
        End If

        GridSetting.SaveGridSettings("PasswordListPermissions", Session("ScreenResolution"), RadGrid1, SelectedValue)

        ' Resetting to the first page keeps the index in range after the page size shrinks or
        ' paging is turned off.
        RadGrid1.CurrentPageIndex = 0
        RadGrid1.Rebind()

        ' Putting the combo back on its prompt value means choosing the same action again is a
        ' change, so SelectedIndexChanged fires again.
        GridActionsComboBox.SelectedValue = "Grid Layout Actions..."

        Dim JavaScript As String = "displayPopupMessage('Grid Settings Successfully Saved.');"
        System.Web.UI.ScriptManager.RegisterStartupScript(Page, Me.GetType(), "runJavaScript", JavaScript, True)

    End Sub

    Protected Sub RadGrid1_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles RadGrid1.NeedDataSource
        ' Called whenever the grid needs data, including after each Rebind on this page. The ACL
        ' is always re-queried for Session("PasswordListID"), so changes made in
        ' RadMenu1_ItemClick show on the next rebind.
        RadGrid1.DataSource = PasswordList.QueryPasswordListsACL(Session("PasswordListID"))
    End Sub

    Private Sub RadGrid1_Init(sender As Object, e As System.EventArgs) Handles RadGrid1.Init

        ' i starts at 0. It advances only when an item is kept, because removing item i shifts the
        ' next item into the same index. For example, NoFilter, Between, Contains keeps NoFilter
        ' (i becomes 1), removes Between, then keeps Contains, now at index 1.
        Dim i As Integer
        Dim FilterMenu As GridFilterMenu

        FilterMenu = RadGrid1.FilterMenu

        While i < FilterMenu.Items.Count

            If FilterMenu.Items(i).Text = "NoFilter" Or _
               FilterMenu.Items(i).Text = "Contains" Or _
               FilterMenu.Items(i).Text = "DoesNotContain" Or _
               FilterMenu.Items(i).Text = "StartsWith" Or _
               FilterMenu.Items(i).Text = "EndsWith" Or _
               FilterMenu.Items(i).Text = "EqualTo" Or _
               FilterMenu.Items(i).Text = "NotEqualTo" Or _
               FilterMenu.Items(i).Text = "GreaterThan" Or _
               FilterMenu.Items(i).Text = "LessThan" Or _
               FilterMenu.Items(i).Text = "GreaterThanOrEqualTo" Or _
               FilterMenu.Items(i).Text = "LessThanOrEqualTo" Then

                i = i + 1

            Else
                FilterMenu.Items.RemoveAt(i)
            End If

        End While

    End Sub

    Protected Sub GrantPermissionsButton_Click(sender As Object, e As EventArgs) Handles GrantPermissionsButton.Click
        ' The add page is told it was reached from the password lists flow.
        Response.Redirect("addpermissions.aspx?NavFrom=PasswordLists")
    End Sub

    Protected Sub BackButton_Click(sender As Object, e As EventArgs) Handles BackButton.Click

        ' When the page was reached from Passwords Home, the folder ID is put back as the current
        ' list ID and the selected password is cleared before returning to viewpasswords.aspx.
        If Request.QueryString("NavFrom") = "PasswordsHome" Then
            Session("PasswordListID") = Session("PasswordFolderID")
            Session.Remove("PasswordID")
        End If

        Response.Redirect("viewpasswords.aspx")

    End Sub

    ''' <summary>
    ''' Any client AJAX request, whatever its argument, resets the grid's sorting and grouping and
    ''' reloads its data.
    ''' </summary>
    Protected Sub RadAjaxManager1_AjaxRequest(sender As Object, e As AjaxRequestEventArgs) Handles RadAjaxManager1.AjaxRequest

        '' clear the sorting
        RadGrid1.MasterTableView.SortExpressions.Clear()

        '' clear the grouping
        RadGrid1.MasterTableView.GroupByExpressions.Clear()

        ''rebind the grid
        RadGrid1.Rebind()

    End Sub

    Protected Sub RadGrid1_PreRender(sender As Object, e As EventArgs) Handles RadGrid1.PreRender

        ' This runs after binding, when the nested view items exist. A row whose Label1 text is
        ' empty has the contents of its ExpandColumn cell removed.
        Dim items() As GridItem = RadGrid1.MasterTableView.GetItems(GridItemType.NestedView)

        For Each nestedViewItem As GridNestedViewItem In items
            Dim alabel As Label = CType((nestedViewItem.FindControl("Label1")), Label)

            If alabel.Text = "" Then

                ' hide the expand/collapse button when there is nothing to expand
                Dim dataItem As GridDataItem = nestedViewItem.ParentItem
                Dim cell As TableCell = dataItem("ExpandColumn")
                cell.Controls.Clear()

            End If
        Next
    End Sub

    Protected Sub ReturnPasswordListsButton_Click(sender As Object, e As EventArgs) Handles ReturnPasswordListsButton.Click
        ' This goes to the Administration passwords page and is only reachable through the link
        ' Page_Load shows for Administration visits.
        Response.Redirect("/admin/passwords")
    End Sub

End Class
