Imports Xunit

Public Class SydaTiaTests
    ''' <summary>
    ''' xUnit builds a new class instance for each test, so every test gets its own empty folder
    ''' under the temp path and no file carries over between tests.
    ''' </summary>
    Private ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "sydatia-" + Guid.NewGuid().ToString("N"))

    Private Function LogFile(day As Date) As String
        ' Gives the path the tests expect for a log made with only a folder: one file per day,
        ' named yyMMdd with a .txt extension, e.g. 2020-01-02 gives 200102.txt.
        Return IO.Path.Combine(Folder, day.ToString("yyMMdd") + ".txt")
    End Function

    <Fact>
    Public Sub S1_AddWritesTimedTypedLinesUnderHeader()
        Dim log As New SydaTia.SydaTia(Folder)
        log.Header = "HEAD"
        log.Add("plain")
        log.Add(SydaTia.SydaTia.ETYPE.SQL, "select 1")
        ' The trailing True makes the lines readable straight from disk without a Flush call,
        ' including the two lines added before it.
        log.Add("SCANNER", "code", True)
        Dim lines = IO.File.ReadAllLines(LogFile(Today))
        Assert.Equal("HEAD", lines(0))
        ' Timed lines carry the time down to milliseconds, then a tab, then the type padded to 20
        ' characters (NORMAL plus 14 spaces), then a tab and the text.
        Assert.Matches("^\d\d-\d\d-\d\d \d\d:\d\d:\d\d\.\d{3}\tNORMAL {14}\tplain$", lines(1))
        Assert.EndsWith(vbTab + "SQL                 " + vbTab + "select 1", lines(2))
        Assert.EndsWith(vbTab + "SCANNER             " + vbTab + "code", lines(3))
    End Sub

    <Fact>
    Public Sub S2_AddAtTimeWritesIntoThatDatesFile()
        Dim log As New SydaTia.SydaTia(Folder)
        ' Adding with an explicit time expects seconds only and no type column, and the line goes
        ' into the file named for that time's date, not today's.
        log.Add(New Date(2020, 1, 2, 3, 4, 5), "old", True)
        Assert.Equal("20-01-02 03:04:05" + vbTab + "old" + Environment.NewLine, IO.File.ReadAllText(LogFile(New Date(2020, 1, 2))))
    End Sub

    <Fact>
    Public Sub S3_RaiseMsgTellsEachLineAndUnknownTypesComeAsEtc()
        Dim log As New SydaTia.SydaTia(Folder)
        Dim got As New List(Of String)
        ' SCANNER is written to the file as given, but handlers receive it as ETC, because a
        ' string type that is not an ETYPE value arrives as ETC.
        AddHandler log.RaiseMsg, Sub(time, gubun, msg) got.Add(gubun.ToString() + " " + msg)
        log.Add(SydaTia.SydaTia.ETYPE.MOTION, "moved")
        log.Add("SCANNER", "code", True)
        Assert.Equal({"MOTION moved", "ETC code"}, got)
    End Sub

    <Fact>
    Public Sub S4_GetBufferHoldsUnwrittenLinesAndToStringTheFile()
        Dim log As New SydaTia.SydaTia(Folder)
        log.Add("waiting")
        Assert.Contains("waiting", log.GetBuffer())
        ' ToString reads the day's file, so it is empty while the line is only buffered.
        Assert.Equal("", log.ToString())
        Assert.True(log.Flush())
        Assert.Equal("", log.GetBuffer())
        Assert.Contains("waiting", log.ToString())
    End Sub

    <Fact>
    Public Sub S5_DisabledLogWritesAndRaisesNothing()
        Dim log As New SydaTia.SydaTia(Folder)
        Dim raised = False
        AddHandler log.RaiseMsg, Sub(time, gubun, msg) raised = True
        log.LogEnable = False
        log.Add("off", True)
        log.Add(SydaTia.SydaTia.ETYPE.ERROR, "off")
        log.Add(Now, "off", True)
        Assert.False(raised)
        Assert.False(IO.File.Exists(LogFile(Today)))
    End Sub

    <Fact>
    Public Sub LinesWaitUntilAFlushRuleHolds()
        Dim log As New SydaTia.SydaTia(Folder)
        log.Add("short")
        Assert.NotEqual("", log.GetBuffer())
        log.Add(SydaTia.SydaTia.ETYPE.ERROR, "failed")
        ' An ERROR line flushes at once, but a lower-case "error" string type does not, and
        ' neither does a short plain line; a 60-character message does.
        Assert.Equal("", log.GetBuffer())
        log.Add("error", "lower case is no error")
        Assert.NotEqual("", log.GetBuffer())
        log.Add(New String("x"c, 60))
        Assert.Equal("", log.GetBuffer())
        log.FlushCount = 2
        log.Add("1")
        log.Add("2")
        Assert.NotEqual("", log.GetBuffer())
        ' With FlushCount 2, two buffered lines still wait and the third writes them out.
        log.Add("3")
        Assert.Equal("", log.GetBuffer())
    End Sub

    <Fact>
    Public Sub HeaderOnlyStartsANewFile()
        Dim log As New SydaTia.SydaTia(Folder)
        log.Header = "HEAD"
        log.Add("one", True)
        log.Add("two", True)
        Dim lines = IO.File.ReadAllLines(LogFile(Today))
        Assert.Equal(3, lines.Length)
        Assert.Single(lines, "HEAD")
    End Sub

    <Fact>
    Public Sub RepeatedLineIsSkipped()
        Dim log As New SydaTia.SydaTia(Folder)
        Dim count = 0
        AddHandler log.RaiseMsg, Sub(time, gubun, msg) count += 1
        ' Taking the time once makes both lines identical, so the second is dropped and raises
        ' nothing.
        Dim at = Now
        log.Add(at, "same")
        log.Add(at, "same")
        Assert.Equal(1, count)
        Assert.Equal(1, log.GetBuffer().Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries).Length)
    End Sub

    <Fact>
    Public Sub DayChangeWritesBufferedLinesIntoTheirOwnDay()
        Dim log As New SydaTia.SydaTia(Folder)
        Dim yesterday = Now.AddDays(-1)
        log.Add(yesterday, "late")
        ' A line from a later day first writes the buffered lines of the earlier day into that
        ' day's file.
        log.Add("today")
        Assert.Contains("late", IO.File.ReadAllText(LogFile(yesterday)))
        Assert.DoesNotContain("late", log.GetBuffer())
        Assert.Contains("today", log.GetBuffer())
    End Sub
End Class
