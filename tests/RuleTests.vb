Imports Xunit

''' <summary>The rules the page's jobs rest on.</summary>
Public Class RuleTests

    ''' <summary>
    ''' A disabled menu item is a span whose title ({0}) gives the reason and whose text ({1}) is
    ''' the item, with no postback link, so Click fails on it.
    ''' </summary>
    Private Const Disabled As String = "<span class=""disabled"" title=""{0}"">{1}</span>"

    <Fact>
    Public Sub NoSignedInUserGoesToSignIn()
        Dim page As New Browser("")
        ' Location may be relative, so it is resolved against Url, and the ignoreCase check
        ' accepts %2f or %2F in ReturnUrl.
        Assert.Equal("/signin.axd?ReturnUrl=%2fviewpasswordlistpermissions.aspx", New Uri(New Uri(Url), page.Location).PathAndQuery, ignoreCase:=True)
    End Sub

    <Fact>
    Public Sub AccessIsTheHighestOfTheUsersOwnAndGroupEntries()
        Seed(20)
        ' No user or ACL row exists for nobody20.
        Dim nobody As New Browser(SignIn(20, "nobody"))
        Assert.EndsWith("/error/recordnotfound.aspx", nobody.Location)
        ' Body is the redirect response's body, checked so the list's entries do not show there.
        Assert.DoesNotContain("Admin 20", nobody.Body)

        ' a list the user can't access, opened from the tree (list "19" XOR-encoded with the key 9119), while his own list's page is still open
        Seed(19)
        Dim user As New Browser(SignIn(20, "user"))
        ' "19" against the key "91" gives 0x31 Xor 0x39 = 08 and 0x39 Xor 0x31 = 08, so the query
        ' points at list 19.
        user.Open("?ContextMenu=True&SortSeed=0808")
        Assert.EndsWith("/error/recordnotfound.aspx", user.Location)
        ' The redirect left Html on list 20, but PostBack now posts to the URL carrying the tree
        ' query, which must still not show list 19.
        user.PostBack("RadAjaxManager1", "Rebind")
        Assert.DoesNotContain("Admin 19", user.Html)
        Assert.Contains("List 20</h2>", New Browser(SignIn(20, "nobody") & "&NavigatedFromAdministration=True").Html)

        ' user20 holds V directly and V through Local 20, so the links render disabled.
        Assert.Contains("stLink_Disabled""", New Browser(SignIn(20, "user")).Html)
        ' Raising only group 201, Local 20, to A lifts user20 to A through his membership, which
        ' enables the links.
        Sql("UPDATE PasswordListACL SET Permissions = 'A' WHERE SecurityGroupID = @N * 10 + 1", 20)
        Assert.Contains("class=""stLink""", New Browser(SignIn(20, "user")).Html)
    End Sub

    <Theory>
    <InlineData(21, "user", "", False, "You do not have the required permissions to access this feature")>
    <InlineData(22, "admin", "&ImpersonatingUser=True", False, "You cannot use this feature when impersonating another user's account")>
    <InlineData(23, "admin", "&PassiveNode=True", False, "")>
    <InlineData(24, "admin", "", True, "As this Password List is inheriting permissions from its upper-level folder, you cannot change permissions here")>
    Public Sub ChangesAreDisabled(n As Integer, user As String, session As String, inheritsPermissions As Boolean, reason As String)
        ' The flag fills the fourth column of the PasswordLists row.
        Seed(n, inheritsPermissions)
        Dim page As New Browser(SignIn(n, user) & session)
        Assert.Contains("stLink_Disabled""", page.Html)
        ' Every case disables Remove Access on the AD row with its own reason; the PassiveNode
        ' case expects an empty title.
        Assert.Contains(String.Format(Disabled, reason, "Remove Access"), page.Row("AD " & n))
        ' The inherited-permissions block appears exactly when the list inherits.
        Assert.Equal(inheritsPermissions, page.Html.Contains("id=""PropPermissionsDiv"""))
    End Sub

    <Fact>
    Public Sub EachRowsMenuFitsItsEntry()
        Seed(25)
        Dim page As New Browser(SignIn(25))
        Dim nonInternal As String = "Users And Security Groups for non 'Internal' Site Locations can only have View access."
        ' Seed gives ext25 the site value 2 instead of 0, so only View stays open for External 25.
        Assert.Contains(String.Format(Disabled, nonInternal, "Change Access to 'Modify'"), page.Row("External 25"))
        Assert.Contains(String.Format(Disabled, nonInternal, "Change Access to 'Admin'"), page.Row("External 25"))

        ' The third column of SecurityGroups (0 for Local, 1 for AD) picks which membership item a
        ' group row offers.
        Assert.Contains(">View Local Security Group Membership<", page.Row("Local 25"))
        Assert.DoesNotContain("View Active Directory Security Group Membership", page.Row("Local 25"))
        Assert.Contains(">View Active Directory Security Group Membership<", page.Row("AD 25"))
        Assert.DoesNotContain("View Local Security Group Membership", page.Row("AD 25"))
        Assert.DoesNotContain("Group Membership", page.Row("User 25"))

        ' the expand control only where there are notes
        Assert.Contains(">+</a>", page.Row("User 25"))
        ' Only User 25 was seeded with notes ('Temporary'); AD 25's notes are empty.
        Assert.DoesNotContain(">+</a>", page.Row("AD 25"))
    End Sub

    <Fact>
    Public Sub AdministrationAreaProtectsTheUsersOwnAccess()
        Seed(26)
        Dim page As New Browser(SignIn(26, "user") & "&NavigatedFromAdministration=True&PreventSecAdminPLPermissions=True")
        Dim yourself As String = "Disabled as you are not allowed manage permissions for yourself via the Administration Area"
        ' PreventSecAdminPLPermissions, together with NavigatedFromAdministration, disables
        ' changes to the signed-in user's own row.
        Assert.Contains(String.Format(Disabled, yourself, "Remove Access"), page.Row("User 26"))
        ' user26 is a member of Local 26, so that row gets the extended reason.
        Assert.Contains(String.Format(Disabled, yourself & " - you're a member of this Security Group", "Remove Access"), page.Row("Local 26"))
        ' user26 is no member of AD 26, so its Remove Access must stay an enabled link, which
        ' Click asserts.
        page.Click("AD 26", "Remove Access")
    End Sub

    <Fact>
    Public Sub MobileAccessItemsFollowTheSetting()
        Seed(27)
        Dim page As New Browser(SignIn(27) & "&MobileAccessEnabled=False")
        Assert.Contains(String.Format(Disabled, "Mobile Access has been disabled by your Security Administrator(s)", "Enable/Disable Mobile Access"), page.Row("User 27"))
    End Sub

    <Fact>
    Public Sub ExpiryTooltipIsInTheUsersCulture()
        Seed(28)
        ' The seeded expiry is shown as an en-US short date and time.
        Assert.Contains("title=""Access will expire at 6/30/2027 5:00 PM""", New Browser(SignIn(28)).Row("User 28"))
        ' SignIn's query ends in UserCultureInfo=, so the appended de-DE sets the user's culture.
        Assert.Contains("title=""Access will expire at 30.06.2027 17:00""", New Browser(SignIn(28) & "de-DE").Row("User 28"))
    End Sub

    <Fact>
    Public Sub FilterOffersOnlyTheFunctionsThePageKeeps()
        Seed(29)
        Dim page As New Browser(SignIn(29))
        ' LessThanOrEqualTo must be the last option before the select closes.
        Assert.Contains("<option>LessThanOrEqualTo</option></select>", page.Html)
        Assert.DoesNotContain("<option>Between</option>", page.Html)
        Assert.DoesNotContain("<option>IsNull</option>", page.Html)
    End Sub

    <Fact>
    Public Sub DeltaPermissionsReportMailsTheDifferences()
        Seed(30)
        ' The session key has URL-encoded spaces.
        Dim page As New Browser(SignIn(30) & "&Delta%20Permissions%20Report=True")
        page.Click("User 30", "Change Access to 'Modify'")
        page.Click("Local 30", "Remove Access")
        Assert.Contains(MailsTo("admin30@test"), Function(mail) mail.Contains("User 30: access V -> M"))
        ' A removed entry is reported as going to none.
        Assert.Contains(MailsTo("admin30@test"), Function(mail) mail.Contains("Local 30: access V -> none"))
    End Sub

End Class
