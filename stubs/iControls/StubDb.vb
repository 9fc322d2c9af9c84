' Stand-in helper shared by the stand-in libraries (iControls, iContact, iCtcFinance, BizCubeMain): runs SQL
' through the provider of the web.config connectionStrings entry that holds the given connection string.
Imports System.Configuration
Imports System.Data.Common

Namespace iControls
    Public Module StubDb
        ' The entry whose ConnectionString equals ConnStr; a blank ConnStr means the entry named "iInvMgmt".
        Public Function Connect(ByVal ConnStr As String) As DbConnection
            For Each s As ConnectionStringSettings In ConfigurationManager.ConnectionStrings
                If (Len(ConnStr) > 0 AndAlso s.ConnectionString = ConnStr) OrElse (Len(ConnStr) = 0 AndAlso s.Name = "iInvMgmt") Then
                    Dim cn As DbConnection = DbProviderFactories.GetFactory(s.ProviderName).CreateConnection()
                    cn.ConnectionString = s.ConnectionString
                    cn.Open()
                    Return cn
                End If
            Next
            Throw New ConfigurationErrorsException("No connectionStrings entry holds the given connection string.")
        End Function

        ' Values become the parameters @p0, @p1, ...; a KeyValuePair(Of String, Object) value gives its own name.
        Private Function Command(ByVal cn As DbConnection, ByVal Sql As String, ByVal Values() As Object) As DbCommand
            Dim cmd As DbCommand = cn.CreateCommand()
            cmd.CommandText = Sql
            For i As Integer = 0 To Values.Length - 1
                Dim p As DbParameter = cmd.CreateParameter(), v As Object = Values(i)
                p.ParameterName = "@p" & i
                If TypeOf v Is KeyValuePair(Of String, Object) Then p.ParameterName = v.Key : v = v.Value
                p.Value = If(v, DBNull.Value)
                cmd.Parameters.Add(p)
            Next
            Return cmd
        End Function

        Public Function GetTable(ByVal ConnStr As String, ByVal Sql As String, ByVal ParamArray Values() As Object) As DataTable
            Using cn As DbConnection = Connect(ConnStr), rd As DbDataReader = Command(cn, Sql, Values).ExecuteReader()
                Dim dt As New DataTable
                dt.Load(rd)
                Return dt
            End Using
        End Function

        Public Function Scalar(ByVal ConnStr As String, ByVal Sql As String, ByVal ParamArray Values() As Object) As Object
            Using cn As DbConnection = Connect(ConnStr)
                Return Command(cn, Sql, Values).ExecuteScalar()
            End Using
        End Function

        Public Function Execute(ByVal ConnStr As String, ByVal Sql As String, ByVal ParamArray Values() As Object) As Integer
            Using cn As DbConnection = Connect(ConnStr)
                Return Command(cn, Sql, Values).ExecuteNonQuery()
            End Using
        End Function
    End Module
End Namespace
