Public Class ReportTests
    <Fact>
    Sub LoadEncryptsPlainPasswordsAndReadsThemBack()
        Using first = Open(Function() New Report)
            ' By now Load has rewritten Config.xml so the plain password no longer appears in it,
            ' yet the built connection string still carries that password in clear.
            Dim config = File.ReadAllText("Config.xml")
            Assert.DoesNotContain("jalve-dor", config)
            Assert.Contains("<Password>", config)
            Assert.Contains("pwd=jalve-dor;", first.sql_conn.ConnectionString)
            first.Close()
            Using second As New Report
                second.Show()
                ' A second Load leaves the file exactly as the first left it, so an already
                ' encrypted password is read back rather than encrypted again.
                Assert.Equal(config, File.ReadAllText("Config.xml"))
                Assert.Contains("pwd=jalve-dor;database=Robot", second.sql_conn.ConnectionString)
                Assert.Contains("pwd=jalve-dor;database=Reject", second.sql_connReject.ConnectionString)
            End Using
        End Using
    End Sub

    <Fact>
    Sub RefreshListsTodaysRejectsWithTheirVerificationAndCountsPerCP()
        Using report = ReportWithRejects()
            ' CP 02's reject gets a second verification; the three rows and the single Verified
            ' for CP 02 asserted below show that this adds neither a row nor a count.
            PutVerified(report, My.Computer.Name, "02", Today.AddHours(10), "20.20")
            report.btRefresh.PerformClick()
            Dim rows = report.DataGridView1.Rows
            ' Three rows: yesterday's seeded reject falls outside the dates shown.
            Assert.Equal(3, rows.Count)
            Assert.Equal("01", rows(0).Cells("CP").Value)
            Assert.Equal(10.4D, CDec(rows(0).Cells("VerifiedBerat").Value))
            Assert.Equal(Today.AddHours(8).AddMinutes(5), CDate(rows(0).Cells("VerifiedWaktu").Value))
            ' Row 1 is CP 01's 09:00 reject, whose only verification was made on OTHER-PC, so it
            ' is expected to show none.
            Assert.Equal(DBNull.Value, rows(1).Cells("VerifiedBerat").Value)
            Assert.Equal(20.2D, CDec(rows(2).Cells("VerifiedBerat").Value))
            Dim counts = report.DataGridView2.Rows
            ' CP 01 has 2 rejects against 1 verification and CP 02 has 1 of each; the counts come
            ' back as strings.
            Assert.Equal({"01", "2", "1"}, {counts(0).Cells("CP").Value, counts(0).Cells("Reject").Value, counts(0).Cells("Verified").Value})
            Assert.Equal({"02", "1", "1"}, {counts(1).Cells("CP").Value, counts(1).Cells("Reject").Value, counts(1).Cells("Verified").Value})

            ' Characters 4 to 21 of the barcode are the 18-digit number that follows "PRD,", here
            ' 000000000000000003, and filtering on it leaves one reject and one CP.
            report.TextBox1.Text = Barcode(3, "02", Today.AddHours(10)).Substring(4, 18)
            report.btRefresh.PerformClick()
            Assert.Equal(1, report.DataGridView1.Rows.Count)
            Assert.Equal(1, report.DataGridView2.Rows.Count)
        End Using
    End Sub

    <Fact>
    Sub ColoursTheUnverifiedRejectsAndTheCPsWhoseCountsDiffer()
        Using report = ReportWithRejects()
            report.btRefresh.PerformClick()
            Pump(5, Function() Not report.tmColor.Enabled)
            Dim colours = From row As DataGridViewRow In report.DataGridView1.Rows Select row.DefaultCellStyle.BackColor
            ' Only the 09:00 reject lacks a verification here, so only it turns pink. In the
            ' second grid, CP 01 (2 rejects against 1 verified) is pink, while CP 02 (1 and 1)
            ' stays plain.
            Assert.Equal({Color.Empty, Color.Pink, Color.Empty}, colours.ToArray())
            colours = From row As DataGridViewRow In report.DataGridView2.Rows Select row.DefaultCellStyle.BackColor
            Assert.Equal({Color.Pink, Color.Empty}, colours.ToArray())
        End Using
    End Sub

    <Fact>
    Sub RefreshAndColoursTakeMoreRejectsThanAShortCounts()
        Using report = ReportWithRejects()
            Execute(report.sql_conn, "delete from tblRejectCaseLog")
            PutReject(report, 1, "01", Today.AddHours(8), "10.50")
            For i = 1 To 15
                ' Fifteen doublings of one row give 2^15 = 32768 rejects, one more than a Short
                ' can hold.
                Execute(report.sql_conn, "insert into tblRejectCaseLog select * from tblRejectCaseLog")
            Next
            report.btRefresh.PerformClick()
            Assert.Equal(32768, report.DataGridView1.Rows.Count)
            ' Every copy is the verified 08:00 reject, so both counts reach 32768.
            Assert.Equal({"32768", "32768"}, {report.DataGridView2.Rows(0).Cells("Reject").Value, report.DataGridView2.Rows(0).Cells("Verified").Value})
            ' The colouring gets up to 60 seconds to finish over 32768 rows, and the test fails if
            ' tmColor is still enabled after that.
            Pump(60, Function() Not report.tmColor.Enabled)
            Assert.False(report.tmColor.Enabled)
        End Using
    End Sub

    <Fact>
    Sub SaveCsvWritesTheVisibleColumnsWithCommasAsDots()
        Using report = ReportWithRejects()
            report.btRefresh.PerformClick()
            Dim file = Path.GetFullPath("rejects.csv")
            Assert.True(report.save_csv(file, report.DataGridView1, FileMode.Create, 0))
            Dim lines = IO.File.ReadAllLines(file)
            Assert.Equal(4, lines.Length)
            Assert.Equal("CP,Waktu Reject,Berat Actual,Barcode,Berat Verified,Waktu Verify", lines(0))
            ' lines(2) is CP 01's 09:00 reject, and the comma in its barcode is written as a dot.
            Assert.StartsWith("01," & Today.AddHours(9).ToString() & ",11.00,PRD.000000000000000002", lines(2))
            ' That reject has no verification here, so its last two fields are empty and the line
            ' ends in two commas.
            Assert.EndsWith(",,", lines(2))
        End Using
    End Sub

    <Fact>
    Sub AutoRefreshShowsTodayOnlyWhileTicked()
        Using report = ReportWithRejects()
            ' Auto refresh is off here, because ReportWithRejects unticks it, so the dates set to
            ' yesterday stay as they are and no refresh fills the grid.
            report.dtDari.Value = Today.AddDays(-1)
            report.dtHingga.Value = Today.AddDays(-1)
            Pump(4)
            Assert.Equal(Today.AddDays(-1), report.dtDari.Value.Date)
            Assert.Equal(0, report.DataGridView1.Rows.Count)

            ' Ticking auto refresh moves both dates back to today and refreshes, which brings back
            ' today's three rejects.
            report.ckAuto.Checked = True
            Pump(4, Function() report.DataGridView1.Rows.Count > 0)
            Assert.Equal(Today, report.dtDari.Value.Date)
            Assert.Equal(Today, report.dtHingga.Value.Date)
            Assert.Equal(3, report.DataGridView1.Rows.Count)
        End Using
    End Sub
End Class
