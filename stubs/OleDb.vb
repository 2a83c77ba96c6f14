' Stand-in for System.Data.OleDb, which does not run on Mono, and for the Jet and ACE Excel
' providers, which are Windows drivers. It has only the members that Module2, Form1 and ClassDB
' call. It reads the workbook named by "data source" through the ExcelDataReader package, as text
' (IMEX=1), with the columns named F1, F2 ... (HDR=NO) or from the first row (HDR=YES), and runs
' the three statements that Module2 sends: SELECT * FROM [sheet], the same with a WHERE
' condition "column op 'value'", and SELECT [col], count([col]) AS name FROM [sheet] GROUP BY col.
' Anything else, such as the Access statements of ClassDB and dbcopy, is refused.
Imports System.Text.RegularExpressions
Imports ExcelDataReader

Namespace Global.System.Data.OleDb

    Public Enum OleDbSchemaGuid
        Tables
    End Enum

    Public Class OleDbConnection
        Implements IDisposable

        Private ReadOnly _path As String
        Private ReadOnly _header As Boolean
        Private _state As ConnectionState = ConnectionState.Closed

        Public Sub New(ByVal connectionString As String)
            Dim b As New Common.DbConnectionStringBuilder()
            b.ConnectionString = connectionString
            If b.ContainsKey("data source") Then _path = CStr(b("data source"))
            If b.ContainsKey("extended properties") Then
                _header = Regex.IsMatch(CStr(b("extended properties")), "HDR\s*=\s*YES", RegexOptions.IgnoreCase)
            End If
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return _state
            End Get
        End Property

        Public Sub Open()
            If Not IO.File.Exists(_path) Then Throw New IO.FileNotFoundException("找不到文件", _path)
            _state = ConnectionState.Open
        End Sub

        Public Sub Close()
            _state = ConnectionState.Closed
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        ' One row a sheet, its name in TABLE_NAME as "Name$".
        Public Function GetOleDbSchemaTable(ByVal schema As OleDbSchemaGuid, ByVal restrictions() As Object) As DataTable
            ' Both arguments are ignored and only a TABLE_NAME column is made, whereas the real
            ' Tables schema also carries TABLE_CATALOG, TABLE_SCHEMA, TABLE_TYPE and more.
            Dim t As New DataTable("Tables")
            t.Columns.Add("TABLE_NAME")
            For Each s As DataTable In ReadWorkbook(Nothing)
                t.Rows.Add(s.TableName & "$")
            Next
            Return t
        End Function

        Friend Function ReadSheet(ByVal name As String) As DataTable
            Dim sheet As String = name.TrimEnd("$"c)
            For Each s As DataTable In ReadWorkbook(sheet)
                If String.Equals(s.TableName, sheet, StringComparison.OrdinalIgnoreCase) Then Return s
            Next
            Throw New ArgumentException("工作表不存在：" & name)
        End Function

        ' Every sheet as a table of text cells; only the sheet named wanted has its cells read, the
        ' others come without rows.
        Private Function ReadWorkbook(ByVal wanted As String) As List(Of DataTable)
            If _state <> ConnectionState.Open Then Throw New InvalidOperationException("连接没有打开")
            Dim sheets As New List(Of DataTable)
            Using st As IO.Stream = IO.File.Open(_path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                Using reader As IExcelDataReader = ExcelReaderFactory.CreateReader(st)
                    Do
                        Dim rows As New List(Of Object())
                        Dim width As Integer = 0
                        Do While String.Equals(reader.Name, wanted, StringComparison.OrdinalIgnoreCase) AndAlso reader.Read()
                            Dim vals(reader.FieldCount - 1) As Object
                            For i As Integer = 0 To reader.FieldCount - 1
                                Dim v As Object = reader.GetValue(i)
                                vals(i) = If(v Is Nothing, DBNull.Value, CObj(Convert.ToString(v)))
                                If v IsNot Nothing Then width = Math.Max(width, i + 1)
                            Next
                            rows.Add(vals)
                        Loop
                        Dim t As New DataTable(reader.Name)
                        For i As Integer = 0 To width - 1
                            Dim title As String = ""
                            If _header AndAlso rows.Count > 0 AndAlso i < rows(0).Length Then title = Convert.ToString(rows(0)(i))
                            If title = "" OrElse t.Columns.Contains(title) Then title = "F" & (i + 1)
                            t.Columns.Add(title, GetType(String))
                        Next
                        For r As Integer = If(_header, 1, 0) To rows.Count - 1
                            Dim vals(width - 1) As Object
                            Array.Copy(rows(r), vals, Math.Min(width, rows(r).Length))
                            For i As Integer = 0 To width - 1
                                If vals(i) Is Nothing Then vals(i) = DBNull.Value
                            Next
                            t.Rows.Add(vals)
                        Next
                        ' Trailing rows with no value at all are not part of the sheet's data.
                        Do While t.Rows.Count > 0 AndAlso t.Rows(t.Rows.Count - 1).ItemArray.All(Function(v) v Is DBNull.Value)
                            t.Rows.RemoveAt(t.Rows.Count - 1)
                        Loop
                        sheets.Add(t)
                    Loop While reader.NextResult()
                End Using
            End Using
            Return sheets
        End Function
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Private ReadOnly _sql As String

        Public Sub New(ByVal sql As String, ByVal connection As OleDbConnection)
            ' The connection argument is dropped, whereas the real command keeps it in its
            ' Connection property.
            _sql = sql
        End Sub

        Public Function ExecuteNonQuery() As Integer
            ' Always throws, whereas the real command runs the statement and returns the number of
            ' rows it changed.
            Throw New NotSupportedException("The OleDb stand-in does not run this statement: " & _sql)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly _sql As String
        Private ReadOnly _connection As OleDbConnection

        Private Shared ReadOnly SelectAll As New Regex("^\s*select\s+\*\s+from\s+\[([^\]]+)\]\s*$", RegexOptions.IgnoreCase)
        Private Shared ReadOnly SelectWhere As New Regex("^\s*select\s+\*\s+from\s+\[([^\]]+)\]\s+where\s+\[?(\w+)\]?\s*(>=|<=|<>|>|<|=)\s*'((?:[^']|'')*)'\s*$", RegexOptions.IgnoreCase)
        Private Shared ReadOnly GroupCount As New Regex("^\s*select\s+\[([^\]]+)\]\s*,\s*count\(\[([^\]]+)\]\)\s+as\s+(\S+)\s+from\s+\[([^\]]+)\]\s+group\s+by\s+\[?([^\]]+?)\]?\s*$", RegexOptions.IgnoreCase)

        Public Sub New(ByVal sql As String, ByVal connection As OleDbConnection)
            _sql = sql
            _connection = connection
        End Sub

        Public Function Fill(ByVal ds As DataSet, ByVal tableName As String) As Integer
            ' The real adapter opens a closed connection for the fill and closes it again. Here
            ' the connection must already be open, or ReadWorkbook throws. This fill also adds a
            ' new table rather than filling one of the same name already in the DataSet, so a
            ' repeated name makes Tables.Add throw.
            Dim result As DataTable = Run()
            result.TableName = tableName
            ds.Tables.Add(result)
            Return result.Rows.Count
        End Function

        Private Function Run() As DataTable
            Dim m As Match = SelectAll.Match(_sql)
            If m.Success Then Return _connection.ReadSheet(m.Groups(1).Value)
            m = SelectWhere.Match(_sql)
            If m.Success Then
                Dim sheet As DataTable = _connection.ReadSheet(m.Groups(1).Value)
                Dim col As String = m.Groups(2).Value
                Dim op As String = m.Groups(3).Value
                Dim value As String = m.Groups(4).Value.Replace("''", "'")
                Dim result As DataTable = sheet.Clone()
                For Each r As DataRow In sheet.Rows
                    ' A text comparison, as Jet makes on text columns; empty cells meet no condition.
                    If r(col) IsNot DBNull.Value AndAlso Meets(String.Compare(CStr(r(col)), value, StringComparison.CurrentCultureIgnoreCase), op) Then
                        result.ImportRow(r)
                    End If
                Next
                Return result
            End If
            m = GroupCount.Match(_sql)
            If m.Success AndAlso m.Groups(1).Value = m.Groups(2).Value AndAlso m.Groups(1).Value = m.Groups(5).Value Then
                Dim sheet As DataTable = _connection.ReadSheet(m.Groups(4).Value)
                Dim col As String = m.Groups(1).Value
                Dim result As New DataTable()
                result.Columns.Add(col, GetType(String))
                result.Columns.Add(m.Groups(3).Value, GetType(Integer))
                Dim groups = sheet.Rows.Cast(Of DataRow)().GroupBy(Function(r) If(r(col) Is DBNull.Value, Nothing, CStr(r(col)))) _
                    .OrderBy(Function(g) g.Key, StringComparer.CurrentCultureIgnoreCase)
                For Each g In groups
                    result.Rows.Add(If(g.Key Is Nothing, DBNull.Value, CObj(g.Key)), If(g.Key Is Nothing, 0, g.Count()))
                Next
                Return result
            End If
            Throw New NotSupportedException("The OleDb stand-in does not run this statement: " & _sql)
        End Function

        Private Shared Function Meets(ByVal c As Integer, ByVal op As String) As Boolean
            Select Case op
                Case "=" : Return c = 0
                Case "<>" : Return c <> 0
                Case ">" : Return c > 0
                Case "<" : Return c < 0
                Case ">=" : Return c >= 0
                Case Else : Return c <= 0
            End Select
        End Function
    End Class
End Namespace
