Imports Teradata.Client.Provider

' Runs against the Teradata stand-in: stubs/teradata-server.sh TESTER tdpass1 starts it.
Public Class LoadTests
    Inherits InFolder

    Private Const Server As String = "localhost", Db As String = "ui_results_db", User As String = "TESTER", Pwd As String = "tdpass1"
    ''' <summary>
    ''' A header and three rows, ending in a line break so the split gives a blank last line; by
    ''' Spec, name is VarChar, count BigInt (gamma's blank cell is skipped), price money Decimal
    ''' with two decimals, and day Date.
    ''' </summary>
    Private Const Pasted As String = "name" & vbTab & "count" & vbTab & "price" & vbTab & "day" & vbCrLf &
        "alpha" & vbTab & "42" & vbTab & "$1,234.50" & vbTab & "2024-01-05" & vbCrLf &
        "beta" & vbTab & "-7" & vbTab & "$3.00" & vbTab & "2024-02-29" & vbCrLf &
        "gamma" & vbTab & "" & vbTab & "$0.25" & vbTab & "" & vbCrLf

    ' The table's rows as the server holds them, one line each, ordered.
    Private Shared Function Rows(table As String) As String()
        ' db_open_source fills in conn and cmd, which start as Nothing and are used afterwards, so
        ' they must be passed by reference.
        Dim conn As TdConnection = Nothing, cmd As TdCommand = Nothing
        Dim dt As New DataTable()
        Call New DataLoader().db_open_source(conn, cmd, Server, Db, User, Pwd, 60)
        cmd.CommandText = "select * from """ & table & """ order by 1"
        Call New TdDataAdapter(cmd).Fill(dt)
        conn.Close()
        ' Each row becomes one line joined by |: dates are written as yyyy-MM-dd and DBNull turns
        ' into an empty string, so gamma's blank count and day give "gamma||0.25|", while the
        ' numeric column keeps its scale, so $1,234.50 reads back as 1234.50.
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(
            Function(v) If(TypeOf v Is Date, CDate(v).ToString("yyyy-MM-dd"), v.ToString())))).ToArray()
    End Function

    Private Shared Function NewForm(pwd As String) As Form1
        Form1.data_source = Server
        Form1.database = Db
        Dim f As New Form1()
        f.txtEntry1.Text = User
        f.txtEntry2.Text = pwd
        f.txtEntry3.Text = "tbl"
        f.txtEntry4.Text = Pasted
        Return f
    End Function

    <Fact>
    Public Sub ButtonLoadsThePastedRowsAndAgainReplacesThem()
        Dim f = NewForm(Pwd)
        Raise(f, "Button1_Click", EventArgs.Empty)
        ' The table name is the user, an underscore and txtEntry3, placed under the database, so
        ' TESTER and tbl give ui_results_db.TESTER_tbl.
        Assert.Equal("Success: Loaded 3 records into table " & Environment.NewLine & "ui_results_db.TESTER_tbl", f.txtEntry5.Text)
        Assert.Equal({"alpha|42|1234.50|2024-01-05", "beta|-7|3.00|2024-02-29", "gamma||0.25|"}, Rows("TESTER_tbl"))
        ' The settings file is rewritten only after this successful load, with the user in both
        ' the first and the last field.
        Assert.Equal("TESTER|tbl|localhost|ui_results_db|TESTER", File.ReadAllText(".\Data.txt"))

        ' A second paste with other columns replaces the table entirely: the old rows and the
        ' count, price and day columns are gone.
        f.txtEntry4.Text = "name" & vbTab & "note" & vbCrLf & "delta" & vbTab & "new" & vbCrLf
        Raise(f, "Button1_Click", EventArgs.Empty)
        Assert.Equal("Success: Loaded 1 record into table " & Environment.NewLine & "ui_results_db.TESTER_tbl", f.txtEntry5.Text)
        Assert.Equal({"delta|new"}, Rows("TESTER_tbl"))

        f.txtEntry4.Text = "name" & vbCrLf
        Raise(f, "Button1_Click", EventArgs.Empty)
        ' A header-only paste still creates the table, and the message says "record" for a count
        ' of 0 as well as 1.
        Assert.Equal("Success: Loaded 0 record into table " & Environment.NewLine & "ui_results_db.TESTER_tbl", f.txtEntry5.Text)
        Assert.Empty(Rows("TESTER_tbl"))
    End Sub

    <Fact>
    Public Sub AFailedLoadShowsItsCause()
        Dim f = NewForm(Pwd)
        ' Rows are counted from 1 with the header as row 1, so the one-cell line "2" is row 3.
        f.txtEntry4.Text = "a" & vbTab & "b" & vbCrLf & "1" & vbTab & "x" & vbCrLf & "2" & vbCrLf
        Raise(f, "Button1_Click", EventArgs.Empty)
        Assert.EndsWith(Environment.NewLine & "Err: nColumns not same as header in row 3 ", f.txtEntry5.Text)
    End Sub

    <Fact>
    Public Sub WrongPasswordStopsEveryLaterClick()
        Dim f = NewForm("wrong")
        Raise(f, "Button1_Click", EventArgs.Empty)
        ' After a failed connection, later clicks do nothing, even with the right password, so the
        ' cleared result box stays empty.
        Assert.StartsWith("Err: Ck Settings.", f.txtEntry5.Text)
        f.txtEntry2.Text = Pwd
        f.txtEntry5.Text = ""
        Raise(f, "Button1_Click", EventArgs.Empty)
        Assert.Equal("", f.txtEntry5.Text)
    End Sub

    <Fact>
    Public Sub EnterInThePasswordBoxStartsTheLoad()
        Dim f = NewForm(Pwd)
        ' btnPressed is put into a shown window because PerformClick does nothing for a control
        ' that cannot be selected; character 13 is the Enter key.
        Using window As New Form()
            window.Controls.Add(f.btnPressed)
            window.Show()
            Raise(f, "txtEntry2_KeyPress", New KeyPressEventArgs(ChrW(13)), f.txtEntry2)
        End Using
        Assert.StartsWith("Success: Loaded 3 records", f.txtEntry5.Text)
    End Sub

    <Fact>
    Public Sub AppendAddsRowsAndABadRowAddsNone()
        Dim loader As New DataLoader()
        ' Column a holds a date, so the table is created with a date column, and each call returns
        ' the number of rows it loaded.
        Assert.Equal(1, loader.create_fill_table(Server, Db, User, Pwd, "tester_app", "a" & vbTab & "b" & vbCrLf & "2024-01-05" & vbTab & "x" & vbCrLf))
        Assert.Equal(1, loader.append_fill_table(Server, Db, User, Pwd, "tester_app", "a" & vbTab & "b" & vbCrLf & "2024-01-06" & vbTab & "y" & vbCrLf))
        ' Form1's own upload_recs reports bad rows as DataLoader's does.
        Dim conn As TdConnection = Nothing, cmd As TdCommand = Nothing
        loader.db_open_source(conn, cmd, Server, Db, User, Pwd, 60)
        ' The same two bad pastes go through DataLoader's append and through Form1's upload_recs
        ' on an open command, and both must throw the same messages.
        For Each upload As Action(Of String) In {Sub(p) loader.append_fill_table(Server, Db, User, Pwd, "tester_app", p),
                                                  Sub(p) Call New Form1().upload_recs(cmd, "tester_app", loader.get_input_cenis(p), loader.myspec)}
            Assert.Equal("Err: nColumns not same as header in row 2 ", Assert.Throws(Of Exception)(Sub() upload("a" & vbTab & "b" & vbCrLf & "3" & vbCrLf)).Message)
            ' 2024-02-30 is no real date, and the error is reported at row 2, column 1.
            Assert.Equal("Err: Excel type wrong around Cell [2,1] ", Assert.Throws(Of Exception)(Sub() upload("a" & vbTab & "b" & vbCrLf & "2024-02-30" & vbTab & "z" & vbCrLf)).Message)
        Next
        conn.Close()
        ' Neither bad paste left a row behind, so only the two good loads remain.
        Assert.Equal({"2024-01-05|x", "2024-01-06|y"}, Rows("tester_app"))
    End Sub

    <Fact>
    Public Sub TableSizeComesFromTheServer()
        Dim loader As New DataLoader()
        loader.create_fill_table(Server, Db, User, Pwd, "TESTER_size", "a" & vbCrLf & "1" & vbCrLf)
        Assert.True(loader.get_table_size2(Server, Db, User, Pwd, "TESTER_size") > 0)
        ' A table that does not exist gives -1 rather than an error.
        Assert.Equal(-1, loader.get_table_size2(Server, Db, User, Pwd, "TESTER_none"))
    End Sub

    <Fact>
    Public Sub DropViewDropsIt()
        Dim loader As New DataLoader()
        Dim conn As TdConnection = Nothing, cmd As TdCommand = Nothing
        loader.db_open_source(conn, cmd, Server, Db, User, Pwd, 60)
        cmd.CommandText = "create view ""TESTER_v"" as select 1 as x"
        cmd.ExecuteNonQuery()
        loader.drop_view(cmd, "TESTER_v")
        cmd.CommandText = "select count(*) from pg_views where viewname = 'TESTER_v'"
        ' PostgreSQL's count(*) returns a bigint, which arrives here as a Long, hence 0L.
        Assert.Equal(0L, cmd.ExecuteScalar())
        conn.Close()
    End Sub
End Class
