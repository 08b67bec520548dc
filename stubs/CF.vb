' Stand-in for the CAD host's API (class CF): reads a project's database (its project file, see
' Session.vb) for its aliases and layers. It needs no conversation; while one is started on the
' same project, it reads that session's state.
Public Class CF
    Private Shared ReadOnly openHandles As New Dictionary(Of Integer, Object)
    Private Shared lastHandle As Integer
    Private Shared matches As New List(Of Integer)

    Private Shared Function Project(ByVal path As String) As Document
        Dim s = Session.Current
        If s IsNot Nothing AndAlso s.Doc IsNot Nothing AndAlso s.Doc.Path = path Then Return s.Doc
        Return Document.Load(path, True)
    End Function

    Private Shared Function Open(ByVal value As Object) As Integer
        lastHandle += 1
        openHandles(lastHandle) = value
        Return lastHandle
    End Function

    Private Shared Function Lookup(Of T)(ByVal id As Integer) As T
        Dim v As Object = Nothing
        If Not openHandles.TryGetValue(id, v) OrElse Not TypeOf v Is T Then Throw New ApiException("CF", AppErrorType.Application, 0, "Bad handle " & id)
        Return CType(v, T)
    End Function

    Public Shared Sub Initialise()
    End Sub

    Public Shared Sub Shutdown()
        matches.Clear()
    End Sub

    ''' <summary>The first project layer whose name fits the pattern and, if one is given, that holds an attribute fitting attribute (and value).</summary>
    Public Shared Function FindFirstPrjLayer(ByVal projectFile As String, ByVal name As String, ByVal attribute As String, ByVal value As String) As Integer
        matches = Project(projectFile).ProjectLayers().Where(Function(l) l.Name Like If(name, "*") AndAlso
            (String.IsNullOrEmpty(attribute) OrElse l.Attrs.Any(Function(a) a.Key Like attribute AndAlso (String.IsNullOrEmpty(value) OrElse a.Value Like value)))).Select(Function(l) l.Link).ToList()
        Return FindNextPrjLayer()
    End Function

    Public Shared Function FindNextPrjLayer() As Integer
        If matches.Count = 0 Then Return 0
        Dim link = matches(0)
        matches.RemoveAt(0)
        Return link
    End Function

    Public Shared Function DBOpen(ByVal projectFile As String) As Integer
        If Not Found(projectFile) Then Return -1
        Return Open(Project(projectFile))
    End Function

    Public Shared Sub DBClose(ByVal db As Integer)
        Lookup(Of Document)(db)
        openHandles.Remove(db)
    End Sub

    ''' <summary>Opens a list of the aliases of one kind (or all) whose names fit the pattern.</summary>
    Public Shared Function QAliasOpen(ByVal db As Integer, ByVal sorted As Boolean, ByVal pattern As String, ByVal kind As AliasName) As Integer
        Dim names = Lookup(Of Document)(db).Aliases.Where(Function(a) a(0) Like pattern AndAlso (kind = AliasName.All OrElse a(2) = If(kind = AliasName.en_Window, "window", "layer"))).Select(Function(a) a(0)).ToList()
        If sorted Then names.Sort()
        Return Open(names)
    End Function

    Public Shared Function QAliasHasCurrentRecord(ByVal query As Integer) As Boolean
        Return Lookup(Of List(Of String))(query).Count > 0
    End Function

    Public Shared Sub QAliasGetName(ByVal query As Integer, ByRef name As String)
        name = Lookup(Of List(Of String))(query)(0)
    End Sub

    Public Shared Function QAliasMoveNext(ByVal query As Integer) As Boolean
        Dim names = Lookup(Of List(Of String))(query)
        If names.Count > 0 Then names.RemoveAt(0)
        Return names.Count > 0
    End Function

    Public Shared Sub QAliasClose(ByVal query As Integer)
        Lookup(Of List(Of String))(query)
        openHandles.Remove(query)
    End Sub

    Public Shared Sub DBAliasDeref(ByVal db As Integer, ByVal name As String, ByVal kind As AliasName, ByRef expandable As Boolean, ByRef folder As String)
        Dim a = Lookup(Of Document)(db).Aliases.FirstOrDefault(Function(x) x(0) = name)
        If a Is Nothing Then Throw New ApiException("DBAliasDeref", AppErrorType.Application, 0, "No alias " & name)
        folder = a(1)
        expandable = a(3) = "1"
    End Sub

    ''' <summary>Resolves a folder relative to the project file's folder.</summary>
    Public Shared Sub DBMakeAbsolute(ByVal db As Integer, ByVal folder As String, ByRef absolute As String)
        absolute = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(Path.GetFullPath(Lookup(Of Document)(db).Path)), folder))
    End Sub
End Class
