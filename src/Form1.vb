' Loads tab-separated rows pasted into a text box into a database table through the Teradata
' provider. The button handler passes the user id, password, table name and pasted text to
' DataLoader.create_fill_table. Its record count or failure sets the status box and the attempt
' counter. On success the entry fields and connection settings are saved to .\Data.txt, which the
' Load handler reads back at startup into the shared data_source, database and uid fields.
' db_open_source, drop_table and upload_recs handle opening a session, counting and then dropping
' a table, and inserting typed rows described by a Spec.
Imports Teradata.Client.Provider
Imports System.IO
Public Class Form1
    Dim sw1 As New swatch
    Dim sw2 As New swatch
    Dim CENI_info() As CENI_data = {}
    Public myspec As Spec
    Public LoadCount As Integer = 0
    Public Loader As New DataLoader
    ''' <summary>
    ''' Taken from the password box only while the counter is 0; every later press reuses this
    ''' stored value whatever the box then holds.
    ''' </summary>
    Public Password As String
    Public pwd_candidate As String
    ''' <summary>
    ''' Counts successful loads this session; -1 marks a failed load, after which every button press
    ''' returns at once, so the program must be restarted.
    ''' </summary>
    Public number_of_pwd_successes As Integer = 0
    Public input_file As String

    ''' <summary>
    ''' Shared, so one value serves every Form1 instance; the Load handler fills these from
    ''' .\Data.txt and the button handler reads and saves them.
    ''' </summary>
    Friend Shared data_source As String
    Friend Shared uid As String
    Friend Shared database As String

    ''' <summary>
    ''' start resets and restarts the clock; dsp_time stops it and formats the elapsed time, and its
    ''' description argument does not enter the result.
    ''' </summary>
    Public Class swatch
        Public Clock As New Stopwatch
        Public Sub start()
            Clock.Reset()
            Clock.Start()

        End Sub
        Public Function dsp_time(ByVal description As String) As String
            Clock.Stop()
            Dim ts As TimeSpan = Clock.Elapsed
            ' 3725 elapsed seconds give "01:02:05"; ts.Hours is only the hour part, so whole days
            ' are not shown.
            Dim ToHMS As String = String.Format("{0:00}:{1:00}:{2:00}", ts.Hours, ts.Minutes, ts.Seconds)
            Return "(" + ToHMS + " sec.)"
        End Function
    End Class

    ''' <summary>
    ''' One entity row from a query result. CENI is always read; the other fields are filled only
    ''' when cust_view_mgmt_nbr is not null, and each null column keeps its default.
    ''' </summary>
    Public Class CENI_data
        Public is_CENI As Boolean = False
        Public CENI As Integer = -1
        Public CENI_nm As String = ""
        Public level_cd As String = ""
        Public is_trans As Boolean = False
        Public trans_dt As DateTime = Nothing
        Public globl_enti_nbr As Integer = -1
        Public globl_enti_nm As String = ""
        Public div_enti_nbr As Integer = -1
        Public div_enti_nm As String = ""
        Public cntry_enti_nbr As Integer = -1
        Public cntry_enti_nm As String = ""
        Public grp_enti_nbr As Integer = -1
        Public grp_enti_nm As String = ""
        Public sbgrp_enti_nbr As Integer = -1
        Public sbgrp_enti_nm As String = ""
        Public fac_enti_nbr As Integer = -1
        Public fac_enti_nm As String = ""
        Public cust_acct_nbr As String = ""

        Public Sub New(ByVal drv As DataRowView)
            ' Read before the null check, so a null ceni throws, since Convert.ToInt32 cannot
            ' convert DBNull.
            CENI = Convert.ToInt32(drv("ceni"))
            If Not IsDBNull(drv("cust_view_mgmt_nbr")) Then
                is_CENI = True
                If Not IsDBNull(drv("ceni_nm")) Then
                    CENI_nm = Convert.ToString(drv("ceni_nm"))
                End If
                If Not IsDBNull(drv("level_cd")) Then
                    level_cd = Convert.ToString(drv("level_cd"))
                End If
                ' True only for the exact string "Y"; "y" or any other value leaves it False.
                If Not IsDBNull(drv("is_trans")) AndAlso Convert.ToString(drv("is_trans")) = "Y" Then
                    is_trans = True
                End If
                If Not IsDBNull(drv("trans_dt")) Then
                    trans_dt = Convert.ToDateTime(drv("trans_dt"))
                End If
                If Not IsDBNull(drv("globl_enti_nbr")) Then
                    globl_enti_nbr = Convert.ToInt32(drv("globl_enti_nbr"))
                End If
                If Not IsDBNull(drv("globl_enti_nm")) Then
                    globl_enti_nm = Convert.ToString(drv("globl_enti_nm"))
                End If
                If Not IsDBNull(drv("div_enti_nbr")) Then
                    div_enti_nbr = Convert.ToInt32(drv("div_enti_nbr"))
                End If
                If Not IsDBNull(drv("div_enti_nm")) Then
                    div_enti_nm = Convert.ToString(drv("div_enti_nm"))
                End If
                If Not IsDBNull(drv("cntry_enti_nbr")) Then
                    cntry_enti_nbr = Convert.ToInt32(drv("cntry_enti_nbr"))
                End If
                If Not IsDBNull(drv("cntry_enti_nm")) Then
                    cntry_enti_nm = Convert.ToString(drv("cntry_enti_nm"))
                End If
                If Not IsDBNull(drv("grp_enti_nbr")) Then
                    grp_enti_nbr = Convert.ToInt32(drv("grp_enti_nbr"))
                End If
                If Not IsDBNull(drv("grp_enti_nm")) Then
                    grp_enti_nm = Convert.ToString(drv("grp_enti_nm"))
                End If
                If Not IsDBNull(drv("sbgrp_enti_nbr")) Then
                    sbgrp_enti_nbr = Convert.ToInt32(drv("sbgrp_enti_nbr"))
                End If
                If Not IsDBNull(drv("sbgrp_enti_nm")) Then
                    sbgrp_enti_nm = Convert.ToString(drv("sbgrp_enti_nm"))
                End If
                If Not IsDBNull(drv("fac_enti_nbr")) Then
                    fac_enti_nbr = Convert.ToInt32(drv("fac_enti_nbr"))
                End If
                If Not IsDBNull(drv("fac_enti_nm")) Then
                    fac_enti_nm = Convert.ToString(drv("fac_enti_nm"))
                End If
                If Not IsDBNull(drv("cust_acct_nbr")) Then
                    cust_acct_nbr = Convert.ToString(drv("cust_acct_nbr"))
                End If
            End If
        End Sub
    End Class

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles btnPressed.Click

        ' Overwrites the uid loaded from Data.txt, so the box text decides the login user.
        uid = txtEntry1.Text
        pwd_candidate = txtEntry2.Text

        ' A negative counter means an earlier load failed; the stored password is then never
        ' retried.
        If number_of_pwd_successes < 0 Then
            Exit Sub
        ElseIf number_of_pwd_successes = 0 Then
            Password = pwd_candidate
        ElseIf number_of_pwd_successes = 1 Then
            ' Masks the box after the first success; Password is not reassigned here, so the
            ' asterisks are never sent.
            txtEntry2.Text = "************************"
        Else 'number_of_pwd_successes > 1
            'we know the password is good so use it
        End If

        sw2.start()
        input_file = txtEntry4.Text
        ' User box plus suffix box, e.g. "AB1" and "tmp" give table AB1_tmp.
        Dim tar_tb = txtEntry1.Text + "_" + txtEntry3.Text
        Dim ok As Integer = 0

        ' A result of -1 means failure, with its cause in Loader.last_error; any other result is the
        ' record count.
        ok = Loader.create_fill_table(Form1.data_source, database, uid, Password, tar_tb, input_file)
        If ok < 0 Then
            number_of_pwd_successes = -1
            txtEntry5.Text = "Err: Ck Settings. Ck your password. Relogin required. Exit and restart this program." + Environment.NewLine + Loader.last_error
        Else
            number_of_pwd_successes += 1

            ' Str puts a leading space before a positive number, giving "Loaded 5 records"; IIf
            ' returns Object, hence ToString, and ok of 0 or 1 gets no "s".
            txtEntry5.Text = "Success: Loaded" + Str(ok) + " record" + IIf(ok > 1, "s", "").ToString + " into table " + Environment.NewLine + database + "." + tar_tb

            ' Field order matches what Form1_Load reads back as fields(0) to fields(4); the path
            ' is relative to the working directory.
            IO.File.WriteAllText(".\Data.txt", String.Join("|", {txtEntry1.Text, txtEntry3.Text, data_source, database, uid}))
        End If
    End Sub

    ''' <summary>
    ''' Reads the whole file and splits it on commas; line breaks and spaces stay inside the pieces,
    ''' and an empty file yields one empty element.
    ''' </summary>
    Public Function get_input_cenis(ByVal input_file As String) As String()
        'returns array of input cenis obtained from input file
        Dim input_cenis_array() As String = {}
        sw1.start()
        Dim input_cenis As String = ""
        Dim sr As StreamReader = New StreamReader(input_file)
        input_cenis = sr.ReadToEnd
        sr.Close()
        sr.Dispose()
        input_cenis_array = input_cenis.Split(",")
        ' Stops sw1; the returned text is discarded.
        sw1.dsp_time("load input CENIs")
        Return input_cenis_array
    End Function

    ''' <summary>
    ''' Counts the rows first and hands the count back through rows_uploaded, then drops the table;
    ''' a missing table makes the count query throw before the drop.
    ''' </summary>
    Public Sub drop_table(ByRef cmdEDW As TdCommand, ByVal table_name As String, ByRef rows_uploaded As Integer)
        cmdEDW.CommandText = "select count(*) from " + table_name
        rows_uploaded = Convert.ToInt32(cmdEDW.ExecuteScalar())
        cmdEDW.CommandText = "drop table " + table_name
        cmdEDW.ExecuteNonQuery()
    End Sub
    ''' <summary>
    ''' Returns an already opened connection and a command with empty text through the ByRef
    ''' arguments; pooling is off, so each call opens its own session.
    ''' </summary>
    Public Sub db_open_source(ByRef connEDW As TdConnection, ByRef cmdEDW As TdCommand, ByVal data_source As String, database As String, uid As String, pwd As String, sql_cmd_timeout As Integer)
        'passes back info to open auditdata
        Dim builder As TdConnectionStringBuilder = New TdConnectionStringBuilder()

        builder.DataSource = data_source
        builder.UserId = uid
        builder.Password = pwd
        builder.Database = database
        builder.SessionCharacterSet = "ASCII"
        builder.SessionMode = "DEFAULT"
        builder.PortNumber = 1025
        builder.UseXViews = False
        builder.ConnectionPooling = False
        builder.ResponseBufferSize = 65535
        builder.ConnectionTimeout = 240
        connEDW = New TdConnection(builder.ConnectionString)
        connEDW.Open()
        cmdEDW = New TdCommand("", connEDW)
        cmdEDW.CommandTimeout = sql_cmd_timeout
    End Sub
    ''' <summary>
    ''' "$1,234.50" becomes "1234.50"; commas are removed as thousands separators.
    ''' </summary>
    Private Function removeDollarSign(ceni As String) As String
        Return ceni.Replace("$", "").Replace(" ", "").Replace(",", "")
    End Function
    ''' <summary>
    ''' Converts each tab-separated record in CENIs to the column types in myspec, collects the rows
    ''' in a DataTable and inserts them with one adapter Update.
    ''' </summary>
    Public Sub upload_recs(ByRef cmdEDW As TdCommand, ByVal table_name As String, ByVal CENIs() As String, myspec As Spec)

        'uploads info into table
        'ceni_info==input cenis, extract pertinent columns and stuff them into table_name
        Dim ncolumns As Integer = myspec.ncolumns
        Dim dt As DataTable = New DataTable()
        Dim tda As TdDataAdapter = Nothing
        Dim row As DataRow = Nothing
        Dim cmdInsert As TdCommand = Nothing
        Dim outparam As TdParameter = Nothing

        'populate data table with data
        cmdEDW.CommandText = "select "
        For j2 As Integer = 0 To ncolumns - 1
            If (j2 > 0) Then
                cmdEDW.CommandText += " , "
            End If
            cmdEDW.CommandText += " " + myspec.col(j2).name + " "
        Next
        ' Filling from this query gives the DataTable exactly the spec columns; rows already in
        ' the table come back Unchanged, so Update does not resend them.
        cmdEDW.CommandText += " from " + table_name
        tda = New TdDataAdapter(cmdEDW)
        ' Makes the columns provider types such as TdDecimal and TdDate, which the conversion loop
        ' below assigns.
        tda.ReturnProviderSpecificTypes = True
        ' 0 lets the provider choose the largest batch it can send.
        tda.UpdateBatchSize = 0
        tda.Fill(dt)

        'initialize insert command
        cmdInsert = cmdEDW.Connection.CreateCommand
        cmdInsert.CommandText = "insert into " + table_name
        cmdInsert.CommandText += " ( "
        For j3 As Integer = 0 To ncolumns - 1
            If (j3 > 0) Then
                cmdInsert.CommandText += " , "
            End If
            cmdInsert.CommandText += myspec.col(j3).name + " "
        Next
        cmdInsert.CommandText += " ) "
        cmdInsert.CommandText += " values ("
        For j4 As Integer = 0 To ncolumns - 1
            If (j4 > 0) Then
                cmdInsert.CommandText += ","
            End If
            cmdInsert.CommandText += "?"
        Next
        ' Columns a and b give "insert into t ( a  , b  )  values (?,?)".
        cmdInsert.CommandText += ")"

        'create input params for insert
        For js As Integer = 0 To ncolumns - 1
            ' Each placeholder is bound to its row column by SourceColumn, in the same order as
            ' the column list.
            outparam = New TdParameter()
            outparam.SourceColumn = myspec.col(js).name
            outparam.TdType = myspec.col(js).type
            outparam.IsNullable = True
            If (myspec.col(js).type = TdType.Decimal) Then
                outparam.Precision = 38
                ' Decimal columns use precision 38 and the spec's decimal_m as scale.
                outparam.Scale = Convert.ToByte(myspec.col(js).decimal_m)
            End If
            cmdInsert.Parameters.Add(outparam)
        Next
        cmdInsert.UpdatedRowSource = UpdateRowSource.OutputParameters
        tda.InsertCommand = cmdInsert

        'loop through cenis and load
        Dim is_money As Boolean = False
        ' Last index, not a count.
        Dim nrecs As Integer = CENIs.Length - 1
        Dim cs As String
        Dim rec As String = ""
        Dim firstrowisheader As Boolean = myspec.firstrowisheader
        Dim lastrowisblank As Boolean = myspec.lastrowisblank
        Dim j5 As Integer
        Dim j6 As Integer = 0
        Try
            For j5 = 0 To nrecs
                rec = CENIs(j5)
                ' Skips the header record and the last record, which is empty when the pasted text
                ' ends with a line break.
                If (firstrowisheader And j5 = 0) OrElse
                   (lastrowisblank And j5 = nrecs) Then
                    'do nothing
                Else
                    Dim cells As String() = rec.Split(vbTab)
                    ' The thrown message is caught below and rethrown with the row number.
                    If cells.Length <> myspec.ncolumns Then
                        Throw New Exception("Err: nColumns not same as header.")
                    End If
                    row = dt.NewRow()
                    For j6 = 0 To myspec.ncolumns - 1

                        Dim typ As TdType = myspec.col(j6).type
                        Dim nm As String = myspec.col(j6).name
                        is_money = myspec.col(j6).ismoney
                        Dim xls_cel_val As String = cells(j6)
                        ' A decimal or bigint cell that fails to convert is left unset, so the
                        ' column is inserted as null without any error.
                        If typ = TdType.Decimal Then
                            Dim x As TdDecimal
                            Try
                                If is_money Then
                                    cs = removeDollarSign(xls_cel_val)
                                Else
                                    cs = xls_cel_val
                                End If
                                x = Convert.ToDecimal(cs)
                                row(nm) = x
                            Catch ex As Exception
                                'do nothing; db more tolerant than xls, divergence can occur
                            End Try
                        ElseIf typ = TdType.BigInt Then
                            Dim b_i As TdDecimal
                            Try
                                b_i = Convert.ToInt64(xls_cel_val)
                                row(nm) = b_i
                            Catch ex As Exception
                            End Try
                        ElseIf (typ = TdType.Date) Then
                            ' An empty date becomes a null date; CDate throws on unparsable text,
                            ' which the outer handler reports with the cell position.
                            If xls_cel_val = "" Then
                                row(nm) = TdDate.Null
                            Else
                                row(nm) = CType(CDate(xls_cel_val), TdDate)
                            End If
                        ElseIf (typ = TdType.VarChar) Then
                            ' An empty text cell stays null rather than an empty string; columns
                            ' of any other type are never set.
                            If (xls_cel_val <> "") Then
                                row(nm) = xls_cel_val
                            End If
                        End If
                    Next
                    dt.Rows.Add(row)
                End If
            Next
            'ends nrecs loop
        Catch ex As Exception When ex.Message = "Err: nColumns not same as header."
            Throw New Exception(String.Format("Err: nColumns not same as header in row {0} ", (j5 + 1).ToString))
        Catch ex As Exception
            ' The row and column are reported 1-based (j5 = 2, j6 = 0 give cell [3,1]).
            Throw New Exception(String.Format("Err: Excel type wrong around Cell [{0},{1}] ", (j5 + 1).ToString(), (j6 + 1).ToString))
        End Try

        ' Sends only the rows added above, as inserts, through cmdInsert.
        tda.Update(dt)

    End Sub
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'stop any hacking
        Dim stop_date As DateTime = CDate("2025-12-12")
        ' Closes the form once the current time is past the fixed stop_date.
        If stop_date < DateTime.Now Then Me.Close()


        ' ck if the file exists if so read the db_src_host and db_nm


        txtEntry4.Text = "Paste" + vbTab + "Excel" + vbTab + "Here" + vbCrLf + "1" + vbTab + "2" + vbTab + "3"
        Try
            ' A missing file or fewer than five fields throws, and the catch below places setup
            ' instructions in the user box.
            Dim fields() As String = File.ReadAllText(".\Data.txt").Split("|")
            txtEntry1.Text = fields(0)
            txtEntry3.Text = fields(1)
            data_source = fields(2)
            database = fields(3)
            uid = fields(4)
            ' Replaces fields(0) with the uid field, so the user box shows the saved user id.
            txtEntry1.Text = uid
        Catch ex As Exception
            txtEntry1.Text = "create .\Data.txt  containing AB123456|ab123456_tmp|dbserver.example|ui_results_db|AB123456|    "
        End Try

    End Sub

    Private Sub SettingsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SettingsToolStripMenuItem.Click
        Settings.Show()
    End Sub

    Private Sub txtEntry2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtEntry2.KeyPress
        ' Pressing Enter in the password box triggers the load button.
        If (e.KeyChar = vbCr) Then
            btnPressed.PerformClick()
        End If
    End Sub


    Private Sub txtEntry1_TextChanged(sender As Object, e As EventArgs) Handles txtEntry1.TextChanged

    End Sub
End Class
