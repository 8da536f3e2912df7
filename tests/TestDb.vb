Imports System.IO
Imports ComLib.DB
Imports clsGlobal = ComShare.GL.clsGlobal
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>A fresh database made from src's schema (and the stubs' own tables), plus an empty
''' catalogue file at P_FixPass; the globals set as a caller sets them.</summary>
Public Class TestDb
    Implements IDisposable

    ''' <summary>
    ''' Db is the main database that tests seed and the code under test reads; it stays connected
    ''' until Dispose.
    ''' </summary>
    Public ReadOnly Db As New clsDB
    Private ReadOnly _Dir As String

    Public Sub New()
        ' Each instance gets its own GUID-named temp folder, so databases from different tests
        ' never share files.
        _Dir = IO.Path.Combine(IO.Path.GetTempPath(), "comteacher-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(_Dir)
        Dim bin As String = AppDomain.CurrentDomain.BaseDirectory
        ' These globals are shared static state. Test parallelization is off for the assembly, so
        ' each TestDb sets them again before the test runs.
        clsGlobal.G_Nendo = 2024
        clsGlobal.G_Nen = 3
        clsGlobal.G_Gaki = 1
        clsGlobal.G_TeacherId = "T1"
        clsGlobal.G_TeacherKbn = 1
        clsGlobal.G_ClassId = "C1"
        clsGlobal.G_ClassKbn = 0
        clsGlobal.G_SubjectCd = 3
        ' The catalogue file is created at this path, and tests reopen it later through the same
        ' path.
        ComShare.GL.Path.P_FixPass = IO.Path.Combine(_Dir, "fix.db")
        Dim fix As New clsDB
        fix.Connect(ComShare.GL.Path.P_FixPass, False)
        ' The catalogue gets the main schema plus its own tables and is then disconnected; only Db
        ' stays open.
        RunScript(fix, IO.Path.Combine(bin, "Schema.sql"))
        RunScript(fix, IO.Path.Combine(bin, "FixSchema.sql"))
        fix.DisConnect(True)
        Db.Connect(IO.Path.Combine(_Dir, "main.db"), False)
        RunScript(Db, IO.Path.Combine(bin, "Schema.sql"))
        RunScript(Db, IO.Path.Combine(bin, "StubSchema.sql"))
    End Sub

    ''' <summary>
    ''' A missing script is skipped without error, so that database just ends up with fewer tables.
    ''' </summary>
    Private Shared Sub RunScript(db As clsDB, file As String)
        If Not IO.File.Exists(file) Then Return
        ' Only whole lines that begin with "--" are dropped; a comment after code on the same line
        ' is kept.
        Dim lines = IO.File.ReadAllLines(file).Where(Function(l) Not l.TrimStart.StartsWith("--"))
        ' The joined text is cut at every ';', and blank pieces, such as the text after the last
        ' ';', are never executed.
        For Each stmt As String In String.Join(vbLf, lines).Split(";"c)
            If stmt.Trim.Length > 0 Then db.Execute(stmt, False)
        Next
    End Sub

    ''' <summary>Runs seed SQL with parameters @p0, @p1, …</summary>
    Public Sub Exec(sql As String, ParamArray values() As Object)
        Db.Execute(sql, values)
    End Sub

    Public Function Scalar(sql As String, ParamArray values() As Object) As Object
        Dim dt As DataTable = Db.Fill(sql, values)
        ' When there are no rows the result is Nothing; otherwise it is the first column of the
        ' first row.
        If dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)(0)
    End Function

    ''' <summary>
    ''' The database is disconnected before the folder is removed, and a failed delete is swallowed
    ''' so teardown never fails a test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Db.DisConnect(True)
        Try
            Directory.Delete(_Dir, True)
        Catch
        End Try
    End Sub
End Class
