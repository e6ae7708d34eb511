' Runs Main as faxptr does, on command files and stand-in fax server folders of the tests' own, and
' reads the jobs queued. Main reads its current folder, so the tests stand in one class, one at a time.
Public Class MainModuleTests
    Implements IDisposable

    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly Server As String = Path.Combine(Root, "server")

    Public Sub New()
        Directory.CreateDirectory(Server)
        Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Root, True)
    End Sub

    ' Runs Main while xdotool stands ready to close a faxptr message box, so that none blocks the
    ' test, and returns the jobs queued. With box set, a box must have been shown.
    Private Function Run(ByVal box As Boolean, ByVal ParamArray args() As String) As String()
        Using closer = Process.Start("xdotool", "search --sync --name faxptr key --window %1 Return")
            mainModule.Main(args)
            If box Then Assert.True(closer.WaitForExit(60000), "no message box was shown")
            If Not closer.HasExited Then closer.Kill()
        End Using
        Return Directory.GetFiles(Server).Select(Function(job) File.ReadAllText(job)).ToArray()
    End Function

    ' Each run writes the same command file, which a run that failed must have closed.
    Private Function Send(ByVal box As Boolean, ByVal ParamArray lines() As String) As String()
        Dim commands = Path.Combine(Root, "fax.txt")
        File.WriteAllLines(commands, lines)
        Return Run(box, commands)
    End Function

    Private Shared Sub Holds(ByVal job As String, ByVal ParamArray lines() As String)
        For Each line In lines
            Assert.Contains(Environment.NewLine & line & Environment.NewLine, Environment.NewLine & job)
        Next
    End Sub

    <Fact>
    Public Sub SendQueuesOneJobPerRecipient()
        Dim fields = {"Title", "Name", "City", "State", "Company", "Country", "Email", "FaxNumber", "HomePhone",
            "OfficeLocation", "OfficePhone", "StreetAddress", "TSID", "ZipCode", "BillingCode", "Department"}
        Dim jobs = Send(False, {"server=" & Server, "to=555 1234", "to=555 9876", "documentname=fax.txt",
            "subject=Alert", "text=A Few Lines", "text=", "text=A Closing Line"}.Concat(
            fields.Select(Function(field) "sender." & field.ToLower() & "=the " & field)).ToArray())

        Assert.Equal(2, jobs.Length)
        Holds(String.Join(Environment.NewLine, jobs), "Recipient=555 1234", "Recipient=555 9876")
        For Each job In jobs
            Holds(job, "DocumentName=fax.txt", "Subject=Alert", "CoverPageType=fcptNONE", "Priority=fptHIGH")
            Holds(job, fields.Select(Function(field) "Sender." & field & "=the " & field).ToArray())
            Assert.EndsWith(Environment.NewLine & "A Few Lines" & vbCrLf & vbCrLf & "A Closing Line" & vbCrLf, job)
        Next
    End Sub

    <Fact>
    Public Sub CommandRules()
        File.WriteAllText(Path.Combine(Root, "body.txt"), "The body.")
        Dim job = Send(False, "; a comment", "", " SERVER = " & Server, "To=1", "Subject=a=b",
            "covertype=Local", "covertype=odd", "priority=LOW", "priority=odd",
            "from=me@here.com", "body=" & Path.Combine(Root, "body.txt")).Single()

        Holds(job, "Subject=a=b", "CoverPageType=fcptLOCAL", "Priority=fptLOW",
            "ReceiptType=frtMAIL", "ReceiptAddress=me@here.com", "AttachFaxToReceipt=False")
        Assert.EndsWith("The body.", job)
    End Sub

    <Fact>
    Public Sub NoArgumentReadsTheDefaultFile()
        File.WriteAllLines("c:\docs\fax.txt", {"server=" & Server, "to=1"})
        Try
            Assert.Single(Run(False))
        Finally
            File.Delete("c:\docs\fax.txt")
        End Try
    End Sub

    <Fact>
    Public Sub FailuresShowABoxAndQueueNothing()
        Assert.Empty(Send(True, "server=" & Path.Combine(Root, "none"), "to=1"))
        Assert.Empty(Send(True, "server=" & Server, "to=1", "no equals sign"))
        Assert.Empty(Run(True, Path.Combine(Root, "none.txt")))
        Directory.SetCurrentDirectory(Root)
        Assert.Empty(Send(True, "server=" & Server, "to=1"))
    End Sub
End Class
