<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Report as the program starts it, on the rows that the tests put in both databases through the stand-in.
Module Db
    ReadOnly Today As Date = Date.Today

    ' A new working folder holding the Config.xml that ships with the program; the form is made there and shown, so its
    ' Load reads that Config.xml.
    Function Open(Of T As Form)(make As Func(Of T)) As T
        Dim folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Config.xml"), Path.Combine(folder, "Config.xml"))
        Directory.SetCurrentDirectory(folder)
        Dim form = make()
        form.Show()
        Return form
    End Function

    Sub Execute(conn As SqlConnection, sql As String, ParamArray values() As String)
        Using cmd As New SqlCommand(sql, conn)
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            conn.Open()
            cmd.ExecuteNonQuery()
            conn.Close()
        End Using
    End Sub

    Function Barcode(no As Integer, cp As String, day As Date) As String
        Return "PRD," & no.ToString("D18") & day.ToString("yyMMdd") & "0000" & cp & day.ToString("HHmmss")
    End Function

    Sub PutReject(report As Report, no As Integer, cp As String, time As Date, weight As String)
        Execute(report.sql_conn, "insert into tblRejectCaseLog values (@p0, @p1, @p2, 'Underweight')",
                time.ToString("yyyy-MM-dd HH:mm:ss"), weight, Barcode(no, cp, time))
    End Sub

    Sub PutVerified(report As Report, computer As String, cp As String, time As Date, weight As String)
        Execute(report.sql_connReject, "insert into senzani_history values (@p0, @p1, @p2, @p3, @p4)",
                computer, time.ToString("yyyy-MM-dd HH:mm:ss"), cp, weight, time.AddMinutes(5).ToString("yyyy-MM-dd HH:mm:ss"))
    End Sub

    ' CP 01: two rejects, only the first verified on this computer (the second on another); CP 02: one reject,
    ' verified; and one reject of yesterday.
    Function ReportWithRejects(Optional make As Func(Of Report) = Nothing) As Report
        Dim report = Open(If(make, Function() New Report))
        report.ckAuto.Checked = False
        Execute(report.sql_conn, "delete from tblRejectCaseLog")
        Execute(report.sql_connReject, "delete from senzani_history")
        PutReject(report, 1, "01", Today.AddHours(8), "10.50")
        PutReject(report, 2, "01", Today.AddHours(9), "11.00")
        PutReject(report, 3, "02", Today.AddHours(10), "20.00")
        PutReject(report, 4, "02", Today.AddHours(-2), "21.00")
        PutVerified(report, My.Computer.Name, "01", Today.AddHours(8), "10.40")
        PutVerified(report, "OTHER-PC", "01", Today.AddHours(9), "11.10")
        PutVerified(report, My.Computer.Name, "02", Today.AddHours(10), "20.20")
        Return report
    End Function

    ' Runs the window's events, timers among them, for a while or until done says so.
    Sub Pump(seconds As Double, Optional done As Func(Of Boolean) = Nothing)
        Dim until = Now.AddSeconds(seconds)
        While Now < until AndAlso (done Is Nothing OrElse Not done())
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub
End Module
