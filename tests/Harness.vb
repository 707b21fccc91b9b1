Imports System.Data.SqlClient
Imports System.IO
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the stand-ins started once for the run as start.sh starts them (the SQL
''' Server stand-in on an empty schema, the alert server on a data file the tests write), the
''' registry entries Windows would hold, the database, and one UI thread on which the program's
''' forms run and its modal dialogs are answered.
''' </summary>
Friend Module Harness
    Friend ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
    Friend ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "tacc-tests-" & Process.GetCurrentProcess().Id)
    Friend ReadOnly Host As String = System.Net.Dns.GetHostName()
    Friend Const ConnStr As String = "User id=sa;password=demo;Initial Catalog=RPOS7;data source=127.0.0.1,14330"
    Friend ReadOnly children As New List(Of Process)
    Private started As Boolean

    Friend Sub Start()
        If started Then Return
        started = True
        Directory.CreateDirectory(Work & "/records")
        Directory.CreateDirectory(Work & "/product")
        File.Copy(Root & "/src/localdata.ini", Work & "/product/localdata.ini", True)
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Evvevo").SetValue("RPOS7PATH", Work & "/product")
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Run")
        Environment.SetEnvironmentVariable("PATH", Root & "/stubs/browser:" & Environment.GetEnvironmentVariable("PATH"))
        Environment.SetEnvironmentVariable("BROWSER_LOG", Work & "/browser.log")
        WriteAlertServer("")
        Launch("SqlServer", "14330 """ & Work & "/sql"" """ & Root & "/src/schema.sql"" """ & Root & "/stubs/SqlServer/demo.sql""")
        Launch("AlertServer", "18080 """ & Work & "/alertserver.xml"" """ & Work & "/records""")
        AddHandler AppDomain.CurrentDomain.DomainUnload, AddressOf StopChildren
        AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf StopChildren
        Ui.Start()
    End Sub

    Private Sub StopChildren(ByVal sender As Object, ByVal e As EventArgs)
        For Each p As Process In children
            If Not p.HasExited Then p.Kill()
        Next
    End Sub

    Private Sub Launch(ByVal name As String, ByVal args As String)
        Dim info As New ProcessStartInfo("mono", """" & Root & "/stubs/" & name & "/bin/Debug/net48/" & name & ".exe"" " & args)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Dim p As Process = Process.Start(info)
        children.Add(p)
        Dim line As String = p.StandardOutput.ReadLine()
        If line Is Nothing OrElse Not line.Contains("listening") Then Throw New Exception(name & " did not start: " & line)
    End Sub

    ''' <summary>Writes the alert server's data file in one step: the outlets and users given.</summary>
    Friend Sub WriteAlertServer(ByVal body As String)
        File.WriteAllText(Work & "/alertserver.tmp", "<alertserver>" & body & "</alertserver>")
        If File.Exists(Work & "/alertserver.xml") Then File.Delete(Work & "/alertserver.xml")
        File.Move(Work & "/alertserver.tmp", Work & "/alertserver.xml")
    End Sub

    Friend Function AlertServerData() As XElement
        Return XElement.Load(Work & "/alertserver.xml")
    End Function

    ''' <summary>The alert server's record lines of one kind (sms, masters, gst, outlets, store).</summary>
    Friend Function Records(ByVal kind As String) As String()
        Dim f As String = Work & "/records/" & kind & ".txt"
        Return If(File.Exists(f), File.ReadAllLines(f), New String() {})
    End Function

    Friend Sub Exec(ByVal sql As String)
        Using con As New SqlConnection(ConnStr)
            con.Open()
            Using cmd As New SqlCommand(sql, con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Friend Function Table(ByVal sql As String) As DataTable
        Dim dt As New DataTable
        Using da As New SqlDataAdapter(sql, ConnStr)
            da.Fill(dt)
        End Using
        Return dt
    End Function

    Friend Function Value(ByVal sql As String) As Object
        Dim dt As DataTable = Table(sql)
        Return If(dt.Rows.Count = 0, Nothing, dt.Rows(0)(0))
    End Function
End Module

''' <summary>
''' The UI thread. Run executes an action on it and waits; while the action runs, the modal forms
''' it opens (MsgBox, frmRegister, frmEmail ...) are handed to the answers queued with Answer, in
''' order, and the text of each message box is kept in Messages.
''' </summary>
Friend Module Ui
    Friend ReadOnly Messages As New List(Of String)
    Private ReadOnly answers As New List(Of Func(Of Form, Boolean))
    Private pump As Control
    Private WithEvents ticker As Windows.Forms.Timer

    Friend Sub Start()
        Dim ready As New ManualResetEvent(False)
        Dim t As New Thread(Sub()
                                pump = New Control()
                                pump.CreateControl()
                                ticker = New Windows.Forms.Timer With {.Interval = 150, .Enabled = True}
                                ready.Set()
                                Application.Run()
                            End Sub)
        t.IsBackground = True
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        ready.WaitOne()
    End Sub

    Friend Sub Run(ByVal action As Action)
        Dim failure As Exception = Nothing
        pump.Invoke(Sub()
                        Try
                            action()
                        Catch ex As Exception
                            failure = ex
                        End Try
                    End Sub)
        If failure IsNot Nothing Then Throw New Exception("On the UI thread: " & failure.Message, failure)
    End Sub

    ''' <summary>Queues an answer: given an open form, it acts and returns True, or returns False to wait.</summary>
    Friend Sub Answer(ByVal handler As Func(Of Form, Boolean))
        SyncLock answers
            answers.Add(handler)
        End SyncLock
    End Sub

    ''' <summary>Answers the next message box by clicking the button with this text (OK, Cancel, Yes, No).</summary>
    Friend Sub AnswerMessage(ByVal button As String)
        Answer(Function(f)
                   If Not f.GetType().Name = "MessageBoxForm" Then Return False
                   For Each c As Control In f.Controls
                       If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = button Then
                           CType(c, Button).PerformClick()
                           Return True
                       End If
                   Next
                   Return False
               End Function)
    End Sub

    Friend Function Pending() As Integer
        SyncLock answers
            Return answers.Count
        End SyncLock
    End Function

    Private Sub ticker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles ticker.Tick
        Dim forms As Form() = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToArray()
        For Each f As Form In forms
            If f.GetType().Name = "MessageBoxForm" AndAlso Not f.Tag Is "seen" Then
                f.Tag = "seen"
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
            End If
        Next
        Dim handler As Func(Of Form, Boolean)
        SyncLock answers
            If answers.Count = 0 Then Return
            handler = answers(0)
            answers.RemoveAt(0)
        End SyncLock
        ' The answer acts outside the tick (a busy timer does not tick again), and leaves the queue
        ' first, so the dialogs its action opens meet the next answer.
        pump.BeginInvoke(Sub()
                             For Each f As Form In forms
                                 If Not f.IsDisposed AndAlso f.Visible AndAlso handler(f) Then Return
                             Next
                             SyncLock answers
                                 answers.Insert(0, handler)
                             End SyncLock
                         End Sub)
    End Sub
End Module
