Imports System.Text
''' <summary>
''' Loads database connection settings from a local INI file, then builds SQL Server connections and
''' connection strings from them, and supplies a shared error logger. initializeConnectionObject
''' must run first. It resolves the INI path, either beside the executable or from a per-product
''' registry folder, and decodes the credentials, server names and SQL type into module fields.
''' getConnection, getConnectionString, getLocalData and setLocalData all read those fields.
''' Failures go to WriteErrorLog, which appends to a log file under the startup folder and can end
''' the process.
''' </summary>
Module common_connection
    Dim iniPath As String
    Dim sql_username As String
    Dim sql_password As String
    Dim sql_datasource_name As String
    Dim sql_type As String
    Dim installation_type As String
    Dim connection_string As String
    Dim Client_datasource_name As String
    Public Property pSqlpassword As String

#Region "Connection Dotnet"
    ''' <summary>
    ''' Clears con, then fills it with an opened connection for dbName and returns True. With
    ''' offline set, the client data source replaces the central one. The localdb branch ignores
    ''' ServerName and uses integrated security. Any exception is logged with stoprun True, so
    ''' WriteErrorLog's Finally block terminates the process.
    ''' </summary>
    Public Function getConnection(ByVal dbName As String, ByRef con As Object, Optional ByVal offline As Boolean = False, Optional ByVal ApplicationName As String = "") As Boolean
        Dim ServerName As String
        Try
            'offline is false when its client code executed at the central platform and its true when locally executed at client place        
            If offline Then ServerName = Client_datasource_name Else ServerName = sql_datasource_name

            con = Nothing
            ' sql_type is loaded by initializeConnectionObject. If that has not run, sql_type is
            ' Nothing, ToLower throws, and control lands in the Catch.
            If sql_type.ToLower = "localdb" Then
                con = New System.Data.OleDb.OleDbConnection
                con.connectionString = "Provider=SQLNCLI11;Data Source=(localdb)\mygft;Initial Catalog=" & dbName & ";Integrated Security=SSPI"
            Else
                con = New System.Data.SqlClient.SqlConnection
                ' The Application Name pair is appended only when a name is given. For example,
                ' "Pos" adds ";Application Name=Pos" after the data source.
                If ApplicationName = "" Then
                    con.connectionstring = "User id=" & sql_username & ";password=" & sql_password & ";Initial Catalog=" & dbName & ";data source=" & ServerName & ""
                Else
                    con.connectionstring = "User id=" & sql_username & ";password=" & sql_password & ";Initial Catalog=" & dbName & ";data source=" & ServerName & ";Application Name=" & ApplicationName & ""
                End If
            End If

            If con IsNot Nothing Then
                con.open()
            End If
            getConnection = True
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "common_connection", "getConnection", True, "")
            getConnection = False
        End Try
    End Function

    ''' <summary>
    ''' Returns a connection string without opening anything. env is compared trimmed and
    ''' case-insensitively. "VB.NET" gives a SqlClient-style string, while "VB", the default, gives
    ''' an OLE DB string with a provider. Only the "VB" branch honours localdb. Unlike
    ''' getConnection, this always uses the central data source name.
    ''' </summary>
    Function getConnectionString(ByVal DB_name As String, Optional ByVal env As String = "VB", Optional ByVal ApplicationName As String = "") As String
        Dim ServerName As String
        Try
            ServerName = sql_datasource_name

            If Trim(UCase(env)) = "VB.NET" Then 'VB.Net environment
                If String.IsNullOrEmpty(ApplicationName) = True Then
                    getConnectionString = "User ID=" & sql_username & "; Password=" & sql_password & ";Initial Catalog=" & DB_name & ";Data Source=" & ServerName & ""
                Else
                    getConnectionString = "User ID=" & sql_username & "; Password=" & sql_password & ";Initial Catalog=" & DB_name & ";Data Source=" & ServerName & ";Application Name=" & ApplicationName & ""
                End If
            ElseIf Trim(UCase(env)) = "VB" Then 'vb 6 environment
                If sql_type.ToLower = "localdb" Then
                    getConnectionString = "Provider=SQLNCLI11;Data Source=(localdb)\mygft;Integrated Security=SSPI;Initial Catalog=" & DB_name
                Else
                    getConnectionString = "Provider=sqloledb.1;Persist Security Info=true; User id=" & sql_username & ";password=" & sql_password & ";Initial Catalog=" & DB_name & ";data source=" & ServerName & ""
                End If
            Else
                getConnectionString = "environment variable is not valid"
            End If
        Catch ex As Exception
            ' Errors here, such as sql_type still being Nothing in the "VB" branch, show a message
            ' box and yield an empty string.
            MsgBox(ex.Message)
            getConnectionString = ""
        End Try
    End Function

#End Region

#Region "Ini Setup"
    ''' <summary>
    ''' The Auto declaration lets the runtime pick the ANSI or Unicode entry point. The write is
    ''' bound explicitly to the wide-character version.
    ''' </summary>
    Private Declare Auto Function GetPrivateProfileString Lib "kernel32" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Unicode Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer


    ''' <summary>
    ''' Resolves iniPath and loads every setting into the module fields. With no pname, the INI
    ''' beside the executable is used. Known product codes, matched trimmed and case-insensitively,
    ''' read a folder from a current-user registry value. An unknown code or a missing key leaves
    ''' iniPath unchanged, and the File.Exists check then decides the result.
    ''' </summary>
    Public Function initializeConnectionObject(Optional ByVal pname As String = "") As Boolean
        Dim registrykey As Microsoft.Win32.RegistryKey
        Dim encStr As String

        ' Marketing-partner or dealership builds use the executing assembly's company name as the
        ' registry subkey; other builds use a fixed subkey. Only the RPOS codes use this value,
        ' because NT and DE open a fixed subkey directly.
        Dim CompanyName As String = If(objAP.isMarketingPartner Or objAP.IsDealerShipProgram, Trim(FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).CompanyName), "Evvevo")

        If pname = "" Then
            iniPath = My.Application.Info.DirectoryPath & "\localdata.ini"
        Else
            If Trim(UCase(pname)) = "RPOS7" Then
                registrykey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\" & CompanyName, True)
                If Not registrykey Is Nothing Then
                    iniPath = registrykey.GetValue("RPOS7PATH") & "\localdata.ini"
                End If
            ElseIf Trim(UCase(pname)) = "RPOS6" Or Trim(UCase(pname)) = "RPOS6.5" Then
                registrykey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\" & CompanyName, True)
                If Not registrykey Is Nothing Then
                    iniPath = registrykey.GetValue("RPOSPATH") & "\localdata.ini"
                End If
            ElseIf Trim(UCase(pname)) = "NT" Then
                registrykey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Evvevo", True)
                If Not registrykey Is Nothing Then
                    iniPath = registrykey.GetValue("NTPATH") & "\localdata.ini"
                End If
            ElseIf Trim(UCase(pname)) = "DE" Or Trim(UCase(pname)) = "DE6" Then
                registrykey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Evvevo", True)
                If Not registrykey Is Nothing Then
                    iniPath = registrykey.GetValue("DEPATH") & "\localdata.ini"
                End If
            End If
            ' For an unmatched pname, no branch assigns registrykey, so it is Nothing here and the
            ' check avoids calling Close on it.
            If registrykey IsNot Nothing Then registrykey.Close()
        End If


        If (System.IO.File.Exists(iniPath)) Then  'if file exist retrieve connection info
            ' A dsenabled value of "1" selects the COM-based decoder for the credentials.
            ' Otherwise they are decoded with fndecript. All other settings always go through
            ' fndecript.
            If readIniValue(iniPath, "LOCAL", "dsenabled") = "1" Then
                encStr = getBlowFishValue("D", "testttt")
                sql_username = getBlowFishValue("D", readIniValue(iniPath, "LOCAL", "ds_username"))
                sql_password = getBlowFishValue("D", readIniValue(iniPath, "LOCAL", "ds_password"))
            Else
                sql_username = fndecript(readIniValue(iniPath, "LOCAL", "username"))
                sql_password = fndecript(readIniValue(iniPath, "LOCAL", "password"))
            End If
            ' pSqlpassword exposes the decoded password outside the module, while the other
            ' credential fields stay private.
            pSqlpassword = sql_password

            sql_datasource_name = fndecript(readIniValue(iniPath, "LOCAL", "datasourcename"))
            sql_type = fndecript(readIniValue(iniPath, "LOCAL", "sqltype"))
            installation_type = fndecript(readIniValue(iniPath, "LOCAL", "instype"))

            ' Client_datasource_name is consulted only by getConnection when offline is True.
            Client_datasource_name = fndecript(readIniValue(iniPath, "LOCAL", "clientdatasourcename"))
            initializeConnectionObject = True
        Else
            MsgBox("Product license information not available!")
            initializeConnectionObject = False
        End If

    End Function


    ''' <summary>
    ''' Returns the raw, undecoded value from the INI that initializeConnectionObject resolved into
    ''' iniPath.
    ''' </summary>
    Public Function getLocalData(ByVal key As String, Optional ByVal section As String = "LOCAL") As Object
        Try
            getLocalData = readIniValue(iniPath, section, key)
        Catch ex As Exception
            MsgBox(ex.Message)
            getLocalData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads one key into a 255-capacity buffer and trims it. The empty default means a missing key
    ''' or section yields an empty string, and longer values are cut to the buffer size by the API.
    ''' </summary>
    Public Function readIniValue(ByVal iniPath As String, ByVal section As String, ByVal key As String) As String
        Dim returnedString As Text.StringBuilder
        returnedString = New StringBuilder(255)

        returnedString.Append(Space(255))
        Dim NSIZE As Object: NSIZE = returnedString.Capacity
        ' A key spelled PASSWORD in any case is looked up under "pwassword" instead, so a request
        ' for "password" returns that entry.
        If key.ToUpper = "PASSWORD" Then
            key = "pwassword"
        End If
        GetPrivateProfileString(section, key, "", returnedString, NSIZE, iniPath)
        ' Taking Left to NSIZE and then Trim strips the space padding and any surrounding blanks
        ' from the API result.
        readIniValue = Trim(Left(returnedString.ToString, NSIZE))
    End Function

    ''' <summary>
    ''' Writes to the file passed in, not to the module's iniPath.
    ''' </summary>
    Function writeIniValue(ByVal iniPath As String, ByVal section As String, ByVal key As String, ByVal value As String) As String
        WritePrivateProfileString(section, key, value, iniPath)
    End Function

    ''' <summary>
    ''' Writes to the INI resolved by initializeConnectionObject. The Win32 result is nonzero on
    ''' success, which converts to True.
    ''' </summary>
    Public Function setLocalData(ByVal key As String, ByVal value As String, Optional ByVal section As String = "LOCAL") As Boolean
        setLocalData = WritePrivateProfileString(section, key, value, iniPath)
    End Function

    ''' <summary>
    ''' Replaces the central data source used by later online getConnection and getConnectionString
    ''' calls, until initializeConnectionObject reloads it.
    ''' </summary>
    Sub OverrideDatasourceName(ByVal insname As String)
        sql_datasource_name = insname
    End Sub
    ''' <summary>
    ''' encType "E" encrypts and "D" decrypts, through a late-bound COM object created on every
    ''' call. Any other encType returns Nothing. Failures, such as the class not being registered,
    ''' are logged without stopping the app and also return Nothing.
    ''' </summary>
    Public Function getBlowFishValue(ByVal encType As String, ByVal encStr As String) As String

        Dim objNEncDec As Object
        Try
            objNEncDec = Nothing
            objNEncDec = CreateObject("Ray_SubscribSOLBENIA.clsLicence")

            If encType = "E" Then
                getBlowFishValue = objNEncDec.EncryptStrToBlowFish(encStr)
            ElseIf encType = "D" Then
                getBlowFishValue = objNEncDec.DecryptBlowFishToString(encStr)
            End If
            objNEncDec = Nothing
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmSetupWizard", "getBlowFishValue", False, "")
        End Try

    End Function


#End Region

End Module

Module ErrorHandler
    Public AppName As String
    ''' <summary>
    ''' Appends a timestamped entry to a file in the startup folder's logs directory, named after
    ''' the product unless filename is given. isError adds form and method lines and, if
    ''' showAlert.exe exists, launches it with the quoted message and app name. A failure while
    ''' logging falls back to a message box. stoprun is still honoured in the Finally block.
    ''' </summary>
    Public Sub WriteErrorLog(ByVal Msg As String, Optional ByVal isError As Boolean = False, Optional ByVal Formname As String = "", Optional ByVal methodname As String = "", Optional ByVal stoprun As Boolean = False, Optional ByVal filename As String = "")
        Dim appDirRes As System.IO.FileInfo
        Dim logMsg As System.Text.StringBuilder

        Try
            Try
                AppName = Application.ProductName
                If filename = "" Then
                    filename = Application.StartupPath & "\logs\" & AppName & "_log.txt"
                Else
                    filename = Application.StartupPath & "\logs\" & filename
                End If
                appDirRes = New System.IO.FileInfo(filename)
                ' Creates the logs directory when missing, and does nothing if it already exists.
                appDirRes.Directory.Create()
                appDirRes = Nothing

                ' Append mode creates the file when it is absent and writes at its end.
                Using writer As New System.IO.StreamWriter(System.IO.File.Open(filename, IO.FileMode.Append, System.IO.FileAccess.Write))
                    logMsg = New Text.StringBuilder
                    logMsg.AppendLine("Date : " & My.Computer.Clock.LocalTime.ToString())
                    If isError Then logMsg.AppendLine("Form/Module :" & Formname & vbCrLf & "Procedure/Function : " & methodname)

                    logMsg.AppendLine(Msg)
                    logMsg.AppendLine("*********************************************************")
                    logMsg.AppendLine()
                    writer.WriteLine(logMsg.ToString())

                End Using
                If isError Then
                    If System.IO.File.Exists(Application.StartupPath & "\showAlert.exe") Then
                        ' Double quotes inside the message become single quotes, so the message
                        ' stays a single quoted command-line argument.
                        Msg = Chr(34) & Replace(Msg, Chr(34), "'") & Chr(34)
                        ' The public AppName keeps these quotes until the next call reassigns it
                        ' from ProductName.
                        AppName = Chr(34) & AppName & Chr(34)
                        Shell(Chr(34) & Application.StartupPath & "\showAlert.exe" & Chr(34) & " " & Msg & " " & AppName & " 1 1", vbMinimizedFocus)
                    End If
                End If
            Catch ex As Exception
                MsgBox(ex.Message & vbCrLf & Msg)
            End Try
        Finally
            ' End terminates the whole application at once, so a caller passing stoprun never
            ' regains control.
            If stoprun = True Then
                End
            End If
        End Try
    End Sub
End Module
