' Query reaches Report's connections through Report's default instance, which the start makes the main window.
Public Class QueryTests
    <Fact>
    Sub RobotRunsTheSqlOnTheRobotDatabase()
        Using report = ReportWithRejects(Function() Global.JalveDor.My.MyProject.Forms.Report), query As New Query
            query.Show()
            query.RichTextBox1.Text = "select Barcode from tblRejectCaseLog order by Barcode"
            query.btRobot.PerformClick()
            ' Four rows: this SQL has no date filter, so yesterday's reject counts along with the
            ' three of today.
            Assert.Equal(4, query.DataGridView1.Rows.Count)
            Assert.Equal(Barcode(1, "01", Today.AddHours(8)), query.DataGridView1(0, 0).Value)
        End Using
    End Sub

    <Fact>
    Sub RejectRunsTheSqlOnTheRejectDatabase()
        Using report = ReportWithRejects(Function() Global.JalveDor.My.MyProject.Forms.Report), query As New Query
            query.Show()
            query.RichTextBox1.Text = "select compname from senzani_history order by tglproduksi"
            query.btReject.PerformClick()
            Assert.Equal(3, query.DataGridView1.Rows.Count)
            ' Ordered by tglproduksi, the second history row is the 09:00 verification, the one
            ' put in under OTHER-PC.
            Assert.Equal("OTHER-PC", query.DataGridView1(0, 1).Value)
        End Using
    End Sub
End Class
