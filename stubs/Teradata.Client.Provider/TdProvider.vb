' Stand-in for the Teradata .NET data provider (Teradata.Client.Provider) and its server: no Teradata
' server can be had here, so every call is handed to a PostgreSQL server through Npgsql
' (stubs/teradata-server.sh starts one). Each Teradata database is a schema of that server's database
' "teradata". Only the members that CeniLoader calls are here.

Public Enum TdType
    BigInt = NpgsqlDbType.Bigint
    [Date] = NpgsqlDbType.Date
    [Decimal] = NpgsqlDbType.Numeric
    VarChar = NpgsqlDbType.Varchar
End Enum

Public Structure TdDecimal
    Public Value As Decimal

    Public Shared Widening Operator CType(value As Decimal) As TdDecimal
        Return New TdDecimal With {.Value = value}
    End Operator

    Public Shared Widening Operator CType(value As Long) As TdDecimal
        Return New TdDecimal With {.Value = value}
    End Operator
End Structure

Public Structure TdDate
    Public Shared ReadOnly Null As TdDate = New TdDate With {.IsNull = True}
    Public Value As Date
    Public IsNull As Boolean

    Public Shared Widening Operator CType(value As Date) As TdDate
        Return New TdDate With {.Value = value}
    End Operator
End Structure

Public Class TdConnectionStringBuilder
    Public Property DataSource As String
    Public Property UserId As String
    Public Property Password As String
    Public Property Database As String
    Public Property PortNumber As Integer
    Public Property ConnectionTimeout As Integer
    Public Property ConnectionPooling As Boolean
    Public Property SessionCharacterSet As String
    Public Property SessionMode As String
    Public Property UseXViews As Boolean
    Public Property ResponseBufferSize As Integer

    ''' <summary>
    ''' SessionCharacterSet, SessionMode, UseXViews and ResponseBufferSize never reach the
    ''' connection string in this stub and have no effect, whereas the real provider's builder
    ''' writes each of them into it.
    ''' </summary>
    Public ReadOnly Property ConnectionString As String
        Get
            Return New NpgsqlConnectionStringBuilder With {.Host = DataSource, .Port = PortNumber, .Username = UserId, .Password = Password,
                .Database = "teradata", .SearchPath = Database, .Pooling = ConnectionPooling, .Timeout = ConnectionTimeout}.ConnectionString
        End Get
    End Property
End Class

Public Class TdConnection
    Friend ReadOnly Server As NpgsqlConnection

    Public Sub New(connectionString As String)
        Server = New NpgsqlConnection(connectionString)
    End Sub

    Public ReadOnly Property State As ConnectionState
        Get
            Return Server.State
        End Get
    End Property

    Public Sub Open()
        Server.Open()
    End Sub

    Public Sub Close()
        Server.Close()
    End Sub

    Public Sub Dispose()
        Server.Dispose()
    End Sub

    Public Function CreateCommand() As TdCommand
        Return New TdCommand("", Me)
    End Function
End Class

Public Class TdParameter
    Public Property SourceColumn As String
    Public Property TdType As TdType
    Public Property IsNullable As Boolean
    Public Property Precision As Byte
    Public Property Scale As Byte
    Public Property Value As Object
End Class

Public Class TdCommand
    Public Property CommandText As String
    Public Property CommandTimeout As Integer
    Public Property Connection As TdConnection
    Public Property UpdatedRowSource As UpdateRowSource
    Public ReadOnly Property Parameters As New List(Of TdParameter)

    Public Sub New(commandText As String, connection As TdConnection)
        Me.CommandText = commandText
        Me.Connection = connection
    End Sub

    Public Function ExecuteNonQuery() As Integer
        Using command = ToServer()
            Return command.ExecuteNonQuery()
        End Using
    End Function

    Public Function ExecuteScalar() As Object
        Using command = ToServer()
            Return command.ExecuteScalar()
        End Using
    End Function

    ' The Teradata SQL as PostgreSQL takes it: quoted names and strings stay as they are, MULTISET and
    ' CHARACTER SET LATIN CASESPECIFIC go, and each ? marker becomes $1, $2, ... in turn.
    Friend Function ToServer() As NpgsqlCommand
        Dim n As Integer = 0
        Dim sql As String = Regex.Replace(CommandText, "(""[^""]*""|'[^']*')|\?|\bmultiset\b|\bcharacter\s+set\s+latin\s+casespecific\b",
            Function(m)
                If m.Groups(1).Success Then Return m.Value
                If m.Value <> "?" Then Return ""
                n += 1
                Return "$" & n
            End Function, RegexOptions.IgnoreCase)
        Dim command As New NpgsqlCommand(sql, Connection.Server) With {.CommandTimeout = CommandTimeout}
        For Each p In Parameters
            Dim v As Object = p.Value
            If TypeOf v Is TdDecimal Then v = DirectCast(v, TdDecimal).Value
            If TypeOf v Is TdDate Then v = If(DirectCast(v, TdDate).IsNull, DBNull.Value, CObj(DirectCast(v, TdDate).Value))
            If v Is Nothing OrElse IsDBNull(v) Then
                v = DBNull.Value
            ElseIf p.TdType = TdType.BigInt Then
                v = Convert.ToInt64(v)
            End If
            command.Parameters.Add(New NpgsqlParameter With {.NpgsqlDbType = p.TdType, .Value = v})
        Next
        Return command
    End Function
End Class

Public Class TdDataAdapter
    Private ReadOnly SelectCommand As TdCommand
    Public Property ReturnProviderSpecificTypes As Boolean
    Public Property UpdateBatchSize As Integer
    Public Property InsertCommand As TdCommand

    Public Sub New(selectCommand As TdCommand)
        Me.SelectCommand = selectCommand
    End Sub

    ' Adds the columns and rows that the select gives; the rows come back Unchanged.
    Public Function Fill(dt As DataTable) As Integer
        Dim count As Integer = 0
        Using command = SelectCommand.ToServer(), reader = command.ExecuteReader()
            For i As Integer = 0 To reader.FieldCount - 1
                If Not dt.Columns.Contains(reader.GetName(i)) Then dt.Columns.Add(reader.GetName(i), ProviderSpecific(reader.GetFieldType(i)))
            Next
            While reader.Read()
                Dim row As DataRow = dt.NewRow()
                For i As Integer = 0 To reader.FieldCount - 1
                    Dim v As Object = reader.GetValue(i)
                    If ProviderSpecific(v.GetType()) Is GetType(TdDecimal) Then v = CType(CDec(v), TdDecimal)
                    If ProviderSpecific(v.GetType()) Is GetType(TdDate) Then v = CType(CDate(v), TdDate)
                    row(reader.GetName(i)) = v
                Next
                dt.Rows.Add(row)
                count += 1
            End While
        End Using
        dt.AcceptChanges()
        Return count
    End Function

    ' With ReturnProviderSpecificTypes, numbers come as TdDecimal (whole numbers too, so that the
    ' TdDecimal made of a whole number can be stored in a bigint column) and dates as TdDate.
    Private Function ProviderSpecific(type As Type) As Type
        If ReturnProviderSpecificTypes AndAlso (type Is GetType(Decimal) OrElse type Is GetType(Long)) Then Return GetType(TdDecimal)
        If ReturnProviderSpecificTypes AndAlso type Is GetType(Date) Then Return GetType(TdDate)
        Return type
    End Function

    ' Inserts each added row through InsertCommand, each parameter taking the value of its SourceColumn.
    Public Function Update(dt As DataTable) As Integer
        Dim count As Integer = 0
        For Each row As DataRow In dt.Select("", "", DataViewRowState.Added)
            For Each p In InsertCommand.Parameters
                p.Value = row(p.SourceColumn)
            Next
            count += InsertCommand.ExecuteNonQuery()
            row.AcceptChanges()
        Next
        Return count
    End Function
End Class
