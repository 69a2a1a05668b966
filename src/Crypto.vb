Public Class Crypto

    ''' <summary>Decodes a value put in a URL: two hex digits a character, each character XORed with the key's characters in turn.</summary>
    Public Shared Function XORDecryption(Key As String, Text As String) As String
        Dim plain As New System.Text.StringBuilder
        For i As Integer = 0 To Text.Length \ 2 - 1
            plain.Append(ChrW(Convert.ToInt32(Text.Substring(i * 2, 2), 16) Xor AscW(Key(i Mod Key.Length))))
        Next
        Return plain.ToString
    End Function

End Class
