''' <summary>
''' Tells whether a user belongs to a security group, by querying SecurityGroupMembership for that
''' exact pair and checking for any row.
''' </summary>
Public Class SecurityGroup

    Public Shared Function QueryIfUserExistsInSecurityGroupsMembership(SecurityGroupID As String, UserID As String) As Boolean
        Return Database.Query("SELECT 1 FROM SecurityGroupMembership WHERE SecurityGroupID = @SecurityGroupID AND UserID = @UserID",
                              "@SecurityGroupID", SecurityGroupID, "@UserID", UserID).Rows.Count > 0
    End Function

End Class
