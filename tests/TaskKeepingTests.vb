Imports System.IO
Imports System.Net
Imports System.Diagnostics
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports Xunit

Public Class TaskKeepingTests
    ''' <summary>
    ''' xUnit creates a new class instance for every fact, so each fact gets its own keeper.
    ''' </summary>
    Private ReadOnly keeper As New Pk18Az()

    <Fact>
    Public Sub TaskListAddsRemovesAndRefusesMistakes()
        Dim output = Capture(Sub()
                                 keeper.AddTask("Write report")
                                 keeper.AddTask("Call Bob")
                                 keeper.AddTask("   ")
                                 ' A spaces-only description and the out-of-range index 5 are both
                                 ' refused with console messages, not exceptions.
                                 keeper.RemoveTask(5)
                             End Sub)
        Assert.Contains("Error: Task description cannot be empty.", output)
        Assert.Contains("Error: Invalid task index.", output)
        Assert.Equal(2, keeper.GetTotalTaskCount())
        Assert.True(keeper.DoesTaskExist("Call Bob"))
        ' Indexes are zero-based, so 1 is the second task and 2 is past the end.
        Assert.Equal("Call Bob", keeper.GetTaskByIndex(1))
        Assert.Equal("Invalid Index", keeper.GetTaskByIndex(2))

        keeper.RemoveTask(0)
        Assert.False(keeper.DoesTaskExist("Write report"))
        Assert.Contains("1. Call Bob", Capture(AddressOf keeper.DisplayAllTasks))

        keeper.ClearAllTasks()
        Assert.Equal(0, keeper.GetTotalTaskCount())
        Assert.Contains("No tasks available.", Capture(AddressOf keeper.DisplayAllTasks))
    End Sub

    <Fact>
    Public Sub SearchTasksFindsTasksHoldingTheKeyword()
        keeper.AddTask("Write report")
        keeper.AddTask("Call Bob")
        keeper.AddTask("Print report")
        ' Matches keep their adding order, and Call Bob is left out.
        Assert.Equal({"Write report", "Print report"}, keeper.SearchTasks("report"))
        Assert.Empty(keeper.SearchTasks("Alice"))
    End Sub

    <Fact>
    Public Sub TasksSavedToAFileLoadBackAndAMissingFileIsReported()
        Dim path As String = System.IO.Path.GetTempFileName()
        keeper.AddTask("Write report")
        keeper.AddTask("Call Bob")
        keeper.SaveTasksToFile(path)

        Dim loaded As New Pk18Az()
        loaded.LoadTasksFromFile(path)
        File.Delete(path)
        Assert.Equal("Call Bob", loaded.GetTaskByIndex(1))
        Assert.Equal(2, loaded.GetTotalTaskCount())

        ' After the file is deleted, loading reports an error and keeps the two tasks already
        ' loaded.
        Assert.Contains("Error loading tasks:", Capture(Sub() loaded.LoadTasksFromFile(path)))
        Assert.Equal(2, loaded.GetTotalTaskCount())
    End Sub

    <Fact>
    Public Sub CommunicationLogKeepsTheLastEntry()
        Assert.Equal("No communication logs available.", keeper.GetLastLogEntry())
        keeper.LogCommunication("Called Bob")
        keeper.LogCommunication("Mailed Ann")
        ' Entries carry a prefix ending in ], and only the latest is returned.
        Assert.EndsWith("] Mailed Ann", keeper.GetLastLogEntry())
    End Sub

    <Fact>
    Public Sub TaskReportListsTasksAndLog()
        keeper.AddTask("Write report")
        keeper.LogCommunication("Called Bob")
        Dim report As String = keeper.GenerateTaskReport()
        Assert.Contains("=== Task Report ===" & Environment.NewLine & "1. Write report", report)
        Assert.Contains("=== Communication Log ===", report)
        Assert.Contains("] Called Bob", report)
    End Sub

    <Fact>
    Public Async Function ProcessTasksAsyncReportsProgress() As Task
        keeper.AddTask("Write report")
        keeper.AddTask("Call Bob")
        Dim progress As New List(Of Integer)()
        Await keeper.ProcessTasksAsync(Sub(percent) progress.Add(percent))
        ' Progress is the share of tasks done: 1 of 2 gives 50, and 2 of 2 gives 100.
        Assert.Equal({50, 100}, progress)
    End Function

    <Fact>
    Public Sub UserPreferencesAreSetAndOverwritten()
        keeper.SetUserPreference("theme", "light")
        keeper.SetUserPreference("theme", "dark")
        Assert.Equal("dark", keeper.GetUserPreference("theme"))
        Assert.Equal("Preference not found.", keeper.GetUserPreference("font"))
    End Sub

    <Fact>
    Public Sub SendEmailReachesTheStandInOverTls()
        Dim port As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim pemPath As String = Path.GetTempFileName()
        File.Delete(pemPath)

        Dim received As New Text.StringBuilder()
        Dim standIn As New Process()
        standIn.StartInfo = New ProcessStartInfo("dotnet", $"SmtpStandIn.dll {port} {pemPath}") With {
            .WorkingDirectory = AppContext.BaseDirectory, .RedirectStandardOutput = True}
        AddHandler standIn.OutputDataReceived, Sub(sender, e)
                                                   ' Output arrives on another thread, so the builder
                                                   ' is locked against WaitFor.
                                                   SyncLock received
                                                       received.AppendLine(e.Data)
                                                   End SyncLock
                                               End Sub
        standIn.Start()
        standIn.BeginOutputReadLine()
        Try
            Assert.True(WaitFor(received, "listening"), "the stand-in did not start")
            Dim standInCertificate = X509Certificate2.CreateFromPem(File.ReadAllText(pemPath))
            ServicePointManager.ServerCertificateValidationCallback = Function(sender, certificate, chain, errors) certificate.GetRawCertData().SequenceEqual(standInCertificate.RawData)
            Environment.SetEnvironmentVariable("SMTP_HOST", "localhost")
            Environment.SetEnvironmentVariable("SMTP_PORT", port.ToString())

            Dim output = Capture(Sub() keeper.SendEmail("bob@example.org", "Hello", "Body text"))
            Assert.Contains("Email sent to bob@example.org", output)
            Assert.True(WaitFor(received, "Body text"), received.ToString())
            Assert.Contains("Message to: bob@example.org", received.ToString())
            Assert.Contains("Subject: Hello", received.ToString())
        Finally
            ' These settings are process-wide, so they are undone even when an assertion fails.
            ServicePointManager.ServerCertificateValidationCallback = Nothing
            Environment.SetEnvironmentVariable("SMTP_HOST", Nothing)
            Environment.SetEnvironmentVariable("SMTP_PORT", Nothing)
            standIn.Kill()
            File.Delete(pemPath)
        End Try
    End Sub

    Private Shared Function WaitFor(received As Text.StringBuilder, text As String) As Boolean
        ' Polls up to 300 times, 100 ms apart, so about 30 seconds at most.
        For attempt As Integer = 1 To 300
            SyncLock received
                If received.ToString().Contains(text) Then Return True
            End SyncLock
            Threading.Thread.Sleep(100)
        Next
        Return False
    End Function
End Class
