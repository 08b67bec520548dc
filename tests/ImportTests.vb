''' <summary>The transfer window's File > Import from TDF and File > Import from BIF.</summary>
<TestFixture>
Public Class ImportTests
    ''' <summary>
    ''' Each "|" becomes a line break when the file is written. Blank entries separate three
    ''' placements. The second PLAN1 placement names DET as its Source, with its own corners and a 0
    ''' 1 axis. The import test below expects that placement to produce a photo of DET, not of
    ''' PLAN1, showing -5 -5 5 5 at 100 0 200 50 and rotated by minus a half pi.
    ''' </summary>
    Private Const Multiplot As String = "Window: PLAN1|Corner1: 0 0|Corner2: 100 50|Scale: 1|Axis: 1 0| |" &
        "Window: PLAN1|Corner1: 100 0|Corner2: 200 50|Scale: 2|Axis: 0 1|Source: DET|Corner1: -5 -5|Corner2: 5 5|Axis: 0 1| |" &
        "Window: DET|Corner1: 200 0|Corner2: 300 50|Scale: 1|Axis: 1 0| "

    ''' <summary>What a project or MAN file holds, one record a line.</summary>
    Private Shared Function RecordsOf(ByVal file As String) As String()
        ' Each line is unescaped with the library's Unesc, so that embedded text compares as plain
        ' strings.
        Return Lines(file).Select(Function(l) Informatix.MGDS.Text.Unesc(l)).ToArray()
    End Function

    ''' <summary>A window's phases with the layer's name in place of its link, and its photos.</summary>
    Private Shared Function Phases(ByVal wnd As String, ByVal layers As String()) As String()
        ' This maps each LAYER record's number to its name. ToDictionary throws if two layers
        ' share a number.
        Dim names = layers.Where(Function(l) l.StartsWith("LAYER|")).ToDictionary(Function(l) l.Split("|"c)(1), Function(l) l.Split("|"c)(2))
        ' Only the ZOOM, PHASE and PHOTO lines are kept. In a PHASE line, field 2, the layer link,
        ' becomes the layer name, and the literal "\r\n" in field 8, the filter, becomes a space.
        ' This lets windows from projects with different layer numbers be compared. For example,
        ' with layer 1 = PLAN, "PHASE|PLAN|1|1|...|NOT *DOOR*\r\nWALL*" becomes
        ' "PHASE|PLAN|PLAN|1|...|NOT *DOOR* WALL*". Trailing spaces are trimmed.
        Return wnd.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) l.StartsWith("PHASE|") OrElse l.StartsWith("PHOTO|") OrElse l.StartsWith("ZOOM|")).
            Select(Function(l) If(l.StartsWith("PHASE|"), String.Join("|", l.Split("|"c).Select(Function(f, i) If(i = 2, names(f), If(i = 8, f.Replace("\r\n", " "), f)))), l).TrimEnd(" "c)).ToArray()
    End Function

    ''' <summary>Exports the sample project, with a multiplot SHEET added to the transfer.</summary>
    Private Shared Function Exported(ByRef project As String) As String
        Dim shown As String = Nothing
        Dim out = ExportTests.ExportProject(project, shown)
        ' The multiplot line is appended after the export has run, so the TDF also refers to
        ' SHEET, whose placements come from SHEET.xmp.
        File.AppendAllText(Path.Combine(out, "job.tdf"), "xmultiplot SHEET A4" & vbCrLf)
        File.WriteAllText(Path.Combine(out, "SHEET.xmp"), Multiplot.Replace("|", vbCrLf) & vbCrLf)
        Return out
    End Function

    <Test>
    Public Sub ImportFromTdfCarriesAnExportedProjectsLayersAndWindowsAcross()
        Dim source As String = Nothing
        Dim out = Exported(source)
        Dim target = NewEmptyProject()

        ' An empty target project offers only VIEWS and LAYERS-free aliases, so VIEWS is picked
        ' for windows and DRAWINGS for layers.
        Dim shown = Transfer(NewSession("project:" & target), "menu:Import from TDF", "file:" & Path.Combine(out, "job.tdf"), "alias:VIEWS", "alias:DRAWINGS", "click:Cancel", "click:OK", "menu:Exit")

        Dim layers = RecordsOf(target)
        Assert.That(layers, Has.Member("LAYER|1|PLAN|DRAWINGS|Layer|0").And.Member("ATTR|L*DF|plan.fgb").And.Member("OBJECT|2|DOOR|Plain|10/5/0|0"))
        ' SITE had no L*DF in the source, so the default description written into the TDF comes
        ' back as its L*DF.
        Assert.That(layers, Has.Member("LAYER|3|SITE|DRAWINGS|Layer|0").And.Member("ATTR|L*DF|MicroGDS Export").And.Member("OBJECT|1|TREE|Plain|100/200/0|0"))
        Dim wnd = Path.Combine(Path.GetDirectoryName(target), "wnd")
        Dim original = Path.Combine(Path.GetDirectoryName(source), "wnd")
        Assert.That(Phases(File.ReadAllText(Path.Combine(wnd, "PLAN1.WND")), layers), [Is].EqualTo(Phases(File.ReadAllText(Path.Combine(original, "PLAN1.WND")), RecordsOf(source))))
        ' DET came from a subfolder in the source but lands directly in the target's wnd folder.
        Assert.That(Phases(File.ReadAllText(Path.Combine(wnd, "DET.WND")), layers), [Is].EqualTo(Phases(File.ReadAllText(Path.Combine(original, "sub", "DET.WND")), RecordsOf(source))))
        Dim sheet = Lines(wnd, "SHEET.WND")
        ' The first placement has no Source, so the photo shows PLAN1's whole zoom, 0 0 200 100,
        ' at the sheet corners 0 0 100 50 with no rotation.
        Assert.That(sheet, Has.Member("PHOTO|" & Informatix.MGDS.Text.Esc(wnd & "\PLAN1.WND") & "|0|0|200|100|0|0|100|50|0|0"))
        Assert.That(sheet, Has.Member("PHOTO|" & Informatix.MGDS.Text.Esc(wnd & "\DET.WND") & "|-5|-5|5|5|100|0|200|50|" & Informatix.MGDS.Text.Fmt(-GDSTRAN.GDSTRAN1.pi / 2) & "|0"))
        Assert.That(sheet, Has.Member("PHOTO|" & Informatix.MGDS.Text.Esc(wnd & "\DET.WND") & "|-10|-20|30|40|200|0|300|50|0|0"))
        Assert.That(shown, Does.Contain("1, Creating Photo Window SHEET"))
    End Sub

    <Test>
    Public Sub ImportIntoAMANFileNamesViewsAndAsksBeforeReplacingOrMerging()
        Dim source As String = Nothing
        Dim out = Exported(source)
        Dim session = NewSession("none")
        Dim man = Path.Combine(session, "man.txt")
        Dim tdf = Path.Combine(out, "job.tdf")
        ' The multiplot line is removed, so that only drawings and windows are imported into the
        ' MAN file.
        File.WriteAllLines(tdf, Lines(tdf).Where(Function(l) Not l.StartsWith("xmultiplot")))

        ' The MAN file starts empty, so nothing asks about replacing. Each 2D window becomes a
        ' VIEW record.
        Transfer(session, "menu:Import from TDF", "file:" & tdf, "click:Cancel", "click:OK", "menu:Exit")
        Dim records = RecordsOf(man)
        Assert.That(records.Where(Function(l) l.StartsWith("VIEW|")).Select(Function(l) l.Split("|"c)(1)), [Is].EquivalentTo({"PLAN1", "DET"}))
        Assert.That(Phases(records.First(Function(l) l.StartsWith("VIEW|DET|")), records), [Is].EqualTo(Phases(File.ReadAllText(Path.Combine(Path.GetDirectoryName(source), "wnd", "sub", "DET.WND")), RecordsOf(source))))

        ' Again: PLAN replaced, ELEV merged and SITE merged without asking again.
        Dim shown = Transfer(session, "menu:Import from TDF", "file:" & tdf, "replace:Replace", "replace:Merge,No", "click:Cancel", "click:OK", "menu:Exit")
        Assert.That(shown, Does.Contain("1, Replacing drawing PLAN").And.Contain("1, Merging drawing ELEV").And.Contain("1, Merging drawing SITE"))
        records = RecordsOf(man)
        Assert.That(records.Where(Function(l) l.StartsWith("LAYER|")).Count(), [Is].EqualTo(3))
        ' PLAN replaced keeps its 2 objects. ELEV merged holds 1 + 1, and SITE merged holds 1 + 1,
        ' which gives 6.
        Assert.That(records.Where(Function(l) l.StartsWith("OBJECT|")).Count(), [Is].EqualTo(2 + 2 + 2))

        ' Cancel at the first replace question ends the import and leaves the MAN file unchanged.
        shown = Transfer(session, "menu:Import from TDF", "file:" & tdf, "replace:Cancel", "click:OK")
        Assert.That(shown, Does.Not.Contain("Replacing").And.Not.Contain("Merging"))
        Assert.That(RecordsOf(man), [Is].EqualTo(records))
    End Sub

    <Test>
    Public Sub AMissingDrawingCanBeIgnoredOnceOrForAllOrCancelTheTransfer()
        Dim out = NewFolder()
        ' None of the GHOST drawings has a .bif or .aif beside it. The blank line checks that an
        ' empty record is passed over.
        File.WriteAllLines(Path.Combine(out, "job.tdf"), {"DRAWING GHOST g.fgb", "", "DRAWING GHOST2 g2.fgb", "DRAWING GHOST3 g3.fgb"})
        Dim session = NewSession("none")
        ' Ignore covers GHOST alone. Ignore All covers GHOST2, so GHOST3 is only reported at level
        ' 0 and still gets a layer.
        Dim shown = Transfer(session, "menu:Import from TDF", "file:" & Path.Combine(out, "job.tdf"), "click:Ignore", "click:Ignore All", "click:Cancel", "click:OK", "menu:Exit")
        Assert.That(shown, Does.Contain("0, No .bif/.aif file found for GHOST3").And.Contain("1, Transfer session completed"))
        Assert.That(RecordsOf(Path.Combine(session, "man.txt")).Where(Function(l) l.StartsWith("LAYER|")), [Is].EqualTo({"LAYER|1|GHOST||Layer|0", "LAYER|2|GHOST2||Layer|0", "LAYER|3|GHOST3||Layer|0"}))

        session = NewSession("none")
        ' Cancel at the first missing drawing stops the run before GHOST2, so no layer is written.
        shown = Transfer(session, "menu:Import from TDF", "file:" & Path.Combine(out, "job.tdf"), "click:Cancel", "click:OK")
        Assert.That(shown, Does.Not.Contain("GHOST2"))
        Assert.That(File.Exists(Path.Combine(session, "man.txt")) AndAlso File.ReadAllText(Path.Combine(session, "man.txt")).Contains("LAYER|"), [Is].False)
    End Sub

    <Test>
    Public Sub ABifIsTakenBeforeAnAifAndABadTransferFileEndsTheTransfer()
        Dim out = NewFolder()
        File.WriteAllLines(Path.Combine(out, "PLAN.bif"), {"BIF|PLAN", "OBJECT|1|FROM_BIF|Plain|0/0/0|0"})
        File.WriteAllLines(Path.Combine(out, "PLAN.aif"), {"BIF|PLAN", "OBJECT|1|FROM_AIF|Plain|0/0/0|0"})
        File.WriteAllLines(Path.Combine(out, "job.tdf"), {"DRAWING PLAN p.fgb", "WINDOW NOWHERE"})
        Dim session = NewSession("none")
        ' The .bif and the .aif for PLAN hold different objects, so the result shows which file
        ' was read. The missing NOWHERE.WDF is reported and then skipped.
        Dim shown = Transfer(session, "menu:Import from TDF", "file:" & Path.Combine(out, "job.tdf"), "click:OK", "click:Cancel", "click:OK", "menu:Exit")
        Assert.That(shown, Does.Contain("0, Unable to open file " & Path.Combine(out, "NOWHERE.WDF") & " - continuing").And.Contain("1, Transfer session completed"))
        Assert.That(RecordsOf(Path.Combine(session, "man.txt")), Has.Member("OBJECT|1|FROM_BIF|Plain|0/0/0|0").And.No.Member("OBJECT|1|FROM_AIF|Plain|0/0/0|0"))

        File.WriteAllLines(Path.Combine(out, "job.tdf"), {"DRAWING PLAN p.fgb", "LAYER PLAN"})
        ' An unknown record ends the transfer. The DRAWING line that came before it is not
        ' imported either.
        shown = Transfer(NewSession("none"), "menu:Import from TDF", "file:" & Path.Combine(out, "job.tdf"), "click:OK")
        Assert.That(shown, Does.Contain("1, Unknown tdf record type skipped: LAYER PLAN").And.Not.Contain("Importing drawing PLAN p.fgb"))

        File.WriteAllLines(Path.Combine(out, "job.tdf"), {"WINDOW W"})
        ' The phase number has a leading space, and its status letter X is not one the reader
        ' accepts.
        File.WriteAllLines(Path.Combine(out, "W.WDF"), {"W", "0 10 10 0", " 1", "PLAN p.fgb", "X", "V", "<none>", "<none>", "-1", "-1", "0"})
        shown = Transfer(NewSession("none"), "menu:Import from TDF", "file:" & Path.Combine(out, "job.tdf"), "click:OK", "click:OK")
        Assert.That(shown, Does.Contain("0, Bad drawing status X").And.Not.Contain("Creating Window"))
    End Sub

    ''' <summary>A .bif and the .cif beside it: assembly A1 of members 7 and 3, an integer and a long text.</summary>
    Private Shared Function Rooms() As String
        Dim folder = NewFolder()
        ' R3, with reference 9, is not a member of A1.
        File.WriteAllLines(Path.Combine(folder, "ROOMS.bif"), {"BIF|ROOMS", "OBJECT|1|R1|Plain|5/5/0|0", "ATTR|R*BIFReferenceID|3",
            "OBJECT|2|R2|Plain|15/5/0|0", "ATTR|R*BIFReferenceID|7", "OBJECT|3|R3|Plain|25/5/0|0", "ATTR|R*BIFReferenceID|9"})
        Dim text = New String("x"c, 500)
        ' The four 220 lines hold one long text: "first line", two runs of 500 x and "last".
        File.WriteAllLines(Path.Combine(folder, "ROOMS.cif"), {"410", "A1", "0", "   #MEMBER 7", "   #MEMBER 3", "210 D0 Count", "   4",
            "212 0 D0 Notes", "220", "first line", "220", text, "220", text, "220", "last"})
        Return Path.Combine(folder, "ROOMS.bif")
    End Function

    <Test>
    Public Sub ImportFromBifBuildsTheAssembliesOfItsCif()
        Dim session = NewSession("none")
        Transfer(session, "menu:Import from BIF", "file:" & Rooms(), "click:OK", "menu:Exit")

        Dim records = RecordsOf(Path.Combine(session, "man.txt"))
        ' The assembly is expected at 5/5/0, which is R1's position.
        Dim assembly = Array.IndexOf(records, "OBJECT|4|A1|Assembly|5/5/0|2")
        Assert.That(assembly, [Is].GreaterThan(0))
        Assert.That(records(assembly + 1), [Is].EqualTo("ATTR|R Count|4"))
        ' The four text lines are spread over two attributes with two lines each. The second
        ' attribute is named with "-pt1".
        Assert.That(records(assembly + 2), [Is].EqualTo("ATTR|R Notes|first line" & vbCrLf & New String("x"c, 500)))
        Assert.That(records(assembly + 3), [Is].EqualTo("ATTR|R Notes-pt1|" & New String("x"c, 500) & vbCrLf & "last"))
        ' The members follow A1's list order, 7 and then 3, so R2 comes before R1. They are
        ' renumbered 1 and 2 inside layer A1.
        Assert.That(records.Skip(assembly + 4), [Is].EqualTo({"LAYER|2|A1||Assembly|1", "OBJECT|1|R2|Plain|15/5/0|0", "ATTR|R*BIFReferenceID|7", "OBJECT|2|R1|Plain|5/5/0|0", "ATTR|R*BIFReferenceID|3"}))
        Assert.That(records, Has.Member("ATTRSTYLE|R Notes-pt1|<?xml version=""1.0""?><!DOCTYPE TextMnemonic><TextMnemonic Name='R Notes-pt1' Prompt='Imported from CIF file' MaxLines='65535'/>"))
    End Sub

    <Test>
    Public Sub ImportFromBifCreatesOrReplacesTheLayerOfItsNameInAProject()
        Dim project = NewEmptyProject()
        Dim session = NewSession("project:" & project)
        Dim bif = Rooms()
        ' Without the .cif, only the three objects are imported.
        File.Delete(Path.ChangeExtension(bif, "cif"))
        Transfer(session, "menu:Import from BIF", "file:" & bif, "alias:VIEWS", "alias:DRAWINGS", "click:OK", "menu:Exit")
        ' The import creates one layer plus three objects, which makes four records.
        Assert.That(RecordsOf(project).Where(Function(l) l.StartsWith("LAYER|") OrElse l.StartsWith("OBJECT|")).Count(), [Is].EqualTo(4))

        ' The second import finds ROOMS as layer 1 and replaces it, so the objects are not
        ' doubled.
        Dim shown = Transfer(session, "menu:Import from BIF", "file:" & bif, "alias:VIEWS", "alias:DRAWINGS", "replace:Replace", "click:OK", "menu:Exit")
        Assert.That(shown, Does.Contain("1, Drawing ROOMS found in layer 1").And.Contain("1, Replacing drawing ROOMS"))
        Assert.That(RecordsOf(project).Where(Function(l) l.StartsWith("LAYER|") OrElse l.StartsWith("OBJECT|")), [Is].EqualTo({"LAYER|1|ROOMS|DRAWINGS|Layer|0", "OBJECT|1|R1|Plain|5/5/0|0", "OBJECT|2|R2|Plain|15/5/0|0", "OBJECT|3|R3|Plain|25/5/0|0"}))

        ' Cancel here answers the file dialog, so nothing is imported.
        shown = Transfer(session, "menu:Import from BIF", "click:Cancel", "menu:Exit")
        Assert.That(shown, Does.Contain("1, Transfer session completed").And.Not.Contain("Importing"))
    End Sub
End Class
