' Writes a few log lines into the folder given as the first argument and prints what was written.
Module Program
    Private WithEvents Log As SydaTia.SydaTia

    Sub Main(args As String())
        Log = New SydaTia.SydaTia(args(0), ".log")
        Log.Header = "time" + Log.DivChar + "type" + Log.DivChar + "body"
        Log.Add("started")
        Log.Add(SydaTia.SydaTia.ETYPE.SQL, "select 1")
        Log.Add("SCANNER", "code 4711")
        Log.Add(Now.AddSeconds(-5), "five seconds ago")
        Log.Flush()
        Console.WriteLine(Log.ToString())
    End Sub

    Private Sub Log_RaiseMsg(time As String, gubun As SydaTia.SydaTia.ETYPE, msg As String) Handles Log.RaiseMsg
        Console.WriteLine("RaiseMsg: " + time + " " + gubun.ToString() + " " + msg)
    End Sub
End Module
