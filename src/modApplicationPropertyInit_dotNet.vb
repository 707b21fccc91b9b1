Imports Microsoft.Win32

Module modApplicationPropertyInit_dotNet

    ''' <summary>
    ''' Late-bound object created by InitApplicationPrep and used by OverRideDealerinfo. It is
    ''' Nothing until InitApplicationPrep runs and again after DestroyApplicationPrep.
    ''' </summary>
    Public objAP As Object
    ''' <summary>
    ''' Shared by every branch of OverRideDealerinfo, so the single Close after the branches covers
    ''' whichever branch opened a key.
    ''' </summary>
    Private regKey As RegistryKey

    ''' <summary>
    ''' Auto lets the runtime choose the ANSI or Unicode entry point; readIniValue is its only
    ''' caller here.
    ''' </summary>
    Private Declare Auto Function GetPrivateProfileString Lib "kernel32" (ByVal lpAppName As String, _
                                                                                 ByVal lpKeyName As String, _
                                                                                 ByVal lpDefault As String, _
                                                                                 ByVal lpReturnedString As System.Text.StringBuilder, _
                                                                                 ByVal nSize As Integer, _
                                                                                 ByVal lpFileName As String) As Integer


    ''' <summary>
    ''' Drops the last five characters of the base directory, so a base directory of C:\App\bin\
    ''' yields C:\App, the folder used for localdata.ini and the default auth.cfg.
    ''' </summary>
    Private prodpath As String = System.AppDomain.CurrentDomain.BaseDirectory.Substring(0, System.AppDomain.CurrentDomain.BaseDirectory.Length - 5)

    Sub InitApplicationPrep(ByVal propProdName As Object)
        'Modify this class to instantiate a new object class for each new product integration
        'Dont Modify the beginning and end part of this subroutine
        'Dont rename this Subroutine and the calling name
        'Dont delete this file


        Dim companyName As String = Trim(FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).CompanyName)
        Dim strPrefix As String = ""
        Dim dealerPrdName As String = ""
        ' Matching ignores case. For example, "rpos6.5" gives prefix FNB and dealer name RPOS6,
        ' while an unlisted name leaves both empty.
        Select Case propProdName.ToString.ToUpper
            Case "RPOS7"
                strPrefix = "Retail"
                dealerPrdName = "RPOS7"
            Case "RPOS6", "RPOS6.5", "RPOS"
                strPrefix = "FNB"
                dealerPrdName = "RPOS6"
            Case "DE", "DE6"
                strPrefix = "Dist"
                dealerPrdName = "DE"
            Case "NT"
                strPrefix = "NT"
                dealerPrdName = "NT"
            Case Else
                strPrefix = ""
                dealerPrdName = ""
        End Select

        ' The ProgID joins "AppProp", the prefix, the assembly's company name and ".clsInit".
        ' Class_Initialize is called explicitly right after creation, before IsDealerShipProgram
        ' is read.
        objAP = CreateObject("AppProp" & strPrefix & companyName & ".clsInit")
        objAP.Class_Initialize()
        If objAP.IsDealerShipProgram Then
            ' The dealer override calls into objAP, so it can only run after the object above
            ' exists.
            OverRideDealerinfo(dealerPrdName)
        End If

    End Sub

    ''' <summary>
    ''' Clears only this module's reference; calls through objAP fail until InitApplicationPrep runs
    ''' again.
    ''' </summary>
    Sub DestroyApplicationPrep()
        'Modify this class to destroy the new object class created for each product
        'Dont Modify the beginning and end part of this subroutine
        'Dont rename this Subroutine and the calling name
        'Dont delete this file

        objAP = Nothing


    End Sub

    Public Function GetPrdName_AppProperty() As String
        'This function reads the product name
        Return readIniValue(prodpath & "\localdata.ini", "LOCAL", "ProductName")
    End Function


    ''' <summary>
    ''' Reads one value into a space-filled 255-character buffer. A missing file, section or key
    ''' returns the empty default, giving "" after Trim. Any casing of the key PASSWORD is looked up
    ''' as pwassword.
    ''' </summary>
    Private Function readIniValue(ByVal iniPath As String, ByVal section As String, ByVal key As String) As String
        Dim objSize As Object
        Dim objStr As System.Text.StringBuilder = New System.Text.StringBuilder(255)
        objStr.Append(Space(255))
        objSize = objStr.Capacity
        If key.ToUpper = "PASSWORD" Then key = "pwassword"
        GetPrivateProfileString(section, key, "", objStr, objSize, iniPath)
        Return Trim(Left(objStr.ToString, objSize))
    End Function

    Sub OverRideDealerinfo(ByVal pname As String)
        Dim strauth As String = ""
        Dim dId As String
        Dim dName As String
        Dim ct_number As String
        Dim ct_email As String
        Dim web_site As String
        Dim httpLink As String
        Dim strShrtName As String
        Dim companyName As String = Trim(FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).CompanyName)

        ' An empty product name reads auth.cfg from prodpath. Each listed product instead takes
        ' its folder from a value under HKCU\Software\<company>: RPOS7PATH, RPOSPATH, NTPATH or
        ' DEPATH.
        If pname = "" Then
            strauth = prodpath & "\auth.cfg"
        ElseIf pname = "RPOS7" Then
            regKey = Registry.CurrentUser.OpenSubKey("Software\" & companyName, True)
            If regKey IsNot Nothing Then
                strauth = regKey.GetValue(pname & "PATH") & "\auth.cfg"
            End If
        ElseIf pname = "RPOS6" Then
            regKey = Registry.CurrentUser.OpenSubKey("Software\" & companyName, True)
            If regKey IsNot Nothing Then
                strauth = regKey.GetValue("RPOSPATH") & "\auth.cfg"
            End If
        ElseIf pname = "NT" Then
            regKey = Registry.CurrentUser.OpenSubKey("Software\" & companyName, True)
            If regKey IsNot Nothing Then
                strauth = regKey.GetValue("NTPATH") & "\auth.cfg"
            End If
        ElseIf pname = "DE" Then
            regKey = Registry.CurrentUser.OpenSubKey("Software\" & companyName, True)
            If regKey IsNot Nothing Then
                strauth = regKey.GetValue("DEPATH") & "\auth.cfg"
            End If
        End If
        If regKey IsNot Nothing Then regKey.Close()


        ' When the registry key is absent, strauth stays empty, File.Exists fails, and the dealer
        ' data in objAP is left as it was.
        If System.IO.File.Exists(strauth) Then

            dId = readIniValue(strauth, "DEALER", "DealerId")
            dName = readIniValue(strauth, "DEALER", "DealerName")
            ct_number = readIniValue(strauth, "DEALER", "ContactNumber")
            ct_email = readIniValue(strauth, "DEALER", "ContactMailId")
            web_site = readIniValue(strauth, "DEALER", "Website")
            httpLink = readIniValue(strauth, "DEALER", "HelpDocumentLink")
            strShrtName = readIniValue(strauth, "DEALER", "ShortName")
            ' Passes the seven DEALER entries in this fixed order; entries missing from the file
            ' arrive as empty strings.
            objAP.OverRideDealerContactInfo(dId, dName, ct_number, ct_email, web_site, httpLink, strShrtName)
        End If
    End Sub

End Module
