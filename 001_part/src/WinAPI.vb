' Holds the program's shared global state as public fields of a standard module, so any code in
' the project can read and write them by bare name without an instance. The fields cover
' application paths and flags, a four-channel colour table, window and view-button status, the
' active product, version and session, and a long set of preference values. Only doEvents gets an
' initial value here. Every other field starts at its type default (Nothing for strings and
' arrays, 0 or False otherwise) until other code assigns it. Option Strict Off lets values move
' between these fields through implicit narrowing conversions.
Option Strict Off
Option Explicit On 
Imports Informatix.MGDS
Imports Informatix.MGDS.Cad
Imports System.Data.Odbc

Module WinAPI

	Public appPath As String
	''' <summary>
	''' Explicitly starts False, which is also the Boolean default.
	''' </summary>
	Public doEvents As Boolean = False

	''' <summary>
	''' VB array bounds are upper indexes, so each of these four arrays has 257 slots, 0 through
	''' 256; all four are sized identically so one index can address them in step.
	''' </summary>
	Public Red(256) As Integer
	Public Green(256) As Integer
	Public Blue(256) As Integer
	Public Alpha(256) As Integer
	
	' Window Status
	Public WindowStatus As Integer
	''' <summary>
	''' Upper bound 7 gives eight entries, indices 0 to 7.
	''' </summary>
	Public Window(7) As Integer
	
	''' <summary>
	''' Upper bound 4 gives five entries, indices 0 to 4.
	''' </summary>
	Public ViewButton(4) As Integer
	
	''' <summary>
	''' Declared without bounds, so it is Nothing until code assigns or ReDims it; reading Length or
	''' an element before then throws.
	''' </summary>
	Public productList() As String
	Public ignoreDiff As Boolean
	Public modifyFile As Boolean
	Public textStr As String
	
	Public RegFile As String
	Public TempReg As String
	Public sActiveProduct As String
	Public sActiveVersion As String

	Public sProduct As String
	Public sVersion As String
	Public MgdsSessionId As Integer
	Public majVer As Integer
	Public minVer As Integer

	' Preference Globals
	Public PrefsFile As String
	Public reStart As Boolean
	Public logFile As String
	Public verNumber As Double
	
	Public PrefBackup As String
	Public PrefCheckOnOpen As String
	Public PrefCreateAssemblies As Boolean
	Public PrefDimAngleCstyle As String
	Public PrefDimAngleLstyle As String
	Public PrefDimArcLenCstyle As String
	Public PrefDimArcLenLstyle As String
	Public PrefDimChainCstyle As String
	Public PrefDimChainLstyle As String
	Public PrefDimDatumCstyle As String
	Public PrefDimDatumLstyle As String
	Public PrefDimDistCstyle As String
	Public PrefDimDistLstyle As String
	Public PrefDimIntelText As Boolean
	Public PrefDimFixedLeaders As String
	Public PrefDimObjScale As String
	''' <summary>
	''' PrefDimOvershoot and PrefDimUndershoot are Doubles and stay 0.0 until preferences are
	''' assigned.
	''' </summary>
	Public PrefDimOvershoot As Double
	Public PrefDimRadiusCstyle As String
	Public PrefDimRadiusLstyle As String
	Public PrefDimRunCstyle As String
	Public PrefDimRunLstyle As String
	Public PrefDimThousands As String
	Public PrefDimUndershoot As Double
	Public PrefDynamicPointerPos As String
	Public PrefFloatingPromptBar As String
	Public PrefGreeking As String
	Public PrefMeasureDialogues As String
	Public PrefOpenAsIcon As String
	Public PrefShowTextFormulas As String
	Public PrefShowZeroInches As String
	Public PrefStarAttrib As String
	Public PrefRightButton As String
	Public PrefShowSnapErrors As String
	Public PrefSnapHiddenLine As String
	Public PrefSnapsAsWords As String
	''' <summary>
	''' The count is stored apart from PrefGuides, whose declared bound gives a single slot at index
	''' 0; holding more guides needs a ReDim, and nothing here ties this count to the array length.
	''' </summary>
	Public numPrefGuides As Integer
	Public PrefGuides(0) As Vector
	Public PrefSnapCycle As SnapCycle
	Public gPattern As GuideStyle
	Public PrefSetAngleDec As String
	Public PrefSetAngleUnits As String

	Public PrefCVFFiles As String
	Public PrefTextDir As String
	Public PrefMenuCfg As String
	Public PrefTemplates As String
	Public PrefBlankManFile As String
	Public PrefDXFLineTypeFile As String
	Public PrefDXFTextStyleFile As String
	Public PrefStyleMapName As String

	Public PrefEntityMapName As String
	Public PrefAnglesFile As String
	Public PrefScalesFile As String
	Public PrefPaperSizesFile As String
	Public PrefDTDLocation As String
	Public PrefDefLayName As String
	Public PrefDefObjName As String
	Public PrefLayAssistApplic As String
	Public PrefLayAssistCfg As String
	Public PrefObjAssistApplic As String
	Public PrefObjAssistCfg As String
	Public PrefLayNamesUnique As String
	Public PrefBmpDibEditor As String
	Public PrefEpixEditor As String
	Public PrefJpegEditor As String
	Public PrefRasterCache As String
	Public PrefRasterOpt1 As String
	Public PrefRasterOpt2 As String
	Public PrefTiffEditor As String
	Public PrefBifFormat As String
	Public PrefBifRetainItems As String
	Public PrefDwfCompress As String
	Public PrefDxfBinary As String
	Public PrefDxfExplode As String
	Public PrefDxfPlaces As String
	Public PrefDxfVersion As String
	Public PrefPloHatchSpacing As Double
	Public PrefPloPens As String
	Public PrefPloWidth As Double
	Public PrefPloHeight As Double
	Public PrefDXFHandles As Boolean
	Public PrefRenderConversion As RenderConversion
	Public PrefRenderImageSize As RenderSize
	Public PrefRenderImageAspect As Boolean
	Public PrefRenderImageWidth As Integer
	Public PrefRenderImageHeight As Integer
	Public PrefRenderQuality As Integer
	Public PrefRenderOrient As Integer
	Public PrefDefLight As String
	Public PrefImagesDir As String
	''' <summary>
	''' Both template arrays are unbounded and start as Nothing; names and files are kept in
	''' separate arrays, so code that pairs them by index must keep their lengths matched.
	''' </summary>
	Public PrefTemplateName() As String
	Public PrefTemplateFile() As String
	Public PrefProjectDefault As String
	Public PrefViewC2D3D As Integer
	Public PrefViewC3DHoriz As Integer
	Public PrefViewC3DVert As Integer
	Public PrefViewCChgCentre As Integer
	Public PrefViewCExpanded As Integer
	Public PrefViewCNew As Integer
	Public PrefViewCOrient As ViewControlOrient
	Public PrefViewCPrevious As Integer
	Public PrefViewCToBack As Integer
	Public PrefViewCZoomBar As Integer
	Public PrefViewCZoomExtents As Integer
	Public PrefViewCZoomIn As Integer
	Public PrefViewCZoomOut As Integer
	Public PrefViewCZoomPopup As Integer
	Public PrefViewCZoomRect As Integer
	Public PrefViewCZoomSel As Integer
	''' <summary>
	''' The paired 1 and 2 values for nudge distance, percent, swing and zoom are plain Doubles and
	''' default to 0.0 until preferences load.
	''' </summary>
	Public PrefNudgeBy1 As Double
	Public PrefNudgeBy2 As Double
	Public PrefNudgeMode As NudgeParam
	Public PrefNudgePercent1 As Double
	Public PrefNudgePercent2 As Double
	Public PrefNudgeSwing1 As Double
	Public PrefNudgeSwing2 As Double
	Public PrefNudgeZoom1 As Double
	Public PrefNudgeZoom2 As Double

End Module
