' Example: the way a caller uses ComTeacher. It makes a database from src's schema (and the
' catalogue file), puts in one teacher with classes, a test and a unit, logs the teacher in with
' TC, loads the unit-editing menu with TCN and prints what they hold.
Imports System.IO
Imports ComLib.DB
Imports ComShare.CS.clsCst
Imports ComTeacher
Imports clsGlobal = ComShare.GL.clsGlobal

Module Program

    Sub Main()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "comteacher-example-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim bin As String = AppDomain.CurrentDomain.BaseDirectory
        Try
            ' The catalogue file (read by the library through ComTangen.FX).
            ComShare.GL.Path.P_FixPass = Path.Combine(dir, "fix.db")
            Dim fix As New clsDB
            fix.Connect(ComShare.GL.Path.P_FixPass, False)
            RunScript(fix, Path.Combine(bin, "Schema.sql"))
            RunScript(fix, Path.Combine(bin, "FixSchema.sql"))
            fix.DisConnect(True)

            Dim db As New clsDB
            db.Connect(Path.Combine(dir, "main.db"), False)
            RunScript(db, Path.Combine(bin, "Schema.sql"))
            RunScript(db, Path.Combine(bin, "StubSchema.sql"))

            ' The session globals, as the program that uses the library sets them on log-in.
            clsGlobal.G_Nendo = 2024
            clsGlobal.G_TeacherId = "T1"
            clsGlobal.G_TeacherKbn = CInt(先生区分.全科)
            clsGlobal.G_Nen = 3
            clsGlobal.G_Gaki = 1
            clsGlobal.G_ClassId = "C1"
            clsGlobal.G_ClassKbn = CInt(クラス区分.通常クラス)
            clsGlobal.G_SubjectCd = CInt(教科コード.算数)

            ' One teacher (全科, three terms), two classes, a test and one unit with a viewpoint.
            db.Execute("INSERT INTO M_SENSEI (TeacherId, TeacherNm, TeacherKbn, Gakisei, F1, T1, F2, T2, F3, T3) VALUES (@p0, @p1, @p2, @p3, -1, -1, -1, -1, -1, -1)",
                       "T1", "山田 花子", CInt(先生区分.全科), CInt(学期制.年3学期制))
            For Each c In {("C1", 3, "1"), ("C2", 3, "2")}
                db.Execute("INSERT INTO M_CLASS (TeacherId, ClassId, Nendo, Nen, Kumi, ClassKbn, ClassNo, SubjectCd, OpenFlg) VALUES ('T1', @p0, 2024, @p1, @p2, 0, 1, 0, 0)", c.Item1, c.Item2, c.Item3)
            Next
            db.Execute("INSERT INTO M_KOMOKU (TeacherId, RenNo, Gkatsu, Jkatsu, Ckatsu, Gyoji) VALUES ('T1', 1, @p0, '', '', @p1)", "図書係", "運動会")
            db.Execute("INSERT INTO M_SAIYO (TeacherId, Nendo, Nen, Gaki, SubjectCd, TestCd, IchiritsuFlg, NyuryokuKbn) VALUES ('T1', 2024, 3, 1, 3, @p0, 0, 0)", "01300000001")
            db.Execute("INSERT INTO M_TANGEN (TeacherId, Nendo, Nen, Gaki, SubjectCd, TangenCd, TangenNm, TangenKbn, Sort, JisakuFlg, Gengo, Status, OmomiRitsu, HyojiFlg, HozonFlg, HoryuFlg, TaidoFlg) VALUES ('T1', 2024, 3, 1, 3, 'U1', @p0, 1, 1, 0, 1, 0, 100, 1, 0, 0, 0)", "かけ算")
            db.Execute("INSERT INTO M_KANTEN (TeacherId, Nendo, TangenCd, Nyujun, KantenCd, RyoikiCd, Haiten, HyokaA, HyokaB) VALUES ('T1', 2024, 'U1', 1, 11, 1, 20, 16, 12)")

            ' The system master: the caller gives SY its rows.
            Dim sy As New ComSys.SY
            For Each g In {(1, "１学期"), (2, "２学期"), (3, "３学期")}
                sy.L_SY_GAKI.LIST.Add(New ComSys.SY_GAKI With {.Gakisei = CInt(学期制.年3学期制), .Gaki = g.Item1, .NmGaki = g.Item2})
            Next
            For Each s In {(1, "国語"), (2, "社会"), (3, "算数"), (4, "理科")}
                sy.L_SY_SUBJECT.LIST.Add(New ComSys.SY_SUBJECT With {.SubjectCd = s.Item1, .SubjectNm = s.Item2, .TestFlg = True})
            Next

            ' The process-wide SY and connection, which the library reads directly; the program
            ' that uses it sets them at log-in, next to the clsGlobal values. Then log in, and
            ' load the unit-editing menu for grade 3.
            ComDB.DBGlobal.G_SY = sy
            ComDB.DBGlobal.G_DB = db
            Dim tc As New TC(db, sy, "T1")
            Dim tcn As New TCN(メニューNO.単元修正, db, sy, tc, "T1", 3, False, False)

            Dim kinds As String() = {"", "全科", "専科", "全校", "講師"}
            Console.WriteLine("Teacher: {0} ({1}), kind {2} ({3}), term system {4}", tc.D_TC_INFO.TeacherNm, tc.D_TC_INFO.TeacherId,
                              tc.D_TC_INFO.TeacherKbn, kinds(tc.D_TC_INFO.TeacherKbn), tc.D_TC_INFO.Gakisei)
            Console.WriteLine("Grades: " & String.Join(", ", tc.L_TC_NEN.LIST.Select(Function(n) n.ToString)))
            Console.WriteLine("Classes: " & String.Join(", ", tc.L_TC_CLASS.LIST.Select(Function(c) c.ClassId & "=" & c.Nen & "年" & c.Kumi & "組")))
            Console.WriteLine("Activity items: " & String.Join(", ", tc.L_TC_KOMOKU.LIST.Select(Function(k) k.Gkatsu & "/" & k.Gyoji)))
            Console.WriteLine("School-wide account present: " & tc.全校管理アカウント)
            Console.WriteLine("Menu 単元修正, grade 3:")
            For Each s As TC_SAIYO In tcn.L_TC_SAIYO.LIST
                Console.WriteLine("  test: term {0}, subject {1} ({2}), TestCd {3}", s.Gaki, s.SubjectCd, sy.L_SY_SUBJECT.FindData(s.SubjectCd).SubjectNm, s.TestCd)
            Next
            For Each u As TC_TANGEN In tcn.L_TC_TANGEN.LIST
                Console.WriteLine("  unit: {0} {1}, term {2}, sort {3}", u.TangenCd, u.TangenNm, u.Gaki, u.Sort)
            Next
            For Each k As TC_KANTEN In tcn.L_TC_KANTEN.FindList(-1)
                Console.WriteLine("  viewpoint: unit {0}, #{1}, {2}-{3}, points {4} (A {5}, B {6})", k.TangenCd, k.Nyujun, k.PKantenCd, k.CKantenCd, k.Haiten, k.HyokaA, k.HyokaB)
            Next
            Console.WriteLine("  aux items {0}, diagnosis texts {1}", tcn.L_TC_TANGEN_HOJO.LIST.Count, tcn.L_TC_SINDAN_KAN.LIST.Count)
            db.DisConnect(True)
        Finally
            Try
                Directory.Delete(dir, True)
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>Runs each statement of a schema file.</summary>
    Private Sub RunScript(db As clsDB, file As String)
        Dim lines = System.IO.File.ReadAllLines(file).Where(Function(l) Not l.TrimStart.StartsWith("--"))
        For Each stmt As String In String.Join(vbLf, lines).Split(";"c)
            If stmt.Trim.Length > 0 Then db.Execute(stmt, False)
        Next
    End Sub

End Module
