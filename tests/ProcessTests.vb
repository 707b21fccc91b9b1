Imports WindowsApplication1
Imports System.Threading
Imports Microsoft.Win32

''' <summary>
''' What ends or refuses the process: a second copy, Deactivate and Exit. These
''' tests run RayMediTACC.exe in a process of its own as start.sh runs it, and click its menu and
''' answer its message box with xdotool, as a user does.
''' </summary>
Public Class ProcessTests
    Private Shared ReadOnly Host As String = Work & "/RayMediTACC"
    Private mainWindow As String

    Public Sub New()
        Harness.Start()
        StartTests.Registered()
        ' The main window of the other tests stops its service, or its heartbeat sets the status again.
        Ui.Run(Sub()
                   If CommonVariable.runfrm IsNot Nothing Then CommonVariable.runfrm.tmrService.Enabled = False
               End Sub)
        If Not IO.File.Exists(Host) Then Command("sh", "-c 'cp ""$(readlink -f ""$(command -v mono)"")"" ""$0""' " & Host)
    End Sub

    Private Shared Function Command(ByVal file As String, ByVal args As String) As String
        Dim info As New ProcessStartInfo(file, args) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(info)
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function

    ''' <summary>The program's windows now shown: the main window and its message boxes.</summary>
    Private Shared Function Windows() As String()
        Return Command("xdotool", "search --onlyvisible --name ""^" & CommonVariable.AppTitle & "$""").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Private Shared Function NewWindow(ByVal before As String()) As String
        For i As Integer = 1 To 600
            Dim shown As String = Windows().Except(before).FirstOrDefault()
            If shown IsNot Nothing Then Return shown
            Thread.Sleep(100)
        Next
        Throw New TimeoutException("No window of the program showed")
    End Function

    ''' <summary>Starts the program as start.sh does: a process named RayMediTACC, in the program's folder.</summary>
    Private Shared Function Launch(Optional ByVal argument As String = "") As Process
        Dim p As Process = Process.Start(New ProcessStartInfo(Host, "RayMediTACC.exe " & argument) With {.WorkingDirectory = Root & "/src/bin/Debug/net48", .UseShellExecute = False})
        children.Add(p)
        Return p
    End Function

    Private Function Program() As Process
        Dim before As String() = Windows()
        Dim p As Process = Launch()
        mainWindow = NewWindow(before)
        Return p
    End Function

    ''' <summary>Clicks Alerts, then the item at this place in its list.</summary>
    Private Sub Menu(ByVal item As Integer)
        Command("xdotool", "mousemove --window " & mainWindow & " 38 14 click 1")
        Thread.Sleep(1000)
        Command("xdotool", "mousemove --window " & mainWindow & " 70 " & (40 + 22 * item) & " click 1")
    End Sub

    <Fact>
    Public Sub ASecondCopyEndsWhileTheFirstRunsUnlessItIsANewUpdate()
        Dim first As Process = Program()
        Try
            Assert.True(Launch().WaitForExit(60000))
            Dim before As String() = Windows()
            Dim updated As Process = Launch("NEWUPDATE")
            mainWindow = NewWindow(before)
            ' After its window closes, Main goes on to the copy check, which ends it.
            Menu(8)
            Assert.True(updated.WaitForExit(30000))
            Assert.False(first.HasExited)
        Finally
            first.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub ANewUpdateAloneEndsWhenItsWindowCloses()
        Dim before As String() = Windows()
        Dim updated As Process = Launch("NEWUPDATE")
        mainWindow = NewWindow(before)
        Menu(8)
        Assert.True(updated.WaitForExit(30000))
    End Sub

    <Fact>
    Public Sub DeactivateRemovesTheOutletAndEnds()
        Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run", True).SetValue("RayMediTACC", "RayMediTACC.exe")
        Dim p As Process = Program()
        Dim before As String() = Windows()
        Menu(7)
        Dim question As String = NewWindow(before)
        Command("xdotool", "windowfocus " & question)
        Command("xdotool", "key --window " & question & " Return")
        Assert.True(p.WaitForExit(30000))
        Assert.Equal(0, CInt(Value("select count(*) from TA_ORDERNO")))
        ' Mono keeps the registry in files, and this process holds the key as it first read it.
        Assert.DoesNotContain("RayMediTACC", IO.File.ReadAllText(Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "/.mono/registry/CurrentUser/software/microsoft/windows/currentversion/run/values.xml"))
    End Sub

    <Fact>
    Public Sub ExitMarksTheOutletInactiveAndEnds()
        Dim p As Process = Program()
        Assert.Equal(1, CInt(Value("select TAO_ACTIVE from TA_ORDERNO")))
        Menu(8)
        Assert.True(p.WaitForExit(30000))
        Assert.Equal(0, CInt(Value("select TAO_ACTIVE from TA_ORDERNO")))
    End Sub
End Class
