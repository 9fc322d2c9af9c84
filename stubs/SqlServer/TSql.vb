' Stand-in for Microsoft SQL Server's ADO.NET provider: T-SQL batches run against MariaDB through MySqlConnector.
Imports System.Data.Common
Imports MySqlConnector

Namespace SqlServer
    Public Class TSqlFactory
        Inherits DbProviderFactory
        Public Shared ReadOnly Instance As New TSqlFactory
        Public Overrides Function CreateConnection() As DbConnection
            Return New TSqlConnection
        End Function
    End Class

    Public Class TSqlConnection
        Inherits DbConnection
        Friend Cn As MySqlConnection
        Private cs As String = ""
        Public Sub New()
        End Sub
        Public Sub New(s As String)
            cs = s
        End Sub
        Public Overrides Property ConnectionString As String
            Get
                Return cs
            End Get
            Set(v As String)
                cs = v
            End Set
        End Property
        Public Overrides ReadOnly Property Database As String
            Get
                Return If(Cn Is Nothing, MySqlCs().Database, Cn.Database)
            End Get
        End Property
        Public Overrides ReadOnly Property DataSource As String
            Get
                ' Gives the host with any ",port" part split off, whereas SqlConnection.DataSource
                ' returns the Data Source value as written, port included.
                Return MySqlCs().Server
            End Get
        End Property
        Public Overrides ReadOnly Property ServerVersion As String
            Get
                ' Returns a fixed version string whatever the server is and even while closed,
                ' whereas SqlConnection reports the server's own version and throws
                ' InvalidOperationException when the connection is closed.
                Return "13.00.0000"
            End Get
        End Property
        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return If(Cn Is Nothing, ConnectionState.Closed, Cn.State)
            End Get
        End Property
        ' SQL Server's "Data Source=host,port" becomes MySqlConnector's Server and Port.
        Private Function MySqlCs() As MySqlConnectionStringBuilder
            Dim b As New MySqlConnectionStringBuilder(cs)
            If b.Server.Contains(",") Then
                Dim p = b.Server.Split(","c)
                b.Server = p(0).Trim() : b.Port = CUInt(p(1).Trim())
            End If
            Return b
        End Function
        Public Overrides Sub Open()
            If Cn Is Nothing Then
                Dim b As MySqlConnectionStringBuilder = MySqlCs()
                b.AllowUserVariables = True : b.UseAffectedRows = False : b.GuidFormat = MySqlGuidFormat.None : b.ConvertZeroDateTime = True
                Cn = New MySqlConnection(b.ConnectionString)
            End If
            Cn.Open()
            Using c As New MySqlCommand("SET SESSION sql_mode='SIMULTANEOUS_ASSIGNMENT', SESSION group_concat_max_len=1048576", Cn)
                c.ExecuteNonQuery()
            End Using
        End Sub
        Public Overrides Sub Close()
            If Cn IsNot Nothing Then Cn.Close()
        End Sub
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso Cn IsNot Nothing Then Cn.Dispose() : Cn = Nothing
            MyBase.Dispose(disposing)
        End Sub
        Public Overrides Sub ChangeDatabase(n As String)
            Cn.ChangeDatabase(n)
        End Sub
        Protected Overrides Function BeginDbTransaction(il As IsolationLevel) As DbTransaction
            ' Every BeginTransaction call throws here, whereas SqlConnection starts a server
            ' transaction.
            Throw New NotSupportedException()
        End Function
        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New TSqlCommand With {.Connection = Me}
        End Function
    End Class

    Public Class TSqlCommand
        Inherits DbCommand
        Private ps As MySqlParameterCollection = New MySqlCommand().Parameters
        Private cn As TSqlConnection
        Public Overrides Property CommandText As String = ""
        Public Overrides Property CommandTimeout As Integer = 30
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource
        Protected Overrides Property DbConnection As DbConnection
            Get
                Return cn
            End Get
            Set(v As DbConnection)
                cn = CType(v, TSqlConnection)
            End Set
        End Property
        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return ps
            End Get
        End Property
        Protected Overrides Property DbTransaction As DbTransaction
        Public Overrides Sub Cancel()
        End Sub
        Public Overrides Sub Prepare()
        End Sub
        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New MySqlParameter
        End Function
        Private Function Run() As Exec
            Dim e As New Exec(cn, CommandTimeout)
            For Each p As MySqlParameter In ps
                Dim n = If(p.ParameterName.StartsWith("@"), "", "@") & p.ParameterName
                e.Vars(n.ToLower()) = New V With {.Value = If(p.Value, DBNull.Value), .T = Exec.TypClass(If(p.Value, "").GetType())}
            Next
            e.Run(CommandText)
            Return e
        End Function
        Protected Overrides Function ExecuteDbDataReader(b As CommandBehavior) As DbDataReader
            ' The CommandBehavior is ignored, so CloseConnection does not close the connection
            ' when the reader closes, as it does with SqlCommand.
            Dim e = Run()
            Return New TSqlDataReader(e.Results, e.Affected)
        End Function
        Public Overrides Function ExecuteNonQuery() As Integer
            Return Run().Affected
        End Function
        Public Overrides Function ExecuteScalar() As Object
            Dim r = Run().Results
            If r.Count = 0 OrElse r(0).Rows.Count = 0 Then Return Nothing
            Return r(0).Rows(0)(0)
        End Function
    End Class

    Public Class RS
        Public Names As String(), Types As Type(), Rows As New List(Of Object())
    End Class

    Public Class TSqlDataReader
        Inherits DbDataReader
        Private sets As List(Of RS), si As Integer, ri As Integer = -1, aff As Integer, shut As Boolean
        Friend Sub New(r As List(Of RS), a As Integer)
            sets = r : aff = a
        End Sub
        Private ReadOnly Property C As RS
            Get
                Return If(si < sets.Count, sets(si), Nothing)
            End Get
        End Property
        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return If(C Is Nothing, 0, C.Names.Length)
            End Get
        End Property
        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return 0
            End Get
        End Property
        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return C IsNot Nothing AndAlso C.Rows.Count > 0
            End Get
        End Property
        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return shut
            End Get
        End Property
        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return aff
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(i As Integer) As Object
            Get
                Return GetValue(i)
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(n As String) As Object
            Get
                Return GetValue(GetOrdinal(n))
            End Get
        End Property
        Public Overrides Sub Close()
            ' Only sets IsClosed; Read and the getters keep working afterwards, whereas
            ' SqlDataReader throws InvalidOperationException once closed.
            shut = True
        End Sub
        Public Overrides Function Read() As Boolean
            If C Is Nothing Then Return False
            ri += 1
            Return ri < C.Rows.Count
        End Function
        Public Overrides Function NextResult() As Boolean
            si += 1 : ri = -1
            Return si < sets.Count
        End Function
        Public Overrides Function GetValue(i As Integer) As Object
            Return C.Rows(ri)(i)
        End Function
        Public Overrides Function GetValues(v As Object()) As Integer
            Dim n = Math.Min(v.Length, FieldCount)
            Array.Copy(C.Rows(ri), v, n)
            Return n
        End Function
        Public Overrides Function IsDBNull(i As Integer) As Boolean
            Return GetValue(i) Is DBNull.Value
        End Function
        Public Overrides Function GetName(i As Integer) As String
            Return C.Names(i)
        End Function
        Public Overrides Function GetOrdinal(n As String) As Integer
            Dim i = Array.FindIndex(C.Names, Function(x) String.Equals(x, n, StringComparison.OrdinalIgnoreCase))
            If i < 0 Then Throw New IndexOutOfRangeException(n)
            Return i
        End Function
        Public Overrides Function GetFieldType(i As Integer) As Type
            Return C.Types(i)
        End Function
        Public Overrides Function GetDataTypeName(i As Integer) As String
            ' Gives the .NET type's name, such as Int32, not the SQL type name, such as int, that
            ' SqlDataReader returns.
            Return C.Types(i).Name
        End Function
        ''' <summary>
        ''' The typed getters go through Convert, so a long or a numeric string is accepted;
        ''' SqlDataReader throws InvalidCastException unless the column already has that type.
        ''' </summary>
        Public Overrides Function GetBoolean(i As Integer) As Boolean
            Return Convert.ToBoolean(GetValue(i))
        End Function
        Public Overrides Function GetByte(i As Integer) As Byte
            Return Convert.ToByte(GetValue(i))
        End Function
        Public Overrides Function GetChar(i As Integer) As Char
            Return Convert.ToChar(GetValue(i))
        End Function
        Public Overrides Function GetDateTime(i As Integer) As Date
            Return Convert.ToDateTime(GetValue(i))
        End Function
        Public Overrides Function GetDecimal(i As Integer) As Decimal
            Return Convert.ToDecimal(GetValue(i))
        End Function
        Public Overrides Function GetDouble(i As Integer) As Double
            Return Convert.ToDouble(GetValue(i))
        End Function
        Public Overrides Function GetFloat(i As Integer) As Single
            Return Convert.ToSingle(GetValue(i))
        End Function
        Public Overrides Function GetGuid(i As Integer) As Guid
            ' Parses the GUID from the value's text, whereas SqlDataReader.GetGuid needs a
            ' uniqueidentifier column.
            Return New Guid(GetString(i))
        End Function
        Public Overrides Function GetInt16(i As Integer) As Short
            Return Convert.ToInt16(GetValue(i))
        End Function
        Public Overrides Function GetInt32(i As Integer) As Integer
            Return Convert.ToInt32(GetValue(i))
        End Function
        Public Overrides Function GetInt64(i As Integer) As Long
            Return Convert.ToInt64(GetValue(i))
        End Function
        Public Overrides Function GetString(i As Integer) As String
            Return Convert.ToString(GetValue(i), Globalization.CultureInfo.InvariantCulture)
        End Function
        Public Overrides Function GetBytes(i As Integer, o As Long, buf As Byte(), bo As Integer, len As Integer) As Long
            Dim b = CType(GetValue(i), Byte())
            If buf Is Nothing Then Return b.Length
            Dim n = CInt(Math.Max(0, Math.Min(len, b.Length - o)))
            Array.Copy(b, o, buf, bo, n)
            Return n
        End Function
        Public Overrides Function GetChars(i As Integer, o As Long, buf As Char(), bo As Integer, len As Integer) As Long
            Dim s = GetString(i)
            If buf Is Nothing Then Return s.Length
            Dim n = CInt(Math.Max(0, Math.Min(len, s.Length - o)))
            s.CopyTo(CInt(o), buf, bo, n)
            Return n
        End Function
        Public Overrides Function GetEnumerator() As Collections.IEnumerator
            Return New DbEnumerator(Me)
        End Function
        Public Overrides Function GetSchemaTable() As DataTable
            If C Is Nothing Then Return Nothing
            Dim t As New DataTable("SchemaTable")
            For Each n In {"ColumnName", "ColumnOrdinal", "ColumnSize", "DataType", "AllowDBNull", "IsKey", "IsUnique", "IsAutoIncrement", "IsReadOnly", "IsLong", "IsRowVersion", "BaseColumnName"}
                t.Columns.Add(n, If(n = "ColumnOrdinal" OrElse n = "ColumnSize", GetType(Integer), If(n = "DataType", GetType(Type), If(n.StartsWith("Is") OrElse n = "AllowDBNull", GetType(Boolean), GetType(String)))))
            Next
            For i = 0 To FieldCount - 1
                ' Size, nullability, key and the other flags are fixed values, not the column's
                ' real metadata as in SqlDataReader.
                t.Rows.Add(C.Names(i), i, -1, C.Types(i), True, False, False, False, False, False, False, C.Names(i))
            Next
            Return t
        End Function
    End Class
End Namespace
