' Stand-in for the CAD host's API: the state of one running host session. It is kept in the
' folder named by MGDS_SESSION, in plain text files of this stand-in's own: session.txt (the open
' document and the loaded style table), prefs.txt (one preference a line, NAME=value) and, for a
' MAN file, man.txt. A project lives in its own project file (aliases, layers, objects) and its
' windows in .WND files in the window alias folders. Values are written by Esc, so one record is
' one line with fields split by "|".

Public Class Obj
    Public Link As Integer
    Public Name As String = ""
    Public Type As String = "Plain"
    Public Hook As Cad.Vector
    Public AssemblyLink As Integer
    Public Attrs As New Dictionary(Of String, String)
End Class

Public Class Layer
    Public Link As Integer
    Public Name As String = ""
    Public AliasName As String = ""
    Public Type As String = "Layer"
    Public ParentLink As Integer
    Public Attrs As New Dictionary(Of String, String)
    Public Objects As New List(Of Obj)

    Public Function AddObject(ByVal o As Obj) As Obj
        o.Link = 1 + Objects.Select(Function(x) x.Link).DefaultIfEmpty(0).Max()
        Objects.Add(o)
        Return o
    End Function
End Class

Public Class Phase
    Public Name As String = ""
    Public Link As Integer
    Public Status As PhStat = PhStat.Editable
    Public LStyle As String = ""
    Public CStyle As String = ""
    Public Pen As Integer
    Public Colour As Integer
    Public Inc As String = ""
End Class

''' <summary>An open window, or the content of a .WND file or a MAN file's named view.</summary>
Public Class Wnd
    Public Name As String = ""
    Public FilePath As String = ""
    Public Dimension As WndDimension = WndDimension.wd2D
    Public Zoom As New Cad.DblExtent(0, 0, 1000, 1000)
    Public Units As String = "mm"
    Public Places As Integer = 2
    Public Scale As Double = 1
    Public Phases As New List(Of Phase)
    Public Photos As New List(Of String)
    Public CurPhase As Integer

    Public Function Text() As String
        Dim t As New List(Of String)
        t.Add("DIMENSION|" & If(Dimension = WndDimension.wd3D, "3D", "2D"))
        t.Add("ZOOM|" & Join({Fmt(Zoom.x1), Fmt(Zoom.y1), Fmt(Zoom.x2), Fmt(Zoom.y2)}, "|"))
        t.Add("UNITS|" & Esc(Units) & "|" & Places & "|" & Fmt(Scale))
        For Each p In Phases
            t.Add(Join({"PHASE", Esc(p.Name), p.Link, CInt(p.Status), Esc(p.LStyle), Esc(p.CStyle), p.Pen, p.Colour, Esc(p.Inc)}, "|"))
        Next
        For Each p In Photos
            t.Add("PHOTO|" & p)
        Next
        Return Join(t.ToArray(), vbLf)
    End Function

    Public Shared Function Parse(ByVal text As String) As Wnd
        Dim w As New Wnd
        For Each line In text.Split(ChrW(10))
            Dim f = line.TrimEnd(ChrW(13)).Split("|"c)
            Select Case f(0)
                Case "DIMENSION" : w.Dimension = If(f(1) = "3D", WndDimension.wd3D, WndDimension.wd2D)
                Case "ZOOM" : w.Zoom = New Cad.DblExtent(Num(f(1)), Num(f(2)), Num(f(3)), Num(f(4)))
                Case "UNITS" : w.Units = Unesc(f(1)) : w.Places = CInt(f(2)) : w.Scale = Num(f(3))
                Case "PHASE"
                    w.Phases.Add(New Phase With {.Name = Unesc(f(1)), .Link = CInt(f(2)), .Status = CType(CInt(f(3)), PhStat),
                        .LStyle = Unesc(f(4)), .CStyle = Unesc(f(5)), .Pen = CInt(f(6)), .Colour = CInt(f(7)), .Inc = Unesc(f(8))})
                Case "PHOTO" : w.Photos.Add(line.Substring(6))
            End Select
        Next
        Return w
    End Function
End Class

''' <summary>A project (kept in its project file) or a MAN file (kept in the session folder).</summary>
Public Class Document
    Public IsProject As Boolean
    Public Path As String = ""
    Public Aliases As New List(Of String())
    Public Mnemonics As New Dictionary(Of String, String)
    Public AttrStyles As New Dictionary(Of String, String)
    Public Layers As New List(Of Layer)
    Public Views As New Dictionary(Of String, String)

    Public Function FindLayer(ByVal link As Integer) As Layer
        Dim l = Layers.FirstOrDefault(Function(x) x.Link = link)
        If l Is Nothing Then Throw New ApiException("Layer", AppErrorType.Application, 0, "No layer with link " & link)
        Return l
    End Function

    Public Function ProjectLayers() As List(Of Layer)
        Return Layers.Where(Function(x) x.Type = "Layer").ToList()
    End Function

    Public Function AddLayer(ByVal l As Layer) As Layer
        l.Link = 1 + Layers.Select(Function(x) x.Link).DefaultIfEmpty(0).Max()
        Layers.Add(l)
        Return l
    End Function

    Public Shared Function Load(ByVal path As String, ByVal isProject As Boolean) As Document
        Dim d As New Document With {.Path = path, .IsProject = isProject}
        If Not Found(path) Then
            If isProject Then Throw New ApiException("DBOpen", AppErrorType.Application, 0, "Cannot open project " & path)
            Return d
        End If
        Dim lay As Layer = Nothing
        Dim o As Obj = Nothing
        For Each line In File.ReadAllLines(path)
            Dim f = line.Split("|"c)
            Select Case f(0)
                Case "ALIAS" : d.Aliases.Add({Unesc(f(1)), Unesc(f(2)), f(3), f(4)})
                Case "MNEM" : d.Mnemonics(Unesc(f(1))) = Unesc(f(2))
                Case "ATTRSTYLE" : d.AttrStyles(Unesc(f(1))) = Unesc(f(2))
                Case "VIEW" : d.Views(Unesc(f(1))) = Unesc(f(2))
                Case "LAYER"
                    lay = New Layer With {.Link = CInt(f(1)), .Name = Unesc(f(2)), .AliasName = Unesc(f(3)), .Type = f(4), .ParentLink = CInt(f(5))}
                    d.Layers.Add(lay)
                    o = Nothing
                Case "OBJECT"
                    Dim h = f(4).Split("/"c)
                    o = New Obj With {.Link = CInt(f(1)), .Name = Unesc(f(2)), .Type = f(3), .Hook = New Cad.Vector(Num(h(0)), Num(h(1)), Num(h(2))), .AssemblyLink = CInt(f(5))}
                    lay.Objects.Add(o)
                Case "ATTR"
                    If o Is Nothing Then lay.Attrs(Unesc(f(1))) = Unesc(f(2)) Else o.Attrs(Unesc(f(1))) = Unesc(f(2))
            End Select
        Next
        Return d
    End Function

    Public Sub Save()
        Dim t As New List(Of String)
        For Each a In Aliases
            t.Add(Join({"ALIAS", Esc(a(0)), Esc(a(1)), a(2), a(3)}, "|"))
        Next
        For Each kv In Mnemonics
            t.Add("MNEM|" & Esc(kv.Key) & "|" & Esc(kv.Value))
        Next
        For Each kv In AttrStyles
            t.Add("ATTRSTYLE|" & Esc(kv.Key) & "|" & Esc(kv.Value))
        Next
        For Each kv In Views
            t.Add("VIEW|" & Esc(kv.Key) & "|" & Esc(kv.Value))
        Next
        For Each l In Layers
            t.Add(Join({"LAYER", l.Link, Esc(l.Name), Esc(l.AliasName), l.Type, l.ParentLink}, "|"))
            WriteAttrs(t, l.Attrs)
            For Each o In l.Objects
                t.Add(Join({"OBJECT", o.Link, Esc(o.Name), o.Type, o.Hook.ToString(), o.AssemblyLink}, "|"))
                WriteAttrs(t, o.Attrs)
            Next
        Next
        File.WriteAllLines(Path, t)
    End Sub

    Public Shared Sub WriteAttrs(ByVal t As List(Of String), ByVal attrs As Dictionary(Of String, String))
        For Each kv In attrs
            t.Add("ATTR|" & Esc(kv.Key) & "|" & Esc(kv.Value))
        Next
    End Sub
End Class

''' <summary>The running session: loaded when a conversation starts, written back when it stops.</summary>
Public Class Session
    Public Shared Current As Session
    Public Id As Integer
    Public Folder As String
    Public Prefs As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public Doc As Document
    Public StyleTable As String = ""
    Public Windows As New List(Of Wnd)
    Public CurLayer As Layer
    Public CurObj As Obj
    Public ScanList As New List(Of Obj)
    Public ScanLayers As New List(Of Layer)
    Public ScanPos As Integer
    Public TemplatePos As Integer
    Public ViewCount As Integer

    ''' <summary>The session folder, or Nothing when no session runs.</summary>
    Public Shared Function FolderName() As String
        Dim f = Environment.GetEnvironmentVariable("MGDS_SESSION")
        If String.IsNullOrEmpty(f) OrElse Not Directory.Exists(f) Then Return Nothing
        Return f
    End Function

    ''' <summary>The running session's id, read without loading its document.</summary>
    Public Shared Function StoredId() As Integer
        Dim line = ReadLines(FolderName(), "session.txt").FirstOrDefault(Function(l) l.StartsWith("id="))
        Return If(line Is Nothing, 1, CInt(line.Substring(3)))
    End Function

    Public Shared Function Load() As Session
        Dim s As New Session With {.Folder = FolderName()}
        If s.Folder Is Nothing Then Throw New ApiException("Start", AppErrorType.Application, 0, "No MicroGDS session is running")
        For Each line In ReadLines(s.Folder, "prefs.txt")
            Dim i = line.IndexOf("="c)
            If i > 0 Then s.Prefs(line.Substring(0, i)) = Unesc(line.Substring(i + 1))
        Next
        Dim docText As String = "none"
        For Each line In ReadLines(s.Folder, "session.txt")
            Dim i = line.IndexOf("="c)
            If i < 0 Then Continue For
            Select Case line.Substring(0, i)
                Case "id" : s.Id = CInt(line.Substring(i + 1))
                Case "document" : docText = line.Substring(i + 1)
                Case "styletable" : s.StyleTable = Unesc(line.Substring(i + 1))
            End Select
        Next
        If s.Id = 0 Then s.Id = 1
        If docText = "man" Then
            s.Doc = Document.Load(IO.Path.Combine(s.Folder, "man.txt"), False)
        ElseIf docText.StartsWith("project:") Then
            s.Doc = Document.Load(Unesc(docText.Substring(8)), True)
        End If
        Return s
    End Function

    Public Sub Save()
        Dim docText = "none"
        If Doc IsNot Nothing Then
            Doc.Save()
            docText = If(Doc.IsProject, "project:" & Esc(Doc.Path), "man")
        End If
        File.WriteAllLines(IO.Path.Combine(Folder, "session.txt"), {"id=" & Id, "document=" & docText, "styletable=" & Esc(StyleTable)})
        File.WriteAllLines(IO.Path.Combine(Folder, "prefs.txt"), Prefs.Select(Function(kv) kv.Key & "=" & Esc(kv.Value)))
    End Sub

    Private Shared Function ReadLines(ByVal folder As String, ByVal name As String) As String()
        Dim p = IO.Path.Combine(folder, name)
        Return If(Found(p), File.ReadAllLines(p), New String() {})
    End Function

    Public Function ActiveWindow() As Wnd
        If Windows.Count = 0 Then Throw New ApiException("Window", AppErrorType.Application, AppError.NoCurDialogue, "No window is open")
        Return Windows(Windows.Count - 1)
    End Function

    Public Function OpenDocument() As Document
        If Doc Is Nothing Then Throw New ApiException("Document", AppErrorType.Application, AppError.NoCurDialogue, "No document is open")
        Return Doc
    End Function

    Public Function ActivePhase() As Phase
        Dim w = ActiveWindow()
        If w.CurPhase < 1 OrElse w.CurPhase > w.Phases.Count Then Throw New ApiException("CurPhase", AppErrorType.Application, 0, "No current phase")
        Return w.Phases(w.CurPhase - 1)
    End Function

    Public Function ActiveLayer() As Layer
        If CurLayer Is Nothing Then Throw New ApiException("CurLayer", AppErrorType.Application, 0, "No current layer")
        Return CurLayer
    End Function

    Public Function ActiveObject() As Obj
        If CurObj Is Nothing Then Throw New ApiException("CurObject", AppErrorType.Application, 0, "No current object")
        Return CurObj
    End Function
End Class

Public Module Text
    ''' <summary>Keeps a value on one line and free of the "|" field separator.</summary>
    Public Function Esc(ByVal s As String) As String
        If s Is Nothing Then Return ""
        Return s.Replace("\", "\\").Replace("|", "\p").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace(vbTab, "\t")
    End Function

    Public Function Unesc(ByVal s As String) As String
        Dim b As New System.Text.StringBuilder
        Dim i = 0
        While i < s.Length
            If s(i) = "\"c AndAlso i + 1 < s.Length Then
                i += 1
                b.Append(Unescaped(s(i)))
            Else
                b.Append(s(i))
            End If
            i += 1
        End While
        Return b.ToString()
    End Function

    Private Function Unescaped(ByVal c As Char) As String
        Select Case c
            Case "p"c : Return "|"
            Case "r"c : Return vbCr
            Case "n"c : Return vbLf
            Case "t"c : Return vbTab
            Case Else : Return c
        End Select
    End Function

    ''' <summary>True when the file opens; unlike File.Exists, this follows MONO_IOMAP's case matching.</summary>
    Public Function Found(ByVal path As String) As Boolean
        Try
            File.OpenRead(path).Dispose()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function Num(ByVal s As String) As Double
        Return Double.Parse(s.Trim(), Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Function Fmt(ByVal d As Double) As String
        Return d.ToString("R", Globalization.CultureInfo.InvariantCulture)
    End Function
End Module
