Imports System.Configuration
Imports System.IO
Imports System.Net
Imports bindingSourceDataGridView1
Imports Xunit

''' <summary>
''' Each test starts its own Python server, opens Form1 against it and kills the server in a Finally
''' block, so a failed assertion still stops the process.
''' </summary>
Public Class Form1Tests

    ''' <summary>
    ''' Starts the SQL Server stand-in of stubs/ on a free port, serving the given script of stubs/ (none: an empty database), and points
    ''' the program's ConnectionString setting at it.
    ''' </summary>
    Private Shared Function StartServer(ByVal ParamArray script As String()) As Process
        ' Binding to port 0 makes the OS pick a free port; the listener is stopped at once so the
        ' Python server can bind that port.
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim stubs As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs"))
        ' Every argument is quoted so paths with spaces reach python3 whole; the script paths
        ' follow sqlserver.py, and the port comes last.
        Dim server As Process = Process.Start("python3", String.Join(" ", {"sqlserver.py"}.Concat(script).Select(Function(s) """" & Path.Combine(stubs, s) & """")) & " " & port)
        ' My.MySettings is reached by reflection through Form1's assembly; Default is a Shared
        ' property, hence GetValue(Nothing).
        Dim settingsType As Type = GetType(Form1).Assembly.GetType("bindingSourceDataGridView1.My.MySettings")
        Dim settings As SettingsBase = CType(settingsType.GetProperty("Default").GetValue(Nothing), SettingsBase)
        settings("ConnectionString") = "Initial Catalog=Northwind;User ID=sa;Password=;Data Source=127.0.0.1," & port
        ' Polls up to 50 times, 100 ms apart (about 5 seconds); the first accepted connection
        ' returns the process, and the probe client is disposed.
        For attempt As Integer = 1 To 50
            Try
                Using client As New Sockets.TcpClient("127.0.0.1", port)
                    Return server
                End Using
            Catch ex As Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New TimeoutException("The stand-in did not start.")
    End Function

    <Fact>
    Public Sub ShowsTheCustomersTable()
        Dim server As Process = StartServer("Northwind.sql")
        Try
            Using form As New Form1()
                form.Show()
                Dim grid As DataGridView = CType(form.Controls("DataGridView1"), DataGridView)
                Assert.Equal({"CustomerID", "CompanyName", "ContactName", "City", "Country"},
                             grid.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.HeaderText))
                ' The CASTE row has an empty ContactName, which joins as nothing between two
                ' pipes; the Where drops the grid's new-row placeholder.
                Assert.Equal({"ALFAC|Alfaces Comércio|Ana Souza|São Paulo|Brazil",
                              "BORDO|Bordo Trading|Peter Lang|Berlin|Germany",
                              "CASTE|Castelo Foods||Lisboa|Portugal",
                              "DUNES|Dunes Market|Mary Hale|Seattle|USA"},
                             grid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(
                                 Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) c.Value))))
            End Using
        Finally
            server.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub ShowsTheMessageAndAnEmptyGridWhenTheQueryFails()
        ' With no script the database is empty, so the form's query fails.
        Dim server As Process = StartServer()
        Dim boxes As Integer = 0
        ' A WinForms Timer ticks only while the UI thread pumps messages, such as inside a modal
        ' message box, so it can close and count every window other than Form1.
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) TypeOf f IsNot Form1).ToList()
                                        boxes += 1
                                        box.Close()
                                    Next
                                End Sub
        Try
            closer.Start()
            Using form As New Form1()
                form.Show()
                ' Exactly one message box must have appeared while the form loaded.
                Assert.Equal(1, boxes)
                ' Zero columns shows that nothing was bound to the grid after the failure.
                Assert.Equal(0, CType(form.Controls("DataGridView1"), DataGridView).Columns.Count)
            End Using
        Finally
            closer.Dispose()
            server.Kill()
        End Try
    End Sub

End Class
