''' <summary>
''' Buffers timestamped log lines in memory and appends them to one text file per day, named with
''' the yyMMdd date under BaseDirectory. Each Add overload ends in a path that switches files when
''' the date changes, drops a line identical to the previous one, buffers it, flushes when a
''' threshold is crossed, and raises RaiseMsg for listeners. Flush writes the header once for a new
''' file, then the buffer, and resets the counters. ToString reads back the current day's file.
''' </summary>
Public Class SydaTia
    Private file As System.IO.FileInfo
    Private buffer As System.Text.StringBuilder

    Public Event RaiseMsg(time As String, gubun As ETYPE, msg As String)
    Public Enum ETYPE
        STARTUP
        SHUTDOWN
        [ERROR]
        [NORMAL]
        NETWORK
        KEYBOARD
        MOUSE
        PROCESS
        USERCONTROL
        BARCODE
        VISION
        PRINTER
        MOTION
        SQL
        RS232
        DATABASE
        ETC
        CALC
    End Enum
    Public Function GetBuffer() As String
        Return buffer.ToString
    End Function
    Public Property DivChar As Char
    Public Property Header As String
    Public Property FlushCount As Integer
    Private CurCount As Integer = 0
    Private setdate As String = ""
    Public FlushTime As DateTime = Now
    Public Property BaseDirectory As String
    Public Property BaseExt As String
    Private LastData As String = ""
    Public Sub New(Optional BaseDir As String = "", Optional _BaseExt As String = ".txt")

        ' An empty BaseDir falls back to a Log folder beside the application.
        If BaseDir = "" Then BaseDir = My.Application.Info.DirectoryPath + "\Log"
        Me.BaseDirectory = BaseDir
        Me.BaseExt = _BaseExt
        setdate = Date.Now.ToString("yyMMdd")
        file = New System.IO.FileInfo(Me.BaseDirectory + "\" + setdate + _BaseExt)
        ' The folder is created up front because Flush appends with WriteAllText, which needs the
        ' directory to exist.
        If file.Directory.Exists = False Then file.Directory.Create()
        buffer = New System.Text.StringBuilder
        DivChar = vbTab
        Header = ""
        FlushCount = 10
        LogEnable = True
    End Sub
    Public Property LogEnable As Boolean
    '주어진 시간과 문자열을 추가한다.
    Public Sub Add(bodymsg As String, Optional autof As Boolean = False)
        If LogEnable = False Then Exit Sub
        Me.Add(ETYPE.NORMAL, bodymsg, autof)
    End Sub
    Public Sub Add(TYPE As ETYPE, bodymsg As String, Optional autof As Boolean = False)
        If LogEnable = False Then Exit Sub
        Me.Add(TYPE.ToString, bodymsg, autof)
    End Sub
    Public Sub Add(TYPE As String, bodymsg As String, Optional autof As Boolean = False)
        If LogEnable = False Then Exit Sub

        ' On a date change, pending lines are flushed to the old day's file before the file is
        ' switched, so they stay with their own day.
        If setdate <> Now.ToString("yyMMdd") Then
            Me.Flush()
            setdate = Now.ToString("yyMMdd")
            file = New System.IO.FileInfo(Me.BaseDirectory + "\" + setdate + Me.BaseExt)
        End If
        Dim date1 As Date = Now
        ' Milliseconds are zero-padded to three digits and the type is padded to 20 characters,
        ' which keeps the columns aligned.
        Dim msg As String = date1.ToString("yy-MM-dd HH:mm:ss") + "." + date1.Millisecond.ToString("000") + DivChar +
                            TYPE.PadRight(20) + DivChar + bodymsg

        ' The timestamp includes milliseconds, so only a repeat with the same type and body in the
        ' same millisecond is dropped.
        If msg <> LastData Then
            CurCount += 1
            buffer.AppendLine(msg)
            LastData = msg
            ' With a tab separator, one line is 45 characters plus the body, so a body over 55
            ' characters passes the 100-character limit alone. With the default FlushCount of 10,
            ' the eleventh buffered line forces a flush.
            If autof OrElse buffer.Length > 100 OrElse TYPE = "ERROR" OrElse CurCount > FlushCount Then Flush()
            Dim msgType As ETYPE
            ' TryParse here is case-sensitive. Names that don't match are reported as ETC, but the
            ' written line keeps the raw string.
            If Not [Enum].TryParse(TYPE, msgType) Then msgType = ETYPE.ETC
            RaiseEvent RaiseMsg(date1.ToString("yy-MM-dd HH:mm:ss") + "." + date1.Millisecond.ToString("000"), msgType, bodymsg)
        End If

    End Sub
    Public Sub Add(DataTime As DateTime, Msg As String, Optional autof As Boolean = False)
        If LogEnable = False Then Exit Sub
        ' The caller's timestamp picks the file, so an earlier day's time switches back to that
        ' day's file.
        If setdate <> DataTime.ToString("yyMMdd") Then
            Me.Flush()
            setdate = DataTime.ToString("yyMMdd")
            file = New System.IO.FileInfo(Me.BaseDirectory + "\" + setdate + Me.BaseExt)
        End If
        ' Lines from this overload have no milliseconds and no type column.
        Dim logLine As String = DataTime.ToString("yy-MM-dd HH:mm:ss") + DivChar + Msg
        If logLine <> LastData Then
            CurCount += 1
            buffer.AppendLine(logLine)
            LastData = logLine
            If autof OrElse buffer.Length > 100 OrElse CurCount > FlushCount Then Flush()
            RaiseEvent RaiseMsg(DataTime.ToString("yy-MM-dd HH:mm:ss") + "." + DataTime.Millisecond.ToString("000"), ETYPE.NORMAL, Msg)
        End If
    End Sub
    Public Function Flush() As Boolean
        Try
            ' The header is written only while the day's file doesn't exist yet.
            If System.IO.File.Exists(file.FullName) = False AndAlso Header <> "" Then
                My.Computer.FileSystem.WriteAllText(file.ToString(), Header + vbCrLf, True)
            End If
            ' If a write throws, the buffer and count are kept, so the lines are retried on the
            ' next Flush.
            My.Computer.FileSystem.WriteAllText(file.ToString, buffer.ToString(), True)
            buffer = New System.Text.StringBuilder
            FlushTime = Now
            CurCount = 0
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Public Overrides Function ToString() As String
        Dim temp As String
        Try
            ' If reading fails, for example because the file doesn't exist yet, an empty string is
            ' returned.
            temp = My.Computer.FileSystem.ReadAllText(file.FullName())
        Catch ex As Exception
            temp = ""
        End Try
        Return temp
    End Function
End Class
