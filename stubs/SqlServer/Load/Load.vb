' Stand-in loader for SQL Server scripts (sqlcmd-like): runs .sql files split on GO lines through the SqlServer stand-in.
Module Load
    Function Main(args As String()) As Integer
        Using cn As New SqlServer.TSqlConnection(args(0))
            cn.Open()
            For Each f In args.Skip(1)
                Dim sb As New Text.StringBuilder, n = 0
                ' Stops at the first failing batch and returns 1, as sqlcmd does only with -b.
                For Each l In IO.File.ReadAllLines(f).Concat({"GO"})
                    If l.Trim().Equals("GO", StringComparison.OrdinalIgnoreCase) Then
                        n += 1
                        If sb.ToString().Trim() <> "" Then
                            Try
                                Using c = cn.CreateCommand()
                                    c.CommandText = sb.ToString()
                                    c.ExecuteNonQuery()
                                End Using
                            Catch ex As Exception
                                Console.Error.WriteLine(f & " batch " & n & ": " & ex.Message)
                                Return 1
                            End Try
                        End If
                        sb.Clear()
                    Else
                        sb.AppendLine(l)
                    End If
                Next
            Next
        End Using
        Return 0
    End Function
End Module
