' Stand-in for ODP.NET (Oracle.DataAccess.Client): runs the program's Oracle SQL on a SQLite file
' through Mono.Data.Sqlite. Called members only. NVL and DECODE are SQLite functions, "x = B.COL(+)"
' conditions become LEFT JOIN ... ON, and ":P1" binds stay as they are.
Imports System.Data.Common
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Oracle.DataAccess.Client

    Public Class OracleConnection
        Friend mcnn As SqliteConnection

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(NVL))
            SqliteFunction.RegisterFunction(GetType(DECODE))
        End Sub

        ' Data Source names the database file; a relative one is taken from the program's folder.
        Public Sub New(ByVal strConnect As String)
            Dim bld As New DbConnectionStringBuilder With {.ConnectionString = strConnect}
            Dim strFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, bld("Data Source").ToString)
            ' A missing file throws here, in the constructor. ODP.NET's constructor only keeps the
            ' string, and its Data Source names an Oracle service rather than a file, so its
            ' failures show up at Open.
            If Not File.Exists(strFile) Then Throw New FileNotFoundException(strFile)
            mcnn = New SqliteConnection("Data Source=" & strFile)
        End Sub

        Public Sub Open()
            mcnn.Open()
        End Sub
    End Class

    Public Class OracleParameter
        Public ParameterName As String
        Public Value As Object

        Public Sub New(ByVal strName As String, ByVal objValue As Object)
            ParameterName = strName
            Value = objValue
        End Sub
    End Class

    Public Class OracleCommand
        Implements IDisposable
        Public CommandText As String
        Public Connection As OracleConnection
        Public ReadOnly Parameters As New List(Of OracleParameter)
        Private mcmd As SqliteCommand

        Public Function ExecuteReader() As OracleDataReader
            mcmd = New SqliteCommand(ToSqlite(CommandText), Connection.mcnn)
            For Each prm As OracleParameter In Parameters
                ' Each parameter is bound by its name. ODP.NET binds by position unless BindByName
                ' is set, so a list whose order differs from the :names in the text would bind
                ' differently there.
                mcmd.Parameters.Add(New SqliteParameter(":" & prm.ParameterName, prm.Value))
            Next
            Return New OracleDataReader(mcmd.ExecuteReader())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If mcmd IsNot Nothing Then mcmd.Dispose()
        End Sub

        ' Oracle's "a = B.COL(+)" conditions become LEFT JOINs of the tables they name.
        Private Shared Function ToSqlite(ByVal strSQL As String) As String
            ' Only an (+) on the right of a condition that follows AND is rewritten, and the FROM
            ' list is split on commas. Oracle accepts the marker in other places too, and such
            ' text passes through here unchanged.
            Dim rgx As New Regex("\s+AND\s+(\S+)\s*=\s*(\w+)\.(\w+)\(\+\)", RegexOptions.IgnoreCase)
            Dim dicOn As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
            For Each m As Match In rgx.Matches(strSQL)
                If Not dicOn.ContainsKey(m.Groups(2).Value) Then dicOn(m.Groups(2).Value) = New List(Of String)
                dicOn(m.Groups(2).Value).Add(m.Groups(1).Value & " = " & m.Groups(2).Value & "." & m.Groups(3).Value)
            Next
            If dicOn.Count = 0 Then Return strSQL
            strSQL = rgx.Replace(strSQL, "")
            Dim mFrom As Match = Regex.Match(strSQL, "\sFROM\s+(.+?)\s+WHERE\s", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim lstInner As New List(Of String)
            Dim strJoin As String = ""
            For Each strTable As String In mFrom.Groups(1).Value.Split(","c)
                Dim strAlias As String = strTable.Trim.Split(" "c).Last
                If dicOn.ContainsKey(strAlias) Then
                    strJoin &= " LEFT JOIN " & strTable.Trim & " ON " & String.Join(" AND ", dicOn(strAlias))
                Else
                    lstInner.Add(strTable.Trim)
                End If
            Next
            Return strSQL.Substring(0, mFrom.Groups(1).Index) & String.Join(", ", lstInner) & strJoin & strSQL.Substring(mFrom.Groups(1).Index + mFrom.Groups(1).Length)
        End Function
    End Class

    Public Class OracleDataReader
        Inherits DbDataReader
        Private ReadOnly r As SqliteDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            r = reader
        End Sub

        Public Overrides Function GetSchemaTable() As DataTable
            Return r.GetSchemaTable()
        End Function
        Public Overrides Sub Close()
            r.Close()
        End Sub
        Public Overrides Function Read() As Boolean
            Return r.Read()
        End Function
        Public Overrides Function NextResult() As Boolean
            Return r.NextResult()
        End Function
        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return r.Depth
            End Get
        End Property
        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return r.FieldCount
            End Get
        End Property
        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return r.HasRows
            End Get
        End Property
        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return r.IsClosed
            End Get
        End Property
        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return r.RecordsAffected
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(ByVal i As Integer) As Object
            Get
                Return r(i)
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return r(name)
            End Get
        End Property
        Public Overrides Function GetBoolean(ByVal i As Integer) As Boolean
            Return r.GetBoolean(i)
        End Function
        Public Overrides Function GetByte(ByVal i As Integer) As Byte
            Return r.GetByte(i)
        End Function
        Public Overrides Function GetBytes(ByVal i As Integer, ByVal o As Long, ByVal b() As Byte, ByVal bo As Integer, ByVal n As Integer) As Long
            Return r.GetBytes(i, o, b, bo, n)
        End Function
        Public Overrides Function GetChar(ByVal i As Integer) As Char
            Return r.GetChar(i)
        End Function
        Public Overrides Function GetChars(ByVal i As Integer, ByVal o As Long, ByVal b() As Char, ByVal bo As Integer, ByVal n As Integer) As Long
            Return r.GetChars(i, o, b, bo, n)
        End Function
        Public Overrides Function GetDataTypeName(ByVal i As Integer) As String
            Return r.GetDataTypeName(i)
        End Function
        Public Overrides Function GetDateTime(ByVal i As Integer) As Date
            Return r.GetDateTime(i)
        End Function
        Public Overrides Function GetDecimal(ByVal i As Integer) As Decimal
            Return r.GetDecimal(i)
        End Function
        Public Overrides Function GetDouble(ByVal i As Integer) As Double
            Return r.GetDouble(i)
        End Function
        Public Overrides Function GetEnumerator() As IEnumerator
            Return r.GetEnumerator()
        End Function
        Public Overrides Function GetFieldType(ByVal i As Integer) As Type
            Return r.GetFieldType(i)
        End Function
        Public Overrides Function GetFloat(ByVal i As Integer) As Single
            Return r.GetFloat(i)
        End Function
        Public Overrides Function GetGuid(ByVal i As Integer) As Guid
            Return r.GetGuid(i)
        End Function
        Public Overrides Function GetInt16(ByVal i As Integer) As Short
            Return r.GetInt16(i)
        End Function
        Public Overrides Function GetInt32(ByVal i As Integer) As Integer
            Return r.GetInt32(i)
        End Function
        Public Overrides Function GetInt64(ByVal i As Integer) As Long
            Return r.GetInt64(i)
        End Function
        Public Overrides Function GetName(ByVal i As Integer) As String
            Return r.GetName(i)
        End Function
        Public Overrides Function GetOrdinal(ByVal name As String) As Integer
            Return r.GetOrdinal(name)
        End Function
        Public Overrides Function GetString(ByVal i As Integer) As String
            Return r.GetString(i)
        End Function
        Public Overrides Function GetValue(ByVal i As Integer) As Object
            Return r.GetValue(i)
        End Function
        Public Overrides Function GetValues(ByVal values() As Object) As Integer
            Return r.GetValues(values)
        End Function
        Public Overrides Function IsDBNull(ByVal i As Integer) As Boolean
            Return r.IsDBNull(i)
        End Function
    End Class

    <SqliteFunction(Name:="NVL", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend Class NVL
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return If(args(0) Is Nothing OrElse TypeOf args(0) Is DBNull, args(1), args(0))
        End Function
    End Class

    ' DECODE(x, a1, r1, [a2, r2, ...,] default)
    <SqliteFunction(Name:="DECODE", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Friend Class DECODE
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            For i As Integer = 1 To args.Length - 2 Step 2
                If Object.Equals(Convert.ToString(args(0)), Convert.ToString(args(i))) Then Return args(i + 1)
            Next
            Return If(args.Length Mod 2 = 0, args(args.Length - 1), Nothing)
        End Function
    End Class

End Namespace
