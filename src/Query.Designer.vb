<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Query
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.btRobot = New System.Windows.Forms.Button()
        Me.btReject = New System.Windows.Forms.Button()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Location = New System.Drawing.Point(29, 12)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.Size = New System.Drawing.Size(1232, 216)
        Me.RichTextBox1.TabIndex = 0
        Me.RichTextBox1.Text = "select * from INFORMATION_SCHEMA.TABLES"
        '
        'btRobot
        '
        Me.btRobot.Location = New System.Drawing.Point(1323, 12)
        Me.btRobot.Name = "btRobot"
        Me.btRobot.Size = New System.Drawing.Size(248, 72)
        Me.btRobot.TabIndex = 1
        Me.btRobot.Text = "Robot"
        Me.btRobot.UseVisualStyleBackColor = True
        '
        'btReject
        '
        Me.btReject.Location = New System.Drawing.Point(1323, 101)
        Me.btReject.Name = "btReject"
        Me.btReject.Size = New System.Drawing.Size(248, 72)
        Me.btReject.TabIndex = 2
        Me.btReject.Text = "Reject"
        Me.btReject.UseVisualStyleBackColor = True
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Location = New System.Drawing.Point(29, 247)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.RowTemplate.Height = 33
        Me.DataGridView1.Size = New System.Drawing.Size(1637, 761)
        Me.DataGridView1.TabIndex = 3
        '
        'Query
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(12.0!, 25.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1678, 1027)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.btReject)
        Me.Controls.Add(Me.btRobot)
        Me.Controls.Add(Me.RichTextBox1)
        Me.Name = "Query"
        Me.Text = "Query"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents RichTextBox1 As RichTextBox
    Friend WithEvents btRobot As Button
    Friend WithEvents btReject As Button
    Friend WithEvents DataGridView1 As DataGridView
End Class
