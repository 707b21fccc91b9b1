' Starts the application. If a network interface is up, it waits ten seconds and then opens the
' runtime form. A NEWUPDATE argument opens that form directly; otherwise it opens only when fewer
' than two processes with this executable's name are running. With no network, it shows an error
' and ends. AddToStartUp makes the executable start at user logon.
Imports WindowsApplication1.clsProcess
Imports System.Threading
Imports System.Data.OleDb
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Public Module Main

    Private Declare Function InternetCheckConnection Lib "wininet.dll" Alias "InternetCheckConnectionA" (ByVal lpszUrl As String, _
      ByVal dwFlags As Long, _
      ByVal dwReserved As Long) As Boolean

    Sub Main()
        If System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() Then
            Threading.Thread.Sleep(10000)
        Else
            MsgBox("Local Area Network [LAN] connection is not available.Please verify the network connectivity!", MsgBoxStyle.Critical, CommonVariable.AppTitle)
            End
        End If

        ' The process list is read before any form opens. It counts processes with this
        ' executable's name, so it includes this one, and a length of 2 or more means another copy
        ' is already running.
        Dim prs() As Process = Process.GetProcessesByName("RayMediTACC")
        CommonVariable.cmdlinearg = Environment.GetCommandLineArgs()
        ' A NEWUPDATE run skips the instance check and ends when its window closes.
        If CommonVariable.cmdlinearg.Length = 2 Then
            If UCase(CommonVariable.cmdlinearg(1)) = "NEWUPDATE" Then
                Application.EnableVisualStyles()
                CommonVariable.runfrm = New WindowsApplication1.RunTimeFrm
                Application.Run(CommonVariable.runfrm)
                Exit Sub
            End If
        End If

        If prs.Length < 2 Then
            Application.EnableVisualStyles()
            Application.Run(New WindowsApplication1.RunTimeFrm)
        Else
            End
        End If
    End Sub

    Public Sub AddToStartUp()
        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            ' Passing True opens the per-user Run key for writing, and a value there launches the
            ' given path at logon. If the key cannot be opened, the next call throws and the
            ' failure is only logged.
            regKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run", True)
            regKey.SetValue("RayMediTACC", CommonVariable.STR_MYAPP_PATH & "\RayMediTACC.exe")
            regKey.Close()
        Catch ex As Exception
            ErrorHandler.WriteErrorLog(ex.Message, False, "clsProcess", "AddToStartUp", False, "")
        End Try
    End Sub


End Module
