''' <summary>The transfer window's File > Export to TDF, its dialogs, the message levels and Exit.</summary>
<TestFixture>
Public Class ExportTests
    ''' <summary>A file's lines with runs of spaces folded, as Print spaces its fields into zones.</summary>
    Public Shared Function Folded(ByVal ParamArray parts() As String) As String()
        ' Splits each line on spaces and drops the empty pieces, so any run of spaces, including a
        ' leading one, becomes a single space. For example, "0    100  200 0" compares as "0 100
        ' 200 0".
        Return Lines(parts).Select(Function(l) String.Join(" ", l.Split({" "c}, StringSplitOptions.RemoveEmptyEntries))).ToArray()
    End Function

    ''' <summary>Exports windows PLAN1, sub\DET and VIEW3D and layer SITE of a new project into a new folder.</summary>
    Public Shared Function ExportProject(ByRef project As String, ByRef shown As String, Optional ByVal ascii As String = "") As String
        ' Dialogs consumes these answers in this order. Each answer waits until its own kind of
        ' form is visible, so the list must follow the order in which the program opens its
        ' dialogs. The ascii argument fills the first export field. When it is empty, the field
        ' reads "export:;SITE;...", and the ASCII box is left unchecked.
        project = NewProject()
        Dim out = NewFolder()
        ' Only the SITE layer is chosen, while all three windows are chosen, including VIEW3D,
        ' which is 3D.
        shown = Transfer(NewSession("project:" & project), "menu:Export to TDF", "file:" & Path.Combine(out, "job.tdf"), "alias:WINDOWS",
                         "export:" & ascii & ";SITE;PLAN1,sub\DET,VIEW3D", "click:Cancel", "click:OK", "menu:Exit")
        Return out
    End Function

    <Test>
    Public Sub ExportWritesTheTdfWdfBifAndLogOfTheChosenWindowsAndLayers()
        Dim project As String = Nothing, shown As String = Nothing
        Dim out = ExportProject(project, shown)

        ' PLAN and ELEV are not chosen as layers, but the expected TDF still lists them as
        ' drawings, because the chosen windows show them. sub\DET is listed under its bare name
        ' DET, and VIEW3D gets no WINDOW line.
        Assert.That(Lines(out, "job.tdf"), [Is].EqualTo({"DRAWING PLAN plan.fgb", "DRAWING ELEV elev.fgb", "DRAWING SITE MicroGDS Export", "WINDOW PLAN1", "WINDOW DET"}))
        ' The extents line is the WND zoom reordered. ZOOM|0|0|200|100 becomes "0 100 200 0", and
        ' DET's -10|-20|30|40 becomes "-10 40 30 -20". The expected status letter follows the WND
        ' phase's third field: 1 gives E, 2 gives H and 3 gives B. The two-line filter "NOT
        ' *DOOR*\r\nWALL*" becomes a count of 2, then an EXCLUDE line and an INCLUDE line.
        Assert.That(Folded(out, "PLAN1.wdf"), [Is].EqualTo({"PLAN1", "0 100 200 0",
            "1", "PLAN plan.fgb", "E", "V", "Small", "Dashed", "3", "4", "2", "EXCLUDE OBJECT *DOOR*", "INCLUDE OBJECT WALL*",
            "2", "SITE MicroGDS Export", "H", "V", "<none>", "<none>", "-1", "-1", "0"}))
        Assert.That(Folded(out, "DET.wdf"), [Is].EqualTo({"DET", "-10 40 30 -20",
            "1", "ELEV elev.fgb", "B", "V", "<none>", "<none>", "-1", "-1", "0",
            "2", "PLAN plan.fgb", "B", "I", "<none>", "<none>", "7", "-1", "0"}))
        ' The layer's objects and attributes are expected in the .bif in the same record form the
        ' project uses.
        Assert.That(Lines(out, "PLAN.bif"), Has.Member("OBJECT|2|DOOR|Plain|10/5/0|0").And.Member("ATTR|R*BIFReferenceID|2"))
        Assert.That(Lines(out, "SITE.bif"), Has.Member("OBJECT|1|TREE|Plain|100/200/0|0"))
        ' The file set is exact: there is one .wdf per 2D window and nothing for VIEW3D.
        Assert.That(Directory.GetFiles(out).Select(Function(f) Path.GetFileName(f)), [Is].EquivalentTo({"job.tdf", "job.log", "PLAN1.wdf", "DET.wdf", "PLAN.bif", "ELEV.bif", "SITE.bif"}))
        Assert.That(Lines(out, "job.log"), Has.Member("Ignoring window VIEW3D - 3D view").And.Member("Exporting layer SITE"))
        ' SITE had no L*DF: it was given the default, which the project keeps.
        Assert.That(File.ReadAllText(project), Does.Contain("LAYER|3|SITE|LAYERS|Layer|0" & vbLf & "ATTR|L*DF|MicroGDS Export"))
        ' No level menu item was picked, so only level-1 messages may appear.
        Assert.That(shown, Does.Contain("1, Transfer session completed").And.Not.Contain("2, "))
    End Sub

    <Test>
    Public Sub AsciiExportWritesAifFiles()
        Dim project As String = Nothing, shown As String = Nothing
        Dim out = ExportProject(project, shown, "ascii")

        ' Checking the ASCII box swaps every layer file from .bif to .aif, with none of the former
        ' left.
        Assert.That(Directory.GetFiles(out, "*.aif").Select(Function(f) Path.GetFileName(f)), [Is].EquivalentTo({"PLAN.aif", "ELEV.aif", "SITE.aif"}))
        Assert.That(Directory.GetFiles(out, "*.bif"), [Is].Empty)
    End Sub

    <Test>
    Public Sub LayerNamesBecomeUpperCaseFileNamesThatTheImportFinds()
        Dim project = NewProject()
        ' The hyphen and lower-case letters test how a layer name is turned into a file name.
        File.AppendAllLines(project, {"LAYER|4|Stairs-2a|LAYERS|Layer|0", "OBJECT|1|STAIR|Plain|1/2/0|0"})
        Dim out = NewFolder()
        ' The empty window field in "export:;Stairs-2a;" selects no windows, since SelectItems
        ' drops empty entries.
        Transfer(NewSession("project:" & project), "menu:Export to TDF", "file:" & Path.Combine(out, "job.tdf"), "alias:WINDOWS", "export:;Stairs-2a;", "click:Cancel", "click:OK", "menu:Exit")

        ' The file name is upper-cased, and "-" becomes "_". The TDF line keeps the name as it was
        ' and gets the default description, because the layer has no L*DF.
        Assert.That(Lines(out, "STAIRS_2A.bif"), Has.Member("OBJECT|1|STAIR|Plain|1/2/0|0"))
        Assert.That(Lines(out, "job.tdf"), [Is].EqualTo({"DRAWING Stairs-2a MicroGDS Export"}))
        Dim session = NewSession("none")
        ' A session with no project imports into its MAN file, so no alias dialog is answered.
        Transfer(session, "menu:Import from TDF", "file:" & Path.Combine(out, "job.tdf"), "click:Cancel", "click:OK", "menu:Exit")
        Assert.That(Lines(session, "man.txt"), Has.Member("LAYER|1|Stairs-2a||Layer|0").And.Member("OBJECT|1|STAIR|Plain|1/2/0|0"))
    End Sub

    <Test>
    Public Sub Level2AddsTheLevel2MessagesAndLevel1LeavesThemOut()
        Dim session = NewSession("project:" & NewProject())
        Dim out = NewFolder()
        ' "export:;;PLAN1" chooses no layers and only the PLAN1 window.
        Dim shown = Transfer(session, "menu:Level 2", "menu:Export to TDF", "file:" & Path.Combine(out, "a.tdf"), "alias:WINDOWS", "export:;;PLAN1", "click:Cancel", "click:OK", "menu:Exit")
        Assert.That(shown, Does.Contain("2, Scanning for windows").And.Contain("2, Adding window PLAN1 to tdf structure").And.Contain("2, Creating temporary window"))

        ' The same session is run again. Level 2 is picked and then Level 1, to show that the
        ' later choice wins.
        shown = Transfer(session, "menu:Level 2", "menu:Level 1", "menu:Export to TDF", "file:" & Path.Combine(out, "b.tdf"), "alias:WINDOWS", "export:;;PLAN1", "click:Cancel", "click:OK", "menu:Exit")
        Assert.That(shown, Does.Contain("1, Creating transfer definiton file b.tdf").And.Not.Contain("2, "))
    End Sub

    <Test>
    Public Sub CancelInTheTdfOrExportDialogEndsTheTransfer()
        Dim session = NewSession("project:" & NewProject())
        ' Here Cancel answers the TDF file dialog itself. There is no Exit, because the program is
        ' expected to end after the following OK answers.
        Dim shown = Transfer(session, "menu:Export to TDF", "click:Cancel", "click:OK", "click:OK")
        Assert.That(shown, Does.Contain("1, User pressed Cancel when asked to select a TDF - Exiting..."))

        Dim out = NewFolder()
        ' Here Cancel answers the export dialog, after the alias was chosen, so no TDF may be
        ' written.
        shown = Transfer(session, "menu:Export to TDF", "file:" & Path.Combine(out, "job.tdf"), "alias:WINDOWS", "click:Cancel", "click:OK")
        Assert.That(shown, Does.Not.Contain("Creating transfer definiton file"))
        Assert.That(File.Exists(Path.Combine(out, "job.tdf")), [Is].False)
    End Sub

    <Test>
    Public Sub WithNoProjectOrNoSessionNothingIsExported()
        Dim shown = Transfer(NewSession("none"), "menu:Export to TDF", "menu:Exit")
        Assert.That(shown, Does.Contain("1, You have not selected a MicroGDS project."))

        Dim folder = Path.Combine(NewFolder(), "session")
        ' The session folder does not exist yet. Answering No must leave it uncreated, and nothing
        ' gets initialised.
        shown = Transfer(folder, "menu:Export to TDF", "click:No", "menu:Exit")
        Assert.That(Directory.Exists(folder), [Is].False)
        Assert.That(shown, Does.Not.Contain("Initialised"))

        ' Answering Yes creates the session with no document. The export then stops at the
        ' no-project message.
        shown = Transfer(folder, "menu:Export to TDF", "click:Yes", "menu:Exit")
        Assert.That(File.ReadAllLines(Path.Combine(folder, "session.txt")), Has.Member("document=none"))
        Assert.That(shown, Does.Contain("1, You have not selected a MicroGDS project."))
    End Sub

    ''' <summary>
    ''' One run of the window: Export, Export, Import from TDF, Import from BIF, Export. Each shows its own
    ''' file dialog and fresh dialog lists, and each export writes only what it chose.
    ''' </summary>
    <Test>
    Public Sub EachTransferOfOneRunDoesItsOwnJobWithOnlyItsOwnChoices()
        Dim a = NewFolder(), b = NewFolder(), c = NewFolder()
        Dim shown = Transfer(NewSession("project:" & NewProject()),
            "menu:Export to TDF", "file:" & Path.Combine(a, "job.tdf"), "alias:WINDOWS", "export:;;PLAN1", "click:Cancel", "click:OK",
            "menu:Export to TDF", "file:" & Path.Combine(b, "job.tdf"), "alias:WINDOWS", "export:;;PLAN1,sub\DET", "click:Cancel", "click:OK",
            "menu:Import from TDF", "file:" & Path.Combine(a, "job.tdf"), "alias:WINDOWS", "alias:LAYERS", "replace:Replace,No", "click:Cancel", "click:OK",
            "menu:Import from BIF", "file:" & Path.Combine(a, "SITE.bif"), "alias:WINDOWS", "alias:LAYERS", "replace:Replace", "click:OK",
            "menu:Export to TDF", "file:" & Path.Combine(c, "job.tdf"), "alias:WINDOWS", "export:;;sub\DET", "click:Cancel", "click:OK", "menu:Exit")

        ' The output is split on LF and each line's end is trimmed, so a trailing CR does not
        ' affect the comparisons.
        Dim shownLines = shown.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.TrimEnd()).ToList()
        Assert.That(shownLines.Where(Function(l) l.StartsWith("File dialog: ")), [Is].EqualTo({"File dialog: Create Transfer Definition File",
            "File dialog: Create Transfer Definition File", "File dialog: Select Transfer Definition File", "File dialog: Select BIF file", "File dialog: Create Transfer Definition File"}))
        ' Export shows both aliases in one list. Each import asks for the window alias and then
        ' the layer alias, each from a list of only that kind, so seven lists are expected for
        ' five transfers.
        Assert.That(shownLines.Where(Function(l) l.StartsWith("Aliases: ")), [Is].EqualTo({"Aliases: LAYERS,WINDOWS", "Aliases: LAYERS,WINDOWS",
            "Aliases: WINDOWS", "Aliases: LAYERS", "Aliases: WINDOWS", "Aliases: LAYERS", "Aliases: LAYERS,WINDOWS"}))
        Dim lists = shownLines.Where(Function(l) l.StartsWith("Layers: ")).ToList()
        ' There is one "Layers:" line per export. None of them starts with "*", which shows that
        ' an earlier export's selections were not carried into the next dialog.
        Assert.That(lists.Count, [Is].EqualTo(3))
        For Each l In lists
            Assert.That(l, Does.StartWith("Layers: PLAN,ELEV,SITE Windows: "))
            ' Window order in the list is not fixed, so only the set of names is compared.
            Assert.That(l.Substring(l.IndexOf("Windows: ") + 9).Split(","c), [Is].EquivalentTo({"PLAN1", "sub\DET", "VIEW3D"}))
        Next
        Assert.That(Lines(b, "job.tdf"), [Is].EqualTo({"DRAWING PLAN plan.fgb", "DRAWING ELEV elev.fgb", "DRAWING SITE MicroGDS Export", "WINDOW PLAN1", "WINDOW DET"}))
        ' Choosing DET alone brings in ELEV and PLAN, the layers DET shows, and leaves SITE out.
        Assert.That(Lines(c, "job.tdf"), [Is].EqualTo({"DRAWING PLAN plan.fgb", "DRAWING ELEV elev.fgb", "WINDOW DET"}))
        Assert.That(Directory.GetFiles(c).Select(Function(f) Path.GetFileName(f)), [Is].EquivalentTo({"job.tdf", "job.log", "DET.wdf", "PLAN.bif", "ELEV.bif"}))
    End Sub
End Class
