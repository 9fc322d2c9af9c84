' Stand-in for OLE DB's Excel provider (Jet 4.0 / ACE 12.0, a Windows DLL): only the members that the Excel uploads
' call. The workbook named by the connection string's Data Source is read with ExcelDataReader; each sheet is a table
' "<name>$" whose first row holds the column names (HDR=Yes). The classes stand outside any namespace, so they bind
' ahead of System.Data.OleDb's, which Mono doesn't implement.
Imports System.IO
Imports System.Text.RegularExpressions
Imports ExcelDataReader

Public Class OleDbConnection
    Implements IDisposable

    Private ReadOnly DataSource As String
    Public ReadOnly Property State As ConnectionState = ConnectionState.Closed

    Public Sub New(connectionString As String)
        DataSource = New Common.DbConnectionStringBuilder With {.ConnectionString = connectionString}("Data Source")
    End Sub

    Public Sub Open()
        _State = ConnectionState.Open
    End Sub

    Public Sub Close()
        _State = ConnectionState.Closed
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Close()
    End Sub

    ''' <summary>The workbook's tables (schema OleDbSchemaGuid.Tables): each sheet's name followed by "$" in TABLE_NAME.</summary>
    Public Function GetOleDbSchemaTable(schema As Guid, restrictions As Object()) As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("TABLE_NAME")
        For Each name In Sheets().Keys
            dt.Rows.Add(name & "$")
        Next
        Return dt
    End Function

    ''' <summary>Each sheet by name, with all its rows as read, the header row first.</summary>
    Friend Function Sheets() As Dictionary(Of String, List(Of Object()))
        Dim result As New Dictionary(Of String, List(Of Object()))(StringComparer.OrdinalIgnoreCase)
        Using stream = File.OpenRead(DataSource), reader = ExcelReaderFactory.CreateReader(stream)
            Do
                Dim rows As New List(Of Object())
                While reader.Read()
                    rows.Add(Enumerable.Range(0, reader.FieldCount).Select(Function(i) reader.GetValue(i)).ToArray())
                End While
                result(reader.Name) = rows
            Loop While reader.NextResult()
        End Using
        Return result
    End Function
End Class

Public Class OleDbCommand
    Implements IDisposable

    Friend ReadOnly CommandText As String
    Friend ReadOnly Connection As OleDbConnection

    Public Sub New(cmdText As String, connection As OleDbConnection)
        CommandText = cmdText
        Me.Connection = connection
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class OleDbDataAdapter
    Implements IDisposable

    Private ReadOnly Command As OleDbCommand

    Public Sub New(selectCommand As OleDbCommand)
        Command = selectCommand
    End Sub

    Public Sub New(selectCommandText As String, selectConnectionString As String)
        Me.New(New OleDbCommand(selectCommandText, New OleDbConnection(selectConnectionString)))
    End Sub

    Public Function Fill(dataSet As DataSet, srcTable As String) As Integer
        Return Fill(dataSet.Tables.Add(srcTable))
    End Function

    ''' <summary>Runs "SELECT * FROM [Sheet$]" or "SELECT col,col,... FROM [Sheet$]"; a blank header is named F1, F2, ...</summary>
    Public Function Fill(dataTable As DataTable) As Integer
        Dim m = Regex.Match(Command.CommandText, "^\s*SELECT\s+(.+?)\s+FROM\s+\[(.+)\$\]\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If Not m.Success Then Throw New InvalidOperationException("Unsupported statement: " & Command.CommandText)
        Dim rows As List(Of Object()) = Nothing
        If Not Command.Connection.Sheets().TryGetValue(m.Groups(2).Value, rows) Then
            Throw New InvalidOperationException("The workbook has no sheet '" & m.Groups(2).Value & "'.")
        End If
        Dim header = If(rows.Count = 0, New Object() {}, rows(0)).Select(Function(v, i) If(v Is Nothing OrElse CStr(v).Trim() = "", "F" & (i + 1), CStr(v).Trim())).ToList()
        Dim wanted = If(m.Groups(1).Value.Trim() = "*", header, m.Groups(1).Value.Split(","c).Select(Function(c) c.Trim()).ToList())
        Dim indexes As New List(Of Integer)
        For Each col In wanted
            Dim i = header.FindIndex(Function(h) String.Equals(h, col, StringComparison.OrdinalIgnoreCase))
            If i < 0 Then Throw New InvalidOperationException("The sheet '" & m.Groups(2).Value & "' has no column '" & col & "'.")
            indexes.Add(i)
            dataTable.Columns.Add(col, GetType(Object))
        Next
        For Each row In rows.Skip(1)
            dataTable.Rows.Add(indexes.Select(Function(i) If(i < row.Length AndAlso row(i) IsNot Nothing, row(i), DBNull.Value)).ToArray())
        Next
        Return Math.Max(rows.Count - 1, 0)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
