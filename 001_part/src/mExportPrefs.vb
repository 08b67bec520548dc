' Exports the CAD application's current preferences to a text file of bracketed sections holding
' "Key,value" lines, and records progress in a separate log file. ExportPrefs recreates the
' preferences file with a heading naming the active product, then calls the Save routines in a
' fixed order. Each routine starts its own API conversation, reads one group of preferences into
' shared variables, appends one section and logs either success or the API error text. Some values
' are read only when sActiveVersion converts with CInt to more than 8, and the multi-user and
' renderer sections depend on how sActiveProduct begins. On their normal and API-error paths the
' routines close the log before returning, which lets ExportPrefs reopen the same log after each
' call. Option Strict Off is what allows the flag tests that use an enum value as a Boolean.
Option Strict Off
Option Explicit On

Imports Informatix.MGDS.Cad
Imports System.IO

Friend Module mExportPrefs

    ''' <summary>
    ''' Builds the whole export, and the order of calls here is the order of sections in the file.
    ''' An exception other than ApiException is not caught by the Save routines and ends this
    ''' routine too, so later sections and log lines are not written.
    ''' </summary>
    Public Sub ExportPrefs()
        Dim sw As StreamWriter
        Dim swLog As StreamWriter

        ' Write heading in Prefs file
        sw = File.CreateText(PrefsFile)
        sw.WriteLine("[" & sActiveProduct & "]")
        sw.Flush()
        sw.Close()

        ' General
        SaveGeneral()
        ' This line is logged after SaveGeneral returns whether or not it caught an ApiException,
        ' so it shows the routine ran, not that its section reached the file; the routine's own
        ' log line tells which.
        swLog = File.AppendText(logFile)
        swLog.WriteLine("Exported General")
        swLog.Flush()
        swLog.Close()

        ' Window status
        SaveWindowStatus()
        swLog = File.AppendText(logFile)
        swLog.WriteLine("Exported WindowStatus")
        swLog.Flush()
        swLog.Close()

        ' File Locations
        SaveFileLocations()
        swLog = File.AppendText(logFile)
        swLog.WriteLine("Exported FileLocations")
        swLog.Flush()
        swLog.Close()

        ' Name Assistants
        SaveNameAssist()
        swLog = File.AppendText(logFile)
        swLog.WriteLine("Exported NameAssist")
        swLog.Flush()
        swLog.Close()

        ' Raster
        SaveRaster()
        swLog = File.AppendText(logFile)
        swLog.WriteLine("Exported Raster")
        swLog.Flush()
        swLog.Close()

        ' File Conversion
        SaveFileConversion()
        swLog = File.AppendText(logFile)
        swLog.WriteLine("Exported FileConversion")
        swLog.Flush()
        swLog.Close()

        ' View Controls
        SaveViewControls()
        swLog = File.AppendText(logFile)
        swLog.WriteLine("Exported ViewControls")
        swLog.Flush()
        swLog.Close()

        ' Nudge values
        SaveNudgeValues()
        swLog = File.AppendText(logFile)
        swLog.WriteLine("Exported NudgeValues")
        swLog.Flush()
        swLog.Close()

        ' Colours
        If CInt(sActiveVersion) > 8 Then
            SaveColours8()
            swLog = File.AppendText(logFile)
            swLog.WriteLine("Exported Version 8 Colours")
            swLog.Flush()
            swLog.Close()
        Else
            SaveColours()
            swLog = File.AppendText(logFile)
            swLog.WriteLine("Exported Colours")
            swLog.Flush()
            swLog.Close()
        End If

        ' Dimensions
        SaveDimensions()
        swLog = File.AppendText(logFile)
        swLog.WriteLine("Exported Dimensions")
        swLog.Flush()
        swLog.Close()

        ' MultiUser
        If InStr(1, sActiveProduct, "MicroGDS Pro") = 1 Or InStr(1, sActiveProduct, "MicroGDS Plus") = 1 Then
            SaveMultiUser()
            swLog = File.AppendText(logFile)
            swLog.WriteLine("Exported MultiUser")
            swLog.Flush()
            swLog.Close()
        End If

        ' Renderer
        If InStr(1, sActiveProduct, "MicroGDS Pro") = 1 Or InStr(1, sActiveProduct, "MicroGDS Compact3D") = 1 Then
            SaveRenderer()
            swLog = File.AppendText(logFile)
            swLog.WriteLine("Exported Renderer")
            swLog.Flush()
            swLog.Close()
        End If

        ' Written last, after every section, so its presence in the log shows that no exception
        ' ended the export early.
        swLog = File.AppendText(logFile)
        swLog.WriteLine("Preferences exported from " & sActiveProduct)
        swLog.Flush()
        swLog.Close()

    End Sub


    ''' <summary>
    ''' Reads the general preferences, plus guides, guide style and snap cycle on later versions,
    ''' then appends the [General] section. Values are kept in shared variables, so they stay set
    ''' after the routine returns.
    ''' </summary>
    Public Sub SaveGeneral()
        Dim swLog As StreamWriter
        Dim sw As StreamWriter
        Dim iTempGuides As Integer
        Dim conv As New Informatix.MGDS.Conversation
        Dim iColourIndex As Integer
        Dim iWidth, iAlpha, r, g, b As Integer

        ' The log is opened before the Try so that the Catch can write to it. The preferences file
        ' is opened only after every read has succeeded, so an API failure during reading leaves
        ' no [General] section at all.
        swLog = File.AppendText(logFile)

        Try
            ' Every Get call below needs the conversation started, and Finally stops it on both
            ' the normal and the ApiException path.
            conv.Start()

            PrefBackup = GetPrefBackup
            PrefCheckOnOpen = GetPrefCheckOnOpen
            PrefDynamicPointerPos = GetPrefDynamicPointerPos
            PrefFloatingPromptBar = GetPrefFloatingPromptBar
            PrefGreeking = GetPrefGreeking
            PrefMeasureDialogues = GetPrefMeasureDialogues
            PrefOpenAsIcon = GetPrefOpenAs
            PrefShowTextFormulas = GetPrefShowTextFormulas
            PrefShowZeroInches = GetPrefShowZeroInches
            PrefStarAttrib = GetPrefStarAttrib
            PrefRightButton = GetPrefRightBtn
            PrefShowSnapErrors = GetPrefShowSnapErrors
            PrefSnapHiddenLine = GetPrefSnapHiddenLine
            PrefSnapsAsWords = GetPrefSnapsAsWords
            ' The returned value is stored as the decimal places, and the "Angle Units" line
            ' written later takes what PrefSetAngleUnits holds after this call.
            PrefSetAngleDec = GetSetAngle(PrefSetAngleUnits)

            ' v8.1
            If CInt(sActiveVersion) > 8 Then
                ' The first call passes a size of 1, and the code uses its result as the guide
                ' count. Only when that count is positive is the array resized and the call
                ' repeated to fill it.
                numPrefGuides = GetPrefGuides(1, PrefGuides)
                If numPrefGuides > 0 Then
                    ' ReDim gives bounds 0 to numPrefGuides, one slot more than the count, but the
                    ' write loop uses only 0 to numPrefGuides - 1.
                    ReDim PrefGuides(numPrefGuides)
                    numPrefGuides = GetPrefGuides(numPrefGuides, PrefGuides)
                End If
                ' The width, colour index, r, g, b and alpha locals come back through the
                ' arguments. On version 8 or lower this call is skipped and they are not written
                ' either.
                GetPrefGuideStyle(gPattern, iWidth, iColourIndex, r, g, b, iAlpha)

                PrefSnapCycle = GetPrefSnapCycle()
            End If


            ' Each section starts with an empty line and a bracketed name, followed by one
            ' "Key,value" line per preference.
            sw = File.AppendText(PrefsFile)
            sw.WriteLine("")
            sw.WriteLine("[General]")
            sw.WriteLine("Backup Interval," & PrefBackup)
            sw.WriteLine("Check On Open," & PrefCheckOnOpen)
            sw.WriteLine("Dynamic Pointer Pos," & PrefDynamicPointerPos)
            sw.WriteLine("Floating Prompt Bar," & PrefFloatingPromptBar)
            sw.WriteLine("Greek Text," & PrefGreeking)
            sw.WriteLine("Measure Dialogues," & PrefMeasureDialogues)
            sw.WriteLine("Open As Icon," & PrefOpenAsIcon)
            sw.WriteLine("Show Text Formulas," & PrefShowTextFormulas)
            sw.WriteLine("Show Zero Inches," & PrefShowZeroInches)
            sw.WriteLine("Show * Attributes," & PrefStarAttrib)
            sw.WriteLine("Right Hand Mouse Button," & PrefRightButton)
            sw.WriteLine("Show Snap Errors," & PrefShowSnapErrors)
            sw.WriteLine("Respect Hidden Line," & PrefSnapHiddenLine)
            sw.WriteLine("Show Snaps As Words," & PrefSnapsAsWords)
            sw.WriteLine("Angle Units," & PrefSetAngleUnits)
            sw.WriteLine("Angle Decimal Places," & PrefSetAngleDec)

            ' This test matches the one before reading, so only values that were actually read on
            ' later versions are written.
            If CInt(sActiveVersion) > 8 Then
                If numPrefGuides > 0 Then
                    ' With 3 guides, three "Guides," lines are written for indices 0, 1 and 2.
                    ' With none, the loop is skipped and no Guides line appears.
                    For iTempGuides = 0 To numPrefGuides - 1
                        sw.WriteLine("Guides," & PrefGuides(iTempGuides).ToString)
                    Next
                End If
                sw.WriteLine("Guide Style Pattern," & CStr(gPattern))
                sw.WriteLine("Guide Style Width," & iWidth.ToString)
                sw.WriteLine("Guide Style Colour Index," & iColourIndex.ToString)
                sw.WriteLine("Guide Style Red," & r.ToString)
                sw.WriteLine("Guide Style Green," & g.ToString)
                sw.WriteLine("Guide Style Blue," & b.ToString)
                sw.WriteLine("Guide Style Alpha," & iAlpha.ToString)
                sw.WriteLine("Snap Cycle," & PrefSnapCycle)
            End If

            sw.Flush()
            sw.Close()

            Echo("General Preferences saved")
            swLog.WriteLine("General Preferences saved")
            swLog.Flush()
            swLog.Close()

        Catch e As Informatix.MGDS.ApiException
            ' The log entry joins the failing API function and the message as "function -
            ' message"; nothing is written to the preferences file from here.
            swLog.WriteLine(e.ApiFunction & " - " & e.Message)
            swLog.Flush()
            swLog.Close()
        Finally
            conv.Stop()
        End Try

    End Sub

    ''' <summary>
    ''' Reads the file and folder location preferences, filled through the arguments, and on later
    ''' versions four more locations by GetPref key, then appends [File Locations].
    ''' </summary>
    Public Sub SaveFileLocations()
        Dim swLog As StreamWriter
        Dim sw As StreamWriter
        Dim conv As New Informatix.MGDS.Conversation

        swLog = File.AppendText(logFile)

        Try
            conv.Start()

            Informatix.MGDS.Cad.GetPrefCVFFiles(PrefCVFFiles)
            Informatix.MGDS.Cad.GetPrefTextDir(PrefTextDir)
            Informatix.MGDS.Cad.GetPrefMenuCfg(PrefMenuCfg)
            Informatix.MGDS.Cad.GetPrefTemplates(PrefTemplates)
            Informatix.MGDS.Cad.GetPrefBlankManFile(PrefBlankManFile)
            Informatix.MGDS.Cad.GetPrefDXFLineTypeFile(PrefDXFLineTypeFile)
            Informatix.MGDS.Cad.GetPrefDXFTextStyleFile(PrefDXFTextStyleFile)
            Informatix.MGDS.Cad.GetStyleMapName(PrefStyleMapName)
            Informatix.MGDS.Cad.GetEntityMapName(PrefEntityMapName)

            ' v8.1
            If CInt(sActiveVersion) > 8 Then
                ' GetPref takes a preference key string and fills the variable passed after it.
                GetPref("ANGLESFILE", PrefAnglesFile)
                GetPref("PAPERSIZES", PrefPaperSizesFile)
                GetPref("SCALESFILE", PrefScalesFile)
                GetPref("DTD", PrefDTDLocation)
            End If

            sw = File.AppendText(PrefsFile)
            sw.WriteLine("")
            sw.WriteLine("[File Locations]")
            sw.WriteLine("CVF Files," & PrefCVFFiles)
            sw.WriteLine("Text Directory," & PrefTextDir)
            sw.WriteLine("Automenu Config File," & PrefMenuCfg)
            sw.WriteLine("Templates," & PrefTemplates)
            sw.WriteLine("Blank Man File," & PrefBlankManFile)
            sw.WriteLine("Dxf Line Type File," & PrefDXFLineTypeFile)
            sw.WriteLine("Dxf Text Style File," & PrefDXFTextStyleFile)
            sw.WriteLine("Style Mapping File," & PrefStyleMapName)
            sw.WriteLine("Entity Mapping Name," & PrefEntityMapName)

            ' Written only under the same version test as the reads, so these four lines appear
            ' exactly when their values were fetched.
            If CInt(sActiveVersion) > 8 Then
                sw.WriteLine("Angles file," & PrefAnglesFile)
                sw.WriteLine("Paper sizes file," & PrefPaperSizesFile)
                sw.WriteLine("Scales file," & PrefScalesFile)
                sw.WriteLine("DTD location," & PrefDTDLocation)
            End If

            sw.Flush()
            sw.Close()

            Echo("File Location Preferences saved")
            swLog.WriteLine("File Location Preferences saved")
            swLog.Flush()
            swLog.Close()

        Catch e As Informatix.MGDS.ApiException
            swLog.WriteLine(e.ApiFunction & " - " & e.Message)
            swLog.Flush()
            swLog.Close()
        Finally
            conv.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the layer and object naming assistant preferences, mixing values returned by functions
    ''' with values filled through arguments, and appends [Name Assistants].
    ''' </summary>
    Public Sub SaveNameAssist()
        Dim swLog As StreamWriter
        Dim sw As StreamWriter
        Dim conv As New Informatix.MGDS.Conversation

        swLog = File.AppendText(logFile)

        Try
            conv.Start()

            Informatix.MGDS.Cad.GetPrefDefLayName(PrefDefLayName)
            Informatix.MGDS.Cad.GetPrefDefObjName(PrefDefObjName)
            PrefLayAssistApplic = GetPrefLayAssistApplic
            Informatix.MGDS.Cad.GetPrefLayAssistCfg(PrefLayAssistCfg)
            PrefObjAssistApplic = GetPrefObjAssistApplic
            Informatix.MGDS.Cad.GetPrefObjAssistCfg(PrefObjAssistCfg)
            PrefLayNamesUnique = GetPrefLayNamesUnique

            sw = File.AppendText(PrefsFile)
            ' WriteLine with no argument writes the same empty separator line as WriteLine("") in
            ' the other routines.
            sw.WriteLine()
            sw.WriteLine("[Name Assistants]")
            sw.WriteLine("Default Layer Name," & PrefDefLayName)
            sw.WriteLine("Default Object Name," & PrefDefObjName)
            sw.WriteLine("Layer Assistant Applicability," & PrefLayAssistApplic)
            sw.WriteLine("Layer Assistant Config File," & PrefLayAssistCfg)
            sw.WriteLine("Object Assistant Applicability," & PrefObjAssistApplic)
            sw.WriteLine("Object Assistant Config File," & PrefObjAssistCfg)
            sw.WriteLine("Unique Layer Names Applicability," & PrefLayNamesUnique)

            sw.Flush()
            sw.Close()

            Echo("Name Assistant Preferences saved")
            swLog.WriteLine("Name Assistant Preferences saved")
            swLog.Flush()
            swLog.Close()

        Catch e As Informatix.MGDS.ApiException
            swLog.WriteLine(e.ApiFunction & " - " & e.Message)
            swLog.Flush()
            swLog.Close()
        Finally
            conv.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Reads editor paths for four raster formats and the raster cache and option values, then
    ''' appends [Raster]. As elsewhere, the file is opened only after all reads succeed.
    ''' </summary>
    Public Sub SaveRaster()
        Dim swLog As StreamWriter
        Dim sw As StreamWriter
        Dim conv As New Informatix.MGDS.Conversation

        swLog = File.AppendText(logFile)

        Try
            conv.Start()

            Informatix.MGDS.Cad.GetPrefBmpDibEditor(PrefBmpDibEditor)
            Informatix.MGDS.Cad.GetPrefEpixEditor(PrefEpixEditor)
            Informatix.MGDS.Cad.GetPrefJpegEditor(PrefJpegEditor)
            PrefRasterCache = GetPrefRasterCache
            PrefRasterOpt1 = GetPrefRasterOpt1
            PrefRasterOpt2 = GetPrefRasterOpt2
            Informatix.MGDS.Cad.GetPrefTiffEditor(PrefTiffEditor)

            sw = File.AppendText(PrefsFile)
            sw.WriteLine()
            sw.WriteLine("[Raster]")
            sw.WriteLine("Bmp Dib Editor," & PrefBmpDibEditor)
            sw.WriteLine("Epix Editor," & PrefEpixEditor)
            sw.WriteLine("Jpeg Editor," & PrefJpegEditor)
            sw.WriteLine("Raster Cache," & PrefRasterCache)
            sw.WriteLine("Raster Option 1," & PrefRasterOpt1)
            sw.WriteLine("Raster Option 2," & PrefRasterOpt2)
            sw.WriteLine("Tiff Editor," & PrefTiffEditor)

            sw.Flush()
            sw.Close()

            Echo("Raster Preferences saved")
            swLog.WriteLine("Raster Preferences saved")
            swLog.Flush()
            swLog.Close()

        Catch e As Informatix.MGDS.ApiException
            swLog.WriteLine(e.ApiFunction & " - " & e.Message)
            swLog.Flush()
            swLog.Close()
        Finally
            conv.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Reads file-conversion preferences, with three more on later versions, and appends [File
    ''' Conversion].
    ''' </summary>
    Public Sub SaveFileConversion()
        Dim swLog As StreamWriter
        Dim sw As StreamWriter
        Dim conv As New Informatix.MGDS.Conversation

        swLog = File.AppendText(logFile)

        Try
            conv.Start()

            PrefBifFormat = GetPrefBIFFormat
            PrefBifRetainItems = GetPrefBIFRetainItems
            PrefDwfCompress = GetPrefDWFCompress
            PrefDxfBinary = GetPrefDXFBinary
            Informatix.MGDS.Cad.GetPrefDXFExplode(PrefDxfExplode)
            PrefDxfPlaces = GetPrefDXFPlaces
            PrefDxfVersion = GetPrefDXFVersion
            Informatix.MGDS.Cad.GetPrefPLOHatchSpacing(PrefPloHatchSpacing)
            PrefPloPens = GetPrefPLOPens
            ' One call fills both the paper width and the paper height, which are then written as
            ' two separate lines.
            Informatix.MGDS.Cad.GetPrefPLOSize(PrefPloWidth, PrefPloHeight)

            'v8.1
            If CInt(sActiveVersion) > 8 Then
                ' These keys are read only on later versions and are written under the same test
                ' below.
                GetPref("CreateAssemblies", PrefCreateAssemblies)
                GetPref("DimIntelligentText", PrefDimIntelText)
                GetPref("DXFHandles", PrefDXFHandles)
            End If

            sw = File.AppendText(PrefsFile)
            sw.WriteLine()
            sw.WriteLine("[File Conversion]")
            sw.WriteLine("Bif Format," & PrefBifFormat)
            sw.WriteLine("Bif Retain Items," & PrefBifRetainItems)
            sw.WriteLine("Dwf Compress," & PrefDwfCompress)
            sw.WriteLine("Dxf Binary," & PrefDxfBinary)
            sw.WriteLine("Dxf Explode," & PrefDxfExplode)
            sw.WriteLine("DXF Decimal Places," & PrefDxfPlaces)
            sw.WriteLine("DXF Version," & PrefDxfVersion)
            sw.WriteLine("Plo Output Hatch Spacing," & PrefPloHatchSpacing)
            sw.WriteLine("Plo Output Number of Pens," & PrefPloPens)
            sw.WriteLine("Plo Output Paper Width," & PrefPloWidth)
            sw.WriteLine("Plo Output Paper Height," & PrefPloHeight)

            If CInt(sActiveVersion) > 8 Then
                sw.WriteLine("Create Assemblies," & PrefCreateAssemblies)
                sw.WriteLine("DIM Intelligent Text," & PrefDimIntelText)
                sw.WriteLine("DXF Handles," & PrefDXFHandles)
            End If

            sw.Flush()
            sw.Close()

            Echo("File Conversion Preferences saved")
            swLog.WriteLine("File Conversion Preferences saved")
            swLog.Flush()
            swLog.Close()

        Catch e As Informatix.MGDS.ApiException
            swLog.WriteLine(e.ApiFunction & " - " & e.Message)
            swLog.Flush()
            swLog.Close()
        Finally
            conv.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the 256-entry colour table and the background and selection colours, then appends
    ''' [Colours] with three components per colour.
    ''' </summary>
    Public Sub SaveColours()
        Dim swLog As StreamWriter
        Dim sw As StreamWriter
        Dim conv As New Informatix.MGDS.Conversation
        Dim back As Integer
        Dim selec As Integer
        Dim p As Integer

        swLog = File.AppendText(logFile)

        Try
            conv.Start()

            back = GetPrefBackgroundCol()
            selec = GetPrefSelectCol()
            ' Palette indices run from 1 to 256, so Red, Green and Blue need an upper bound of at
            ' least 256, and index 0 is not used. All entries are read before the file is opened,
            ' so a failing read leaves no [Colours] section.
            For p = 1 To 256
                GetPrefColour(p, Red(p), Green(p), Blue(p))
            Next p

            sw = File.AppendText(PrefsFile)
            sw.WriteLine()
            sw.WriteLine("[Colours]")
            For p = 1 To 256
                ' Colour 5 with components 10, 20 and 30 gives the line "Colour 5,10,20,30".
                sw.WriteLine("Colour " & p & "," & Red(p) & "," & Green(p) & "," & Blue(p))
            Next p
            ' Here the background and selection values are integers returned by the API, whereas
            ' SaveColours8 writes the strings read by GetPref.
            sw.WriteLine("Background Colour," & back)
            sw.WriteLine("Selection Colour," & selec)
            sw.Flush()
            sw.Close()

            Echo("Colour Preferences saved")
            swLog.WriteLine("Colour Preferences saved")
            swLog.Flush()
            swLog.Close()

        Catch e As Informatix.MGDS.ApiException
            swLog.WriteLine(e.ApiFunction & " - " & e.Message)
            swLog.Flush()
            swLog.Close()

        Finally

            conv.Stop()
        End Try
    End Sub

    ' v8.1
    Public Sub SaveColours8()
        ' Later-version form of the colour export, in which each colour gains an alpha field and
        ' the background and selection colours are read as strings by key. Both variants write a
        ' section called [Colours], so a file holds one or the other.
        Dim swLog As StreamWriter
        Dim sw As StreamWriter
        Dim conv As Informatix.MGDS.Conversation
        Dim p As Integer
        Dim bc, sc As String

        swLog = File.AppendText(logFile)
        conv = New Informatix.MGDS.Conversation

        Try
            conv.Start()

            sw = File.AppendText(PrefsFile)
            sw.WriteLine()
            sw.WriteLine("[Colours]")
            ' Each colour is read and written in the same pass, so an ApiException at, say, colour
            ' 10 leaves the heading and the lines for colours 1 to 9 in the file. Alpha must also
            ' reach index 256.
            For p = 1 To 256
                GetPrefColourEx(p, Red(p), Green(p), Blue(p), Alpha(p))
                sw.WriteLine("Colour " & p & "," & Red(p) & "," & Green(p) & "," & Blue(p) & "," & Alpha(p))
            Next p
            GetPref("backgroundcolour", bc)
            GetPref("selectioncolour", sc)
            sw.WriteLine("Background Colour," & bc)
            sw.WriteLine("Selection Colour," & sc)

            sw.Flush()
            sw.Close()

            Echo("Colour Preferences saved")
            swLog.WriteLine("Colour Preferences saved")
            swLog.Flush()
            swLog.Close()

        Catch e As Informatix.MGDS.ApiException
            swLog.WriteLine(e.ApiFunction & " - " & e.Message)
            swLog.Flush()
            swLog.Close()
            ' sw is still Nothing if conv.Start threw before the file was opened. Otherwise Close
            ' flushes whatever part of the section was already written.
            If sw IsNot Nothing Then sw.Close()

        Finally

            conv.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the charstyle and linestyle values for each dimension type, plus the leader, scale,
    ''' undershoot, overshoot and thousands settings, and appends [Dimensions].
    ''' </summary>
    Public Sub SaveDimensions()
        Dim swLog As StreamWriter
        Dim sw As StreamWriter
        Dim conv As New Informatix.MGDS.Conversation

        swLog = File.AppendText(logFile)

        Try
            conv.Start()

            Informatix.MGDS.Cad.GetPrefDimAngleCstyle(PrefDimAngleCstyle)
            Informatix.MGDS.Cad.GetPrefDimAngleLstyle(PrefDimAngleLstyle)
            Informatix.MGDS.Cad.GetPrefDimChainCstyle(PrefDimChainCstyle)
            Informatix.MGDS.Cad.GetPrefDimChainLstyle(PrefDimChainLstyle)
            Informatix.MGDS.Cad.GetPrefDimDatumCstyle(PrefDimDatumCstyle)
            Informatix.MGDS.Cad.GetPrefDimDatumLstyle(PrefDimDatumLstyle)
            Informatix.MGDS.Cad.GetPrefDimDistCstyle(PrefDimDistCstyle)
            Informatix.MGDS.Cad.GetPrefDimDistLstyle(PrefDimDistLstyle)
            Informatix.MGDS.Cad.GetPrefDimRadiusCstyle(PrefDimRadiusCstyle)
            Informatix.MGDS.Cad.GetPrefDimRadiusLstyle(PrefDimRadiusLstyle)
            Informatix.MGDS.Cad.GetPrefDimRunCstyle(PrefDimRunCstyle)
            Informatix.MGDS.Cad.GetPrefDimRunLstyle(PrefDimRunLstyle)
            PrefDimFixedLeaders = Informatix.MGDS.Cad.GetPrefDimFixedLeaders
            PrefDimObjScale = Informatix.MGDS.Cad.GetPrefDimObjScale
            Informatix.MGDS.Cad.GetPrefDimUndershoot(PrefDimUndershoot)
            Informatix.MGDS.Cad.GetPrefDimOvershoot(PrefDimOvershoot)
            PrefDimThousands = Informatix.MGDS.Cad.GetPrefDimThousands

            ' v8.1
            If CInt(sActiveVersion) > 8 Then
                ' Arc-length styles are read only on later versions, and their two lines go at the
                ' end of the section, after the thousands separator line.
                Informatix.MGDS.Cad.GetPrefDimArcLenCstyle(PrefDimArcLenCstyle)
                Informatix.MGDS.Cad.GetPrefDimArcLenLstyle(PrefDimArcLenLstyle)
            End If

            sw = File.AppendText(PrefsFile)
            sw.WriteLine()
            sw.WriteLine("[Dimensions]")
            sw.WriteLine("Dim Angle Charstyle," & PrefDimAngleCstyle)
            sw.WriteLine("Dim Angle Linestyle," & PrefDimAngleLstyle)
            sw.WriteLine("Dim Chain Charstyle," & PrefDimChainCstyle)
            sw.WriteLine("Dim Chain Linestyle," & PrefDimChainLstyle)
            sw.WriteLine("Dim Datum Charstyle," & PrefDimDatumCstyle)
            sw.WriteLine("Dim Datum Linestyle," & PrefDimDatumLstyle)
            sw.WriteLine("Dim Dist Charstyle," & PrefDimDistCstyle)
            sw.WriteLine("Dim Dist Linestyle," & PrefDimDistLstyle)
            sw.WriteLine("Dim Radius Charstyle," & PrefDimRadiusCstyle)
            sw.WriteLine("Dim Radius Linestyle," & PrefDimRadiusLstyle)
            sw.WriteLine("Dim Run Charstyle," & PrefDimRunCstyle)
            sw.WriteLine("Dim Run Linestyle," & PrefDimRunLstyle)
            sw.WriteLine("Fixed Length Leader Lines," & PrefDimFixedLeaders)
            sw.WriteLine("Use Object Scale," & PrefDimObjScale)
            sw.WriteLine("Undershoot," & PrefDimUndershoot)
            sw.WriteLine("Overshoot," & PrefDimOvershoot)
            sw.WriteLine("Use International Thousands Separator," & PrefDimThousands)
            If CInt(sActiveVersion) > 8 Then
                sw.WriteLine("Dim Arc Length Charstyle," & PrefDimArcLenCstyle)
                sw.WriteLine("Dim Arc Length Linestyle," & PrefDimArcLenLstyle)
            End If

            sw.Flush()
            sw.Close()

            Echo("Dimension Preferences saved")
            swLog.WriteLine("Dimension Preferences saved")
            swLog.Flush()
            swLog.Close()

        Catch e As Informatix.MGDS.ApiException
            swLog.WriteLine(e.ApiFunction & " - " & e.Message)
            swLog.Flush()
            swLog.Close()
        Finally
            conv.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Lists the templates with a first/next pair of calls into 1-based arrays and reads the
    ''' project default. It then appends [Multi User] with the template count followed by one line
    ''' per template.
    ''' </summary>
    Public Sub SaveMultiUser()
        Dim swLog As StreamWriter
        Dim sw As StreamWriter
        Dim conv As New Informatix.MGDS.Conversation
        Dim iTotalTemplates As Integer
        Dim t As Integer
        Dim success As Boolean

        swLog = File.AppendText(logFile)

        Try
            conv.Start()

            ' Slot 1 is made ready before the first call, and each loop pass adds one slot before
            ' asking for the next template, so the arrays always have room for the call about to
            ' fill them.
            iTotalTemplates = 1
            ReDim Preserve PrefTemplateName(iTotalTemplates)
            ReDim Preserve PrefTemplateFile(iTotalTemplates)
            success = GetPrefFirstTemplate(PrefTemplateName(1), PrefTemplateFile(1))
            ' The loop ends when a call reports no template, and the slot grown for that call is
            ' left unfilled.
            Do While success = True
                iTotalTemplates = iTotalTemplates + 1
                ReDim Preserve PrefTemplateName(iTotalTemplates)
                ReDim Preserve PrefTemplateFile(iTotalTemplates)
                success = Informatix.MGDS.Cad.GetPrefNextTemplate( _
                                PrefTemplateName(iTotalTemplates), _
                                PrefTemplateFile(iTotalTemplates))

            Loop
            ' Drops the unfilled slot from the count. With two templates, the first call fills
            ' slot 1, the loop grows to 2 and fills it, then grows to 3 and gets False, so the
            ' count ends at 2. With none, the first call fails, the loop is skipped and the count
            ' is 0.
            iTotalTemplates = iTotalTemplates - 1

            Informatix.MGDS.Cad.GetPrefProjectDefault(PrefProjectDefault)

            sw = File.AppendText(PrefsFile)
            sw.WriteLine()
            sw.WriteLine("[Multi User]")
            sw.WriteLine("Number of Templates," & iTotalTemplates)
            For t = 1 To iTotalTemplates
                ' Str puts a leading space before a positive number, so the line reads "Template",
                ' two spaces and the number, then the name and file separated by commas.
                sw.WriteLine("Template " & Str(t) & "," & PrefTemplateName(t) & "," & PrefTemplateFile(t))
            Next t
            sw.WriteLine("Project Default," & PrefProjectDefault)

            sw.Flush()
            sw.Close()

            Echo("MultiUser Preferences saved")
            swLog.WriteLine("MultiUser Preferences saved")
            swLog.Flush()
            swLog.Close()

        Catch e As Informatix.MGDS.ApiException
            swLog.WriteLine(e.ApiFunction & " - " & e.Message)
            swLog.Flush()
            swLog.Close()
        Finally
            conv.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the nudge move, mode, swing, percent and zoom settings and appends [Nudge Values],
    ''' writing both values of each pair on one line.
    ''' </summary>
    Public Sub SaveNudgeValues()
        Dim swLog As StreamWriter
        Dim sw As StreamWriter
        Dim conv As New Informatix.MGDS.Conversation
        Dim fail As Boolean

        swLog = File.AppendText(logFile)

        Try
            conv.Start()

            ' A NoCurDialogue error from this call is met by calling CreateMANFile and retrying
            ' once. Any other API error from this call goes on to the outer Catch, which logs it,
            ' and no [Nudge Values] section is written.
            Try
                GetPrefNudgeMoveBy(PrefNudgeBy1, PrefNudgeBy2)
            Catch e As Informatix.MGDS.ApiException
                If e.ErrorOccurred(0, Informatix.MGDS.AppError.NoCurDialogue) Then
                    CreateMANFile()
                    ' fail records that CreateMANFile was called. CloseFile then runs only in that
                    ' case: after every nudge value has been read, or in the outer Catch when a
                    ' read fails.
                    fail = True
                    GetPrefNudgeMoveBy(PrefNudgeBy1, PrefNudgeBy2)
                Else
                    Throw
                End If
            End Try
            PrefNudgeMode = GetPrefNudgeMoveMode
            GetPrefNudgeSwing(PrefNudgeSwing1, PrefNudgeSwing2)
            GetPrefNudgeMovePercent(PrefNudgePercent1, PrefNudgePercent2)
            GetPrefNudgeZoom(PrefNudgeZoom1, PrefNudgeZoom2)
            If fail Then
                ' fail is cleared before CloseFile so that, if CloseFile itself raises an
                ' ApiException, the outer Catch does not call it a second time.
                fail = False
                CloseFile(Informatix.MGDS.Save.SaveAndProtect)
            End If

            ' The file is opened only after the reads and the possible CloseFile, so any failure
            ' before this point leaves no section.
            sw = File.AppendText(PrefsFile)
            sw.WriteLine()
            sw.WriteLine("[Nudge Values]")
            sw.WriteLine("Move By," & PrefNudgeBy1 & "," & PrefNudgeBy2)
            sw.WriteLine("Mode," & PrefNudgeMode)
            sw.WriteLine("Swing," & PrefNudgeSwing1 & "," & PrefNudgeSwing2)
            sw.WriteLine("Percent," & PrefNudgePercent1 & "," & PrefNudgePercent2)
            sw.WriteLine("Zoom," & PrefNudgeZoom1 & "," & PrefNudgeZoom2)

            sw.Flush()
            sw.Close()

            Echo("Nudge Preferences saved")
            swLog.WriteLine("Nudge Preferences saved")
            swLog.Flush()
            swLog.Close()

        Catch e As Informatix.MGDS.ApiException
            swLog.WriteLine(e.ApiFunction & " - " & e.Message)
            swLog.Flush()
            swLog.Close()
            If fail Then CloseFile(Informatix.MGDS.Save.SaveAndProtect)
        Finally
            conv.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the renderer preferences and appends [Renderer], where the image size call fills four
    ''' values that share one line.
    ''' </summary>
    Public Sub SaveRenderer()
        Dim swLog As StreamWriter
        Dim sw As StreamWriter
        Dim conv As New Informatix.MGDS.Conversation

        swLog = File.AppendText(logFile)

        Try
            conv.Start()

            PrefDefLight = GetPrefDefLight
            Informatix.MGDS.Cad.GetPrefImagesDir(PrefImagesDir)
            PrefRenderConversion = GetPrefRenderConversion
            Informatix.MGDS.Cad.GetPrefRenderImageSize(PrefRenderImageSize, PrefRenderImageAspect, PrefRenderImageWidth, PrefRenderImageHeight)
            PrefRenderQuality = GetRenderQuality
            PrefRenderOrient = GetRenderOrientation

            sw = File.AppendText(PrefsFile)
            sw.WriteLine()
            sw.WriteLine("[Renderer]")
            sw.WriteLine("Default Light," & PrefDefLight)
            sw.WriteLine("Images Directory," & PrefImagesDir)
            sw.WriteLine("Render Conversion," & PrefRenderConversion)
            ' Four fields follow the key: size, aspect, width and height, in the order the call
            ' fills them.
            sw.WriteLine("Image Size," & PrefRenderImageSize & "," & PrefRenderImageAspect & "," & PrefRenderImageWidth & "," & PrefRenderImageHeight)
            sw.WriteLine("Render Quality," & PrefRenderQuality)
            sw.WriteLine("Render Orientation," & PrefRenderOrient)

            sw.Flush()
            sw.Close()

            Echo("Renderer Preferences saved")
            swLog.WriteLine("Renderer Preferences saved")
            swLog.Flush()
            swLog.Close()

        Catch e As Informatix.MGDS.ApiException
            swLog.WriteLine(e.ApiFunction & " - " & e.Message)
            swLog.Flush()
            swLog.Close()
        Finally
            conv.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the view control orientation, then one line per button numbered 1 to 34, with four
    ''' 0/1 flags taken from that button's visibility bits.
    ''' </summary>
    Public Sub SaveViewControls()
        Dim swLog As StreamWriter
        Dim sw As StreamWriter
        Dim conv As New Informatix.MGDS.Conversation
        Dim bCount As Informatix.MGDS.PrefViewControl
        Dim bButton As Informatix.MGDS.ButtonVis

        swLog = File.AppendText(logFile)

        Try
            conv.Start()

            PrefViewCOrient = GetPrefViewCOrient
            sw = File.AppendText(PrefsFile)
            sw.WriteLine()
            sw.WriteLine("[View Controls]")
            sw.WriteLine("Orientation," & PrefViewCOrient)
            ' bCount is typed as PrefViewControl so the loop number can be passed straight to
            ' GetPrefViewControl, and the file key uses the same number.
            For bCount = 1 To 34
                ' Clearing resets every flag to 0 on each pass, so a bit set for one button is not
                ' carried into the next. Only indices 1 to 4 are used, so ViewButton needs an
                ' upper bound of at least 4.
                Array.Clear(ViewButton, 0, ViewButton.Length)
                bButton = GetPrefViewControl(bCount)
                ' And keeps only the tested bit, and a nonzero result counts as True. Each bit is
                ' tested on its own, so several flags can be 1 together.
                If bButton And Informatix.MGDS.ButtonVis.Blanked Then
                    ViewButton(1) = 1
                End If
                If bButton And Informatix.MGDS.ButtonVis.IsometricConstruction Then
                    ViewButton(2) = 1
                End If
                If bButton And Informatix.MGDS.ButtonVis.BlankInconstruction Then
                    ViewButton(3) = 1
                End If
                If bButton And Informatix.MGDS.ButtonVis.ShadeInConstruction Then
                    ViewButton(4) = 1
                End If
                ' A button with the Blanked and ShadeInConstruction bits set, for example button
                ' 7, gives "Button7,1,0,0,1".
                sw.WriteLine("Button" & bCount & "," & ViewButton(1) & "," & ViewButton(2) & "," & ViewButton(3) & "," & ViewButton(4))
            Next

            sw.Flush()
            sw.Close()

            Echo("View Control Preferences saved")
            swLog.WriteLine("View Control Preferences saved")
            swLog.Flush()
            swLog.Close()

        Catch e As Informatix.MGDS.ApiException
            swLog.WriteLine(e.ApiFunction & " - " & e.Message)
            swLog.Flush()
            swLog.Close()
            ' sw is Nothing only if the failure came before the file was opened. Otherwise the
            ' partly written section is flushed and kept.
            If sw IsNot Nothing Then sw.Close()
        Finally
            conv.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Turns the window visibility bits into seven 0/1 lines under [Window Status].
    ''' </summary>
    Public Sub SaveWindowStatus()
        Dim swLog As StreamWriter
        Dim sw As StreamWriter
        Dim conv As New Informatix.MGDS.Conversation
        Dim visOpt As Informatix.MGDS.OptWindow

        swLog = File.AppendText(logFile)
        ' Both files are opened before the Try, so the Catch closes sw without a Nothing check.
        ' The only API call comes before the heading, so a failure there leaves nothing of this
        ' section in the file.
        sw = File.AppendText(PrefsFile)
        Try
            conv.Start()

            visOpt = GetOptWindowStatus
            sw.WriteLine()
            sw.WriteLine("[Window Status]")
            ' Each bit is tested separately, and WindowStatus is set to 0 or 1 before each write,
            ' so one bit's result never carries into the next line. With only Query and Toolbars
            ' set, the lines read Query,1, Dialog,0, Toolbars,1 and 0 for the rest.
            If visOpt And Informatix.MGDS.OptWindow.Query Then
                WindowStatus = 1
            Else
                WindowStatus = 0
            End If
            sw.WriteLine("Query," & WindowStatus)
            If visOpt And Informatix.MGDS.OptWindow.Dialogue Then
                WindowStatus = 1
            Else
                WindowStatus = 0
            End If
            sw.WriteLine("Dialog," & WindowStatus)
            If visOpt And Informatix.MGDS.OptWindow.Toolbars Then
                WindowStatus = 1
            Else
                WindowStatus = 0
            End If
            sw.WriteLine("Toolbars," & WindowStatus)
            If visOpt And Informatix.MGDS.OptWindow.ViewParameters Then
                WindowStatus = 1
            Else
                WindowStatus = 0
            End If
            sw.WriteLine("View Parameters," & WindowStatus)
            If visOpt And Informatix.MGDS.OptWindow.StandardsNavigator Then
                WindowStatus = 1
            Else
                WindowStatus = 0
            End If
            sw.WriteLine("Navigator," & WindowStatus)
            If visOpt And Informatix.MGDS.OptWindow.StandardsOrganiser Then
                WindowStatus = 1
            Else
                WindowStatus = 0
            End If
            sw.WriteLine("Organiser," & WindowStatus)
            If visOpt And Informatix.MGDS.OptWindow.MiniWindowEditor Then
                WindowStatus = 1
            Else
                WindowStatus = 0
            End If
            sw.WriteLine("Mini Window Editor," & WindowStatus)

            sw.Flush()
            sw.Close()

            Echo("Window Status Preferences saved")
            swLog.WriteLine("Window Status Preferences saved")
            swLog.Flush()
            swLog.Close()

        Catch e As Informatix.MGDS.ApiException
            swLog.WriteLine(e.ApiFunction & " - " & e.Message)
            swLog.Flush()
            swLog.Close()
            sw.Close()
        Finally
            conv.Stop()
        End Try

    End Sub

End Module
