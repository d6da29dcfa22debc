Public Class Query
    Private Sub BtRobot_Click(sender As Object, e As EventArgs) Handles btRobot.Click
        RunSql(Report.sql_conn)
    End Sub

    Private Sub BtReject_Click(sender As Object, e As EventArgs) Handles btReject.Click
        RunSql(Report.sql_connReject)
    End Sub

    ''' <summary>
    ''' Executes the text box contents as a query on the given connection; Fill opens a closed
    ''' connection and restores its state afterward, so callers need not open it.
    ''' </summary>
    Private Sub RunSql(conn As SqlConnection)
        Dim dt As New DataTable
        Try
            Dim sda As New SqlDataAdapter(RichTextBox1.Text, conn)
            sda.Fill(dt)
        Catch ex As Exception
            ' On any error the message is shown and the grid keeps its previous results.
            MsgBox(ex.Message)
            Exit Sub
        End Try
        DataGridView1.DataSource = dt
    End Sub

    Private Sub Query_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Outer size includes borders and title bar; design values give 1696 by 1058.
        Me.Width = DataGridView1.Right + 30
        Me.Height = DataGridView1.Bottom + 50
    End Sub
End Class
