' Stand-in for SQL Server: entry point of the TDS listener over SQLite catalogs.
' Usage: mono SqlServer.exe <port> <dataFolder> <schema.sql> [<script.sql> ...]
' Runs the scripts through the Engine (batches split on GO lines, USE switches the catalog), then
' listens on 127.0.0.1:<port> (0 = any free port), prints "listening on <port>" and serves every
' client on its own thread.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Threading

Module Program
    Function Main(args As String()) As Integer
        If args.Length < 3 Then
            Console.Error.WriteLine("usage: SqlServer.exe <port> <dataFolder> <schema.sql> [<script.sql> ...]")
            Return 2
        End If
        Dim engine As New Engine(args(1), args(2))
        For Each script In args.Skip(3)
            RunScript(engine, script)
        Next
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine("listening on " & DirectCast(listener.LocalEndpoint, IPEndPoint).Port)
        Console.Out.Flush()
        Do
            Dim session As New TdsSession(listener.AcceptTcpClient(), engine)
            Dim worker As New Thread(AddressOf session.Run) With {.IsBackground = True}
            worker.Start()
        Loop
    End Function

    ' A failing batch is reported on stderr and the script goes on, as sqlcmd does.
    Private Sub RunScript(engine As Engine, path As String)
        Dim catalog = "master"
        For Each batch In Regex.Split(File.ReadAllText(path), "^[ \t]*GO[ \t]*\r?$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
            Dim use = Regex.Match(batch, "^\s*USE\s+\[?([^\]\s;]+)\]?\s*;?\s*$", RegexOptions.IgnoreCase)
            If use.Success Then
                catalog = use.Groups(1).Value
            ElseIf batch.Trim() <> "" Then
                Try
                    engine.Batch(catalog, batch)
                Catch ex As Exception
                    Console.Error.WriteLine(path & ": " & ex.Message)
                End Try
            End If
        Next
    End Sub
End Module
