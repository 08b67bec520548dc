''' <summary>The preferences program: export and import of the host's preferences.</summary>
<TestFixture>
Public Class PrefsTests
    ''' <summary>
    ''' Own is the seed for a running session as key=value settings; the tests expect an export to
    ''' rename and reshape them, e.g. "Guides" with three semicolon-separated entries becomes three
    ''' "Guides," lines, and "Colour1=255,0,0,200" becomes "Colour 1,255,0,0,200" for version 10 but
    ''' "Colour 1,255,0,0" for version 7.
    ''' </summary>
    Private Shared ReadOnly Own As String() = {
        "Backup=15", "CheckOnOpen=True", "AngleUnits=degrees", "AngleDecimals=3",
        "Guides=1.5/2/0;10/20/0;-3/4.25/1", "GuideStyle=2,1,5,10,20,30,128", "SnapCycle=3",
        "TemplateList=Office\tC:/t/office.man\nHouse\tC:/t/house.man", "ProjectDefault=Office",
        "Colour1=255,0,0,200", "Colour256=1,2,3,4", "backgroundcolour=16777215", "selectioncolour=255",
        "CVFFiles=/cvf", "ANGLESFILE=/x/angles.txt", "EntityMapName=ents.map", "ViewControl3=5", "ViewControl34=8",
        "OptWindowStatus=355", "NudgeMoveBy=1.5,2", "NudgeZoom=3,4", "DimArcLenCstyle=ArcC", "DimArcLenLstyle=ArcL",
        "RenderImageSize=2,True,800,600", "CreateAssemblies=True"}

    ''' <summary>
    ''' Runs the program in export mode against the given session, with the preferences and log
    ''' files in a new folder, and returns the preferences lines; the log is not read.
    ''' </summary>
    Private Shared Function Export(ByVal session As String, ByVal product As String, ByVal version As String) As String()
        Dim folder = NewFolder()
        Run("App.exe", session, "export", product, version, Path.Combine(folder, "prefs.txt"), Path.Combine(folder, "prefs.log"))
        Return Lines(folder, "prefs.txt")
    End Function

    ''' <summary>
    ''' Writes the given lines as the preferences file in a new folder, runs the program in import
    ''' mode and returns the log lines, so callers check the imported session by exporting it again.
    ''' </summary>
    Private Shared Function Import(ByVal session As String, ByVal product As String, ByVal version As String, ByVal prefs As String()) As String()
        Dim folder = NewFolder()
        File.WriteAllLines(Path.Combine(folder, "prefs.txt"), prefs)
        Run("App.exe", session, "import", product, version, Path.Combine(folder, "prefs.txt"), Path.Combine(folder, "prefs.log"))
        Return Lines(folder, "prefs.log")
    End Function

    ''' <summary>The two mapping names are read back with getters, so an import leaves them as the session has them.</summary>
    Private Shared Function Unmapped(ByVal prefs As String()) As String()
        ' A line starting with either mapping name is cut just after its first comma, so "Entity
        ' Mapping Name,ents.map" becomes "Entity Mapping Name,"; all other lines pass unchanged.
        Return prefs.Select(Function(l) If(l.StartsWith("Style Mapping File,") OrElse l.StartsWith("Entity Mapping Name,"), l.Substring(0, l.IndexOf(","c) + 1), l)).ToArray()
    End Function

    <Test>
    Public Sub ExportWritesEverySectionOfAVersion10ProSession()
        Dim session = NewSession("none", Own)
        ' The product string becomes the bracketed header on the first line, which an import later
        ' compares with the active product.
        Dim prefs = Export(session, "MicroGDS Pro 10.0", "10")

        Assert.That(prefs(0), [Is].EqualTo("[MicroGDS Pro 10.0]"))
        Assert.That(prefs, Has.Member("Guides,-3/4.25/1").And.Member("Guide Style Alpha,128").And.Member("Snap Cycle,3"))
        Assert.That(prefs.Where(Function(l) l.StartsWith("Guides,")).Count(), [Is].EqualTo(3))
        Assert.That(prefs, Has.Member("Colour 1,255,0,0,200").And.Member("Colour 256,1,2,3,4").And.Member("Background Colour,16777215"))
        Assert.That(prefs, Has.Member("[Multi User]").And.Member("Number of Templates,2").And.Member("Template  2,House,C:/t/house.man"))
        Assert.That(prefs, Has.Member("[Renderer]").And.Member("Image Size,2,True,800,600"))
        ' ViewControl3=5 and ViewControl34=8 from Own must appear as these two button lines.
        Assert.That(prefs, Has.Member("Button3,1,0,1,0").And.Member("Button34,0,0,0,1"))
        Assert.That(prefs, Has.Member("Query,1").And.Member("Dialog,1").And.Member("Toolbars,0").And.Member("View Parameters,1").And.Member("Organiser,0").And.Member("Mini Window Editor,1"))
        Assert.That(prefs, Has.Member("Move By,1.5,2").And.Member("Angles file,/x/angles.txt").And.Member("Dim Arc Length Linestyle,ArcL"))
        ' The nudge values need a document: the export opened a MAN file for them and closed it again.
        Assert.That(Lines(session, "session.txt"), Has.Member("document=none"))
    End Sub

    <Test>
    Public Sub ImportIntoAFreshSessionGivesBackTheSameExport()
        Dim source = NewSession("none", Own)
        ' Rewriting session.txt gives the source session a style table, so its export carries a
        ' style mapping value that Unmapped then blanks.
        File.WriteAllLines(Path.Combine(source, "session.txt"), {"id=1", "document=none", "styletable=/st/styles.smt"})
        Dim exported = Export(source, "MicroGDS Pro 10.0", "10")
        Dim fresh = NewSession("none")

        ' The fresh session starts with no settings, so every value in the later export must come
        ' from this import.
        Dim log = Import(fresh, "MicroGDS Pro 10.0", "10", exported)

        Assert.That(log.Last(), [Is].EqualTo("Preferences imported"))
        Assert.That(log, Has.Member("Imported Version 8 Colours").And.Member("Imported MultiUser").And.Member("Imported Renderer"))
        ' Round trip: exporting the fresh session must match the first export line for line, apart
        ' from the two mapping values.
        Assert.That(Export(fresh, "MicroGDS Pro 10.0", "10"), [Is].EqualTo(Unmapped(exported)))
    End Sub

    <Test>
    Public Sub Version7OfAnotherProductWritesClassicColoursAndNoMultiUserOrRenderer()
        ' Version 7 of a different product uses the older layout: three-part colours and fewer
        ' sections.
        Dim prefs = Export(NewSession("none", Own), "MicroGDS Standard 7.0", "7")

        Assert.That(prefs(0), [Is].EqualTo("[MicroGDS Standard 7.0]"))
        Assert.That(prefs, Has.Member("Colour 1,255,0,0").And.Member("Selection Colour,255"))
        Assert.That(prefs, Has.No.Member("[Multi User]").And.No.Member("[Renderer]"))
        ' None of the guide, angles-file or arc-dimension lines may appear in a version 7 export.
        Assert.That(prefs.Any(Function(l) l.StartsWith("Guides") OrElse l.StartsWith("Angles file") OrElse l.StartsWith("Dim Arc")), [Is].False)

        Dim fresh = NewSession("none")
        Import(fresh, "MicroGDS Standard 7.0", "7", prefs)
        ' The round trip must also hold for the version 7 layout.
        Assert.That(Export(fresh, "MicroGDS Standard 7.0", "7"), [Is].EqualTo(Unmapped(prefs)))
    End Sub

    <Test>
    Public Sub AProductMismatchAsksAndNoStopsTheImport()
        Dim prefs = Export(NewSession("none", Own), "MicroGDS Pro 10.0", "10")
        Dim folder = NewFolder()
        File.WriteAllLines(Path.Combine(folder, "prefs.txt"), prefs)
        ' ImportPrefs is called directly, so the shared PrefsFile, sActiveProduct, sActiveVersion
        ' and logFile are set first; the active product differs from the file's "[MicroGDS Pro
        ' 10.0]" header.
        PrefsFile = Path.Combine(folder, "prefs.txt")
        sActiveProduct = "MicroGDS Plus 10.0"
        sActiveVersion = "10"

        Dim stopped = NewSession("none")
        ' The target session is taken from MGDS_SESSION, so it is set before each ImportPrefs
        ' call.
        Environment.SetEnvironmentVariable("MGDS_SESSION", stopped)
        logFile = Path.Combine(folder, "no.log")
        ' The queued answer "No" to the mismatch question must end the import after exactly two
        ' log lines.
        Dialogs.Expect("click:No")
        ImportPrefs()
        Assert.That(File.ReadAllLines(logFile), [Is].EqualTo({"Importing Preferences", "Version mismatch. Import stopped"}))
        ' A stopped import must leave the session untouched: no man.txt and an empty prefs.txt.
        Assert.That(File.Exists(Path.Combine(stopped, "man.txt")) OrElse File.ReadAllText(Path.Combine(stopped, "prefs.txt")) <> "", [Is].False)

        Dim accepted = NewSession("none")
        Environment.SetEnvironmentVariable("MGDS_SESSION", accepted)
        logFile = Path.Combine(folder, "yes.log")
        ' Answering "Yes" lets the import run on despite the mismatch, and the guides reach the
        ' session back in their key=value form.
        Dialogs.Expect("click:Yes")
        ImportPrefs()
        Assert.That(File.ReadAllLines(logFile).Last(), [Is].EqualTo("Preferences imported"))
        Assert.That(File.ReadAllLines(Path.Combine(accepted, "prefs.txt")), Has.Member("Guides=1.5/2/0;10/20/0;-3/4.25/1"))
    End Sub

    <Test>
    Public Sub WithNoSessionEachSectionLogsItsErrorAndTheExportEnds()
        Dim folder = NewFolder()
        ' The session path names a folder that does not exist, so every section finds no session.
        Run("App.exe", Path.Combine(folder, "none"), "export", "MicroGDS Pro 10.0", "10", Path.Combine(folder, "p.txt"), Path.Combine(folder, "p.log"))

        Dim log = Lines(folder, "p.log")
        ' Each of the twelve sections logs the same error, yet the export still ends normally and
        ' the file keeps only its header.
        Assert.That(log.Where(Function(l) l = "Start - No MicroGDS session is running").Count(), [Is].EqualTo(12))
        Assert.That(log.Last(), [Is].EqualTo("Preferences exported from MicroGDS Pro 10.0"))
        Assert.That(Lines(folder, "p.txt"), [Is].EqualTo({"[MicroGDS Pro 10.0]"}))
    End Sub

    <Test>
    Public Sub ASectionThatFailsLeavesThePrefsFileFreeForTheNext()
        Dim folder = NewFolder()
        PrefsFile = Path.Combine(folder, "p.txt")
        logFile = Path.Combine(folder, "p.log")
        Environment.SetEnvironmentVariable("MGDS_SESSION", Path.Combine(folder, "none"))
        ' This first call fails because there is no session.
        SaveWindowStatus()

        Environment.SetEnvironmentVariable("MGDS_SESSION", NewSession("none", Own))
        ' The second call has a session; the file must then hold only this section, opened by a
        ' blank line, so the failed call left nothing behind that blocks the write.
        SaveWindowStatus()
        Assert.That(Lines(folder, "p.txt"), [Is].EqualTo({"", "[Window Status]", "Query,1", "Dialog,1", "Toolbars,0", "View Parameters,1", "Navigator,1", "Organiser,0", "Mini Window Editor,1"}))
    End Sub
End Class
