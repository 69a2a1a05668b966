Imports System.Net.Mail

''' <summary>Mail to a password list's administrators, sent through the SMTP server of web.config's mail settings.</summary>
Public Class Email

    Public Shared Sub RecommendPasswordReset(PasswordListID As String, Unused1 As String, PasswordList As String, Unused2 As String, Unused3 As String)
        SendToListAdministrators(PasswordListID, "Access removed from Password List '" & PasswordList & "'",
                                 "Access to the Password List '" & PasswordList & "' has been removed. It is recommended that you reset the passwords in this list.")
    End Sub

    ''' <summary>Administrators are the users whose own entry on the list has Admin access.</summary>
    Friend Shared Sub SendToListAdministrators(PasswordListID As String, Subject As String, Body As String)
        Dim Administrators As DataTable = Database.Query("SELECT u.EmailAddress FROM PasswordListACL a JOIN Users u ON u.UserID = a.UserID " &
                                                         "WHERE a.PasswordListID = @PasswordListID AND a.Permissions = 'A' AND u.EmailAddress <> ''", "@PasswordListID", PasswordListID)
        If Administrators.Rows.Count = 0 Then Return

        Using Message As New MailMessage With {.Subject = Subject, .Body = Body}, Client As New SmtpClient
            For Each Row As DataRow In Administrators.Rows
                Message.To.Add(Row("EmailAddress").ToString)
            Next
            Client.Send(Message)
        End Using
    End Sub

End Class
