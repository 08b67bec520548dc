Imports System.Diagnostics

''' <summary>Folders, sessions and projects for the tests, and the programs run from their start.</summary>
Public Module Fixtures
    Public ReadOnly Bin As String = Path.GetDirectoryName(GetType(Fixtures).Assembly.Location)

    Public Function NewFolder() As String
        Dim f = Path.Combine(Path.GetTempPath(), "mgds-test-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(f)
        Return f
    End Function

    ''' <summary>A session folder holding this document ("none", "man" or "project:PATH") and preference lines.</summary>
    Public Function NewSession(ByVal document As String, ByVal ParamArray prefs() As String) As String
        Dim s = NewFolder()
        File.WriteAllLines(Path.Combine(s, "session.txt"), {"id=1", "document=" & document})
        File.WriteAllLines(Path.Combine(s, "prefs.txt"), prefs)
        Return s
    End Function

    ''' <summary>
    ''' A project with a window and a layer alias, layers PLAN and ELEV (with L*DF) and SITE (without),
    ''' and windows PLAN1 (2D), sub\DET (2D, in a subfolder) and VIEW3D (3D). Returns the project file.
    ''' </summary>
    Public Function NewProject() As String
        Dim p = NewFolder()
        Directory.CreateDirectory(Path.Combine(p, "wnd", "sub"))
        File.WriteAllLines(Path.Combine(p, "job.prj"), {
            "ALIAS|WINDOWS|wnd|window|1", "ALIAS|LAYERS|lay|layer|0",
            "LAYER|1|PLAN|LAYERS|Layer|0", "ATTR|L*DF|plan.fgb",
            "OBJECT|1|WALL|Plain|0/0/0|0", "ATTR|R*BIFReferenceID|1",
            "OBJECT|2|DOOR|Plain|10/5/0|0", "ATTR|R*BIFReferenceID|2",
            "LAYER|2|ELEV|LAYERS|Layer|0", "ATTR|L*DF|elev.fgb", "OBJECT|1|FACADE|Plain|-5/0/0|0",
            "LAYER|3|SITE|LAYERS|Layer|0", "OBJECT|1|TREE|Plain|100/200/0|0"})
        File.WriteAllLines(Path.Combine(p, "wnd", "PLAN1.WND"), {"DIMENSION|2D", "ZOOM|0|0|200|100", "UNITS|mm|2|1",
            "PHASE|PLAN|1|1|Dashed|Small|3|5|NOT *DOOR*\r\nWALL*", "PHASE|SITE|3|2|||0|2|"})
        File.WriteAllLines(Path.Combine(p, "wnd", "sub", "DET.WND"), {"DIMENSION|2D", "ZOOM|-10|-20|30|40", "UNITS|mm|2|1",
            "PHASE|ELEV|2|3|||0|1|", "PHASE|PLAN|1|0|||7|2|"})
        File.WriteAllLines(Path.Combine(p, "wnd", "VIEW3D.WND"), {"DIMENSION|3D", "ZOOM|0|0|1|1", "UNITS|mm|2|1", "PHASE|PLAN|1|1|||0|1|"})
        Return Path.Combine(p, "job.prj")
    End Function

    ''' <summary>An empty project with a window alias VIEWS and a layer alias DRAWINGS.</summary>
    Public Function NewEmptyProject() As String
        Dim p = NewFolder()
        Directory.CreateDirectory(Path.Combine(p, "wnd"))
        File.WriteAllLines(Path.Combine(p, "b.prj"), {"ALIAS|VIEWS|wnd|window|0", "ALIAS|DRAWINGS|lay|layer|0"})
        Return Path.Combine(p, "b.prj")
    End Function

    ''' <summary>Runs a program of this folder under mono with the session given; returns what it printed.</summary>
    Public Function Run(ByVal exe As String, ByVal session As String, ByVal ParamArray args() As String) As String
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(Bin, exe) & """ " & String.Join(" ", args.Select(Function(a) """" & a & """"))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = Bin}
        info.EnvironmentVariables("MGDS_SESSION") = session
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p = Process.Start(info)
            Dim output = p.StandardOutput.ReadToEndAsync()
            If Not p.WaitForExit(60000) Then
                p.Kill()
                Assert.Fail(exe & " did not end: " & output.Result)
            End If
            Assert.That(output.Result, Does.Not.Contain("Unhandled"))
            Return output.Result
        End Using
    End Function

    ''' <summary>Runs the transfer window from its start, answering its dialogs in order (see Dialogs).</summary>
    Public Function Transfer(ByVal session As String, ByVal ParamArray answers() As String) As String
        Return Run("Tests.exe", session, answers)
    End Function

    Public Function Lines(ByVal ParamArray parts() As String) As String()
        Return File.ReadAllLines(Path.Combine(parts))
    End Function
End Module
