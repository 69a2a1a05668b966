Imports Xunit

''' <summary>One test a job of the page.</summary>
Public Class JobTests

    <Fact>
    Public Sub ViewShowsTheListAndAnEntryPerRow()
        ' Each test seeds its own number, so its list N, users adminN, userN and extN, and groups
        ' N*10+1 and N*10+2 stay apart from other tests' rows in the shared database.
        Seed(1)
        ' SignIn defaults to admin1, the seeded 'A' entry, and Html keeps the last page that
        ' answered 200.
        Dim page As New Browser(SignIn(1))
        Assert.Contains("images/lookupimages/list.png"" /> List 1</h2>", page.Html)
        ' Seed(1) leaves the list not inheriting, so the normal permissions block shows and the
        ' inherited one does not.
        Assert.Contains("id=""NormalPermissiondDiv""", page.Html)
        Assert.DoesNotContain("id=""PropPermissionsDiv""", page.Html)
        Assert.Contains("id=""AD_UI1""", page.Html)
        ' Each cell pair is a display name followed by its access letter as seeded; External 1 is
        ' not checked here.
        For Each entry As String In {"Admin 1</td><td>A", "User 1</td><td>V", "Local 1</td><td>V", "AD 1</td><td>M"}
            Assert.Contains("<td>" & entry & "</td>", page.Html)
        Next

        ' from the password-list tree's context menu (the list id "1" XOR-encoded with the key 9119), under forms authentication
        Dim fromTree As New Browser(SignIn(1).Replace("PasswordListID=1", "PasswordListID=999") & "&FormsBasedAuthentication=True", "?ContextMenu=True&SortSeed=" & Hex(AscW("1"c) Xor AscW("9"c)).PadLeft(2, "0"c))
        ' The session names list 999, yet list 1 shows, so the tree's SortSeed picks the list:
        ' Hex(&H31 Xor &H39) is "8", padded to "08".
        Assert.Contains("List 1</h2>", fromTree.Html)
        ' With FormsBasedAuthentication=True the AD_UI1 element is not rendered.
        Assert.DoesNotContain("id=""AD_UI1""", fromTree.Html)
    End Sub

    <Fact>
    Public Sub ChangeAccessToViewModifyOrAdmin()
        Seed(2)
        Dim page As New Browser(SignIn(2))
        ' User 2 starts at V, so Modify is a real change first, and the loop ends back on the
        ' seeded View.
        For Each level As String In {"Modify", "Admin", "View"}
            page.Click("User 2", "Change Access to '" & level & "'")
            ' Only the first letter is stored: Modify gives M, Admin gives A, View gives V.
            Assert.Equal(level.Substring(0, 1), Sql("SELECT Permissions FROM PasswordListACL WHERE UserID = 'user' || @N", 2).Rows(0)(0))
            Assert.Contains("<td>User 2</td><td>" & level.Substring(0, 1) & "</td>", page.Html)
        Next
    End Sub

    <Fact>
    Public Sub EnableOrDisableMobileAccess()
        Seed(3)
        Dim page As New Browser(SignIn(3))
        page.Click("User 3", "Enable/Disable Mobile Access")
        Assert.Equal(False, Sql("SELECT MobileAccess FROM PasswordListACL WHERE UserID = 'user' || @N", 3).Rows(0)(0))
        ' The third cell holds the mobile setting, after the V access letter.
        Assert.Contains("<td>User 3</td><td>V</td><td>False</td>", page.Html)
    End Sub

    <Fact>
    Public Sub RemoveAccessAndRecommendAPasswordReset()
        Seed(4)
        Dim page As New Browser(SignIn(4))
        page.Click("Local 4", "Remove Access")
        ' Local 4 is group 41 (4 * 10 + 1), and no ACL row may remain for it.
        Assert.Equal(0, Sql("SELECT * FROM PasswordListACL WHERE SecurityGroupID = @N * 10 + 1", 4).Rows.Count)
        Assert.DoesNotContain("<td>Local 4</td>", page.Html)
        ' The check passes when any mail in the mail folder's new directory to Admin 4 names the
        ' list and advises a reset.
        Assert.Contains(MailsTo("admin4@test"), Function(mail) mail.Contains("List 4") AndAlso mail.Contains("reset the passwords"))
    End Sub

    <Fact>
    Public Sub EntryDialogsAreOpened()
        Seed(5)
        Dim page As New Browser(SignIn(5))
        page.Click("User 5", "Modify Expiry Time")
        Assert.Contains("top.openMyRadWindow('/passwords/shared/edittbapasswordlist.aspx', 520, 440);", page.Html)
        page.Click("User 5", "Update Access Notes")
        Assert.Contains("top.openMyRadWindow('/passwords/shared/updateaccessnotes.aspx?UpdateFor=PasswordList', 620, 540);", page.Html)
        page.Click("Local 5", "View Local Security Group Membership")
        Assert.Contains("viewsecuritygroupmembership.aspx?SecurityGroupName=Local+5&MemberType=Local Security Group', 450, 550);", page.Html.Replace("\u0026", "&"))
        page.Click("AD 5", "View Active Directory Security Group Membership")
        Assert.Contains("viewsecuritygroupmembership.aspx?SecurityGroupName=AD+5&MemberType=Active Directory Security Group', 450, 550);", page.Html.Replace("\u0026", "&"))
    End Sub

    <Fact>
    Public Sub GridLayoutIsChosenSavedAndRestored()
        Seed(6)
        ' The recursive CTE yields i = 1 to 7, adding seven V rows for group 61, so list 6 has 5 +
        ' 7 = 12 rows.
        Sql("WITH RECURSIVE c(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM c WHERE i < 7) INSERT INTO PasswordListACL (PasswordListID, SecurityGroupID, Permissions) SELECT @N, @N * 10 + 1, 'V' FROM c", 6)
        Dim page As New Browser(SignIn(6))
        ' The first visit shows 10 of the 12 rows.
        Assert.Equal(10, page.RowCount)
        ' Choosing 0 shows all 12 rows and saves the grid setting.
        page.PostBack("GridActionsComboBox", "", "GridActionsComboBox", "0")
        Assert.Equal(12, page.RowCount)
        Assert.Contains("displayPopupMessage('Grid Settings Successfully Saved.');", page.Html)

        ' A new Browser has an empty cookie jar, so the 12 rows here come from the stored setting.
        Dim nextVisit As New Browser(SignIn(6))
        Assert.Equal(12, nextVisit.RowCount)
        nextVisit.PostBack("GridActionsComboBox", "", "GridActionsComboBox", "Save")
        ' The setting is keyed by user and by the 1920x1080 resolution that SignIn sends.
        Assert.Equal("10", Sql("SELECT Value FROM GridSettings WHERE UserID = 'admin' || @N AND ScreenResolution = '1920x1080'", 6).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub AjaxRequestClearsTheSorting()
        Seed(7)
        Dim page As New Browser(SignIn(7))
        page.PostBack("RadGrid1", "Sort:UserSecurityGroup")
        Assert.Contains("User / Security Group</a> ASC", page.Html)
        ' The Rebind request through the ajax manager drops the sort that the grid's header set.
        page.PostBack("RadAjaxManager1", "Rebind")
        Assert.DoesNotContain("User / Security Group</a> ASC", page.Html)
    End Sub

    <Fact>
    Public Sub NavigateAway()
        Seed(8)
        Dim page As New Browser(SignIn(8) & "&NavigatedFromAdministration=True&PasswordFolderID=999", "?NavFrom=PasswordsHome")
        page.PostBack("GrantPermissionsButton", "")
        ' Redirects are not followed, so Location is the target while Html still holds the page,
        ' and later PostBacks reuse its hidden fields.
        Assert.EndsWith("addpermissions.aspx?NavFrom=PasswordLists", page.Location)
        page.PostBack("ReturnPasswordListsButton", "")
        Assert.EndsWith("/admin/passwords", page.Location)
        page.PostBack("BackButton", "")
        ' Back follows the NavFrom=PasswordsHome value of the page's query.
        Assert.EndsWith("viewpasswords.aspx", page.Location)

        ' the folder became the current list
        page.Open()
        ' With no query, the page falls back to folder 999, which is no seeded list.
        Assert.EndsWith("/error/recordnotfound.aspx", page.Location)
    End Sub

End Class
