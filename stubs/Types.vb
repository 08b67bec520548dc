' Stand-in for the CAD host's API: its enumerations, its exception and its conversation. Names that
' the programs use for one value (for example Sys.s_WorkStationOS and Sys.MG_MicroGDS) share it.
' An enumeration that the programs only use as a type has one member, [Default].

Public Enum Sys
    MG_Nothing = 0
    MG_MicroGDS = 1
    s_WorkStationOS = 1
    MG_MAN = 2
    s_Windows = 2
End Enum

Public Enum PhStat
    NotInUse = 0
    phstat_OnLayVi = 0
    Editable = 1
    phstat_OnLayEd = 1
    Hidden = 2
    phstat_OnLayEx = 2
    Blank = 3
    phstat_OnLayBk = 3
End Enum

Public Enum Save
    sav_Nos = 0
    Yes = 1
    sav_Yes = 1
    Always = 2
    SaveAndProtect = 3
    Unconditional = 4
End Enum

Public Enum Arrange
    ARRANGE_SAME
    MG_vertical_horizontal
    MinimiseAll
    VerticalTile
End Enum

Public Enum AppErrorType
    Application = 1
    ae_App = 1
    AppInformation = 2
End Enum

Public Enum AppError
    NoCurDialogue = 1
    AttributeRecordNotFound = 2
    CouldNotCreateManNudge = 3
    MGDS_NAME_IN_USE = 1122
End Enum

<Flags()> Public Enum OptWindow
    Query = 1
    Dialogue = 2
    Toolbars = 4
    ViewParameters = 32
    StandardsNavigator = 64
    StandardsOrganiser = 128
    MiniWindowEditor = 256
End Enum

<Flags()> Public Enum ButtonVis
    Blanked = 1
    IsometricConstruction = 2
    BlankInconstruction = 4
    ShadeInConstruction = 8
End Enum

''' <summary>The 34 view-control buttons, numbered 1 to 34.</summary>
Public Enum PrefViewControl
    ViewControl_Locate = 1
    ViewControl_VS16D = 34
End Enum

Public Enum AliasName
    All = 0
    en_Window = 1
    en_Layer = 2
End Enum

Public Enum Units
    u_user = 2
End Enum

Public Enum WndDimension
    wd2D = 2
    wd3D = 3
End Enum

Public Enum Quality
    Q_COLOR_100
End Enum

Public Enum ScanMode
    scan_All
End Enum

Public Enum ScreenUpdate
    Su_Off
End Enum

Public Enum StartFileType
    MG_no_file
End Enum

Public Enum AttributeType
    MG_segment_text
End Enum

Public Enum SnapCycle
    [Default]
End Enum

Public Enum GuideStyle
    [Default]
End Enum

Public Enum RenderConversion
    [Default]
End Enum

Public Enum RenderSize
    [Default]
End Enum

Public Enum ViewControlOrient
    [Default]
End Enum

Public Enum NudgeParam
    [Default]
End Enum

Public Class ApiException
    Inherits Exception

    Private ReadOnly type As AppErrorType
    Private ReadOnly err As AppError
    Public ReadOnly Property ApiFunction As String

    Public Sub New(ByVal apiFunction As String, ByVal type As AppErrorType, ByVal err As AppError, ByVal message As String)
        MyBase.New(message)
        Me.ApiFunction = apiFunction
        Me.type = type
        Me.err = err
    End Sub

    ''' <summary>True for this error; a type of 0 stands for any type.</summary>
    Public Function ErrorOccurred(ByVal type As AppErrorType, ByVal err As AppError) As Boolean
        Return err = Me.err AndAlso (type = 0 OrElse type = Me.type)
    End Function
End Class

''' <summary>A conversation with the running session: Start loads its state, Stop writes it back.</summary>
Public Class Conversation
    Private Shared users As Integer
    Public ReadOnly Property Started As Boolean

    Public Sub Start()
        If Started Then Return
        If users = 0 Then Session.Current = Session.Load()
        users += 1
        _Started = True
    End Sub

    Public Sub Start(ByVal sessionId As Integer, ByVal timeout As Integer)
        If Started Then Return
        Start()
        If Session.Current.Id <> sessionId Then
            [Stop]()
            Throw New ApiException("Start", AppErrorType.Application, 0, "No MicroGDS session " & sessionId)
        End If
    End Sub

    Public Sub [Stop]()
        If Not Started Then Return
        _Started = False
        users -= 1
        If users = 0 Then
            Session.Current.Save()
            Session.Current = Nothing
        End If
    End Sub
End Class
