' Imports a saved preference file into the running CAD session, one section at a time. ImportPrefs
' reads the file's first line to get a product name and a version number, asks the user to confirm
' when the product differs from sActiveProduct, then calls one reader per section in a fixed
' order. Each reader reopens PrefsFile on file number 1 and scans from the top for its bracketed
' header. It reads alternating label and value fields with Input and pushes the values to Cad
' inside a Conversation that its Finally block stops. The readers rely on the module-level
' verNumber set by ImportPrefs to decide which optional trailing fields a section holds.
Imports Informatix.MGDS
Imports System.IO

Module mImportPrefs
    ''' <summary>
    ''' Entry point for the import: checks the header, then runs the section readers and logs each
    ''' step to logFile. The log is opened with AppendText and closed again after every message, so
    ''' each entry reaches the file before the next step runs.
    ''' </summary>
    Sub ImportPrefs()
        Dim sPreProductVersion As String

        Dim oToWriter As StreamWriter = File.AppendText(logFile)
        oToWriter.WriteLine("Importing Preferences")
        oToWriter.Flush()
        oToWriter.Close()

        Try
            ' File number 1 is the only channel used by this module, so it must be free here and
            ' is freed again before the readers run.
            FileOpen(1, PrefsFile, OpenMode.Input)


            ' The first line is the product and version header; it is read as a whole line, not as
            ' comma-separated fields.
            sPreProductVersion = LineInput(1)

            ' The version starts two characters before the first dot. For a header "[Product 8.1]"
            ' the dot is at 11, Mid$ from 9 gives " 8.1]" and Val skips the leading space and
            ' stops at "]", giving 8.1. A two-digit major version would lose its first digit,
            ' since only two characters before the dot are kept.
            Dim nFrom As Integer = InStr(sPreProductVersion, ".")
            ' With no dot nFrom is 0, so the start position is -2 and Mid$ throws; the Catch below
            ' shows the message and the import stops before any section is read.
            Dim sNewVer As String = Mid$(sPreProductVersion, nFrom - 2)
            verNumber = Val(sNewVer)
            ' The product name is compared from the second character, so the header's first
            ' character is skipped. The text shown to the user drops both the first and the last
            ' character of the header. For "[Product 8.1]" against a session named "Product", Mid$
            ' gives "Product" and no question is asked.
            If Mid$(sPreProductVersion, 2, Len(sActiveProduct)) <> sActiveProduct Then
                If MsgBox("Importing preferences" & vbCrLf & _
                          "Version mismatch." & vbCrLf & _
                          "Saved file is for " & Mid$(sPreProductVersion, 2, Len(sPreProductVersion) - 2) & vbCrLf & _
                          "Current session is " & sActiveProduct & vbCrLf & _
                          "Do you wish to import the settings into " & sActiveProduct & " ?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                    FileClose(1)
                    oToWriter = File.AppendText(logFile)
                    oToWriter.WriteLine("Version mismatch. Import stopped")
                    oToWriter.Flush()
                    oToWriter.Close()
                    Exit Sub
                Else

                    ' Answering Yes records the mismatch in ignoreDiff and carries on; nothing in
                    ' this module reads that flag afterwards.
                    ignoreDiff = True
                End If
            End If

            ' Must be closed before the readers run, because each of them calls FileOpen on number
            ' 1 and would fail if it were still open.
            FileClose(1)


            ' Each reader catches and logs its own exceptions, so one bad section does not stop
            ' the later ones. The order of these calls is the order in which settings are applied;
            ' the order of sections in the file does not matter, since every reader scans from the
            ' top.
            ReadGeneral()
            oToWriter = File.AppendText(logFile)
            oToWriter.WriteLine("Imported General")
            oToWriter.Flush()
            oToWriter.Close()


            ReadWindowStatus()
            oToWriter = File.AppendText(logFile)
            oToWriter.WriteLine("Imported WindowStatus")
            oToWriter.Flush()
            oToWriter.Close()

            ReadFileLocations()
            oToWriter = File.AppendText(logFile)
            oToWriter.WriteLine("Imported FileLocations")
            oToWriter.Flush()
            oToWriter.Close()


            ReadNameAssist()
            oToWriter = File.AppendText(logFile)
            oToWriter.WriteLine("Imported NameAssist")
            oToWriter.Flush()
            oToWriter.Close()


            ReadRaster()
            oToWriter = File.AppendText(logFile)
            oToWriter.WriteLine("Imported Raster")
            oToWriter.Flush()
            oToWriter.Close()


            ReadFileConversion()
            oToWriter = File.AppendText(logFile)
            oToWriter.WriteLine("Imported FileConversion")
            oToWriter.Flush()
            oToWriter.Close()


            ReadViewControls()
            oToWriter = File.AppendText(logFile)
            oToWriter.WriteLine("Imported ViewControls")
            oToWriter.Flush()
            oToWriter.Close()


            ReadNudgeValues()
            oToWriter = File.AppendText(logFile)
            oToWriter.WriteLine("Imported NudgeValues")
            oToWriter.Flush()
            oToWriter.Close()


            ' verNumber is a Double from Val, so 7.2 or less selects the three-component colour
            ' reader and anything above, such as 7.3 or 8, selects the four-component one.
            If verNumber > 7.2 Then
                ReadColours8()
                oToWriter = File.AppendText(logFile)
                oToWriter.WriteLine("Imported Version 8 Colours")
                oToWriter.Flush()
                oToWriter.Close()
            Else
                ReadColours()
                oToWriter = File.AppendText(logFile)
                oToWriter.WriteLine("Imported Colours")
                oToWriter.Flush()
                oToWriter.Close()
            End If


            ReadDimensions()
            oToWriter = File.AppendText(logFile)
            oToWriter.WriteLine("Imported Dimensions")
            oToWriter.Flush()
            oToWriter.Close()


            ' InStr returning 1 means sActiveProduct starts with the given name, so "MicroGDS Pro"
            ' matches names that begin with it but not names that only contain it further along.
            If InStr(1, sActiveProduct, "MicroGDS Pro") = 1 Or InStr(1, sActiveProduct, "MicroGDS Plus") = 1 Then
                ReadMultiUser()
                oToWriter = File.AppendText(logFile)
                oToWriter.WriteLine("Imported MultiUser")
                oToWriter.Flush()
                oToWriter.Close()
            End If


            ' Renderer settings are imported only for names beginning with Pro or Compact3D.
            If InStr(1, sActiveProduct, "MicroGDS Pro") = 1 Or InStr(1, sActiveProduct, "MicroGDS Compact3D") = 1 Then
                ReadRenderer()
                oToWriter = File.AppendText(logFile)
                oToWriter.WriteLine("Imported Renderer")
                oToWriter.Flush()
                oToWriter.Close()
            End If


            oToWriter = File.AppendText(logFile)
            oToWriter.WriteLine("Preferences imported")
            oToWriter.Flush()
            oToWriter.Close()

        Catch ex As Exception
            ' Mostly reached from the header phase or from a log write, because each reader
            ' handles its own errors. The message is shown to the user and logged, and file number
            ' 1 is closed.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            oToWriter = File.AppendText(logFile)
            oToWriter.WriteLine(ex.Message)
            oToWriter.Flush()
            oToWriter.Close()
            FileClose(1)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the [General] section and applies it. Every value is preceded by a label field, which
    ''' is read into sDum and discarded. The guide list, guide style and snap cycle are present only
    ''' when verNumber is above 8.
    ''' </summary>
    Sub ReadGeneral()
        Dim sDum As String
        Dim iWidth As Integer
        Dim iColourIndex As Integer
        Dim r As Integer
        Dim g As Integer
        Dim b As Integer
        Dim iAlpha As Integer

        ' The writer is closed on the success path or in the Catch, whichever runs.
        Dim oToWriter As StreamWriter = File.AppendText(logFile)
        Dim convPref As New Conversation

        Try


            FileOpen(1, PrefsFile, OpenMode.Input)

            ' If the header is never found the loop runs to EOF, and the Cad calls below still run
            ' with whatever the Pref variables already hold.
            Do Until EOF(1)
                Dim sCodeString As String
                sCodeString = LineInput(1)

                If sCodeString = "[General]" Then
                    Input(1, sDum)
                    Input(1, PrefBackup)
                    Input(1, sDum)
                    Input(1, PrefCheckOnOpen)
                    Input(1, sDum)
                    Input(1, PrefDynamicPointerPos)
                    Input(1, sDum)
                    Input(1, PrefFloatingPromptBar)
                    Input(1, sDum)
                    Input(1, PrefGreeking)
                    Input(1, sDum)
                    Input(1, PrefMeasureDialogues)
                    Input(1, sDum)
                    Input(1, PrefOpenAsIcon)
                    Input(1, sDum)
                    Input(1, PrefShowTextFormulas)
                    Input(1, sDum)
                    Input(1, PrefShowZeroInches)
                    Input(1, sDum)
                    Input(1, PrefStarAttrib)
                    Input(1, sDum)
                    Input(1, PrefRightButton)
                    Input(1, sDum)
                    Input(1, PrefShowSnapErrors)
                    Input(1, sDum)
                    Input(1, PrefSnapHiddenLine)
                    Input(1, sDum)
                    Input(1, PrefSnapsAsWords)
                    Input(1, sDum)
                    Input(1, PrefSetAngleUnits)
                    Input(1, sDum)
                    Input(1, PrefSetAngleDec)

                    If verNumber > 8 Then
                        Input(1, sDum)
                        ' The label read at the end of each pass decides whether another guide
                        ' follows. Once a label no longer contains "Guides" it is the label of the
                        ' guide pattern, which is why gPattern is read next with no extra sDum
                        ' read.
                        While InStr(sDum, "Guides") <> 0
                            Input(1, sCodeString)
                            ' Declared without an initializer inside the loop block, so VB keeps
                            ' its value from one pass to the next. It therefore counts 0, 1, 2 and
                            ' so on as guides are read.
                            Dim index As Integer
                            Dim slash(1) As Integer
                            ' Each guide is "x/y/z". For "1.5/2/0" the slashes are at 4 and 6, so
                            ' x is Mid$(1,3)="1.5", y is Mid$(5,1)="2" and z is Mid$(7)="0". A
                            ' value without two slashes makes Mid$ or CDbl throw, and the Catch
                            ' then logs it and skips the rest of the section.
                            slash(0) = InStr(sCodeString, "/")
                            slash(1) = InStr(slash(0) + 1, sCodeString, "/")
                            PrefGuides(index).x = CDbl(Mid$(sCodeString, 1, slash(0) - 1))
                            PrefGuides(index).y = CDbl(Mid$(sCodeString, slash(0) + 1, slash(1) - (slash(0) + 1)))
                            PrefGuides(index).z = CDbl(Mid$(sCodeString, slash(1) + 1))
                            index += 1
                            numPrefGuides = index
                            ' Preserve keeps the guides already read. The array is grown to index
                            ' numPrefGuides, one slot past the last guide written, so the next
                            ' pass has room.
                            ReDim Preserve PrefGuides(numPrefGuides)
                            slash(0) = 0
                            slash(1) = 0
                            Input(1, sDum)
                        End While
                        Input(1, gPattern)
                        Input(1, sDum)
                        Input(1, iWidth)
                        Input(1, sDum)
                        Input(1, iColourIndex)
                        Input(1, sDum)
                        Input(1, r)
                        Input(1, sDum)
                        Input(1, g)
                        Input(1, sDum)
                        Input(1, b)
                        Input(1, sDum)
                        Input(1, iAlpha)
                        Input(1, sDum)
                        Input(1, PrefSnapCycle)
                    End If
                    Exit Do
                End If
            Loop

            ' The Conversation is started only once the file has been read. The Finally stops it
            ' only if Started is True, so a failure while reading never tries to stop a
            ' conversation that did not begin.
            convPref.Start()
            Cad.PrefBackup(PrefBackup)
            Cad.PrefCheckOnOpen(PrefCheckOnOpen)
            Cad.PrefDynamicPointerPos(PrefDynamicPointerPos)
            Cad.PrefFloatingPromptBar(PrefFloatingPromptBar)
            Cad.PrefGreeking(PrefGreeking)
            Cad.PrefMeasureDialogues(PrefMeasureDialogues)
            Cad.PrefOpenAs(PrefOpenAsIcon)
            Cad.PrefShowTextFormulas(PrefShowTextFormulas)
            Cad.PrefShowZeroInches(PrefShowZeroInches)
            Cad.PrefStarAttrib(PrefStarAttrib)
            Cad.PrefRightBtn(PrefRightButton)
            Cad.PrefShowSnapErrors(PrefShowSnapErrors)
            Cad.PrefSnapHiddenLine(PrefSnapHiddenLine)
            Cad.PrefSnapsAsWords(PrefSnapsAsWords)
            ' Angle units and decimal places are set together in one call.
            Cad.SetAngle(PrefSetAngleUnits, PrefSetAngleDec)
            If verNumber > 8 Then
                ' Guides are sent only when at least one was counted. The array passed has one
                ' unused slot past the last guide.
                If numPrefGuides > 0 Then
                    Cad.PrefGuides(numPrefGuides, PrefGuides)
                End If
                ' The style values come from locals filled only when verNumber is above 8, which
                ' is also the only case in which they are sent.
                Cad.PrefGuideStyle(gPattern, iWidth, iColourIndex, r, g, b, iAlpha)
                Cad.PrefSnapCycle(PrefSnapCycle)
            End If
            Cad.Echo("General Preferences loaded")
            oToWriter.WriteLine("General Preferences loaded")
            oToWriter.Flush()
            oToWriter.Close()

        Catch ex As Exception
            oToWriter.WriteLine(ex.Message)
            oToWriter.Flush()
            oToWriter.Close()
        Finally
            If convPref.Started = True Then
                convPref.Stop()
            End If
            FileClose(1)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the [File Locations] section. Nine path pairs are always present and four more follow
    ''' when verNumber is above 8; the values are applied to Cad in the same order.
    ''' </summary>
    Sub ReadFileLocations()
        Dim sDum As String
        Dim sCodeString As String

        Dim oToWriter As StreamWriter = File.AppendText(logFile)
        Dim convPref As New Conversation

        Try
            FileOpen(1, PrefsFile, OpenMode.Input)

            Do Until EOF(1)
                sCodeString = LineInput(1)
                If sCodeString = "[File Locations]" Then
                    Input(1, sDum)
                    Input(1, PrefCVFFiles)
                    Input(1, sDum)
                    Input(1, PrefTextDir)
                    Input(1, sDum)
                    Input(1, PrefMenuCfg)
                    Input(1, sDum)
                    Input(1, PrefTemplates)
                    Input(1, sDum)
                    Input(1, PrefBlankManFile)
                    Input(1, sDum)
                    Input(1, PrefDXFLineTypeFile)
                    Input(1, sDum)
                    Input(1, PrefDXFTextStyleFile)
                    Input(1, sDum)
                    Input(1, PrefStyleMapName)
                    Input(1, sDum)
                    Input(1, PrefEntityMapName)
                    If verNumber > 8 Then
                        Input(1, sDum)
                        Input(1, PrefAnglesFile)
                        Input(1, sDum)
                        Input(1, PrefPaperSizesFile)
                        Input(1, sDum)
                        Input(1, PrefScalesFile)
                        Input(1, sDum)
                        Input(1, PrefDTDLocation)
                    End If
                    Exit Do
                End If

            Loop

            convPref.Start()
            Cad.PrefCVFFiles(PrefCVFFiles)                                        '<- pref files from pref file ->
            Cad.PrefTextDir(PrefTextDir)
            Cad.PrefMenuCfg(PrefMenuCfg)
            Cad.PrefTemplates(PrefTemplates)
            Cad.PrefBlankManFile(PrefBlankManFile)
            Cad.PrefDXFLineTypeFile(PrefDXFLineTypeFile)
            Cad.PrefDXFTextStyleFile(PrefDXFTextStyleFile)
            Cad.GetStyleMapName(PrefStyleMapName)
            Cad.GetEntityMapName(PrefEntityMapName)
            If verNumber > 8 Then
                ' The four newer locations have no dedicated Cad setter here and are sent through
                ' Cad.Pref as KEY="value" text. A scales file of scales.txt becomes
                ' SCALESFILE="scales.txt", with the value wrapped in double quotes. The local
                ' string is passed as the second argument.
                Dim empty As String = ""
                Cad.Pref("ANGLESFILE=" & """" & PrefAnglesFile & """", empty)
                Cad.Pref("PAPERSIZES=" & """" & PrefPaperSizesFile & """", empty)
                Cad.Pref("SCALESFILE=" & """" & PrefScalesFile & """", empty)
                Cad.Pref("DTD=" & """" & PrefDTDLocation & """", empty)
            End If

            Cad.Echo("File Location Preferences loaded")
            oToWriter.WriteLine("File Location Preferences loaded")
            oToWriter.Flush()
            oToWriter.Close()


        Catch ex As Exception
            oToWriter.WriteLine(ex.Message)
            oToWriter.Flush()
            oToWriter.Close()
        Finally
            If convPref.Started = True Then
                convPref.Stop()
            End If
            FileClose(1)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the [Name Assistants] section: seven label and value pairs with no version-dependent
    ''' fields, applied to Cad in the order they were read.
    ''' </summary>
    Sub ReadNameAssist()
        Dim sDum As String
        Dim sCodeString As String

        Dim oToWriter As StreamWriter = File.AppendText(logFile)
        Dim convPref As New Conversation

        Try
            FileOpen(1, PrefsFile, OpenMode.Input)
            Do Until EOF(1)
                sCodeString = LineInput(1)
                If sCodeString = "[Name Assistants]" Then
                    Input(1, sDum)
                    Input(1, PrefDefLayName)
                    Input(1, sDum)
                    Input(1, PrefDefObjName)
                    Input(1, sDum)
                    Input(1, PrefLayAssistApplic)
                    Input(1, sDum)
                    Input(1, PrefLayAssistCfg)
                    Input(1, sDum)
                    Input(1, PrefObjAssistApplic)
                    Input(1, sDum)
                    Input(1, PrefObjAssistCfg)
                    Input(1, sDum)
                    Input(1, PrefLayNamesUnique)
                    Exit Do
                End If
            Loop

            ' Runs even when the section was not found, applying whatever the Pref variables held
            ' before.
            convPref.Start()
            Cad.PrefDefLayName(PrefDefLayName)
            Cad.PrefDefObjName(PrefDefObjName)
            Cad.PrefLayAssistApplic(PrefLayAssistApplic)                             '<- NameAssist from pref file ->

            Cad.PrefLayAssistCfg(PrefLayAssistCfg)
            Cad.PrefObjAssistApplic(PrefObjAssistApplic)
            Cad.PrefObjAssistCfg(PrefObjAssistCfg)
            Cad.PrefLayNamesUnique(PrefLayNamesUnique)

            Cad.Echo("Name Assistant Preferences loaded")
            oToWriter.WriteLine("Name Assistant Preferences loaded")
            oToWriter.Flush()
            oToWriter.Close()

        Catch ex As Exception
            oToWriter.WriteLine(ex.Message)
            oToWriter.Flush()
            oToWriter.Close()
        Finally
            If convPref.Started = True Then
                convPref.Stop()
            End If
            FileClose(1)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the [Raster] section: seven label and value pairs for editors, cache and options, with
    ''' no version-dependent fields.
    ''' </summary>
    Sub ReadRaster()
        Dim sDum As String
        Dim sCodeString As String

        Dim oToWriter As StreamWriter = File.AppendText(logFile)
        Dim convPref As New Conversation

        Try
            FileOpen(1, PrefsFile, OpenMode.Input)
            Do Until EOF(1)
                sCodeString = LineInput(1)
                If sCodeString = "[Raster]" Then
                    Input(1, sDum)
                    Input(1, PrefBmpDibEditor)
                    Input(1, sDum)
                    Input(1, PrefEpixEditor)
                    Input(1, sDum)
                    Input(1, PrefJpegEditor)
                    Input(1, sDum)
                    Input(1, PrefRasterCache)
                    Input(1, sDum)
                    Input(1, PrefRasterOpt1)
                    Input(1, sDum)
                    Input(1, PrefRasterOpt2)
                    Input(1, sDum)
                    Input(1, PrefTiffEditor)
                    Exit Do
                End If
            Loop

            ' As in the other readers, a missing section still reaches this point and re-applies
            ' the current variable values.
            convPref.Start()
            Cad.PrefBmpDibEditor(PrefBmpDibEditor)
            Cad.PrefEpixEditor(PrefEpixEditor)
            Cad.PrefJpegEditor(PrefJpegEditor)
            Cad.PrefRasterCache(PrefRasterCache)
            Cad.PrefRasterOpt1(PrefRasterOpt1)
            Cad.PrefRasterOpt2(PrefRasterOpt2)
            Cad.PrefTiffEditor(PrefTiffEditor)

            Cad.Echo("Raster Preferences loaded")
            oToWriter.WriteLine("Raster Preferences loaded")
            oToWriter.Flush()
            oToWriter.Close()


        Catch ex As Exception
            oToWriter.WriteLine(ex.Message)
            oToWriter.Flush()
            oToWriter.Close()
        Finally
            If convPref.Started = True Then
                convPref.Stop()
            End If
            FileClose(1)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the [File Conversion] section: eleven label and value pairs, plus three more when
    ''' verNumber is above 8.
    ''' </summary>
    Sub ReadFileConversion()
        Dim sDum As String
        Dim sCodeString As String

        Dim oToWriter As StreamWriter = File.AppendText(logFile)
        Dim convPref As New Conversation

        Try
            FileOpen(1, PrefsFile, OpenMode.Input)
            Do Until EOF(1)
                sCodeString = LineInput(1)
                If sCodeString = "[File Conversion]" Then
                    Input(1, sDum)
                    Input(1, PrefBifFormat)
                    Input(1, sDum)
                    Input(1, PrefBifRetainItems)
                    Input(1, sDum)
                    Input(1, PrefDwfCompress)
                    Input(1, sDum)
                    Input(1, PrefDxfBinary)
                    Input(1, sDum)
                    Input(1, PrefDxfExplode)
                    Input(1, sDum)
                    Input(1, PrefDxfPlaces)
                    Input(1, sDum)
                    Input(1, PrefDxfVersion)
                    Input(1, sDum)
                    Input(1, PrefPloHatchSpacing)
                    Input(1, sDum)
                    Input(1, PrefPloPens)
                    Input(1, sDum)
                    Input(1, PrefPloWidth)
                    Input(1, sDum)
                    Input(1, PrefPloHeight)
                    If verNumber > 8 Then
                        Input(1, sDum)
                        Input(1, PrefCreateAssemblies)
                        Input(1, sDum)
                        Input(1, PrefDimIntelText)
                        Input(1, sDum)
                        Input(1, PrefDXFHandles)
                    End If
                    Exit Do
                End If
            Loop

            convPref.Start()
            Cad.PrefBIFFormat(PrefBifFormat)
            Cad.PrefBIFRetainItems(PrefBifRetainItems)
            Cad.PrefDWFCompress(PrefDwfCompress)
            Cad.PrefDXFBinary(PrefDxfBinary)
            Cad.PrefDXFExplode(PrefDxfExplode)
            Cad.PrefDXFPlaces(PrefDxfPlaces)
            Cad.PrefDXFVersion(PrefDxfVersion)
            Cad.PrefPLOHatchSpacing(PrefPloHatchSpacing)
            Cad.PrefPLOPens(PrefPloPens)
            ' Plot width and height are read as separate fields but sent in one call.
            Cad.PrefPLOSize(PrefPloWidth, PrefPloHeight)
            If verNumber > 8 Then
                ' Unlike the file locations, these values are appended without quotes, so a
                ' PrefDXFHandles of 1 gives "DXFHandles=1". The uninitialised dud is passed as the
                ' second argument.
                Dim dud As String
                Cad.Pref("CreateAssemblies=" & PrefCreateAssemblies, dud)
                Cad.Pref("DimIntelligentText=" & PrefDimIntelText, dud)
                Cad.Pref("DXFHandles=" & PrefDXFHandles, dud)
            End If

            Cad.Echo("File Conversion Preferences loaded")
            oToWriter.WriteLine("File Conversion Preferences loaded")
            oToWriter.Flush()
            oToWriter.Close()

        Catch ex As Exception
            oToWriter.WriteLine(ex.Message)
            oToWriter.Flush()
            oToWriter.Close()
        Finally
            If convPref.Started = True Then
                convPref.Stop()
            End If
            FileClose(1)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the [Colours] section in the older three-component layout. It has 256 palette entries,
    ''' each a label followed by three integers, then the background and selection colours.
    ''' </summary>
    Sub ReadColours()
        Dim sDum As String
        Dim sCodeString As String

        Dim oToWriter As StreamWriter = File.AppendText(logFile)
        Dim convPref As New Conversation

        Try
            Dim c1 As Integer
            Dim c2 As Integer
            Dim c3 As Integer
            Dim col As Integer
            Dim p As Integer
            FileOpen(1, PrefsFile, OpenMode.Input)
            Do Until EOF(1)
                sCodeString = LineInput(1)
                If sCodeString = "[Colours]" Then
                    ' The Conversation starts and the colours are applied only when the header is
                    ' found. If the section is missing, nothing is sent to Cad, yet the "loaded"
                    ' messages below are still written.
                    convPref.Start()
                    For p = 1 To 256
                        Input(1, sDum)
                        ' The three components are read into c3, c2, c1 and passed to PrefColour
                        ' in that same order, with the palette index p from 1 to 256.
                        Input(1, c3)
                        Input(1, c2)
                        Input(1, c1)
                        Cad.PrefColour(p, c3, c2, c1)
                    Next p
                    ' After the palette come two label and value pairs: the background colour into
                    ' col and the selection colour into c1, which is reused here.
                    Input(1, sDum)
                    Input(1, col)
                    Input(1, sDum)
                    Input(1, c1)
                    Cad.PrefBackgroundCol(col)
                    Cad.PrefSelectCol(c1)
                    Exit Do
                End If
            Loop

            Cad.Echo("Colour Preferences loaded")
            oToWriter.WriteLine("Colour Preferences loaded")
            oToWriter.Flush()
            oToWriter.Close()


        Catch ex As Exception
            oToWriter.WriteLine(ex.Message)
            oToWriter.Flush()
            oToWriter.Close()
        Finally
            If convPref.Started = True Then
                convPref.Stop()
            End If
            FileClose(1)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the [Colours] section in the four-component layout used when verNumber is above 7.2.
    ''' The components are kept in the module arrays Red, Green, Blue and Alpha at indexes 1 to 256,
    ''' so those arrays must reach index 256.
    ''' </summary>
    Sub ReadColours8()
        Dim sDum As String
        Dim sCodeString As String

        Dim oToWriter As StreamWriter = File.AppendText(logFile)
        Dim convPref As New Conversation

        Try
            Dim p As Integer
            FileOpen(1, PrefsFile, OpenMode.Input)
            Do Until EOF(1)
                sCodeString = LineInput(1)
                If sCodeString = "[Colours]" Then
                    convPref.Start()
                    For p = 1 To 256
                        Input(1, sDum)
                        Input(1, Red(p))
                        Input(1, Green(p))
                        Input(1, Blue(p))
                        Input(1, Alpha(p))
                        Cad.PrefColourEx(p, Red(p), Green(p), Blue(p), Alpha(p))
                    Next p

                    ' Background and selection are read as text and sent through Cad.Pref as
                    ' "name=value". A field of 12 gives "backgroundcolour=12". sDum is passed as
                    ' both arguments.
                    Input(1, sDum)
                    Input(1, sCodeString)
                    sDum = "backgroundcolour=" & sCodeString
                    Cad.Pref(sDum, sDum)
                    Input(1, sDum)
                    Input(1, sCodeString)
                    sDum = "selectioncolour=" & sCodeString
                    Cad.Pref(sDum, sDum)

                    Exit Do
                End If
            Loop

            Cad.Echo("Colour Preferences loaded")
            oToWriter.WriteLine("Colour Preferences loaded")
            oToWriter.Flush()
            oToWriter.Close()

        Catch ex As Exception
            oToWriter.WriteLine(ex.Message)
            oToWriter.Flush()
            oToWriter.Close()
        Finally
            If convPref.Started = True Then
                convPref.Stop()
            End If
            FileClose(1)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the [Dimensions] section: seventeen label and value pairs of styles and options, plus
    ''' the arc-length styles when verNumber is above 8.
    ''' </summary>
    Sub ReadDimensions()
        Dim sDum As String
        Dim sCodeString As String
        Dim oToWriter As StreamWriter = File.AppendText(logFile)
        Dim convPref As New Conversation

        Try
            FileOpen(1, PrefsFile, OpenMode.Input)
            Do Until EOF(1)
                sCodeString = LineInput(1)
                If sCodeString = "[Dimensions]" Then
                    Input(1, sDum)
                    Input(1, PrefDimAngleCstyle)
                    Input(1, sDum)
                    Input(1, PrefDimAngleLstyle)
                    Input(1, sDum)
                    Input(1, PrefDimChainCstyle)
                    Input(1, sDum)
                    Input(1, PrefDimChainLstyle)
                    Input(1, sDum)
                    Input(1, PrefDimDatumCstyle)
                    Input(1, sDum)
                    Input(1, PrefDimDatumLstyle)
                    Input(1, sDum)
                    Input(1, PrefDimDistCstyle)
                    Input(1, sDum)
                    Input(1, PrefDimDistLstyle)
                    Input(1, sDum)
                    Input(1, PrefDimRadiusCstyle)
                    Input(1, sDum)
                    Input(1, PrefDimRadiusLstyle)
                    Input(1, sDum)
                    Input(1, PrefDimRunCstyle)
                    Input(1, sDum)
                    Input(1, PrefDimRunLstyle)
                    Input(1, sDum)
                    Input(1, PrefDimFixedLeaders)
                    Input(1, sDum)
                    Input(1, PrefDimObjScale)
                    Input(1, sDum)
                    Input(1, PrefDimUndershoot)
                    Input(1, sDum)
                    Input(1, PrefDimOvershoot)
                    Input(1, sDum)
                    Input(1, PrefDimThousands)
                    If verNumber > 8 Then
                        Input(1, sDum)
                        Input(1, PrefDimArcLenCstyle)
                        Input(1, sDum)
                        Input(1, PrefDimArcLenLstyle)
                    End If
                    Exit Do
                End If
            Loop

            ' Reached even without the section, in which case the current variable values are
            ' re-applied.
            convPref.Start()
            Cad.PrefDimAngleCstyle(PrefDimAngleCstyle)
            Cad.PrefDimAngleLstyle(PrefDimAngleLstyle)                                    '<- DimPrefs from pref file ->

            Cad.PrefDimChainCstyle(PrefDimChainCstyle)
            Cad.PrefDimChainLstyle(PrefDimChainLstyle)
            Cad.PrefDimDatumCstyle(PrefDimDatumCstyle)
            Cad.PrefDimDatumLstyle(PrefDimDatumLstyle)
            Cad.PrefDimDistCstyle(PrefDimDistCstyle)
            Cad.PrefDimDistLstyle(PrefDimDistLstyle)
            Cad.PrefDimRadiusCstyle(PrefDimRadiusCstyle)
            Cad.PrefDimRadiusLstyle(PrefDimRadiusLstyle)
            Cad.PrefDimRunCstyle(PrefDimRunCstyle)
            Cad.PrefDimRunLstyle(PrefDimRunLstyle)
            Cad.PrefDimFixedLeaders(PrefDimFixedLeaders)
            Cad.PrefDimObjScale(PrefDimObjScale)
            Cad.PrefDimUndershoot(PrefDimUndershoot)
            Cad.PrefDimOvershoot(PrefDimOvershoot)
            Cad.PrefDimThousands(PrefDimThousands)
            ' The arc-length styles are sent only under the same version test that read them.
            If verNumber > 8 Then
                Cad.PrefDimArcLenCstyle(PrefDimArcLenCstyle)
                Cad.PrefDimArcLenLstyle(PrefDimArcLenLstyle)
            End If
            Cad.Echo("Dimension Preferences loaded")
            oToWriter.WriteLine("Dimension Preferences loaded")
            oToWriter.Flush()
            oToWriter.Close()


        Catch ex As Exception
            oToWriter.WriteLine(ex.Message)
            oToWriter.Flush()
            oToWriter.Close()
        Finally
            If convPref.Started = True Then
                convPref.Stop()
            End If
            FileClose(1)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the [Multi User] template list, removes every template the session currently reports,
    ''' then adds the file's templates and sets the project default.
    ''' </summary>
    Sub ReadMultiUser()
        Dim sDum As String
        Dim sCodeString As String
        Dim PrefNoTemplates As Integer
        Dim t As Integer
        Dim sPrefTemplateFile() As String
        Dim sPrefTemplateName() As String

        Dim oToWriter As StreamWriter = File.AppendText(logFile)
        Dim convPref As New Conversation

        Try
            FileOpen(1, PrefsFile, OpenMode.Input)
            Do Until EOF(1)
                sCodeString = LineInput(1)
                If sCodeString = "[Multi User]" Then
                    Input(1, sDum)
                    ' PrefNoTemplates is a local that starts at 0. If the section is missing, no
                    ' templates are added, though the existing ones are still removed below.
                    Input(1, PrefNoTemplates)
                    ' The arrays are sized to the count, and entries use indexes 1 to N with slot
                    ' 0 unused. Each entry is a label, a name and a file.
                    ReDim Preserve PrefTemplateName(PrefNoTemplates)
                    ReDim Preserve PrefTemplateFile(PrefNoTemplates)
                    For t = 1 To PrefNoTemplates
                        Input(1, sDum)
                        Input(1, PrefTemplateName(t))
                        Input(1, PrefTemplateFile(t))
                    Next t
                    Input(1, sDum)
                    Input(1, PrefProjectDefault)
                    Exit Do
                End If
            Loop

            convPref.Start()

            ' Enumerates the session's templates into local arrays that grow by one before each
            ' call. The call that returns False also gets a slot, so cnt ends one too high. With
            ' two templates: the first call fills slot 1, the call at cnt 2 fills slot 2, the call
            ' at cnt 3 returns False, and the decrement gives 2.
            Dim cnt As Integer = 1
            ReDim Preserve sPrefTemplateName(cnt)
            ReDim Preserve sPrefTemplateFile(cnt)
            Dim bmatch As Boolean
            bmatch = Cad.GetPrefFirstTemplate(sPrefTemplateName(1), sPrefTemplateFile(1))
            While bmatch = True

                cnt += 1
                ReDim Preserve sPrefTemplateName(cnt)
                ReDim Preserve sPrefTemplateFile(cnt)
                bmatch = Cad.GetPrefNextTemplate(sPrefTemplateName(cnt), sPrefTemplateFile(cnt))
            End While
            cnt = cnt - 1
            ' Removal happens before the additions, so a template name in the file is added to a
            ' list that no longer holds the old entry of that name.
            For t = 1 To cnt
                Cad.PrefRemoveTemplate(sPrefTemplateName(t))
            Next t


            ' Adds the file's templates in the order they appear; with a count of 0 this loop does
            ' nothing.
            For t = 1 To PrefNoTemplates
                Cad.PrefAddTemplate(PrefTemplateName(t), PrefTemplateFile(t))
            Next t

            Cad.PrefProjectDefault(PrefProjectDefault)
            Cad.Echo("Multi User Preferences loaded")
            oToWriter.WriteLine("Multi User Preferences loaded")
            oToWriter.Flush()
            oToWriter.Close()


        Catch ex As Exception
            oToWriter.WriteLine(ex.Message)
            oToWriter.Flush()
            oToWriter.Close()
        Finally
            If convPref.Started = True Then
                convPref.Stop()
            End If
            FileClose(1)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the [Nudge Values] section. A single label precedes each group: move-by, swing,
    ''' percent and zoom carry two values each, and the mode carries one.
    ''' </summary>
    Sub ReadNudgeValues()
        Dim sDum As String
        Dim sCodeString As String

        Dim oToWriter As StreamWriter = File.AppendText(logFile)
        Dim convPref As New Conversation

        Dim no_ini_nudge_file As Boolean

        Try
            FileOpen(1, PrefsFile, OpenMode.Input)
            Do Until EOF(1)
                sCodeString = LineInput(1)
                If sCodeString = "[Nudge Values]" Then
                    Input(1, sDum)                                           '<- Nudge values from pref file ->
                    Input(1, PrefNudgeBy1)
                    Input(1, PrefNudgeBy2)
                    Input(1, sDum)
                    Input(1, PrefNudgeMode)
                    Input(1, sDum)
                    Input(1, PrefNudgeSwing1)
                    Input(1, PrefNudgeSwing2)
                    Input(1, sDum)
                    Input(1, PrefNudgePercent1)
                    Input(1, PrefNudgePercent2)
                    Input(1, sDum)
                    Input(1, PrefNudgeZoom1)
                    Input(1, PrefNudgeZoom2)
                    Exit Do
                End If
            Loop

            convPref.Start()
            ' If the nudge setting fails because the MAN nudge store could not be created, a MAN
            ' file is created and the call is retried once. Any other ApiException is caught here
            ' without action, and the remaining nudge settings are still applied.
            Try
                Cad.PrefNudgeMoveBy(PrefNudgeBy1, PrefNudgeBy2)
            Catch ex As ApiException
                If ex.ErrorOccurred(AppErrorType.Application, AppError.CouldNotCreateManNudge) Then
                    Cad.CreateMANFile()
                    no_ini_nudge_file = True
                    Cad.PrefNudgeMoveBy(PrefNudgeBy1, PrefNudgeBy2)
                End If
            End Try
            Cad.PrefNudgeMoveMode(PrefNudgeMode)
            Cad.PrefNudgeMovePercent(PrefNudgePercent1, PrefNudgePercent2)
            Cad.PrefNudgeSwing(PrefNudgeSwing1, PrefNudgeSwing2)
            Cad.PrefNudgeZoom(PrefNudgeZoom1, PrefNudgeZoom2)

            ' The MAN file opened by CreateMANFile is closed and saved only when this import
            ' created it.
            If no_ini_nudge_file Then
                Cad.CloseFile(Save.Yes)
                no_ini_nudge_file = False
            End If

            Cad.Echo("Nudge Preferences loaded")
            oToWriter.WriteLine("Nudge Preferences loaded")
            oToWriter.Flush()
            oToWriter.Close()


        Catch ex As Exception
            oToWriter.WriteLine(ex.Message)
            oToWriter.Flush()
            oToWriter.Close()
        Finally
            If convPref.Started = True Then
                convPref.Stop()
            End If
            FileClose(1)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the [Renderer] section. After its label, the image-size entry holds four values in a
    ''' row (size, aspect, width, height), which are sent to Cad in one call.
    ''' </summary>
    Sub ReadRenderer()
        Dim sDum As String
        Dim sCodeString As String

        Dim oToWriter As StreamWriter = File.AppendText(logFile)
        Dim convPref As New Conversation

        Try
            FileOpen(1, PrefsFile, OpenMode.Input)
            Do Until EOF(1)
                sCodeString = LineInput(1)
                If sCodeString = "[Renderer]" Then
                    Input(1, sDum)
                    Input(1, PrefDefLight)
                    Input(1, sDum)
                    Input(1, PrefImagesDir)
                    Input(1, sDum)
                    Input(1, PrefRenderConversion)
                    Input(1, sDum)
                    Input(1, PrefRenderImageSize)
                    Input(1, PrefRenderImageAspect)
                    Input(1, PrefRenderImageWidth)
                    Input(1, PrefRenderImageHeight)
                    Input(1, sDum)
                    Input(1, PrefRenderQuality)
                    Input(1, sDum)
                    Input(1, PrefRenderOrient)
                    Exit Do
                End If
            Loop

            ' Runs whether or not the section was found, re-applying the current variable values
            ' in the latter case.
            convPref.Start()

            Cad.PrefDefLight(PrefDefLight)                                          '<- Renderer from pref file ->
            Cad.PrefImagesDir(PrefImagesDir)
            Cad.PrefRenderConversion(PrefRenderConversion)
            Cad.PrefRenderImageSize(PrefRenderImageSize, PrefRenderImageAspect, PrefRenderImageWidth, PrefRenderImageHeight)
            Cad.RenderQuality(PrefRenderQuality)
            Cad.RenderOrientation(PrefRenderOrient)
            Cad.Echo("Renderer Preferences loaded")
            oToWriter.WriteLine("Renderer Preferences loaded")
            oToWriter.Flush()
            oToWriter.Close()


        Catch ex As Exception
            oToWriter.WriteLine(ex.Message)
            oToWriter.Flush()
            oToWriter.Close()
        Finally
            If convPref.Started = True Then
                convPref.Stop()
            End If
            FileClose(1)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the [View Controls] section. The orientation is applied as soon as it is read, then
    ''' each view control gets a visibility value built from four flags. The Conversation starts
    ''' only when the header is found, so without it no view setting changes.
    ''' </summary>
    Sub ReadViewControls()
        Dim sDum As String
        Dim sCodeString As String
        Dim index As PrefViewControl
        Dim newStatus As ButtonVis
        Dim oToWriter As StreamWriter = File.AppendText(logFile)
        Dim convPref As New Conversation


        Try
            FileOpen(1, PrefsFile, OpenMode.Input)

            Do Until EOF(1)
                sCodeString = LineInput(1)
                If sCodeString = "[View Controls]" Then
                    Input(1, sDum)
                    Input(1, PrefViewCOrient)
                    convPref.Start()
                    Cad.PrefViewCOrient(PrefViewCOrient)
                    ' The loop runs over the enum values from ViewControl_Locate to
                    ' ViewControl_VS16D inclusive. The file must hold one label and four flags for
                    ' every value in that range, in enum order. The flags go into the module array
                    ' ViewButton at indexes 1 to 4.
                    For index = PrefViewControl.ViewControl_Locate To PrefViewControl.ViewControl_VS16D
                        Input(1, sDum)
                        Input(1, ViewButton(1))
                        Input(1, ViewButton(2))
                        Input(1, ViewButton(3))
                        Input(1, ViewButton(4))
                        ' The four flags are the ButtonVis bits in the order the export writes them,
                        ' e.g. flags 1,0,1,0 give Blanked and BlankInconstruction. The control is
                        ' cleared to 0 before the combined value is set.
                        newStatus = 0
                        Cad.PrefViewControl(index, 0)
                        If ViewButton(1) = 1 Then
                            newStatus = ButtonVis.Blanked
                        End If
                        If ViewButton(2) = 1 Then
                            newStatus += ButtonVis.IsometricConstruction
                        End If
                        If ViewButton(3) = 1 Then
                            newStatus += ButtonVis.BlankInconstruction
                        End If
                        If ViewButton(4) = 1 Then
                            newStatus += ButtonVis.ShadeInConstruction
                        End If
                        Cad.PrefViewControl(index, newStatus)
                    Next index
                    Exit Do
                End If
            Loop

            Cad.Echo("View Control Preferences loaded")
            oToWriter.WriteLine("View Control Preferences loaded")
            oToWriter.Flush()
            oToWriter.Close()


        Catch ex As Exception
            oToWriter.WriteLine(ex.Message)
            oToWriter.Flush()
            oToWriter.Close()
        Finally
            If convPref.Started = True Then
                convPref.Stop()
            End If
            FileClose(1)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the [Window Status] section: seven label and flag pairs combined into one OptWindow
    ''' value for Cad.OptWindowStatus. winSta is declared with upper bound 7, so indexes 1 to 7 are
    ''' used and slot 0 is not.
    ''' </summary>
    Sub ReadWindowStatus()
        Dim sDum As String
        Dim sCodeString As String
        Dim w As Integer
        Dim dw As OptWindow
        Dim winSta(7) As Integer
        Dim oToWriter As StreamWriter = File.AppendText(logFile)
        Dim convPref As New Conversation

        Try


            FileOpen(1, PrefsFile, OpenMode.Input)
            Do Until EOF(1)
                sCodeString = LineInput(1)
                If sCodeString = "[Window Status]" Then
                    For w = 1 To 7
                        Input(1, sDum)
                        Input(1, winSta(w))
                    Next w
                    ' Flags 1 to 7 are the OptWindow bits in the order the export writes them, from
                    ' Query to MiniWindowEditor. Only a stored value of exactly 1 counts as on.
                    dw = 0
                    If winSta(1) = 1 Then
                        dw = OptWindow.Query
                    End If
                    If winSta(2) = 1 Then
                        dw += OptWindow.Dialogue
                    End If
                    If winSta(3) = 1 Then
                        dw += OptWindow.Toolbars
                    End If
                    If winSta(4) = 1 Then
                        dw += OptWindow.ViewParameters
                    End If
                    If winSta(5) = 1 Then
                        dw += OptWindow.StandardsNavigator
                    End If
                    If winSta(6) = 1 Then
                        dw += OptWindow.StandardsOrganiser
                    End If
                    If winSta(7) = 1 Then
                        dw += OptWindow.MiniWindowEditor
                    End If
                    Exit Do
                End If
            Loop

            ' If the section is missing dw is still 0, so OptWindowStatus is called with no window
            ' bits set.
            convPref.Start()
            Cad.OptWindowStatus(dw)
            Cad.Echo("Window Status Preferences loaded")
            oToWriter.WriteLine("Window Status Preferences loaded")
            oToWriter.Flush()
            oToWriter.Close()

        Catch ex As Exception
            oToWriter.WriteLine(ex.Message)
            oToWriter.Flush()
            oToWriter.Close()
        Finally
            If convPref.Started = True Then
                convPref.Stop()
            End If
            FileClose(1)
        End Try

    End Sub

End Module
