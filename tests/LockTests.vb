''' <summary>
''' Tests run the locking program through Start, passing a PDF path, owner password, user password,
''' key length and eight 0/1 permission flags. They then read the result back with the qpdf tool.
''' NewPdf gives each test its own blank PDF, Qpdf runs the tool, and AssertShows checks its
''' --show-encryption report line by line. The tests expect "1" after a lock and "0" after a
''' mistake.
''' </summary>
Public Class LockTests

    ' Starts the program as a user would; returns what it printed.
    Private Shared Function Start(ParamArray args As String()) As String
        Dim out As New IO.StringWriter
        Console.SetOut(out)
        ' Main's output lands in the StringWriter because Console.SetOut above points the console
        ' there; Trim drops the trailing newline so tests can compare the bare "1" or "0".
        H_PDFLock1.Module1.Main(args)
        Return out.ToString().Trim()
    End Function

    ' Runs the qpdf command; returns its exit code and output.
    Private Shared Function Qpdf(ParamArray args As String()) As (Code As Integer, Text As String)
        Dim p = Process.Start(New ProcessStartInfo("qpdf", args) With {.RedirectStandardOutput = True, .RedirectStandardError = True})
        Dim text = p.StandardOutput.ReadToEnd()
        ' Standard output is read to its end before waiting, so ExitCode is set once WaitForExit
        ' returns; only standard output comes back as Text.
        p.WaitForExit()
        Return (p.ExitCode, text)
    End Function

    Private Shared Function NewPdf() As String
        Dim file = IO.Path.GetTempFileName()
        ' GetTempFileName creates a zero-byte file, and qpdf --empty overwrites it with a blank
        ' PDF that has no pages.
        Qpdf("--empty", file)
        Return file
    End Function

    ' Asserts that qpdf, given the owner password, shows each line of the file's encryption.
    Private Shared Sub AssertShows(file As String, ParamArray lines As String())
        Dim shown = Qpdf("--show-encryption", "--password=owner", file).Text
        For Each line In lines
            Assert.Contains(line, shown)
        Next
    End Sub

    <Fact>
    Sub Locks128BitsWithEachPermissionAsAsked()
        Dim file = NewPdf()
        Assert.Equal("1", Start(file, "owner", "reader", "128", "1", "0", "0", "1", "0", "1", "0", "1"))
        ' R = 3 is the revision qpdf reports for a 128-bit key.
        AssertShows(file, "R = 3", "User password = reader", "extract for accessibility: allowed", "extract for any purpose: not allowed",
                    "print low resolution: allowed", "print high resolution: not allowed", "modify document assembly: not allowed",
                    "modify forms: allowed", "modify annotations: not allowed", "modify other: not allowed")
        Assert.NotEqual(0, Qpdf("--check", file).Code)
    End Sub

    <Fact>
    Sub Locks40BitsWithItsFourPermissions()
        Dim file = NewPdf()
        ' At 40 bits the revision is 2, which has only four permission bits, so only four
        ' permission lines are checked.
        Assert.Equal("1", Start(file, "owner", "reader", "40", "1", "0", "1", "0", "0", "0", "0", "0"))
        AssertShows(file, "R = 2", "print high resolution: allowed", "extract for any purpose: not allowed",
                    "modify other: allowed", "modify annotations: not allowed")
    End Sub

    <Fact>
    Sub MistakesPrintZeroAndChangeNothing()
        ' A random GUID file name gives a path that does not exist yet.
        Dim missing = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".pdf")
        Assert.Equal("0", Start(missing, "owner", "reader", "128", "1", "1", "1", "1", "1", "1", "1", "0"))
        Assert.False(IO.File.Exists(missing))
        Dim file = NewPdf()
        Dim before = IO.File.ReadAllBytes(file)
        ' The key length 64 is expected to make the program print 0 and leave the file's bytes
        ' exactly as they were.
        Assert.Equal("0", Start(file, "owner", "reader", "64", "1", "1", "1", "1", "1", "1", "1", "0"))
        Assert.Equal(before, IO.File.ReadAllBytes(file))
    End Sub

End Class
