' Loads tab-separated text into Teradata tables and reports how much space a table uses. Each
' public entry point opens its own session through db_open_source, does its work on a single
' TdCommand, and closes and disposes the connection in a Finally block. create_fill_table tries to
' drop the target table, builds a Spec from the input lines and stores it in myspec, creates the
' table from that Spec, and inserts the rows through upload_recs. append_fill_table inserts into
' an existing table using whatever myspec already holds, so a Spec must be set first. Table and
' column names go through QuoteIdentifier before they are put into SQL text.
Imports System.Text
Imports System.Data
Imports System.Data.OleDb
Imports System.Configuration
Imports System.ComponentModel
Imports Teradata.Client.Provider
Imports Teradata.Client.Bulk
Imports System.Runtime.InteropServices

Public Class DataLoader

    Public Shared ReadOnly Null As TdDate

    ''' <summary>
    ''' Builds and runs one CREATE statement with a column for each Spec entry, in Spec order. A
    ''' multiset table accepts duplicate rows, so uploading identical lines does not fail. An
    ''' unsupported column type throws before any SQL is sent, so no table is created.
    ''' </summary>
    Sub create_table(ByRef cmdEDW As TdCommand, table_name As String, myspec As Spec)
        Dim ncolumns As Integer = myspec.ncolumns

        Dim col_name As String
        Dim col_type As TdType
        Dim col_dec_m As String
        Dim s As StringBuilder = New StringBuilder

        s.Append("create           multiset table " & QuoteIdentifier(table_name) & " (" & vbCrLf)
        For i As Integer = 0 To ncolumns - 1
            If i > 0 Then
                s.Append(" , ")
            End If
            col_name = QuoteIdentifier(myspec.col(i).name)
            col_type = myspec.col(i).type
            col_dec_m = myspec.col(i).decimal_m.ToString

            If col_type = TdType.Decimal Then
                ' Decimal columns always get precision 38, and the scale comes from the Spec.
                ' upload_recs sets the same precision and scale on its parameters.
                s.Append(col_name & " decimal(38," & col_dec_m & ") " & vbCrLf)
            ElseIf col_type = TdType.VarChar Then
                ' Every text column is a fixed varchar(100), whatever the input lengths are.
                s.Append(col_name & " varchar(100) CHARACTER SET LATIN CASESPECIFIC" & vbCrLf)
            ElseIf col_type = TdType.BigInt Then
                s.Append(col_name & " bigint " & vbCrLf)
            ElseIf col_type = TdType.Date Then
                s.Append(col_name & " date " & vbCrLf)
            Else
                Throw New Exception("Err: Not supported yet: " & col_type.ToString)
            End If
        Next
        s.Append(");" & vbCrLf)

        cmdEDW.CommandText = s.ToString
        cmdEDW.ExecuteNonQuery()

    End Sub

    Sub drop_view(ByRef cmdEDW As TdCommand, view_name As String)

        cmdEDW.CommandText = "drop view " & QuoteIdentifier(view_name)
        cmdEDW.ExecuteNonQuery()


    End Sub

    ''' <summary>
    ''' Wraps a name in double quotes and doubles any quote inside it, so a"b becomes "a""b". Names
    ''' with spaces or reserved words then stay a single identifier.
    ''' </summary>
    Private Shared Function QuoteIdentifier(name As String) As String
        Return """" & name.Replace("""", """""") & """"
    End Function

    ''' <summary>
    ''' Precondition: myspec must already describe the target table's columns, for example from an
    ''' earlier create_fill_table call on this instance. Otherwise upload_recs fails on a null Spec.
    ''' This method does not catch errors, so they reach the caller after the connection is closed.
    ''' </summary>
    Public Function append_fill_table(data_source As String, database As String, uid As String, pwd As String, table_name As String, input_file As String) As Integer
        Dim connEDW As TdConnection = Nothing
        Dim cmdEDW As TdCommand = Nothing
        Dim cenis() As String = New String() {}
        Dim nselected As Integer = -1
        Dim sql_cmd_timeout As Integer = 2 * 60

        Try

            db_open_source(connEDW, cmdEDW, data_source, database, uid, pwd, sql_cmd_timeout)

            cenis = Me.get_input_cenis(input_file)
            upload_recs(cmdEDW, table_name, cenis, Me.myspec)

        Finally
            If Not connEDW Is Nothing Then
                If connEDW.State = ConnectionState.Open Then
                    connEDW.Close()
                End If
                connEDW.Dispose()
            End If
        End Try

        ' The result counts data rows only. For example, "h\r\na\r\nb\r\n" splits into four lines,
        ' h, a, b and an empty one. With a header and a trailing blank line, that is 4 - 1 - 1 =
        ' 2.
        nselected = cenis.Length
        If myspec.firstrowisheader = True Then
            nselected = nselected - 1
        End If
        If myspec.lastrowisblank = True Then
            nselected = nselected - 1
        End If
        Return nselected
    End Function

    ''' <summary>
    ''' The message of the error that ended the last failed create_fill_table.
    ''' </summary>
    Public last_error As String

    ''' <summary>
    ''' Returns the number of data lines loaded, or -1 on any error. On error, last_error holds the
    ''' message.
    ''' </summary>
    Public Function create_fill_table(data_source As String, database As String, uid As String, pwd As String, table_name As String, input_file As String) As Integer
        Dim connEDW As TdConnection = Nothing
        Dim cmdEDW As TdCommand = Nothing
        Dim cenis() As String = New String() {}
        Dim rows_dropped As Integer = 0
        Dim sql_cmd_timeout As Integer = 2 * 60

        Dim nselected As Integer = -1
        Try

            db_open_source(connEDW, cmdEDW, data_source, database, uid, pwd, sql_cmd_timeout)

            ' Errors from the drop are ignored, for example when the table does not exist yet, so
            ' the create always starts from this point.
            Try
                drop_table(cmdEDW, table_name, rows_dropped)
            Catch ex As Exception
            End Try
            cenis = Me.get_input_cenis(input_file)
            ' Replaces the shared myspec, so later append_fill_table calls on this instance reuse
            ' the column layout found here.
            myspec = New Spec(cenis)
            Me.create_table(cmdEDW, table_name, myspec)
            upload_recs(cmdEDW, table_name, cenis, myspec)
        Catch ex2 As Exception
            ' -1 tells a failure from input with no data rows, and last_error keeps its cause.
            last_error = ex2.Message
            nselected = -1
            ' The Finally block still runs after this Return, so the connection is closed on
            ' failure as well.
            Return nselected
        Finally
            If Not connEDW Is Nothing Then
                If connEDW.State = ConnectionState.Open Then
                    connEDW.Close()
                End If
                connEDW.Dispose()
            End If
        End Try
        nselected = cenis.Length
        If myspec.firstrowisheader = True Then
            nselected = nselected - 1
        End If
        If myspec.lastrowisblank = True Then
            nselected = nselected - 1
        End If
        Return nselected
    End Function

    ''' <summary>
    ''' Opens a fresh session, so get_table_size receives a command with an empty parameter list. A
    ''' failure in the size query is swallowed and leaves -1. A failure to connect still reaches the
    ''' caller.
    ''' </summary>
    Public Function get_table_size2(data_source As String, database As String, uid As String, pwd As String, table_name As String) As Integer
        Dim connEDW As TdConnection = Nothing
        Dim cmdEDW As TdCommand = Nothing
        Dim sql_cmd_timeout As Integer = 2 * 60
        Dim current_bytes As Integer = -1

        Try
            db_open_source(connEDW, cmdEDW, data_source, database, uid, pwd, sql_cmd_timeout)
            Try
                current_bytes = Me.get_table_size(cmdEDW, table_name)
            Catch ex As Exception
            End Try
        Finally
            If Not connEDW Is Nothing Then
                If connEDW.State = ConnectionState.Open Then
                    connEDW.Close()
                End If
                connEDW.Dispose()
            End If
        End Try

        Return current_bytes
    End Function

    ''' <summary>
    ''' Returns the opened connection and a command bound to it through the ByRef arguments. The
    ''' caller owns both and must close and dispose the connection.
    ''' </summary>
    Sub db_open_source(ByRef connEDW As TdConnection, ByRef cmdEDW As TdCommand, data_source As String, database As String, uid As String, pwd As String, sql_cmd_timeout As Integer)
        Dim tdConnBuilder As New TdConnectionStringBuilder
        tdConnBuilder.DataSource = data_source
        tdConnBuilder.UserId = uid
        tdConnBuilder.Password = pwd
        tdConnBuilder.Database = database
        tdConnBuilder.SessionCharacterSet = "ASCII"
        tdConnBuilder.SessionMode = "DEFAULT"
        tdConnBuilder.PortNumber = 1025
        tdConnBuilder.UseXViews = False
        ' With pooling off, every call opens a new session rather than reusing an idle one.
        tdConnBuilder.ConnectionPooling = False
        tdConnBuilder.ResponseBufferSize = 65535
        tdConnBuilder.ConnectionTimeout = 240     ' Connection timeout setting to 4 minutes

        connEDW = New TdConnection(tdConnBuilder.ConnectionString)
        connEDW.Open()

        cmdEDW = New TdCommand("", connEDW)
        ' CommandTimeout is in seconds, so the callers' 2 * 60 allows each statement 120 seconds.
        cmdEDW.CommandTimeout = sql_cmd_timeout

    End Sub

    Function get_input_cenis(input_file As String) As String()
        ' .NET tries the separators in order at each position, so CRLF is consumed as one break
        ' before a lone CR can match. A lone LF is not a separator and stays inside its line.
        ' Empty entries are kept, which is how a trailing newline produces the blank last line the
        ' Spec accounts for.
        Return input_file.Split(New String() {vbCrLf, vbCr, vbNewLine}, StringSplitOptions.None)
    End Function

    Class CENI_data
    End Class

    Public myspec As Spec

    ''' <summary>
    ''' Reports the current row count through rows_uploaded and then drops the table. If the table
    ''' is missing, the count throws first and the drop is never attempted.
    ''' </summary>
    Sub drop_table(ByRef cmdEDW As TdCommand, table_name As String, ByRef rows_uploaded As Integer)

        cmdEDW.CommandText = "select count(*) from " & QuoteIdentifier(table_name)
        rows_uploaded = Convert.ToInt32(cmdEDW.ExecuteScalar)
        cmdEDW.CommandText = "drop table " & QuoteIdentifier(table_name)
        cmdEDW.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Reads the table's columns into a DataTable to get its schema, adds one new row per data
    ''' line, and lets the adapter insert only those added rows. Rows that were already in the table
    ''' are loaded too, but stay unchanged and are not inserted again.
    ''' </summary>
    Sub upload_recs(ByRef cmdEDW As TdCommand, table_name As String, CENIs() As String, myspec As Spec)
        Dim ncolumns As Integer = myspec.ncolumns
        Dim dt As DataTable = New DataTable
        Dim da As TdDataAdapter = Nothing
        Dim dr As DataRow = Nothing
        Dim insCmd As TdCommand = Nothing
        Dim param As TdParameter = Nothing

        cmdEDW.CommandText = "select "

        For icol As Integer = 0 To ncolumns - 1
            If icol > 0 Then
                cmdEDW.CommandText = cmdEDW.CommandText & " , "
            End If
            cmdEDW.CommandText = cmdEDW.CommandText & " " & QuoteIdentifier(myspec.col(icol).name) & " "
        Next

        cmdEDW.CommandText = cmdEDW.CommandText & " from " & QuoteIdentifier(table_name)
        da = New TdDataAdapter(cmdEDW)
        ' Provider-specific types make the DataTable columns hold Teradata types such as TdDate,
        ' which the parsed values below are assigned to.
        da.ReturnProviderSpecificTypes = True
        ' For a data adapter, a batch size of 0 means the largest batch the provider supports.
        da.UpdateBatchSize = 0
        da.Fill(dt)
        insCmd = cmdEDW.Connection.CreateCommand
        insCmd.CommandText = "insert into " & QuoteIdentifier(table_name)

        insCmd.CommandText = insCmd.CommandText & " ( "
        For icol As Integer = 0 To ncolumns - 1
            If icol > 0 Then
                insCmd.CommandText = insCmd.CommandText & " , "
            End If
            insCmd.CommandText = insCmd.CommandText & QuoteIdentifier(myspec.col(icol).name) & " "
        Next
        insCmd.CommandText = insCmd.CommandText & " ) "

        insCmd.CommandText = insCmd.CommandText & " values ("
        For icol As Integer = 0 To ncolumns - 1
            If icol > 0 Then
                insCmd.CommandText = insCmd.CommandText & ","
            End If
            insCmd.CommandText = insCmd.CommandText & "?"
        Next
        insCmd.CommandText = insCmd.CommandText & ")"


        For icol As Integer = 0 To ncolumns - 1
            param = New TdParameter

            ' SourceColumn links each positional ? to the DataRow field with the same name. The
            ' parameters must be added in the same column order as the INSERT list.
            param.SourceColumn = myspec.col(icol).name
            param.TdType = myspec.col(icol).type
            param.IsNullable = True
            If myspec.col(icol).type = TdType.Decimal Then
                param.Precision = 38
                Dim scale As Integer = myspec.col(icol).decimal_m
                param.Scale = Convert.ToByte(scale)
            End If
            insCmd.Parameters.Add(param)
        Next
        insCmd.UpdatedRowSource = UpdateRowSource.OutputParameters

        da.InsertCommand = insCmd


        Dim ismoney As Boolean = False
        ' nrows is the last index, not a count, so the loop visits every line, and index nrows is
        ' the trailing line that lastrowisblank skips.
        Dim nrows As Integer = CENIs.Length - 1
        Dim rowarray As String()

        Dim type As TdType
        Dim name As String
        Dim value As TdDecimal
        Dim totalvalue As TdDecimal

        Dim ceni As String

        Dim col_value As String

        Dim irow As Integer
        Dim i As Integer = 0

        Dim firstrowisheader = myspec.firstrowisheader
        Dim lastrowisblank = myspec.lastrowisblank

        Try
            For irow = 0 To nrows
                ceni = CENIs(irow)
                ' Skips index 0 when it is a header and the last index when it is the blank tail.
                ' Every other line, blank or not, is parsed as data.
                If Not ((firstrowisheader And (irow = 0)) Or (lastrowisblank And (irow = nrows))) Then
                    rowarray = ceni.Split(vbTab)

                    ' Every data line must split into exactly ncolumns tab-separated fields. The
                    ' exception is caught below and rethrown with its row number.
                    If rowarray.Length <> myspec.ncolumns Then
                        Throw New Exception("Err: nColumns not same as header.")
                    End If
                    dr = dt.NewRow()
                    For i = 0 To myspec.ncolumns - 1
                        type = myspec.col(i).type
                        name = myspec.col(i).name
                        ismoney = myspec.col(i).ismoney

                        col_value = rowarray(i)

                        ' A decimal or bigint value that fails to parse is ignored, and the field
                        ' keeps its DBNull default. A bad date throws and stops the whole upload.
                        If type = TdType.Decimal Then
                            Try
                                ' Money columns lose "$", spaces and thousands commas first, so "
                                ' $1,234.50" converts as 1234.50.
                                If ismoney Then col_value = removeDollarSign(col_value)
                                value = Convert.ToDecimal(col_value)
                                dr(name) = value
                            Catch ex As Exception
                            End Try
                        ElseIf type = TdType.BigInt Then
                            Try
                                totalvalue = Convert.ToInt64(col_value)
                                dr(name) = totalvalue
                            Catch ex As Exception
                            End Try
                        ElseIf type = TdType.Date Then
                            If col_value = "" Then
                                dr(name) = TdDate.Null
                            Else
                                dr(name) = CType(CDate(col_value), TdDate)
                            End If

                        ElseIf type = TdType.VarChar Then
                            ' An empty text field is left as null rather than stored as an empty
                            ' string.
                            If Not col_value = "" Then
                                dr(name) = col_value
                            End If
                        End If

                    Next
                    dt.Rows.Add(dr)
                End If
            Next
        Catch ex5 As Exception When ex5.Message = "Err: nColumns not same as header."
            ' The exception filter picks out the field-count error by its message and reports its
            ' 1-based line number. Any other error falls to the next clause.
            Throw New Exception(String.Format("Err: nColumns not same as header in row {0} ", (irow + 1).ToString()))
        Catch ex5 As Exception
            ' The row number irow + 1 and the column number i + 1 are 1-based; rows count every
            ' split line, including the header.
            Throw New Exception(String.Format("Err: Excel type wrong around Cell [{0},{1}] ", (irow + 1).ToString(), (i + 1).ToString()))
        End Try

        ' Rows are sent only at this point, so an error in any line means none of this batch is
        ' inserted.
        da.Update(dt)


    End Sub

    ''' <summary>
    ''' Sums the permanent space of the named table across all AMP rows in dbc.allspace, only within
    ''' database ui_results_db. The table name is passed as a parameter, not as SQL text.
    ''' </summary>
    Function get_table_size(cmdEDW As TdCommand, table_name As String) As Integer
        Dim current_bytes As Integer = -1
        Dim ceni_in() As CENI_data_alviria = New CENI_data_alviria() {}

        Dim num_rows_returned As Integer = -1

        Dim dt As DataTable = New DataTable
        Dim dv As DataView = Nothing
        Dim s As New System.Text.StringBuilder

        Try


            s.Append(" select " & vbCrLf)
            s.Append(" databasename, " & vbCrLf)
            s.Append(" tablename," & vbCrLf)
            'do not add /1000 . The code in the calling program will add the 1000
            s.Append(" sum (currentperm) as current_bytes" & vbCrLf)
            s.Append("             from dbc.allspace" & vbCrLf)
            s.Append(" where tablename <> 'All'" & vbCrLf)
            s.Append(" and databasename = 'ui_results_db'" & vbCrLf)
            s.Append(" and tablename=? " & vbCrLf)
            s.Append(" group by 1,2" & vbCrLf)

            cmdEDW.CommandText = s.ToString
            Dim tableParam As New TdParameter
            tableParam.TdType = TdType.VarChar
            tableParam.Value = table_name
            ' The parameter stays in this command's collection after the call.
            cmdEDW.Parameters.Add(tableParam)
            Dim da As New TdDataAdapter(cmdEDW)
            da.Fill(dt)
            dv = New DataView(dt)

            For Each data_row As DataRowView In dv
                ' Grows the array by one slot for each returned row, from an empty array, so the
                ' first row lands at index 0.
                num_rows_returned = ceni_in.GetUpperBound(0) + 1
                ReDim Preserve ceni_in(num_rows_returned)
                ceni_in(num_rows_returned) = New CENI_data_alviria(data_row)
            Next
            ' With no matching row, index 0 does not exist and the exception is swallowed, so the
            ' method returns -1. A sum above the Int32 range fails in the conversion and also
            ' yields -1.
            current_bytes = ceni_in(0).current_bytes

        Catch ex2 As Exception

        End Try
        Return current_bytes


    End Function

    ''' <summary>
    ''' Strips every "$", space and comma anywhere in the string, not only at the ends, so the
    ''' result is ready for Convert.ToDecimal.
    ''' </summary>
    Friend Shared Function removeDollarSign(ceni As String) As String

        Return ceni.Replace("$", "").Replace(" ", "").Replace(",", "")

    End Function

    ''' <summary>
    ''' Each of these exception types only carries a message passed to ApplicationException.
    ''' </summary>
    Public Class TempIsZeroException1
        Inherits System.ApplicationException
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class TempIsZeroException2
        Inherits System.ApplicationException
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class TempIsZeroException3
        Inherits System.ApplicationException
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class TempIsZeroException4
        Inherits System.ApplicationException
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class TempIsZeroException5
        Inherits System.ApplicationException
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>
    ''' Holds one row of the dbc.allspace query. A DBNull column leaves its field at the default
    ''' value, Nothing for strings and 0 for current_bytes.
    ''' </summary>
    Class CENI_data_alviria
        Public databasename As String
        Public tablename As String
        Public current_bytes As Integer
        Public Sub New(ByVal drv As DataRowView)
            ' convert the data using the DataRowView object
            If Not IsDBNull(drv("databasename")) Then
                databasename = Convert.ToString(drv("databasename"))
            End If
            If Not IsDBNull(drv("tablename")) Then
                tablename = Convert.ToString(drv("tablename"))
            End If
            If Not IsDBNull(drv("current_bytes")) Then
                current_bytes = Convert.ToInt32(drv("current_bytes"))
            End If

        End Sub
    End Class

End Class
