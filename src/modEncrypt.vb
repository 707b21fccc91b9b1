''' <summary>
''' Provides a reversible per-character shift cipher. fnencrypt adds the code of a repeating,
''' uppercased key character to each input character, fndecript subtracts it, and both keep the low
''' 8 bits.
''' </summary>
Module ModEncrypt
Public hKey As Long
Public Const MSGERR_ERROR = 1
Public Const KEY_ALL_ACCESS = 63
Public Const REG_DWORD = 4&

Public strname As String, cmdvalue, cmdpatch As Object
''' <summary>
''' The key position for character j is (j Mod keylength)+1. With a 3-letter key, characters 1, 2, 3
''' and 4 use key letters 2, 3, 1 and 2.
''' </summary>
Public Function fndecript(ByVal strtext As String, Optional ByVal strpwd As String = "lambent") As Object
    Dim strtmp As Integer
    Dim j As Integer
    fndecript = ""
    strpwd = UCase(strpwd)
    If Len(strpwd) Then
        For j = 1 To Len(strtext)
            strtmp = Asc(Mid(strtext, j, 1))
            strtmp = strtmp - Asc(Mid(strpwd, (j Mod Len(strpwd)) + 1, 1))
            fndecript = fndecript & ChrW(strtmp And 255)
        Next j
    Else
        fndecript = strtext
    End If
End Function
Public Function fnencrypt(ByVal strtext As String, ByVal strpwd As String) As Object
    Dim strtemp As Integer
    Dim j As Integer
    fnencrypt = ""

    ' An empty key falls back to the same default as fndecript, so the Else branch is never
    ' reached.
    If Len(strpwd) = 0 Then strpwd = "lambent"
    strpwd = UCase(strpwd)
    If Len(strpwd) Then
        For j = 1 To Len(strtext)
            strtemp = Asc(Mid(strtext, j, 1))
            strtemp = strtemp + Asc(Mid(strpwd, (j Mod Len(strpwd)) + 1, 1))
            fnencrypt = fnencrypt & Chr(strtemp And 255)
        Next j
    Else
        fnencrypt = strtext
    End If

End Function
Public dbvalue, patchvalue As Integer
Public Clssublic As Object
End Module
