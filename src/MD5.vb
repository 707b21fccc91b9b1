''' <summary>
''' MD5 digest of a string, as the password hashes in rsm_employee_master and the outlet identity
''' (eidentity) hold it: 32 lowercase hex characters.
''' </summary>
Public Class MD5
    Public Function DigestStrToHexStr(ByVal SourceString As String) As String
        Dim hash() As Byte
        Using md As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
            hash = md.ComputeHash(System.Text.Encoding.Default.GetBytes(SourceString))
        End Using
        Return String.Concat(hash.Select(Function(b) b.ToString("x2")))
    End Function
End Class
