' Stand-in for the maker's ComLib assembly (not available): the database wrapper clsDB over
' SQLite (Mono.Data.Sqlite), the SQL text builders StringBuilderEx and SqlSupporter, and the
' namespaces that ComTeacher only imports. Written from ComTeacher's own calls.
Imports System.Globalization
Imports System.Reflection
Imports System.Text
Imports Mono.Data.Sqlite

Namespace ComLib.DB

    ''' <summary>One SQLite connection; runs ComTeacher's SQL text as it is written.</summary>
    Public Class clsDB
        Private _Con As SqliteConnection
        Private _Tran As SqliteTransaction

        Public Sub New()
        End Sub

        ''' <summary>False: the backend is SQLite, not SQL Server Compact.</summary>
        Public ReadOnly Property IsCE As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>When True the list loaders leave out their Nendo filter.</summary>
        Public Property 読込時に年度を無視 As Boolean

        Public Sub Connect(ByVal path As String, ByVal flag As Boolean)
            _Con = New SqliteConnection("Data Source=" & path & ";Version=3")
            _Con.Open()
        End Sub

        Public Sub DisConnect(ByVal flag As Boolean)
            If _Con Is Nothing Then Return
            _Con.Close()
            _Con.Dispose()
            _Con = Nothing
        End Sub

        Private Function NewCommand(ByVal sql As String, ByVal values() As Object) As SqliteCommand
            Dim cmd As SqliteCommand = _Con.CreateCommand()
            cmd.CommandText = sql
            cmd.Transaction = _Tran
            If values IsNot Nothing Then
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.Add(New SqliteParameter("@p" & i, If(values(i), DBNull.Value)))
                Next
            End If
            Return cmd
        End Function

        ''' <summary>Runs a SELECT and returns all its rows.</summary>
        Public Function Fill(ByVal sql As String) As DataTable
            Return Fill(sql, Nothing)
        End Function

        ''' <summary>Runs a SELECT whose values are bound to @p0, @p1, … in order.</summary>
        Public Function Fill(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Using cmd As SqliteCommand = NewCommand(sql, values)
                ' An adapter, not DataTable.Load: Load takes the tables' keys from the schema and
                ' merges the rows of a join that repeat a key (e.g. one teacher's several grades).
                Using da As New SqliteDataAdapter(cmd)
                    Dim dt As New DataTable
                    da.Fill(dt)
                    Return dt
                End Using
            End Using
        End Function

        ''' <summary>Runs one statement that returns no rows.</summary>
        Public Sub Execute(ByVal sql As String, Optional ByVal flag As Boolean = False)
            Execute(sql, New Object() {})
        End Sub

        ''' <summary>Runs one statement whose values are bound to @p0, @p1, … in order.</summary>
        Public Sub Execute(ByVal sql As String, ByVal ParamArray values() As Object)
            Using cmd As SqliteCommand = NewCommand(sql, values)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>The shared store is this same database here.</summary>
        Public Sub ExecuteServer(ByVal sql As String)
            Execute(sql, False)
        End Sub

        Public Function SelectCount(ByVal sql As String) As Integer
            Using cmd As SqliteCommand = NewCommand(sql, Nothing)
                Return Convert.ToInt32(cmd.ExecuteScalar())
            End Using
        End Function

        Public Function IsExist(ByVal tableName As String) As Boolean
            Return Fill("SELECT name FROM sqlite_master WHERE type = 'table' AND name = @p0 COLLATE NOCASE", tableName).Rows.Count > 0
        End Function

        Public Function IsExistColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Return Fill("SELECT name FROM pragma_table_info(@p0) WHERE name = @p1 COLLATE NOCASE", tableName, columnName).Rows.Count > 0
        End Function

        Public Sub BeginTransaction()
            _Tran = _Con.BeginTransaction()
        End Sub

        Public Sub Commit()
            _Tran.Commit()
            _Tran = Nothing
        End Sub

        Public Sub RollBack()
            If _Tran Is Nothing Then Return
            _Tran.Rollback()
            _Tran = Nothing
        End Sub

        ''' <summary>Copies each column of the row into the public property of the same name
        ''' (case-insensitive); properties without a column are left alone.</summary>
        Public Shared Sub SetDataValue(ByVal target As Object, ByVal dt As DataTable, ByVal row As DataRow)
            For Each col As DataColumn In dt.Columns
                Dim prop As PropertyInfo = target.GetType().GetProperty(col.ColumnName, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
                If prop Is Nothing OrElse Not prop.CanWrite OrElse prop.GetIndexParameters().Length > 0 Then Continue For
                Dim value As Object = row(col)
                If value Is DBNull.Value Then
                    If prop.PropertyType Is GetType(String) Then
                        value = String.Empty
                    ElseIf prop.PropertyType.IsValueType Then
                        value = Activator.CreateInstance(prop.PropertyType)
                    Else
                        value = Nothing
                    End If
                Else
                    value = Convert.ChangeType(value, prop.PropertyType, CultureInfo.InvariantCulture)
                End If
                prop.SetValue(target, value, Nothing)
            Next
        End Sub
    End Class

End Namespace

Namespace ComLib

    ''' <summary>Renders values as SQL literals for the text builders.</summary>
    Friend Module SqlLiteral
        Friend Function ToLiteral(ByVal value As Object) As String
            If value Is Nothing OrElse value Is DBNull.Value Then Return "NULL"
            If TypeOf value Is String Then Return "'" & DirectCast(value, String).Replace("'", "''") & "'"
            If TypeOf value Is Boolean Then Return If(DirectCast(value, Boolean), "1", "0")
            If TypeOf value Is Date Then Return "'" & DirectCast(value, Date).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & "'"
            If TypeOf value Is [Enum] Then Return Convert.ToInt64(value).ToString(CultureInfo.InvariantCulture)
            Return Convert.ToString(value, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>{0}..{n} become literals; {V0}..{Vn} are put in verbatim (table names).</summary>
        Friend Function FormatSql(ByVal format As String, ByVal args() As Object) As String
            Dim text As String = format
            For i As Integer = 0 To args.Length - 1
                text = text.Replace("{V" & i & "}", Convert.ToString(args(i), CultureInfo.InvariantCulture))
                text = text.Replace("{" & i & "}", ToLiteral(args(i)))
            Next
            Return text
        End Function

        ''' <summary>Public readable properties of an entity, as column/value pairs.</summary>
        Friend Function EntityColumns(ByVal entity As Object, ByVal exclude() As String) As List(Of KeyValuePair(Of String, Object))
            Dim result As New List(Of KeyValuePair(Of String, Object))
            For Each prop As PropertyInfo In entity.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance)
                If Not prop.CanRead OrElse prop.GetIndexParameters().Length > 0 Then Continue For
                If exclude IsNot Nothing AndAlso Array.Exists(exclude, Function(x) String.Equals(x, prop.Name, StringComparison.OrdinalIgnoreCase)) Then Continue For
                result.Add(New KeyValuePair(Of String, Object)(prop.Name, prop.GetValue(entity, Nothing)))
            Next
            Return result
        End Function
    End Module

    ''' <summary>Builds SQL text line by line.</summary>
    Public Class StringBuilderEx
        Private ReadOnly _SB As New StringBuilder

        Public Sub New()
        End Sub

        Public Sub AppendLine(ByVal text As String)
            _SB.AppendLine(text)
        End Sub

        Public Sub AppendLine(ByVal format As String, ByVal ParamArray args() As Object)
            _SB.AppendLine(FormatSql(format, args))
        End Sub

        Public Sub AppendIn(ByVal prefix As String, ByVal values() As Integer)
            _SB.AppendLine(prefix & " IN (" & String.Join(",", values) & ")")
        End Sub

        Public Sub AppendNotIn(ByVal prefix As String, ByVal values() As Integer)
            _SB.AppendLine(prefix & " NOT IN (" & String.Join(",", values) & ")")
        End Sub

        Public Sub Clear()
            _SB.Clear()
        End Sub

        Public Shared Function Format(ByVal text As String, ByVal ParamArray args() As Object) As String
            Return FormatSql(text, args)
        End Function

        Public Overrides Function ToString() As String
            Return _SB.ToString()
        End Function
    End Class

    ''' <summary>Collects column/value pairs and writes INSERT, UPDATE, DELETE and WHERE text.</summary>
    Public Class SqlSupporter
        Private ReadOnly _Columns As New List(Of KeyValuePair(Of String, Object))

        Public Sub New()
        End Sub

        Public Sub Add(ByVal column As String, ByVal value As Object)
            _Columns.Add(New KeyValuePair(Of String, Object)(column, value))
        End Sub

        Public Sub Add(ByVal entity As Object)
            _Columns.AddRange(EntityColumns(entity, Nothing))
        End Sub

        Public Sub AddEx(ByVal entity As Object, ByVal ParamArray excludeProperties() As String)
            _Columns.AddRange(EntityColumns(entity, excludeProperties))
        End Sub

        Public Function InsertSql(ByVal tableName As String) As String
            Return "INSERT INTO " & tableName & " (" & String.Join(", ", _Columns.Select(Function(c) c.Key)) & ") VALUES (" &
                String.Join(", ", _Columns.Select(Function(c) ToLiteral(c.Value))) & ")"
        End Function

        Public Function UpdateSql(ByVal tableName As String, ByVal where As String) As String
            Return "UPDATE " & tableName & " SET " & String.Join(", ", _Columns.Select(Function(c) c.Key & " = " & ToLiteral(c.Value))) & " WHERE " & where
        End Function

        Public Function DeleteSql(ByVal tableName As String, ByVal where As String) As String
            Return "DELETE FROM " & tableName & " WHERE " & where
        End Function

        Public Function Where() As String
            Return String.Join(" AND ", _Columns.Select(Function(c) c.Key & " = " & ToLiteral(c.Value)))
        End Function

        ''' <summary>Makes an object of the type and fills its properties from the row.</summary>
        Public Shared Function CreateObject(ByVal type As Type, ByVal dt As DataTable, ByVal row As DataRow) As Object
            Dim obj As Object = Activator.CreateInstance(type)
            DB.clsDB.SetDataValue(obj, dt, row)
            Return obj
        End Function
    End Class

End Namespace

' Namespaces that ComTeacher only imports; one empty type each keeps them in existence.
Namespace ComLib.XML
    Public Class XmlPlaceholder
    End Class
End Namespace
Namespace ComLib.didSql
    Public Class DidSqlPlaceholder
    End Class
End Namespace
Namespace ComLib.Sql
    Public Class SqlPlaceholder
    End Class
End Namespace
Namespace ComLib.Util
    Public Class UtilPlaceholder
    End Class
End Namespace
Namespace ComLib.Entity
    Public Class EntityPlaceholder
    End Class
End Namespace
Namespace ComLib.Common
    Public Class CommonPlaceholder
    End Class
End Namespace
Namespace ComLib.Except
    Public Class ExceptPlaceholder
    End Class
End Namespace
Namespace ComLib.clsConst
    Public Class ConstPlaceholder
    End Class
End Namespace
Namespace ComBase
    Public Class BasePlaceholder
    End Class
End Namespace
