Imports System.Web

''' <summary>Password lists and the access entries (users and security groups) on them.</summary>
Public Class PasswordList

    ''' <summary>The list's row with the signed-in user's highest access (A over M over V) of his own entry and his groups' entries, or ''.</summary>
    Private Shared Function QueryListWithUsersAccess(PasswordListID As String, Condition As String) As DataTable
        ' The subquery takes the user's own entries and his groups' entries on the list and ranks
        ' them by instr('AMV', ...), giving A 1, M 2 and V 3, and LIMIT 1 keeps the best. An own V
        ' and a group M give M, a letter outside AMV gives 0 and ranks ahead of A, and no entry
        ' gives ''. Condition is appended to the outer WHERE, so it must be empty or begin with
        ' AND.
        Return Database.Query("SELECT l.PasswordList, l.ImageFileName, l.PropagatePermissions, COALESCE((SELECT a.Permissions FROM PasswordListACL a " &
                              "WHERE a.PasswordListID = l.PasswordListID AND (a.UserID = @UserID OR a.SecurityGroupID IN (SELECT SecurityGroupID FROM SecurityGroupMembership WHERE UserID = @UserID)) " &
                              "ORDER BY instr('AMV', a.Permissions) LIMIT 1), '') AS Permissions FROM PasswordLists l WHERE l.PasswordListID = @PasswordListID" & Condition,
                              "@PasswordListID", PasswordListID, "@UserID", HttpContext.Current.Session("UserID"))
    End Function

    ''' <summary>No row when the signed-in user has no access to the list.</summary>
    Public Shared Function QueryPasswordListAccess(PasswordListID As String) As DataTable
        ' The computed access must be non-empty, so a user with neither an own nor a group entry
        ' gets an empty table.
        Return QueryListWithUsersAccess(PasswordListID, " AND Permissions <> ''")
    End Function

    ''' <summary>For a security administrator coming from the administration area: the list's row whatever his own access.</summary>
    Public Shared Function QueryPasswordListAccess_Admin(PasswordListID As String) As DataTable
        ' With no condition, a user without access still gets the row with Permissions '', and the
        ' table is empty only when the list ID matches no list.
        Return QueryListWithUsersAccess(PasswordListID, "")
    End Function

    Public Shared Function QueryPasswordListsACL(PasswordListID As String) As DataTable
        ' Each ACL entry gives one row, whether it names a user or a group. The LEFT JOINs leave
        ' the unused side null, so the COALESCEs take the user's name and site when UserID matches
        ' a user, else the group's. GenerateDeltaPermissionsReport compares two results of this
        ' query by PasswordListACLID.
        Return Database.Query("SELECT a.PasswordListACLID, a.Permissions, a.SecurityGroupID, g.ADSecurityGroup, a.UserID, COALESCE(u.UserName, g.SecurityGroupName) AS UserSecurityGroup, " &
                              "a.AccessExpiresAt, a.MobileAccess, l.PropagatePermissions, COALESCE(u.SiteID, g.SiteID) AS SiteID, a.Notes " &
                              "FROM PasswordListACL a JOIN PasswordLists l ON l.PasswordListID = a.PasswordListID LEFT JOIN Users u ON u.UserID = a.UserID " &
                              "LEFT JOIN SecurityGroups g ON g.SecurityGroupID = a.SecurityGroupID WHERE a.PasswordListID = @PasswordListID ORDER BY UserSecurityGroup",
                              "@PasswordListID", PasswordListID)
    End Function

    Public Shared Sub ToggleMobileAccess(PasswordListACLID As String)
        ' NOT flips the stored flag inside SQL, so no read is needed first, and an ID that matches
        ' nothing changes no row.
        Database.Execute("UPDATE PasswordListACL SET MobileAccess = NOT MobileAccess WHERE PasswordListACLID = @PasswordListACLID", "@PasswordListACLID", PasswordListACLID)
    End Sub

    Public Shared Sub ModifyListAccess(PasswordListACLID As String, IDType As String, ID As String, PasswordListID As String, PasswordList As String, SecurityGroupName As String,
                                       Permissions As String, MobileAccess As String)
        ' CBool turns the text into a Boolean, so MobileAccess must be "True", "False" or a
        ' number, else it throws.
        Database.Execute("UPDATE PasswordListACL SET Permissions = @Permissions, MobileAccess = @MobileAccess WHERE PasswordListACLID = @PasswordListACLID",
                         "@Permissions", Permissions, "@MobileAccess", CBool(MobileAccess), "@PasswordListACLID", PasswordListACLID)
    End Sub

    Public Shared Sub RemoveListAccess(PasswordListACLID As String, IDType As String, ID As String, PasswordListID As String, PasswordList As String, SecurityGroupName As String,
                                       Permissions As String)
        ' An ID that no longer exists deletes nothing and raises no error.
        Database.Execute("DELETE FROM PasswordListACL WHERE PasswordListACLID = @PasswordListACLID", "@PasswordListACLID", PasswordListACLID)
    End Sub

    ''' <summary>Mails the list's administrators the entries added, removed or changed since Before (QueryPasswordListsACL's rows before the change).</summary>
    Public Shared Sub GenerateDeltaPermissionsReport(PasswordListID As String, Unused1 As String, PasswordList As String, Unused2 As String, Before As DataTable, Unused3 As Boolean)
        ' Both snapshots are keyed by PasswordListACLID; ToDictionary throws if one ID appears
        ' twice.
        Dim Was = Before.Rows.Cast(Of DataRow).ToDictionary(Function(Row) Row("PasswordListACLID").ToString)
        Dim Now = QueryPasswordListsACL(PasswordListID).Rows.Cast(Of DataRow).ToDictionary(Function(Row) Row("PasswordListACLID").ToString)
        Dim Changes As New List(Of String)

        ' Union visits each ID in either snapshot once. An entry that is only in Was was removed,
        ' so its new access is 'none'; one that is only in Now was added. Entry 7 moving from V to
        ' M gives "Name: access V -> M". A change to any other column, such as MobileAccess, adds
        ' no line.
        For Each ID As String In Was.Keys.Union(Now.Keys)
            Dim OldAccess As String = If(Was.ContainsKey(ID), Was(ID)("Permissions").ToString, "none")
            Dim NewAccess As String = If(Now.ContainsKey(ID), Now(ID)("Permissions").ToString, "none")
            If OldAccess <> NewAccess Then
                ' The current row supplies the name while the entry exists, and the old row
                ' supplies it once the entry is gone.
                Changes.Add(If(Now.ContainsKey(ID), Now(ID), Was(ID))("UserSecurityGroup").ToString & ": access " & OldAccess & " -> " & NewAccess)
            End If
        Next

        ' The mail goes to the administrators as they stand after the change, so an administrator
        ' just removed is not told. SendToListAdministrators sends nothing when no administrator
        ' has an address.
        If Changes.Count > 0 Then
            Email.SendToListAdministrators(PasswordListID, "Permissions changed on Password List '" & PasswordList & "'", String.Join(Environment.NewLine, Changes))
        End If
    End Sub

End Class
