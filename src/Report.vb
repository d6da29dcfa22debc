Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' A Windows Forms report that matches reject records from one SQL Server database against weight
''' verifications from a second one, for a chosen date range. Report_Load reads Config.xml, turns
''' the stored passwords back into plain text with Decrypt, and builds the two connections.
''' BtRefresh_Click uses those connections to fill a detail grid and a per-CP summary grid, then
''' starts tmColor so rows are coloured only after both grids are bound. Button1 exports the visible
''' detail columns through save_csv. Timer1 can repeat the refresh for today's date.
''' </summary>
Public Class Report
    Public mode As String = ""
    Public strpath As String = Directory.GetCurrentDirectory
    ''' <summary>
    ''' Both connections are replaced in Report_Load; the adapters in BtRefresh_Click open and close
    ''' them on each Fill.
    ''' </summary>
    Public sql_conn As New SqlConnection
    Public sql_connReject As New SqlConnection

    Private Sub BtRefresh_Click(sender As Object, e As EventArgs) Handles btRefresh.Click

        ' Tanggal, Waktu and CP are cut from fixed positions of the barcode, and the len filter
        ' drops barcodes too short to hold them. VerifiedBerat and VerifiedWaktu start as typed
        ' null columns that the matching loop fills later. The upper bound is the day after
        ' dtHingga, so choosing the same day in both pickers covers that whole day.
        Dim sda As New SqlDataAdapter("select SUBSTRING(barcode,23,6)Tanggal,SUBSTRING(barcode,35,6)Waktu,SUBSTRING(barcode,33,2)CP,
        dtmReject,ActualWeight,Barcode,RejectReason,convert(decimal(10,2),null,0) VerifiedBerat,convert(datetime,null,0)VerifiedWaktu from tblRejectCaseLog where 
        len(barcode)>35 and barcode like '%' + @barcode + '%' and dtmreject>='" & dtDari.Value.ToString("yyyy-MM-dd") & "' and dtmreject<'" & dtHingga.Value.AddDays(1).ToString("yyyy-MM-dd") & "' order by SUBSTRING(barcode,33,2),dtmreject", sql_conn)
        sda.SelectCommand.Parameters.AddWithValue("@barcode", TextBox1.Text)

        Dim dt1 As New DataTable
        sda.Fill(dt1)

        ' Style 120 gives "yyyy-mm-dd hh:mi:ss". Removing the dashes and taking 6 characters from
        ' position 3 gives yymmdd. Removing the colons and taking 6 characters from position 12
        ' gives hhmiss. This lets the values be compared as text with the barcode substrings. Only
        ' rows from this machine are read, and the range runs two days past dtHingga so that
        ' verifications made after a reject still match.
        Dim sda1 As New SqlDataAdapter("select substring(replace(convert(varchar(30),tglproduksi,120),'-',''),3,6)tanggal,substring(replace(convert(varchar(30),tglproduksi,120),':',''),12,6)waktu,
        cp,berat VerifiedBerat,tgltransaksi from senzani_history where compname='" & My.Computer.Name & "' and tgltransaksi>='" & dtDari.Value.ToString("yyyy-MM-dd") & "' and tgltransaksi<'" & dtHingga.Value.AddDays(2).ToString("yyyy-MM-dd") & "' order by tgltransaksi", sql_connReject)
        Dim dt2 As New DataTable
        sda1.Fill(dt2)

        ' Each reject is compared with every verification on date, time and CP. dt2 is ordered by
        ' tgltransaksi, so when several verifications match, the latest one is the value left in
        ' the row. Looking up "Tanggal" in dt2 finds its lowercase "tanggal" column because
        ' DataTable column lookup falls back to a case-insensitive match.
        For i As Int32 = 1 To dt1.Rows.Count
            For j As Int32 = 1 To dt2.Rows.Count
                With dt1.Rows(i - 1)
                    If .Item("Tanggal").ToString = dt2.Rows(j - 1).Item("Tanggal").ToString And
                        .Item("Waktu").ToString = dt2.Rows(j - 1).Item("Waktu").ToString And
                        .Item("CP").ToString = dt2.Rows(j - 1).Item("CP").ToString Then
                        .Item("VerifiedBerat") = dt2.Rows(j - 1).Item("VerifiedBerat").ToString
                        .Item("VerifiedWaktu") = dt2.Rows(j - 1).Item("tgltransaksi").ToString
                    End If
                End With
            Next
        Next

        DataGridView1.DataSource = dt1

        ' Tanggal, Waktu and RejectReason stay in dt1 for the matching and the summary but are
        ' hidden, which also keeps them out of the CSV export.
        DataGridView1.Columns("Tanggal").Visible = False
        DataGridView1.Columns("dtmReject").Width = 150
        DataGridView1.Columns("dtmReject").DefaultCellStyle.Format = "dd MMM yyyy HH:mm:ss"
        DataGridView1.Columns("dtmReject").HeaderText = "Waktu Reject"
        DataGridView1.Columns("VerifiedWaktu").Width = 150
        DataGridView1.Columns("Barcode").Width = 300

        DataGridView1.Columns("VerifiedBerat").Width = 80
        DataGridView1.Columns("VerifiedBerat").HeaderText = "Berat Verified"
        DataGridView1.Columns("VerifiedBerat").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        DataGridView1.Columns("ActualWeight").Width = 80
        DataGridView1.Columns("ActualWeight").HeaderText = "Berat Actual"
        DataGridView1.Columns("ActualWeight").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        DataGridView1.Columns("VerifiedWaktu").DefaultCellStyle.Format = "dd MMM yyyy HH:mm:ss"
        DataGridView1.Columns("VerifiedWaktu").HeaderText = "Waktu Verify"
        DataGridView1.Columns("Waktu").Visible = False

        DataGridView1.Columns("Waktu").Visible = False
        DataGridView1.Columns("RejectReason").Visible = False

        ' Holds one summary row per CP, with untyped (string) columns for the reject count and the
        ' verified count.
        Dim dt3 As New DataTable
        dt3.Columns.Add("CP")
        dt3.Columns.Add("Reject")
        dt3.Columns.Add("Verified")

        ' Collects distinct CPs in order of first appearance, and dt1 is already sorted by CP.
        ' Both counts start at 0.
        For i As Int32 = 1 To dt1.Rows.Count
            Dim find = False
            For j As Int32 = 1 To dt3.Rows.Count
                If dt1.Rows(i - 1).Item("CP").ToString = dt3.Rows(j - 1).Item("CP") Then
                    find = True
                    Exit For
                End If
            Next
            If find = False Then
                dt3.Rows.Add(dt1.Rows(i - 1).Item("CP").ToString, 0, 0)
            End If
        Next

        ' Reject counts every dt1 row of the CP. Verified counts a reject once if at least one
        ' verification matches it, because Exit For stops after the first match. For example, 5
        ' rejects of which 3 have a match give Reject 5 and Verified 3.
        For i As Int16 = 1 To dt3.Rows.Count
            For j As Int32 = 1 To dt1.Rows.Count
                If dt1.Rows(j - 1).Item("CP").ToString = dt3.Rows(i - 1)("CP") Then

                    dt3.Rows(i - 1).Item("Reject") = Int(dt3.Rows(i - 1).Item("Reject")) + 1

                    For k As Int32 = 1 To dt2.Rows.Count
                        If dt2.Rows(k - 1).Item("CP").ToString = dt1.Rows(j - 1).Item("CP") And
                            dt2.Rows(k - 1).Item("Tanggal").ToString = dt1.Rows(j - 1).Item("Tanggal") And
                        dt2.Rows(k - 1).Item("Waktu").ToString = dt1.Rows(j - 1).Item("Waktu") Then
                            dt3.Rows(i - 1).Item("Verified") = Int(dt3.Rows(i - 1).Item("Verified")) + 1
                            Exit For
                        End If
                    Next
                End If
            Next
        Next
        DataGridView2.DataSource = dt3
        ' Colouring is deferred to tmColor's tick, which runs after the grids have been bound.
        tmColor.Enabled = True
    End Sub

    ''' <summary>
    ''' Writes each character as one byte XORed with var, so XORing the file again with the same var
    ''' restores the text. Only visible columns are written, and CRLF ends each line. Create writes
    ''' a header line of header texts first. Other modes open the file as given and append rows
    ''' only. The function returns False when the file can't be opened (after showing the message)
    ''' or when the grid has no rows, and returns True otherwise.
    ''' </summary>
    Function save_csv(ByVal filename As String, ByVal dg As DataGridView, ByVal mode As FileMode, ByVal var As Byte) As Boolean
        Dim fs As FileStream
        Try
            fs = New FileStream(filename, mode)
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Function
        End Try

        Try
            If mode = FileMode.Create Then
                'tulis header
                For col As Integer = 0 To dg.Columns.Count - 1
                    If dg.Columns(col).Visible Then
                        ' Line breaks inside a header text are removed so that a header stays on
                        ' one CSV line.
                        For c As Integer = 1 To dg.Columns(col).HeaderText.Replace(vbCrLf, "").Length
                            fs.WriteByte(Asc(Microsoft.VisualBasic.Mid(dg.Columns(col).HeaderText.Replace(vbCrLf, ""), c, 1)) Xor var)
                        Next
                        If col <> dg.Columns.Count - 1 Then
                            fs.WriteByte(Asc(",") Xor var) 'koma sbg pemisah
                        End If
                    End If
                Next
                fs.WriteByte(Asc(vbCr) Xor var)                     'new line
                fs.WriteByte(Asc(vbLf) Xor var)                     'new line
            End If

            If dg.RowCount = 0 Then
                fs.Close()
                Exit Function
            End If
            For row As Integer = 1 To dg.RowCount
                For col As Integer = 0 To dg.Columns.Count - 1
                    If dg.Columns(col).Visible Then
                        For c As Integer = 1 To dg(col, row - 1).Value.ToString.Length
                            Dim s As Char = Microsoft.VisualBasic.Mid(dg(col, row - 1).Value.ToString, c, 1)
                            ' Commas inside a value become dots so they can't split the field.
                            If s = "," Then
                                s = "."
                            End If
                            fs.WriteByte(Asc(s) Xor var)
                        Next
                        If col <> dg.Columns.Count - 1 Then
                            fs.WriteByte(Asc(",") Xor var) 'koma sbg pemisah
                        End If
                    End If
                Next
                fs.WriteByte(Asc(vbCr) Xor var)                     'new line
                fs.WriteByte(Asc(vbLf) Xor var)                     'new line
            Next
        Finally
            fs.Close()
        End Try
        Return True
    End Function

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If DataGridView1.RowCount = 0 Then
            MsgBox("Tabel kosong, pilih tanggal yang diinginkan dan tekan SHOW")
            Exit Sub
        End If
        SaveFileDialog1.DefaultExt = "csv"
        SaveFileDialog1.Filter = "Excel files (*.csv)|*.csv"
        If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The return value is not checked. A failure to open the file has already been
            ' reported by save_csv.
            save_csv(SaveFileDialog1.FileName, DataGridView1, FileMode.Create, 0)
        End If
    End Sub

    ''' <summary>
    ''' The timer turns itself off, so it colours the grids once per refresh. A summary row turns
    ''' pink when its two counts differ, compared as text. A detail row turns pink when
    ''' VerifiedBerat is still null, because DBNull converts to an empty string.
    ''' </summary>
    Private Sub TmColor_Tick(sender As Object, e As EventArgs) Handles tmColor.Tick
        tmColor.Enabled = False
        For a As Int16 = 1 To DataGridView2.Rows.Count
            With DataGridView2
                If .Item("Verified", a - 1).Value.ToString <> .Item("Reject", a - 1).Value.ToString Then
                    .Rows(a - 1).DefaultCellStyle.BackColor = Color.Pink
                End If
            End With
        Next
        For a As Int32 = 1 To DataGridView1.Rows.Count
            With DataGridView1
                If .Item("VerifiedBerat", a - 1).Value.ToString = "" Then
                    .Rows(a - 1).DefaultCellStyle.BackColor = Color.Pink
                End If
            End With
        Next
        ' Mono repaints no row whose style changes.
        Me.Invalidate(True)
    End Sub

    ''' <summary>
    ''' Reverses Encrypt: it uses the same fixed IV, derives the key from passPhrase and salt, and
    ''' works in AES/Rijndael CBC mode. The call throws on text that isn't Base64 or wasn't
    ''' encrypted with the same key, and Report_Load relies on that to spot passwords still stored
    ''' in plain text.
    ''' </summary>
    Function Decrypt(ByVal cipherText As String,
    ByVal passPhrase As String, saltvalue As String) As String
        Dim hashAlgorithm As String = "SHA1"
        Dim passwordIterations As Integer = 2
        Dim initVector As String = "@1B2c3D4e5F6g7H8"
        Dim keySize As Integer = 256

        Dim initVectorBytes As Byte()
        initVectorBytes = Encoding.ASCII.GetBytes(initVector)

        Dim saltValueBytes As Byte()
        saltValueBytes = Encoding.ASCII.GetBytes(saltvalue)

        Dim cipherTextBytes As Byte()
        cipherTextBytes = Convert.FromBase64String(cipherText)

        ' Rfc2898DeriveBytes is PBKDF2. It must use the same passphrase, salt and iteration count
        ' as Encrypt, or the key won't match.
        Dim password As New Rfc2898DeriveBytes _
        (passPhrase, saltValueBytes, passwordIterations)

        Dim keyBytes As Byte()
        ' 256 / 8 gives a key of 32 bytes.
        keyBytes = password.GetBytes(keySize / 8)

        Dim symmetricKey As New RijndaelManaged
        symmetricKey.Mode = CipherMode.CBC

        Dim decryptor As ICryptoTransform
        decryptor = symmetricKey.CreateDecryptor _
        (keyBytes, initVectorBytes)

        Dim memoryStream As New MemoryStream(cipherTextBytes)

        Dim cryptoStream As CryptoStream
        cryptoStream = New CryptoStream _
        (memoryStream, decryptor, CryptoStreamMode.Read)

        Dim plainTextBytes As Byte()
        ' The plain text is never longer than the cipher text, because padding only adds bytes.
        ' Reading into a buffer of the cipher length therefore fits, and decryptedByteCount trims
        ' off the unused tail.
        ReDim plainTextBytes(cipherTextBytes.Length - 1)

        Dim decryptedByteCount As Integer
        decryptedByteCount = cryptoStream.Read _
        (plainTextBytes, 0, plainTextBytes.Length)

        memoryStream.Close()
        cryptoStream.Close()

        Dim plainText As String
        plainText = Encoding.UTF8.GetString(plainTextBytes, 0, decryptedByteCount)

        Return plainText
    End Function

    Function EncryptPassword(Password As String) As String
        'Encrypt the password
        Dim newPassword As String = Encrypt(Password, "YOUR_PASSPHRASE", "YOUR_SALT_VALUE", False)
        ' Drops the last two characters of the Base64 result before returning it.
        newPassword = Mid(newPassword, 1, newPassword.Length - 2)
        Return newPassword
    End Function

    ''' <summary>
    ''' Encodes plainText as UTF-8 and encrypts it with a key from PBKDF2 and the fixed IV in CBC
    ''' mode, then returns Base64. The output always holds whole 16-byte blocks, so even an empty
    ''' string gives one padded block.
    ''' </summary>
    Function Encrypt(ByVal plainText As String, ByVal PassPhrase As String, ByVal SaltValue As String, Optional ToInteger As Boolean = False) As String
        Dim hashAlgorithm As String = "SHA1"
        Dim passwordIterations As Integer = 2
        Dim initVector As String = "@1B2c3D4e5F6g7H8"
        Dim keySize As Integer = 256

        Dim initVectorBytes As Byte()
        initVectorBytes = Encoding.ASCII.GetBytes(initVector)

        Dim saltValueBytes As Byte()
        saltValueBytes = Encoding.ASCII.GetBytes(SaltValue)

        Dim plainTextBytes As Byte()
        plainTextBytes = Encoding.UTF8.GetBytes(plainText)

        Dim password As New Rfc2898DeriveBytes _
        (PassPhrase, saltValueBytes, passwordIterations)

        Dim keyBytes As Byte()
        keyBytes = password.GetBytes(keySize / 8)

        Dim symmetricKey As New RijndaelManaged
        symmetricKey.Mode = CipherMode.CBC

        Dim encryptor As ICryptoTransform
        encryptor = symmetricKey.CreateEncryptor _
        (keyBytes, initVectorBytes)

        Dim memoryStream As New MemoryStream
        Dim cryptoStream As CryptoStream
        cryptoStream = New CryptoStream(memoryStream, encryptor, _
        CryptoStreamMode.Write)

        cryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length)
        ' FlushFinalBlock writes the padded last block. Without it, ToArray would miss the final
        ' bytes.
        cryptoStream.FlushFinalBlock()

        Dim cipherTextBytes As Byte()
        cipherTextBytes = memoryStream.ToArray()

        memoryStream.Close()
        cryptoStream.Close()

        Dim cipherText As String
        cipherText = Convert.ToBase64String(cipherTextBytes)

        Return cipherText
    End Function

    Private Sub Report_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim ds As New DataSet
        ' strpath is the working directory captured when the form was created, so Config.xml is
        ' looked up there.
        ds.ReadXml(strpath + "\Config.xml")

        Dim servername As String = ds.Tables(0).Rows(0)("Servername")
        Dim username As String = ds.Tables(0).Rows(0)("Username")
        Dim password As String = ds.Tables(0).Rows(0)("Password")
        Dim dbname As String = ds.Tables(0).Rows(0)("Database")

        Dim servernameReject As String = ds.Tables(0).Rows(0)("ServernameReject")
        Dim usernameReject As String = ds.Tables(0).Rows(0)("UsernameReject")
        Dim passwordReject As String = ds.Tables(0).Rows(0)("PasswordReject")
        Dim dbnameReject As String = ds.Tables(0).Rows(0)("DatabaseReject")

        ' If the stored password won't decrypt, it is taken as plain text and used as it is. The
        ' config is rewritten with its encrypted form, so the next load decrypts it.
        Try
            password = Decrypt(password, "YOUR_PASSPHRASE", "YOUR_SALT_VALUE")
        Catch ex As Exception
            ds.Tables(0).Rows(0)("Password") = Encrypt(password, "YOUR_PASSPHRASE", "YOUR_SALT_VALUE")
            ds.WriteXml(strpath + "\Config.xml")
        End Try

        Try
            passwordReject = Decrypt(passwordReject, "YOUR_PASSPHRASE", "YOUR_SALT_VALUE")
        Catch ex As Exception
            ds.Tables(0).Rows(0)("PasswordReject") = Encrypt(passwordReject, "YOUR_PASSPHRASE", "YOUR_SALT_VALUE")
            ds.WriteXml(strpath + "\Config.xml")
        End Try


        Dim connStr = "Server=" + servername + ";uid=" + username + ";pwd=" + password + ";database=" + dbname
        ' An empty user name switches to Windows integrated authentication.
        If username = "" Then
            connStr = "Server=" + servername + ";integrated security=SSPI;database=" + dbname
        End If
        sql_conn = New SqlConnection(connStr)

        connStr = "Server=" + servernameReject + ";uid=" + usernameReject + ";pwd=" + passwordReject + ";database=" + dbnameReject
        If usernameReject = "" Then
            connStr = "Server=" + servernameReject + ";integrated security=SSPI;database=" + dbnameReject
        End If
        sql_connReject = New SqlConnection(connStr)
        ' The Query form opens only when one command-line argument is exactly "query".
        If My.Application.CommandLineArgs.Contains("query") Then Query.Show()

        ' The form is sized to the designer positions of Button1 and DataGridView1, with 30 and 50
        ' pixel margins.
        Me.Width = Button1.Right + 30
        Me.Height = DataGridView1.Bottom + 50
    End Sub

    ''' <summary>
    ''' Keeps both grids stretched to the form, using the same right and bottom margins as in
    ''' Report_Load.
    ''' </summary>
    Private Sub Report_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        DataGridView2.Width = Me.Width - DataGridView2.Left - 30
        DataGridView2.Height = Me.Height - DataGridView2.Top - 50
        DataGridView1.Height = Me.Height - DataGridView1.Top - 50
    End Sub

    ''' <summary>
    ''' The timer is switched off while the refresh runs, so a slow query can't let ticks pile up.
    ''' When ckAuto is checked, both pickers move to today before the refresh is triggered.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        If ckAuto.Checked Then
            dtDari.Value = Now
            dtHingga.Value = Now
            btRefresh.PerformClick()
        End If
        Timer1.Enabled = True
    End Sub

End Class
