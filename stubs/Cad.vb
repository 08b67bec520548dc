' Stand-in for the CAD host's API (class Cad): it draws nothing, but keeps the state of one running
' session (see Session.vb) and answers from that state or from the call's input. Every call but
' GetSessionIDs and StartMicroGDS needs a started Conversation.
Public Class Cad

    Public Structure Vector
        Public x, y, z As Double
        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.x = x : Me.y = y : Me.z = z
        End Sub
        Public Overrides Function ToString() As String
            Return Fmt(x) & "/" & Fmt(y) & "/" & Fmt(z)
        End Function
    End Structure

    Public Structure DblExtent
        Public x1, y1, x2, y2 As Double
        Public Sub New(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
            Me.x1 = x1 : Me.y1 = y1 : Me.x2 = x2 : Me.y2 = y2
        End Sub
    End Structure

    Public Structure ObjPair
        Public llink, vlink As Integer
    End Structure

    Private Shared ReadOnly Property S As Session
        Get
            If Session.Current Is Nothing Then Throw New ApiException("Conversation", AppErrorType.Application, 0, "No conversation with MicroGDS")
            Return Session.Current
        End Get
    End Property

    Private Shared Function Fail(ByVal fn As String, ByVal message As String) As ApiException
        Return New ApiException(fn, AppErrorType.Application, 0, message)
    End Function

    ' ---- Session, document, messages ----

    Public Shared Function GetSessionIDs(ByVal ids() As Integer, ByVal count As Integer) As Integer
        If Session.FolderName() Is Nothing OrElse count < 1 Then Return 0
        ids(0) = Session.StoredId()
        Return 1
    End Function

    Public Shared Function StartMicroGDS(ByVal startFile As StartFileType, ByVal timeout As Integer) As Integer
        Dim folder = Environment.GetEnvironmentVariable("MGDS_SESSION")
        If String.IsNullOrEmpty(folder) Then Return 0
        Directory.CreateDirectory(folder)
        Dim s = Session.Load()
        s.Save()
        Return s.Id
    End Function

    Public Shared Function GetSystemType(ByRef maxNameLen As Integer, ByRef maxHelpLen As Integer) As Sys
        maxNameLen = 132 : maxHelpLen = 132
        If S.Doc Is Nothing Then Return Sys.MG_Nothing
        Return If(S.Doc.IsProject, Sys.MG_MicroGDS, Sys.MG_MAN)
    End Function

    Public Shared Sub GetSetData(ByRef data As String)
        data = If(S.Doc IsNot Nothing AndAlso S.Doc.IsProject, S.Doc.Path, "")
    End Sub

    Public Shared Sub CreateMANFile()
        S.Doc = New Document With {.Path = Path.Combine(S.Folder, "man.txt")}
        S.Windows.Clear()
    End Sub

    Public Shared Sub CloseFile(ByVal save As Save)
        If Not S.OpenDocument().IsProject Then File.Delete(S.Doc.Path)
        S.Doc = Nothing
        S.Windows.Clear()
        S.CurLayer = Nothing : S.CurObj = Nothing
    End Sub

    Public Shared Sub Echo(ByVal message As String)
        Console.WriteLine("MicroGDS: " & message)
    End Sub

    Public Shared Sub Prompt(ByVal message As String)
        Echo(message)
    End Sub

    Public Shared Sub WindowArrange(ByVal how As Arrange)
        Dim check = S
    End Sub

    Public Shared Sub ScreenUpdateMode(ByVal mode As ScreenUpdate)
        Dim check = S
    End Sub

    ' ---- Preferences: one store, NAME=value, in the session's prefs.txt ----

    Private Shared Function PrefText(ByVal key As String) As String
        Dim v As String = Nothing
        Return If(S.Prefs.TryGetValue(key, v), v, "")
    End Function

    Private Shared Sub SetPrefText(ByVal key As String, ByVal value As Object)
        If TypeOf value Is Double Then
            S.Prefs(key) = Fmt(CDbl(value))
        ElseIf TypeOf value Is [Enum] Then
            S.Prefs(key) = CInt(value).ToString()
        Else
            S.Prefs(key) = CStr(value)
        End If
    End Sub

    Public Shared Sub GetPref(ByVal name As String, ByRef value As String)
        value = PrefText(name)
    End Sub

    Public Shared Sub GetPref(ByVal name As String, ByRef value As Boolean)
        value = PrefText(name) = "True"
    End Sub

    ''' <summary>Sets "NAME=value" (quotes around the value are dropped) and gives back the old value.</summary>
    Public Shared Sub Pref(ByVal assignment As String, ByRef previous As String)
        Dim i = assignment.IndexOf("="c)
        If i < 1 Then Throw Fail("Pref", "Not NAME=value: " & assignment)
        Dim name = assignment.Substring(0, i)
        Dim value = assignment.Substring(i + 1)
        If value.Length >= 2 AndAlso value.StartsWith("""") AndAlso value.EndsWith("""") Then value = value.Substring(1, value.Length - 2)
        Dim old = PrefText(name)
        SetPrefText(name, value)
        previous = old
    End Sub

    Public Shared Function GetSetAngle(ByRef units As String) As Integer
        units = PrefText("AngleUnits")
        Return CInt(Val(PrefText("AngleDecimals")))
    End Function

    Public Shared Sub SetAngle(ByVal units As String, ByVal places As Integer)
        SetPrefText("AngleUnits", units) : SetPrefText("AngleDecimals", places)
    End Sub

    ''' <summary>Fills at most count guides and returns how many there are.</summary>
    Public Shared Function GetPrefGuides(ByVal count As Integer, ByVal guides() As Vector) As Integer
        Dim all = PrefText("Guides").Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
        For i = 0 To Math.Min(count, all.Length) - 1
            Dim v = all(i).Split("/"c)
            guides(i) = New Vector(Num(v(0)), Num(v(1)), Num(v(2)))
        Next
        Return all.Length
    End Function

    Public Shared Sub PrefGuides(ByVal count As Integer, ByVal guides() As Vector)
        SetPrefText("Guides", String.Join(";", guides.Take(count).Select(Function(g) g.ToString())))
    End Sub

    Public Shared Sub GetPrefGuideStyle(ByRef pattern As GuideStyle, ByRef width As Integer, ByRef colourIndex As Integer, ByRef r As Integer, ByRef g As Integer, ByRef b As Integer, ByRef alpha As Integer)
        Dim v = (PrefText("GuideStyle") & ",0,0,0,0,0,0,0").Split(","c)
        pattern = CType(CInt(Val(v(0))), GuideStyle)
        width = CInt(Val(v(1))) : colourIndex = CInt(Val(v(2)))
        r = CInt(Val(v(3))) : g = CInt(Val(v(4))) : b = CInt(Val(v(5))) : alpha = CInt(Val(v(6)))
    End Sub

    Public Shared Sub PrefGuideStyle(ByVal pattern As GuideStyle, ByVal width As Integer, ByVal colourIndex As Integer, ByVal r As Integer, ByVal g As Integer, ByVal b As Integer, ByVal alpha As Integer)
        SetPrefText("GuideStyle", String.Join(",", CInt(pattern), width, colourIndex, r, g, b, alpha))
    End Sub

    Private Shared Function Colour(ByVal index As Integer) As Integer()
        If index < 1 OrElse index > 256 Then Throw Fail("PrefColour", "No colour " & index)
        Return (PrefText("Colour" & index) & ",0,0,0,0").Split(","c).Take(4).Select(Function(c) CInt(Val(c))).ToArray()
    End Function

    Public Shared Sub GetPrefColour(ByVal index As Integer, ByRef r As Integer, ByRef g As Integer, ByRef b As Integer)
        Dim c = Colour(index)
        r = c(0) : g = c(1) : b = c(2)
    End Sub

    Public Shared Sub GetPrefColourEx(ByVal index As Integer, ByRef r As Integer, ByRef g As Integer, ByRef b As Integer, ByRef alpha As Integer)
        Dim c = Colour(index)
        r = c(0) : g = c(1) : b = c(2) : alpha = c(3)
    End Sub

    Public Shared Sub PrefColour(ByVal index As Integer, ByVal r As Integer, ByVal g As Integer, ByVal b As Integer)
        PrefColourEx(index, r, g, b, Colour(index)(3))
    End Sub

    Public Shared Sub PrefColourEx(ByVal index As Integer, ByVal r As Integer, ByVal g As Integer, ByVal b As Integer, ByVal alpha As Integer)
        Colour(index)
        SetPrefText("Colour" & index, String.Join(",", r, g, b, alpha))
    End Sub

    Public Shared Sub GetPrefPLOSize(ByRef width As Double, ByRef height As Double)
        width = Val(PrefText("PLOWidth")) : height = Val(PrefText("PLOHeight"))
    End Sub

    Public Shared Sub PrefPLOSize(ByVal width As Double, ByVal height As Double)
        SetPrefText("PLOWidth", width) : SetPrefText("PLOHeight", height)
    End Sub

    Public Shared Function GetPrefViewControl(ByVal button As PrefViewControl) As ButtonVis
        Return CType(CInt(Val(PrefText("ViewControl" & CInt(button)))), ButtonVis)
    End Function

    Public Shared Sub PrefViewControl(ByVal button As PrefViewControl, ByVal visibility As ButtonVis)
        SetPrefText("ViewControl" & CInt(button), visibility)
    End Sub

    Public Shared Sub GetPrefRenderImageSize(ByRef size As RenderSize, ByRef aspect As Boolean, ByRef width As Integer, ByRef height As Integer)
        Dim v = (PrefText("RenderImageSize") & ",0,False,0,0").Split(","c)
        size = CType(CInt(Val(v(0))), RenderSize) : aspect = v(1) = "True"
        width = CInt(Val(v(2))) : height = CInt(Val(v(3)))
    End Sub

    Public Shared Sub PrefRenderImageSize(ByVal size As RenderSize, ByVal aspect As Boolean, ByVal width As Integer, ByVal height As Integer)
        SetPrefText("RenderImageSize", String.Join(",", CInt(size), aspect, width, height))
    End Sub

    ' Templates: one "name<Tab>file" line each.
    Private Shared Function Templates() As List(Of String())
        Return PrefText("TemplateList").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(t) t.Split(ChrW(9))).ToList()
    End Function

    Private Shared Sub SetTemplates(ByVal list As List(Of String()))
        SetPrefText("TemplateList", String.Join(vbLf, list.Select(Function(t) t(0) & ChrW(9) & t(1))))
    End Sub

    Public Shared Function GetPrefFirstTemplate(ByRef name As String, ByRef file As String) As Boolean
        S.TemplatePos = 0
        Return GetPrefNextTemplate(name, file)
    End Function

    Public Shared Function GetPrefNextTemplate(ByRef name As String, ByRef file As String) As Boolean
        Dim list = Templates()
        If S.TemplatePos >= list.Count Then Return False
        name = list(S.TemplatePos)(0) : file = list(S.TemplatePos)(1)
        S.TemplatePos += 1
        Return True
    End Function

    Public Shared Sub PrefAddTemplate(ByVal name As String, ByVal file As String)
        Dim list = Templates()
        list.Add({name, file})
        SetTemplates(list)
    End Sub

    Public Shared Sub PrefRemoveTemplate(ByVal name As String)
        Dim list = Templates()
        If list.RemoveAll(Function(t) t(0) = name) = 0 Then Throw Fail("PrefRemoveTemplate", "No template " & name)
        SetTemplates(list)
    End Sub

    ' Nudge values belong to a document: with none open the getters and setters fail.
    Private Shared Sub Nudge(ByVal fn As String, ByVal setting As Boolean)
        If S.Doc IsNot Nothing Then Return
        If setting Then Throw New ApiException(fn, AppErrorType.Application, AppError.CouldNotCreateManNudge, "Could not create the MAN file's nudge values")
        Throw New ApiException(fn, AppErrorType.Application, AppError.NoCurDialogue, "No current document")
    End Sub

    Private Shared Sub GetPair(ByVal key As String, ByRef a As Double, ByRef b As Double)
        Nudge("GetPref" & key, False)
        Dim v = (PrefText(key) & ",0,0").Split(","c)
        a = Val(v(0)) : b = Val(v(1))
    End Sub

    Private Shared Sub SetPair(ByVal key As String, ByVal a As Double, ByVal b As Double)
        Nudge("Pref" & key, True)
        SetPrefText(key, Fmt(a) & "," & Fmt(b))
    End Sub

    Public Shared Sub GetPrefNudgeMoveBy(ByRef a As Double, ByRef b As Double)
        GetPair("NudgeMoveBy", a, b)
    End Sub
    Public Shared Sub GetPrefNudgeSwing(ByRef a As Double, ByRef b As Double)
        GetPair("NudgeSwing", a, b)
    End Sub
    Public Shared Sub GetPrefNudgeMovePercent(ByRef a As Double, ByRef b As Double)
        GetPair("NudgeMovePercent", a, b)
    End Sub
    Public Shared Sub GetPrefNudgeZoom(ByRef a As Double, ByRef b As Double)
        GetPair("NudgeZoom", a, b)
    End Sub
    Public Shared Sub PrefNudgeMoveBy(ByVal a As Double, ByVal b As Double)
        SetPair("NudgeMoveBy", a, b)
    End Sub
    Public Shared Sub PrefNudgeSwing(ByVal a As Double, ByVal b As Double)
        SetPair("NudgeSwing", a, b)
    End Sub
    Public Shared Sub PrefNudgeMovePercent(ByVal a As Double, ByVal b As Double)
        SetPair("NudgeMovePercent", a, b)
    End Sub
    Public Shared Sub PrefNudgeZoom(ByVal a As Double, ByVal b As Double)
        SetPair("NudgeZoom", a, b)
    End Sub

    Public Shared Function GetPrefNudgeMoveMode() As NudgeParam
        Nudge("GetPrefNudgeMoveMode", False)
        Return CType(CInt(Val(PrefText("NudgeMoveMode"))), NudgeParam)
    End Function

    Public Shared Sub PrefNudgeMoveMode(ByVal mode As NudgeParam)
        Nudge("PrefNudgeMoveMode", True)
        SetPrefText("NudgeMoveMode", mode)
    End Sub

    ' Plain preference values, one getter and setter a value.
    Public Shared Function GetPrefBackup() As Integer
        Return CInt(Val(PrefText("Backup")))
    End Function
    Public Shared Sub PrefBackup(ByVal value As Integer)
        SetPrefText("Backup", value)
    End Sub
    Public Shared Function GetPrefCheckOnOpen() As Boolean
        Return PrefText("CheckOnOpen") = "True"
    End Function
    Public Shared Sub PrefCheckOnOpen(ByVal value As Boolean)
        SetPrefText("CheckOnOpen", value)
    End Sub
    Public Shared Function GetPrefDynamicPointerPos() As Boolean
        Return PrefText("DynamicPointerPos") = "True"
    End Function
    Public Shared Sub PrefDynamicPointerPos(ByVal value As Boolean)
        SetPrefText("DynamicPointerPos", value)
    End Sub
    Public Shared Function GetPrefFloatingPromptBar() As Boolean
        Return PrefText("FloatingPromptBar") = "True"
    End Function
    Public Shared Sub PrefFloatingPromptBar(ByVal value As Boolean)
        SetPrefText("FloatingPromptBar", value)
    End Sub
    Public Shared Function GetPrefGreeking() As Integer
        Return CInt(Val(PrefText("Greeking")))
    End Function
    Public Shared Sub PrefGreeking(ByVal value As Integer)
        SetPrefText("Greeking", value)
    End Sub
    Public Shared Function GetPrefMeasureDialogues() As Boolean
        Return PrefText("MeasureDialogues") = "True"
    End Function
    Public Shared Sub PrefMeasureDialogues(ByVal value As Boolean)
        SetPrefText("MeasureDialogues", value)
    End Sub
    Public Shared Function GetPrefOpenAs() As Boolean
        Return PrefText("OpenAs") = "True"
    End Function
    Public Shared Sub PrefOpenAs(ByVal value As Boolean)
        SetPrefText("OpenAs", value)
    End Sub
    Public Shared Function GetPrefShowTextFormulas() As Boolean
        Return PrefText("ShowTextFormulas") = "True"
    End Function
    Public Shared Sub PrefShowTextFormulas(ByVal value As Boolean)
        SetPrefText("ShowTextFormulas", value)
    End Sub
    Public Shared Function GetPrefShowZeroInches() As Boolean
        Return PrefText("ShowZeroInches") = "True"
    End Function
    Public Shared Sub PrefShowZeroInches(ByVal value As Boolean)
        SetPrefText("ShowZeroInches", value)
    End Sub
    Public Shared Function GetPrefStarAttrib() As Boolean
        Return PrefText("StarAttrib") = "True"
    End Function
    Public Shared Sub PrefStarAttrib(ByVal value As Boolean)
        SetPrefText("StarAttrib", value)
    End Sub
    Public Shared Function GetPrefRightBtn() As Integer
        Return CInt(Val(PrefText("RightBtn")))
    End Function
    Public Shared Sub PrefRightBtn(ByVal value As Integer)
        SetPrefText("RightBtn", value)
    End Sub
    Public Shared Function GetPrefShowSnapErrors() As Boolean
        Return PrefText("ShowSnapErrors") = "True"
    End Function
    Public Shared Sub PrefShowSnapErrors(ByVal value As Boolean)
        SetPrefText("ShowSnapErrors", value)
    End Sub
    Public Shared Function GetPrefSnapHiddenLine() As Boolean
        Return PrefText("SnapHiddenLine") = "True"
    End Function
    Public Shared Sub PrefSnapHiddenLine(ByVal value As Boolean)
        SetPrefText("SnapHiddenLine", value)
    End Sub
    Public Shared Function GetPrefSnapsAsWords() As Boolean
        Return PrefText("SnapsAsWords") = "True"
    End Function
    Public Shared Sub PrefSnapsAsWords(ByVal value As Boolean)
        SetPrefText("SnapsAsWords", value)
    End Sub
    Public Shared Function GetPrefSnapCycle() As SnapCycle
        Return CType(CInt(Val(PrefText("SnapCycle"))), SnapCycle)
    End Function
    Public Shared Sub PrefSnapCycle(ByVal value As SnapCycle)
        SetPrefText("SnapCycle", value)
    End Sub
    Public Shared Sub GetPrefCVFFiles(ByRef value As String)
        value = PrefText("CVFFiles")
    End Sub
    Public Shared Sub PrefCVFFiles(ByVal value As String)
        SetPrefText("CVFFiles", value)
    End Sub
    Public Shared Sub GetPrefTextDir(ByRef value As String)
        value = PrefText("TextDir")
    End Sub
    Public Shared Sub PrefTextDir(ByVal value As String)
        SetPrefText("TextDir", value)
    End Sub
    Public Shared Sub GetPrefMenuCfg(ByRef value As String)
        value = PrefText("MenuCfg")
    End Sub
    Public Shared Sub PrefMenuCfg(ByVal value As String)
        SetPrefText("MenuCfg", value)
    End Sub
    Public Shared Sub GetPrefTemplates(ByRef value As String)
        value = PrefText("Templates")
    End Sub
    Public Shared Sub PrefTemplates(ByVal value As String)
        SetPrefText("Templates", value)
    End Sub
    Public Shared Sub GetPrefBlankManFile(ByRef value As String)
        value = PrefText("BlankManFile")
    End Sub
    Public Shared Sub PrefBlankManFile(ByVal value As String)
        SetPrefText("BlankManFile", value)
    End Sub
    Public Shared Sub GetPrefDXFLineTypeFile(ByRef value As String)
        value = PrefText("DXFLineTypeFile")
    End Sub
    Public Shared Sub PrefDXFLineTypeFile(ByVal value As String)
        SetPrefText("DXFLineTypeFile", value)
    End Sub
    Public Shared Sub GetPrefDXFTextStyleFile(ByRef value As String)
        value = PrefText("DXFTextStyleFile")
    End Sub
    Public Shared Sub PrefDXFTextStyleFile(ByVal value As String)
        SetPrefText("DXFTextStyleFile", value)
    End Sub
    Public Shared Sub GetEntityMapName(ByRef value As String)
        value = PrefText("EntityMapName")
    End Sub
    Public Shared Sub GetPrefDefLayName(ByRef value As String)
        value = PrefText("DefLayName")
    End Sub
    Public Shared Sub PrefDefLayName(ByVal value As String)
        SetPrefText("DefLayName", value)
    End Sub
    Public Shared Sub GetPrefDefObjName(ByRef value As String)
        value = PrefText("DefObjName")
    End Sub
    Public Shared Sub PrefDefObjName(ByVal value As String)
        SetPrefText("DefObjName", value)
    End Sub
    Public Shared Function GetPrefLayAssistApplic() As Integer
        Return CInt(Val(PrefText("LayAssistApplic")))
    End Function
    Public Shared Sub PrefLayAssistApplic(ByVal value As Integer)
        SetPrefText("LayAssistApplic", value)
    End Sub
    Public Shared Sub GetPrefLayAssistCfg(ByRef value As String)
        value = PrefText("LayAssistCfg")
    End Sub
    Public Shared Sub PrefLayAssistCfg(ByVal value As String)
        SetPrefText("LayAssistCfg", value)
    End Sub
    Public Shared Function GetPrefObjAssistApplic() As Integer
        Return CInt(Val(PrefText("ObjAssistApplic")))
    End Function
    Public Shared Sub PrefObjAssistApplic(ByVal value As Integer)
        SetPrefText("ObjAssistApplic", value)
    End Sub
    Public Shared Sub GetPrefObjAssistCfg(ByRef value As String)
        value = PrefText("ObjAssistCfg")
    End Sub
    Public Shared Sub PrefObjAssistCfg(ByVal value As String)
        SetPrefText("ObjAssistCfg", value)
    End Sub
    Public Shared Function GetPrefLayNamesUnique() As Integer
        Return CInt(Val(PrefText("LayNamesUnique")))
    End Function
    Public Shared Sub PrefLayNamesUnique(ByVal value As Integer)
        SetPrefText("LayNamesUnique", value)
    End Sub
    Public Shared Sub GetPrefBmpDibEditor(ByRef value As String)
        value = PrefText("BmpDibEditor")
    End Sub
    Public Shared Sub PrefBmpDibEditor(ByVal value As String)
        SetPrefText("BmpDibEditor", value)
    End Sub
    Public Shared Sub GetPrefEpixEditor(ByRef value As String)
        value = PrefText("EpixEditor")
    End Sub
    Public Shared Sub PrefEpixEditor(ByVal value As String)
        SetPrefText("EpixEditor", value)
    End Sub
    Public Shared Sub GetPrefJpegEditor(ByRef value As String)
        value = PrefText("JpegEditor")
    End Sub
    Public Shared Sub PrefJpegEditor(ByVal value As String)
        SetPrefText("JpegEditor", value)
    End Sub
    Public Shared Function GetPrefRasterCache() As Integer
        Return CInt(Val(PrefText("RasterCache")))
    End Function
    Public Shared Sub PrefRasterCache(ByVal value As Integer)
        SetPrefText("RasterCache", value)
    End Sub
    Public Shared Function GetPrefRasterOpt1() As Integer
        Return CInt(Val(PrefText("RasterOpt1")))
    End Function
    Public Shared Sub PrefRasterOpt1(ByVal value As Integer)
        SetPrefText("RasterOpt1", value)
    End Sub
    Public Shared Function GetPrefRasterOpt2() As Integer
        Return CInt(Val(PrefText("RasterOpt2")))
    End Function
    Public Shared Sub PrefRasterOpt2(ByVal value As Integer)
        SetPrefText("RasterOpt2", value)
    End Sub
    Public Shared Sub GetPrefTiffEditor(ByRef value As String)
        value = PrefText("TiffEditor")
    End Sub
    Public Shared Sub PrefTiffEditor(ByVal value As String)
        SetPrefText("TiffEditor", value)
    End Sub
    Public Shared Function GetPrefBIFFormat() As Integer
        Return CInt(Val(PrefText("BIFFormat")))
    End Function
    Public Shared Sub PrefBIFFormat(ByVal value As Integer)
        SetPrefText("BIFFormat", value)
    End Sub
    Public Shared Function GetPrefBIFRetainItems() As Boolean
        Return PrefText("BIFRetainItems") = "True"
    End Function
    Public Shared Sub PrefBIFRetainItems(ByVal value As Boolean)
        SetPrefText("BIFRetainItems", value)
    End Sub
    Public Shared Function GetPrefDWFCompress() As Boolean
        Return PrefText("DWFCompress") = "True"
    End Function
    Public Shared Sub PrefDWFCompress(ByVal value As Boolean)
        SetPrefText("DWFCompress", value)
    End Sub
    Public Shared Function GetPrefDXFBinary() As Boolean
        Return PrefText("DXFBinary") = "True"
    End Function
    Public Shared Sub PrefDXFBinary(ByVal value As Boolean)
        SetPrefText("DXFBinary", value)
    End Sub
    Public Shared Sub GetPrefDXFExplode(ByRef value As String)
        value = PrefText("DXFExplode")
    End Sub
    Public Shared Sub PrefDXFExplode(ByVal value As String)
        SetPrefText("DXFExplode", value)
    End Sub
    Public Shared Function GetPrefDXFPlaces() As Integer
        Return CInt(Val(PrefText("DXFPlaces")))
    End Function
    Public Shared Sub PrefDXFPlaces(ByVal value As Integer)
        SetPrefText("DXFPlaces", value)
    End Sub
    Public Shared Function GetPrefDXFVersion() As Integer
        Return CInt(Val(PrefText("DXFVersion")))
    End Function
    Public Shared Sub PrefDXFVersion(ByVal value As Integer)
        SetPrefText("DXFVersion", value)
    End Sub
    Public Shared Sub GetPrefPLOHatchSpacing(ByRef value As Double)
        value = Val(PrefText("PLOHatchSpacing"))
    End Sub
    Public Shared Sub PrefPLOHatchSpacing(ByVal value As Double)
        SetPrefText("PLOHatchSpacing", value)
    End Sub
    Public Shared Function GetPrefPLOPens() As Integer
        Return CInt(Val(PrefText("PLOPens")))
    End Function
    Public Shared Sub PrefPLOPens(ByVal value As Integer)
        SetPrefText("PLOPens", value)
    End Sub
    Public Shared Function GetPrefViewCOrient() As ViewControlOrient
        Return CType(CInt(Val(PrefText("ViewCOrient"))), ViewControlOrient)
    End Function
    Public Shared Sub PrefViewCOrient(ByVal value As ViewControlOrient)
        SetPrefText("ViewCOrient", value)
    End Sub
    Public Shared Function GetOptWindowStatus() As OptWindow
        Return CType(CInt(Val(PrefText("OptWindowStatus"))), OptWindow)
    End Function
    Public Shared Sub OptWindowStatus(ByVal value As OptWindow)
        SetPrefText("OptWindowStatus", value)
    End Sub
    Public Shared Function GetPrefBackgroundCol() As Integer
        Return CInt(Val(PrefText("backgroundcolour")))
    End Function
    Public Shared Sub PrefBackgroundCol(ByVal value As Integer)
        SetPrefText("backgroundcolour", value)
    End Sub
    Public Shared Function GetPrefSelectCol() As Integer
        Return CInt(Val(PrefText("selectioncolour")))
    End Function
    Public Shared Sub PrefSelectCol(ByVal value As Integer)
        SetPrefText("selectioncolour", value)
    End Sub
    Public Shared Sub GetPrefDimAngleCstyle(ByRef value As String)
        value = PrefText("DimAngleCstyle")
    End Sub
    Public Shared Sub PrefDimAngleCstyle(ByVal value As String)
        SetPrefText("DimAngleCstyle", value)
    End Sub
    Public Shared Sub GetPrefDimAngleLstyle(ByRef value As String)
        value = PrefText("DimAngleLstyle")
    End Sub
    Public Shared Sub PrefDimAngleLstyle(ByVal value As String)
        SetPrefText("DimAngleLstyle", value)
    End Sub
    Public Shared Sub GetPrefDimChainCstyle(ByRef value As String)
        value = PrefText("DimChainCstyle")
    End Sub
    Public Shared Sub PrefDimChainCstyle(ByVal value As String)
        SetPrefText("DimChainCstyle", value)
    End Sub
    Public Shared Sub GetPrefDimChainLstyle(ByRef value As String)
        value = PrefText("DimChainLstyle")
    End Sub
    Public Shared Sub PrefDimChainLstyle(ByVal value As String)
        SetPrefText("DimChainLstyle", value)
    End Sub
    Public Shared Sub GetPrefDimDatumCstyle(ByRef value As String)
        value = PrefText("DimDatumCstyle")
    End Sub
    Public Shared Sub PrefDimDatumCstyle(ByVal value As String)
        SetPrefText("DimDatumCstyle", value)
    End Sub
    Public Shared Sub GetPrefDimDatumLstyle(ByRef value As String)
        value = PrefText("DimDatumLstyle")
    End Sub
    Public Shared Sub PrefDimDatumLstyle(ByVal value As String)
        SetPrefText("DimDatumLstyle", value)
    End Sub
    Public Shared Sub GetPrefDimDistCstyle(ByRef value As String)
        value = PrefText("DimDistCstyle")
    End Sub
    Public Shared Sub PrefDimDistCstyle(ByVal value As String)
        SetPrefText("DimDistCstyle", value)
    End Sub
    Public Shared Sub GetPrefDimDistLstyle(ByRef value As String)
        value = PrefText("DimDistLstyle")
    End Sub
    Public Shared Sub PrefDimDistLstyle(ByVal value As String)
        SetPrefText("DimDistLstyle", value)
    End Sub
    Public Shared Sub GetPrefDimRadiusCstyle(ByRef value As String)
        value = PrefText("DimRadiusCstyle")
    End Sub
    Public Shared Sub PrefDimRadiusCstyle(ByVal value As String)
        SetPrefText("DimRadiusCstyle", value)
    End Sub
    Public Shared Sub GetPrefDimRadiusLstyle(ByRef value As String)
        value = PrefText("DimRadiusLstyle")
    End Sub
    Public Shared Sub PrefDimRadiusLstyle(ByVal value As String)
        SetPrefText("DimRadiusLstyle", value)
    End Sub
    Public Shared Sub GetPrefDimRunCstyle(ByRef value As String)
        value = PrefText("DimRunCstyle")
    End Sub
    Public Shared Sub PrefDimRunCstyle(ByVal value As String)
        SetPrefText("DimRunCstyle", value)
    End Sub
    Public Shared Sub GetPrefDimRunLstyle(ByRef value As String)
        value = PrefText("DimRunLstyle")
    End Sub
    Public Shared Sub PrefDimRunLstyle(ByVal value As String)
        SetPrefText("DimRunLstyle", value)
    End Sub
    Public Shared Sub GetPrefDimArcLenCstyle(ByRef value As String)
        value = PrefText("DimArcLenCstyle")
    End Sub
    Public Shared Sub PrefDimArcLenCstyle(ByVal value As String)
        SetPrefText("DimArcLenCstyle", value)
    End Sub
    Public Shared Sub GetPrefDimArcLenLstyle(ByRef value As String)
        value = PrefText("DimArcLenLstyle")
    End Sub
    Public Shared Sub PrefDimArcLenLstyle(ByVal value As String)
        SetPrefText("DimArcLenLstyle", value)
    End Sub
    Public Shared Function GetPrefDimFixedLeaders() As Boolean
        Return PrefText("DimFixedLeaders") = "True"
    End Function
    Public Shared Sub PrefDimFixedLeaders(ByVal value As Boolean)
        SetPrefText("DimFixedLeaders", value)
    End Sub
    Public Shared Function GetPrefDimObjScale() As Boolean
        Return PrefText("DimObjScale") = "True"
    End Function
    Public Shared Sub PrefDimObjScale(ByVal value As Boolean)
        SetPrefText("DimObjScale", value)
    End Sub
    Public Shared Sub GetPrefDimUndershoot(ByRef value As Double)
        value = Val(PrefText("DimUndershoot"))
    End Sub
    Public Shared Sub PrefDimUndershoot(ByVal value As Double)
        SetPrefText("DimUndershoot", value)
    End Sub
    Public Shared Sub GetPrefDimOvershoot(ByRef value As Double)
        value = Val(PrefText("DimOvershoot"))
    End Sub
    Public Shared Sub PrefDimOvershoot(ByVal value As Double)
        SetPrefText("DimOvershoot", value)
    End Sub
    Public Shared Function GetPrefDimThousands() As Boolean
        Return PrefText("DimThousands") = "True"
    End Function
    Public Shared Sub PrefDimThousands(ByVal value As Boolean)
        SetPrefText("DimThousands", value)
    End Sub
    Public Shared Sub GetPrefProjectDefault(ByRef value As String)
        value = PrefText("ProjectDefault")
    End Sub
    Public Shared Sub PrefProjectDefault(ByVal value As String)
        SetPrefText("ProjectDefault", value)
    End Sub
    Public Shared Function GetPrefDefLight() As Boolean
        Return PrefText("DefLight") = "True"
    End Function
    Public Shared Sub PrefDefLight(ByVal value As Boolean)
        SetPrefText("DefLight", value)
    End Sub
    Public Shared Sub GetPrefImagesDir(ByRef value As String)
        value = PrefText("ImagesDir")
    End Sub
    Public Shared Sub PrefImagesDir(ByVal value As String)
        SetPrefText("ImagesDir", value)
    End Sub
    Public Shared Function GetPrefRenderConversion() As RenderConversion
        Return CType(CInt(Val(PrefText("RenderConversion"))), RenderConversion)
    End Function
    Public Shared Sub PrefRenderConversion(ByVal value As RenderConversion)
        SetPrefText("RenderConversion", value)
    End Sub
    Public Shared Function GetRenderQuality() As Integer
        Return CInt(Val(PrefText("RenderQuality")))
    End Function
    Public Shared Sub RenderQuality(ByVal value As Integer)
        SetPrefText("RenderQuality", value)
    End Sub
    Public Shared Function GetRenderOrientation() As Integer
        Return CInt(Val(PrefText("RenderOrientation")))
    End Function
    Public Shared Sub RenderOrientation(ByVal value As Integer)
        SetPrefText("RenderOrientation", value)
    End Sub

    ' ---- Style table and attribute definitions ----

    Public Shared Sub GetStyleMapName(ByRef name As String)
        name = S.StyleTable
    End Sub

    Public Shared Sub LoadStyleTable(ByVal file As String)
        If String.IsNullOrEmpty(file) OrElse Not Found(file) Then Throw Fail("LoadStyleTable", "Cannot open style table " & file)
        S.StyleTable = file
    End Sub

    Public Shared Sub UnloadStyleTable()
        S.StyleTable = ""
    End Sub

    Public Shared Sub GetMnemDefLV(ByVal mnem As String, ByRef type As AttributeType, ByRef minNameLen As Integer, ByRef maxNameLen As Integer, ByRef maxHelpLen As Integer, ByRef name As String, ByRef value As String)
        Dim d As String = Nothing
        If Not S.OpenDocument().Mnemonics.TryGetValue(mnem, d) Then Throw New ApiException("GetMnemDefLV", AppErrorType.AppInformation, AppError.AttributeRecordNotFound, "No attribute " & mnem)
        Dim f = d.Split(ChrW(9))
        type = CType(CInt(f(0)), AttributeType) : minNameLen = CInt(f(1)) : maxNameLen = CInt(f(2)) : maxHelpLen = CInt(f(3))
        name = f(4) : value = f(5)
    End Sub

    Public Shared Sub MnemDefLV(ByVal mnem As String, ByVal type As AttributeType, ByVal minNameLen As Integer, ByVal maxNameLen As Integer, ByVal maxHelpLen As Integer, ByVal name As String, ByVal value As String)
        S.OpenDocument().Mnemonics(mnem) = String.Join(ChrW(9), CInt(type), minNameLen, maxNameLen, maxHelpLen, name, value)
    End Sub

    Public Shared Sub GetXMLDoctype(ByRef doctype As String, ByVal element As String)
        doctype = "<?xml version=""1.0""?><!DOCTYPE " & element & ">"
    End Sub

    Public Shared Sub GetXMLAttrstyle(ByRef xml As String, ByVal name As String)
        If Not S.OpenDocument().AttrStyles.TryGetValue(name, xml) Then Throw New ApiException("GetXMLAttrstyle", AppErrorType.AppInformation, AppError.AttributeRecordNotFound, "No attribute style " & name)
    End Sub

    Public Shared Sub SetXMLAttrstyle(ByVal xml As String)
        Dim doc As New Xml.XmlDocument
        Try
            doc.LoadXml(xml)
        Catch ex As Xml.XmlException
            Throw Fail("SetXMLAttrstyle", ex.Message)
        End Try
        Dim name = doc.DocumentElement.GetAttribute("Name")
        If name = "" Then Throw Fail("SetXMLAttrstyle", "No Name in " & xml)
        S.OpenDocument().AttrStyles(name) = xml
    End Sub

    ' ---- Windows: .WND files in a project, named views in a MAN file ----

    Private Shared Function W() As Wnd
        Return S.ActiveWindow()
    End Function

    Public Shared Sub CreateWnd()
        Dim d = S.OpenDocument()
        Dim wnd As New Wnd
        If Not d.IsProject Then
            Do
                S.ViewCount += 1
                wnd.Name = "View " & S.ViewCount
            Loop While d.Views.ContainsKey(wnd.Name)
            d.Views(wnd.Name) = wnd.Text()
        End If
        S.Windows.Add(wnd)
    End Sub

    Public Shared Sub OpenWnd(ByVal path As String, ByVal [readOnly] As Boolean)
        S.OpenDocument()
        If Not Found(path) Then Throw Fail("OpenWnd", "Cannot open window " & path)
        Dim opened = Wnd.Parse(File.ReadAllText(path))
        opened.FilePath = path : opened.Name = path
        S.Windows.Add(opened)
    End Sub

    Public Shared Sub SetWndName(ByVal name As String)
        W().Name = name
    End Sub

    Public Shared Sub GetSetWndName(ByRef name As String)
        name = W().Name
    End Sub

    Public Shared Function GetSetWndDimension() As WndDimension
        Return W().Dimension
    End Function

    Public Shared Sub SetUnits(ByVal units As String, ByVal places As Integer)
        W().Units = units : W().Places = places
    End Sub

    ''' <summary>Sets the open window's scale; with no window open there is nothing to set.</summary>
    Public Shared Sub SetAxesScale(ByVal scale As Double)
        If S.Windows.Count > 0 Then W().Scale = scale
    End Sub

    Public Shared Sub GetSetAxesScale(ByRef scale As Double)
        scale = W().Scale
    End Sub

    Public Shared Sub GetZoomArea(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double)
        Dim z = W().Zoom
        x1 = z.x1 : y1 = z.y1 : x2 = z.x2 : y2 = z.y2
    End Sub

    ''' <summary>Zooms to the area between two opposite corners, in either order.</summary>
    Public Shared Sub ZoomArea(ByVal xa As Double, ByVal ya As Double, ByVal xb As Double, ByVal yb As Double, ByVal rotation As Double)
        W().Zoom = New DblExtent(Math.Min(xa, xb), Math.Min(ya, yb), Math.Max(xa, xb), Math.Max(ya, yb))
    End Sub

    Public Shared Sub ZoomExtents()
        Dim hooks = W().Phases.SelectMany(Function(p) S.Doc.FindLayer(p.Link).Objects).Select(Function(o) o.Hook).ToList()
        If hooks.Count = 0 Then Return
        W().Zoom = New DblExtent(hooks.Min(Function(h) h.x), hooks.Min(Function(h) h.y), hooks.Max(Function(h) h.x), hooks.Max(Function(h) h.y))
    End Sub

    ''' <summary>Writes the window to its .WND file, or to its named view in a MAN file.</summary>
    Private Shared Sub Store(ByVal wnd As Wnd)
        If wnd.FilePath <> "" Then
            File.WriteAllText(wnd.FilePath, wnd.Text())
        ElseIf Not S.Doc.IsProject AndAlso S.Doc.Views.ContainsKey(wnd.Name) Then
            S.Doc.Views(wnd.Name) = wnd.Text()
        End If
    End Sub

    Public Shared Sub SaveView()
        Store(W())
    End Sub

    Public Shared Sub SaveAs(ByVal path As String)
        W().FilePath = path : W().Name = path
        Store(W())
    End Sub

    Public Shared Sub NameSetWnd(ByVal name As String)
        Dim d = S.OpenDocument()
        If d.Views.ContainsKey(name) AndAlso name <> W().Name Then Throw New ApiException("NameSetWnd", AppErrorType.ae_App, AppError.MGDS_NAME_IN_USE, "Name already exists in View: " & name)
        d.Views.Remove(W().Name)
        W().Name = name
        d.Views(name) = W().Text()
    End Sub

    Private Shared Sub Close()
        S.Windows.Remove(W())
        S.CurLayer = Nothing : S.CurObj = Nothing
    End Sub

    Public Shared Sub CloseWindow(ByVal save As Save)
        If save = Save.Yes OrElse save = Save.Always OrElse save = Save.SaveAndProtect Then Store(W())
        Close()
    End Sub

    Public Shared Sub CloseView()
        Close()
    End Sub

    Public Shared Sub DeleteWndName(ByVal name As String)
        If Not S.OpenDocument().Views.Remove(name) Then Throw Fail("DeleteWndName", "No view " & name)
        S.Windows.RemoveAll(Function(x) x.Name = name)
    End Sub

    ' ---- Phases of the current window ----

    Private Shared Function Ph() As Phase
        Return S.ActivePhase()
    End Function

    Private Shared Sub AddPhase(ByVal lay As Layer, ByVal colour As Integer)
        W().Phases.Add(New Phase With {.Name = lay.Name, .Link = lay.Link, .Colour = colour})
        W().CurPhase = W().Phases.Count
        S.CurLayer = lay : S.CurObj = Nothing
    End Sub

    Public Shared Sub CreateLinkedLayer(ByVal link As Integer, ByVal colour As Integer)
        AddPhase(S.OpenDocument().FindLayer(link), colour)
    End Sub

    Public Shared Function CurPhaseNum(ByVal number As Integer) As Boolean
        If number < 1 OrElse number > W().Phases.Count Then Return False
        W().CurPhase = number
        Return True
    End Function

    Public Shared Sub CurPhaseStatus(ByVal status As PhStat)
        Ph().Status = status
    End Sub
    Public Shared Sub CurPhaseLStyle(ByVal style As String)
        Ph().LStyle = style
    End Sub
    Public Shared Sub CurPhaseCStyle(ByVal style As String)
        Ph().CStyle = style
    End Sub
    Public Shared Sub CurPhasePen(ByVal pen As Integer)
        Ph().Pen = pen
    End Sub
    Public Shared Sub CurPhaseInc(ByVal text As String)
        Ph().Inc = text
    End Sub
    Public Shared Sub GetCurPhaseName(ByRef name As String)
        name = Ph().Name
    End Sub
    Public Shared Function GetCurPhaseLink() As Integer
        Return Ph().Link
    End Function
    Public Shared Function GetCurPhaseStatus() As PhStat
        Return Ph().Status
    End Function
    Public Shared Sub GetCurPhaseLStyle(ByRef style As String)
        style = Ph().LStyle
    End Sub
    Public Shared Sub GetCurPhaseCStyle(ByRef style As String)
        style = Ph().CStyle
    End Sub
    Public Shared Function GetCurPhasePen() As Integer
        Return Ph().Pen
    End Function
    Public Shared Function GetCurPhaseColour() As Integer
        Return Ph().Colour
    End Function
    Public Shared Sub GetCurPhaseInc(ByRef text As String)
        text = Ph().Inc
    End Sub

    ''' <summary>Takes the layer out of the current window; the layer stays in the document.</summary>
    Public Shared Sub DeleteLayer(ByVal link As Integer, ByVal save As Save)
        S.OpenDocument().FindLayer(link)
        W().Phases.RemoveAll(Function(p) p.Link = link)
        W().CurPhase = Math.Min(W().CurPhase, W().Phases.Count)
        If S.CurLayer IsNot Nothing AndAlso S.CurLayer.Link = link Then S.CurLayer = Nothing : S.CurObj = Nothing
    End Sub

    Public Shared Sub OwnLayer(ByVal link As Integer)
        S.OpenDocument().FindLayer(link)
    End Sub

    Public Shared Sub DisownLayer(ByVal link As Integer, ByVal save As Save)
        S.OpenDocument().FindLayer(link)
    End Sub

    ' ---- Layers ----

    Public Shared Sub CreateLayer(ByVal name As String, ByVal aliasName As String)
        Dim lay = S.OpenDocument().AddLayer(New Layer With {.Name = name, .AliasName = If(aliasName, "")})
        If S.Windows.Count > 0 Then AddPhase(lay, W().Phases.Count + 1) Else S.CurLayer = lay
    End Sub

    Public Shared Sub CurLayLink(ByVal link As Integer)
        S.CurLayer = S.OpenDocument().FindLayer(link) : S.CurObj = Nothing
    End Sub

    Public Shared Sub SetLayer(ByVal link As Integer)
        CurLayLink(link)
    End Sub

    Public Shared Function GetSetLayLink() As Integer
        Return S.ActiveLayer().Link
    End Function

    Public Shared Function GetCurLayLink() As Integer
        Return S.ActiveLayer().Link
    End Function

    Public Shared Sub GetCurLayName(ByRef name As String)
        name = S.ActiveLayer().Name
    End Sub

    Public Shared Sub CurLayName(ByVal name As String)
        S.ActiveLayer().Name = name
    End Sub

    Public Shared Sub GetCurLayType(ByRef type As String)
        type = S.ActiveLayer().Type
    End Sub

    Public Shared Function LayerScanStart(ByVal pattern As String, ByRef name As String, ByRef link As Integer) As Boolean
        S.ScanLayers = S.OpenDocument().ProjectLayers().Where(Function(l) l.Name Like pattern).ToList()
        S.ScanPos = -1
        Return LayerNext(name, link)
    End Function

    Public Shared Function LayerNext(ByRef name As String, ByRef link As Integer) As Boolean
        S.ScanPos += 1
        If S.ScanPos >= S.ScanLayers.Count Then Return False
        name = S.ScanLayers(S.ScanPos).Name : link = S.ScanLayers(S.ScanPos).Link
        Return True
    End Function

    Public Shared Sub LayerPathFromLink(ByVal link As Integer, ByRef path As String)
        Dim lay = S.OpenDocument().FindLayer(link)
        path = lay.Name
        While lay.ParentLink <> 0
            lay = S.Doc.FindLayer(lay.ParentLink)
            path = lay.Name & "/" & path
        End While
    End Sub

    Public Shared Function LayerLinkFromPath(ByVal path As String) As Integer
        For Each lay In S.OpenDocument().Layers
            Dim layerPath As String = Nothing
            LayerPathFromLink(lay.Link, layerPath)
            If layerPath = path Then Return lay.Link
        Next
        Throw Fail("LayerLinkFromPath", "No layer " & path)
    End Function

    ''' <summary>Gives the layer holding the assembly, and in objLink the object that places it there.</summary>
    Public Shared Function GetLayerOfParent(ByVal link As Integer, ByRef objLink As Integer) As Integer
        Dim lay = S.OpenDocument().FindLayer(link)
        Dim parent = S.Doc.FindLayer(lay.ParentLink)
        objLink = parent.Objects.First(Function(o) o.AssemblyLink = link).Link
        Return parent.Link
    End Function

    ''' <summary>Creates an assembly in the current layer, placed at 0,0, and makes it current.</summary>
    Public Shared Sub CreateAssembly(ByVal name As String, ByVal description As String)
        Dim parent = S.ActiveLayer()
        Dim asm = S.Doc.AddLayer(New Layer With {.Name = name, .Type = "Assembly", .ParentLink = parent.Link})
        parent.AddObject(New Obj With {.Name = name, .Type = "Assembly", .AssemblyLink = asm.Link})
        S.CurLayer = asm : S.CurObj = Nothing
    End Sub

    ' ---- Objects and attributes ----

    Public Shared Sub CurObjLink(ByVal link As Integer)
        S.CurObj = S.ActiveLayer().Objects.FirstOrDefault(Function(o) o.Link = link)
        If S.CurObj Is Nothing Then Throw Fail("CurObjLink", "No object " & link & " in layer " & S.CurLayer.Name)
    End Sub

    Public Shared Sub CurObject(ByVal layerLink As Integer, ByVal objLink As Integer)
        CurLayLink(layerLink)
        CurObjLink(objLink)
    End Sub

    Public Shared Function GetCurObjLink() As Integer
        Return S.ActiveObject().Link
    End Function

    Public Shared Sub GetCurObjType(ByRef type As String)
        type = If(S.CurObj Is Nothing, "", S.CurObj.Type)
    End Sub

    Public Shared Sub ResetObject()
        S.ActiveObject().Hook = New Vector(0, 0, 0)
    End Sub

    Public Shared Sub CurObjHook(ByVal hook As Vector)
        S.ActiveObject().Hook = hook
    End Sub

    Public Shared Sub GetCurObjHook(ByRef hook As Vector)
        hook = S.ActiveObject().Hook
    End Sub

    ''' <summary>Layer attributes (L*...) belong to the current layer, others to the current object.</summary>
    Private Shared Function Attrs(ByVal name As String) As Dictionary(Of String, String)
        Return If(name.StartsWith("L*"), S.ActiveLayer().Attrs, S.ActiveObject().Attrs)
    End Function

    Public Shared Sub AttVal(ByVal name As String, ByVal value As String)
        Attrs(name)(name) = value
    End Sub

    Public Shared Sub GetAttVal(ByVal name As String, ByRef value As String)
        If S.CurLayer Is Nothing OrElse (S.CurObj Is Nothing AndAlso Not name.StartsWith("L*")) OrElse Not Attrs(name).TryGetValue(name, value) Then
            Throw New ApiException("GetAttVal", AppErrorType.AppInformation, AppError.AttributeRecordNotFound, "No attribute " & name)
        End If
    End Sub

    Private Shared Function Scan(ByVal layers As IEnumerable(Of Layer), ByVal pattern As String, ByVal type As String) As Boolean
        S.ScanList = New List(Of Obj) : S.ScanLayers = New List(Of Layer)
        For Each lay In layers
            For Each o In lay.Objects.Where(Function(x) x.Name Like pattern AndAlso x.Type Like type)
                S.ScanList.Add(o) : S.ScanLayers.Add(lay)
            Next
        Next
        S.ScanPos = -1
        Return ObjectNext()
    End Function

    ''' <summary>Scans the objects of the layers that the current window shows; "E" takes only their
    ''' entities (plain objects), not the objects that place assemblies.</summary>
    Public Shared Function ObjectScan(ByVal kinds As String) As Boolean
        Dim layers = W().Phases.Select(Function(p) S.Doc.FindLayer(p.Link)).ToList()
        Return Scan(layers, "*", If(kinds = "E", "Plain", "*"))
    End Function

    Public Shared Function ObjectScanLayer(ByVal link As Integer, ByVal type As String, ByVal pattern As String, ByVal mode As ScanMode, ByVal low As Vector, ByVal high As Vector) As Boolean
        Return Scan({S.OpenDocument().FindLayer(link)}, pattern, "*")
    End Function

    Public Shared Function ObjectNext() As Boolean
        S.ScanPos += 1
        If S.ScanPos >= S.ScanList.Count Then Return False
        S.CurLayer = S.ScanLayers(S.ScanPos) : S.CurObj = S.ScanList(S.ScanPos)
        Return True
    End Function

    ''' <summary>Copies an object into the current layer (an assembly), as its member.</summary>
    Public Shared Sub ObjectGet(ByVal layerLink As Integer, ByVal objLink As Integer, ByVal deleteSource As Boolean)
        Dim target = S.ActiveLayer()
        CurObject(layerLink, objLink)
        Dim src = S.CurObj
        If deleteSource Then S.CurLayer.Objects.Remove(src)
        S.CurObj = target.AddObject(New Obj With {.Name = src.Name, .Type = src.Type, .Hook = src.Hook, .Attrs = New Dictionary(Of String, String)(src.Attrs)})
        S.CurLayer = target
    End Sub

    ' ---- Export and import of layers: the stand-in's own plain form, for .bif and .aif alike ----

    Public Shared Sub ExportView(ByVal file As String, ByVal options As String)
        Dim t As New List(Of String)
        For Each p In W().Phases
            Dim lay = S.Doc.FindLayer(p.Link)
            t.Add("BIF|" & Esc(lay.Name))
            For Each o In lay.Objects
                t.Add(Join({"OBJECT", o.Link, Esc(o.Name), o.Type, o.Hook.ToString(), 0}, "|"))
                Document.WriteAttrs(t, o.Attrs)
            Next
        Next
        IO.File.WriteAllLines(file, t)
    End Sub

    ''' <summary>Reads a file that ExportView wrote into a layer; replace empties the layer first.</summary>
    Public Shared Sub OpenBifInLayer(ByVal file As String, ByVal link As Integer, ByVal replace As Boolean)
        Dim lay = S.OpenDocument().FindLayer(link)
        If Not Found(file) Then Throw Fail("OpenBifInLayer", "Cannot open " & file)
        If replace Then lay.Objects.Clear()
        Dim o As Obj = Nothing
        For Each line In IO.File.ReadAllLines(file)
            Dim f = line.Split("|"c)
            If f(0) = "OBJECT" Then
                Dim h = f(4).Split("/"c)
                o = lay.AddObject(New Obj With {.Name = Unesc(f(2)), .Type = f(3), .Hook = New Vector(Num(h(0)), Num(h(1)), Num(h(2)))})
            ElseIf f(0) = "ATTR" AndAlso o IsNot Nothing Then
                o.Attrs(Unesc(f(1))) = Unesc(f(2))
            End If
        Next
    End Sub

    ' ---- Photo windows ----

    ''' <summary>Records in the current window a photo of a source window (.WND file or named view).</summary>
    Public Shared Sub CreatePhotoLV(ByVal quality As Quality, ByVal rotRef As Vector, ByVal rotVec As Vector, ByVal rotAngle As Double, ByVal xAxis As Double, ByVal source As DblExtent, ByVal window As String, ByVal dest As DblExtent)
        If If(S.OpenDocument().IsProject, Not Found(window), Not S.Doc.Views.ContainsKey(window)) Then Throw Fail("CreatePhotoLV", "No window " & window)
        W().Photos.Add(Join({Esc(window), Fmt(source.x1), Fmt(source.y1), Fmt(source.x2), Fmt(source.y2), Fmt(dest.x1), Fmt(dest.y1), Fmt(dest.x2), Fmt(dest.y2), Fmt(xAxis), Fmt(rotAngle)}, "|"))
    End Sub

    Public Shared Sub DrawExtent()
        W()
    End Sub

End Class
