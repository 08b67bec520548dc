' Exports a project's layers and 2D windows for transfer, after the user picks a .tdf path, a
' window alias, and the layers and windows to send. export_data runs the steps in order inside one
' MGDS conversation. select_export_entities lists the project layers into layer_list and scans the
' chosen windows into the shared window, phase, inclusion and exclusion lists, marking each layer
' a phase links to. export_layers then writes a .bif or .aif per marked layer, export_windows
' writes a .wdf per scanned window, and write_td_file writes the .tdf that names them. Each list
' is an array grown by ReDim Preserve beside a count of used entries.
Option Strict Off
Option Explicit On 

Imports Informatix.MGDS
Module EXPORT
	
	''' <summary>
	''' Entries 0 to layer_list_count - 1 are in use. add_layer grows the array to count + 1, so it
	''' always holds one spare slot past the used ones.
	''' </summary>
	Private layer_list() As layer_record_t
	Private layer_list_count As Integer
	
	Structure layer_record_t
		Dim layer_name As String 'MicroGDS layer name containing illegal characters
		Dim f_name As String 'legal file name for this layer
		''' <summary>
		''' Layer link number from FindFirstPrjLayer or FindNextPrjLayer. It is matched against
		''' phase links by find_layer and mark_layer.
		''' </summary>
		Dim layer_number As Integer
		''' <summary>
		''' Value of the layer's L*DF attribute. When it is empty, the .tdf and .wdf lines put
		''' project_file after the layer name instead.
		''' </summary>
		Dim att_val As String
		''' <summary>
		''' Set by mark_layer (the layer is linked from a scanned window phase) or
		''' mark_layer_for_export (the layer was picked in the dialog). Only records with this flag
		''' set are exported by export_layers and listed by write_td_file.
		''' </summary>
		Dim forExport As Boolean
	End Structure
	
''' <summary>
''' Returns the index of the record for this name and link number, appending a record when none
''' exists. The name comparison is binary, so it is case-sensitive.
''' </summary>
Function add_layer(ByRef layer_name As String, ByRef layer_number As Integer, ByRef att_val As String) As Integer
	
	Dim i As Integer
	Dim filename As String
	Dim v As Integer
	Dim f As Integer
	
	filename = ""
	For i = 1 To Len(layer_name)
		v = Asc(Mid(layer_name, i, 1))
		' Keeps only ASCII letters and digits, upper-cased as filter_name does for the import's
		' look-up, and turns every other character into "_", e.g. "Floor 1-A" gives "FLOOR_1_A".
		If (((v >= 48) And (v <= 57)) Or ((v >= 65) And (v <= 90)) Or ((v >= 97) And (v <= 122))) Then
			filename = filename & UCase(Chr(v))
		Else
			filename = filename & "_"
		End If
	Next i
	
    ' A record matching both name and number is reused as it stands, and its stored att_val is not
    ' updated. The filename built above is then discarded.
    For f = 0 To (layer_list_count - 1) Step 1
        If ((StrComp(layer_list(f).layer_name, layer_name) = 0) And (layer_list(f).layer_number = layer_number)) Then
            add_layer = f
            Exit Function
        End If
    Next f
	
    ' The record is written at the old count, and the count is raised only after the index is
    ' returned. For example, with 3 records the new one goes to index 3 and the function returns
    ' 3.
    ReDim Preserve layer_list(layer_list_count + 1)
    layer_list(layer_list_count).layer_name = layer_name
    layer_list(layer_list_count).f_name = filename
    layer_list(layer_list_count).layer_number = layer_number
    layer_list(layer_list_count).att_val = att_val
    layer_list(layer_list_count).forExport = False
	add_layer = layer_list_count
	layer_list_count = layer_list_count + 1
	
End Function
	
''' <summary>
''' Adds every .WND file under Window_Alias to the export dialog's window list, recursing into
''' subfolders when the alias is expandable. The caller must set dirLen to Len(top alias dir) + 1
''' first. The routine changes the current directory and relies on ChDir("..") to move back up.
''' </summary>
Sub BuildWndListWorker(ByRef Window_Alias As String)

	Dim subfolders() As String
	Dim i As Integer
	Dim subfolderCount As Integer
	Dim single_filename As String
	Dim wndfilespec As String 'filename with range character to obtain
	'             window filename data
	Dim tempStr As String
	
	ChDir(Window_Alias)
	wndfilespec = Window_Alias & "*.WND"
	single_filename = Dir(wndfilespec, FileAttribute.Normal)
	
	Do While single_filename <> ""
		
		If (single_filename <> ".") And (single_filename <> "..") Then
			fileCount = fileCount + 1
		End If
        tempStr = Window_Alias & single_filename
		
        ' Drops "WND" and the top folder, keeping the dot out. For example, with top dir "C:\W\"
        ' (dirLen 6), "C:\W\S\B.WND" (length 12) gives 12 - 3 - 6 = 3, and Mid from 6 gives "S\B".
        ' Names from subfolders thus keep their path relative to the top alias, which scan_window
        ' needs to open them.
        strLen = Len(tempStr) - 3 'exclude .WND extension
        strLen = strLen - dirLen  'exclude window alias dir from filename
        GDSExportFrm.DefInstance.WindowExportList.Items.Add(Mid(tempStr, dirLen, strLen))

		single_filename = Dir
		
	Loop 
	' expandable comes from select_export_alias. When it is zero, only the alias folder itself is
	' listed.
	If expandable <> 0 Then
		subfolderCount = 0
		wndfilespec = Window_Alias & "*.*"
		'Get filenames
		single_filename = Dir(wndfilespec, FileAttribute.Directory)
		
		' Dir with the Directory attribute also returns plain files, so GetAttr filters for
		' folders. Every name is collected before recursing, because the recursive call's own Dir
		' calls would reset this enumeration.
		Do Until single_filename = ""
			If (single_filename <> ".") And (single_filename <> "..") Then
				If (GetAttr(Window_Alias & single_filename) And FileAttribute.Directory) = FileAttribute.Directory Then
					subfolderCount = subfolderCount + 1
					ReDim Preserve subfolders(subfolderCount)
					subfolders(subfolderCount - 1) = single_filename
				End If
			End If
			single_filename = Dir
		Loop 
		For i = 0 To subfolderCount - 1
            Dim subfolderPath As String
			subfolderPath = Window_Alias & subfolders(i) & "\"
			BuildWndListWorker(subfolderPath)
			' Undoes the ChDir that the recursive call made into the subfolder.
			ChDir("..")
		Next i
	End If
	
End Sub

''' <summary>
''' Runs the whole export. The order matters: the entity selection fills layer_list, the flags and
''' the window lists that the three writers then read. Stop runs in Finally, so the conversation
''' ends even after an ApiException. Any other exception bypasses the log close and transfer_end.
''' </summary>
Sub export_data()

	' Picks the .tdf and opens the log before the conversation starts, so td_path and logfile are
	' set for everything after.
	select_transfer_dir()

	Dim mgdsConversation As Informatix.MGDS.Conversation = New Informatix.MGDS.Conversation
	
    Try

        mgdsConversation.Start(mgds_sessionId(0), 30000)
		
        select_export_entities()
        check_for_style_table()

        export_layers()
		
        export_windows()
		
        write_td_file()

    Catch apiExc As Informatix.MGDS.ApiException

        transfer_abort(apiExc.Message)

    Finally

        mgdsConversation.Stop()

    End Try

	
	FileClose(logfile)
	transfer_end()
	
End Sub

''' <summary>
''' Writes each marked layer into a temporary window with millimetre units and scale 1. It zooms to
''' the layer's extents and exports the view to td_path plus the layer's filtered name. The layer is
''' deleted before the next one is linked, so each file holds one layer. An ApiException stops the
''' loop, and the remaining layers are not exported.
''' </summary>
Sub export_layers()
	
	Dim layerListIndex As Integer
	Dim x1 As Double
	Dim y1 As Double
	Dim x2 As Double
	Dim y2 As Double
    Dim fileExt As String
	
    ' The ASCII check box chooses ".aif". Otherwise the files are ".bif".
    If GDSExportFrm.DefInstance.AsciiExportChk.CheckState = CheckState.Unchecked Then
        fileExt = ".bif"
    Else
        fileExt = ".aif"
    End If

    'Export layers of all windows as bifs...
    debug_msg(1, "Exporting selected layers as " + fileExt + " files.")

    'Create temporary window
    debug_msg(2, "Creating temporary window")
	Try

        Informatix.MGDS.Cad.CreateWnd()

        Informatix.MGDS.Cad.SetUnits("mm", 2)
        Informatix.MGDS.Cad.SetAxesScale(1)

        For layerListIndex = 0 To layer_list_count - 1

            If layer_list(layerListIndex).forExport = True Then

                debug_msg(2, "Exporting layer " + layer_list(layerListIndex).layer_name)

                Informatix.MGDS.Cad.CreateLinkedLayer(layer_list(layerListIndex).layer_number, 1)
                Informatix.MGDS.Cad.ZoomExtents()
                Informatix.MGDS.Cad.GetZoomArea(x2, x1, y2, y1)

                Informatix.MGDS.Cad.ExportView(td_path + layer_list(layerListIndex).f_name + fileExt, "")

                'Delete layer
                Informatix.MGDS.Cad.DeleteLayer(layer_list(layerListIndex).layer_number, Informatix.MGDS.Save.Always)

            End If

        Next layerListIndex
		
		'Delete tmp window
        debug_msg(1, "Deleting temporary window")
        Informatix.MGDS.Cad.WindowArrange(Informatix.MGDS.Arrange.MinimiseAll)
        Informatix.MGDS.Cad.CloseWindow(Informatix.MGDS.Save.Unconditional)

    Catch apiExc As Informatix.MGDS.ApiException

        conversation_error()

    End Try

End Sub

''' <summary>
''' Writes one .wdf per entry of window_list. The file name is the window name run through
''' filter_name.
''' </summary>
Sub export_windows()
    'Write windows to td file...
    'Open windows one-by-one, close without saving
	
    Dim substitute_name As String
	
    Dim i_windowListIndex As Integer

    For i_windowListIndex = 0 To window_list_count - 1

        debug_msg(1, "Exporting window definition " + window_list(i_windowListIndex).window_name)

        Dim fileNumber As Integer
        fileNumber = FreeFile()

        filter_name(substitute_name, window_list(i_windowListIndex).window_name)
        FileOpen(fileNumber, td_path + substitute_name + ".wdf", OpenMode.Output)

        Dim phaseIndex As Integer
        Dim pIndex As Integer
        Dim lindex As Integer

        Dim phaseOffset As Integer
        ' A .wdf holds the window name, the extent line, then per phase: 1-based number, layer
        ' name with its attribute or project file, status E/H/B, visibility I/V, character style,
        ' line style, pen, hue, entry count, then EXCLUDE and INCLUDE lines, as read_wdf reads it.
        PrintLine(fileNumber, window_list(i_windowListIndex).window_name)
        PrintLine(fileNumber, window_list(i_windowListIndex).extent.x1, window_list(i_windowListIndex).extent.y1, window_list(i_windowListIndex).extent.x2, window_list(i_windowListIndex).extent.y2)
        For phaseIndex = 0 To (window_list(i_windowListIndex).phases.count - 1)

            ' Phases of all windows sit back to back in phase_list. For example, a window with
            ' phases.offset 3 and count 2 uses phase_list(3) and phase_list(4), numbered 1 and 2
            ' in the file.
            phaseOffset = phaseIndex + window_list(i_windowListIndex).phases.offset

            PrintLine(fileNumber, (phaseIndex + 1))
            ' Maps the phase's layer link number to its layer_list record. When no record matches,
            ' find_layer returns 0, the first record.
            lindex = find_layer(phase_list(phaseOffset).drawing_index)
            If StrComp(layer_list(lindex).att_val, "") <> 0 Then
                PrintLine(fileNumber, layer_list(lindex).layer_name & " " & layer_list(lindex).att_val)
            Else
                PrintLine(fileNumber, layer_list(lindex).layer_name & " " & project_file)
            End If
            ' Blank, which scan_window stores for unused phases, and any other status besides
            ' Editable and Hidden are written as "B".
            Select Case phase_list(phaseOffset).drawing_status
                Case PhStat.Editable
                    PrintLine(fileNumber, "E")
                Case PhStat.Hidden
                    PrintLine(fileNumber, "H")
                Case Else
                    PrintLine(fileNumber, "B")
            End Select
            If phase_list(phaseOffset).phase_visibility = 0 Then
                PrintLine(fileNumber, "I")
            Else
                PrintLine(fileNumber, "V")
            End If

            If StrComp(phase_list(phaseOffset).forced_charstyle, "") <> 0 Then
                PrintLine(fileNumber, phase_list(phaseOffset).forced_charstyle)
            Else
                PrintLine(fileNumber, "<none>")
            End If
            If StrComp(phase_list(phaseOffset).forced_linestyle, "") <> 0 Then
                PrintLine(fileNumber, phase_list(phaseOffset).forced_linestyle)
            Else
                PrintLine(fileNumber, "<none>")
            End If
            PrintLine(fileNumber, phase_list(phaseOffset).forced_pen)

            PrintLine(fileNumber, phase_list(phaseOffset).modhue)

            ' The count covers both kinds, with all EXCLUDE lines written before all INCLUDE
            ' lines. Each range is read from the offset and count that scan_window stored.
            PrintLine(fileNumber, phase_list(phaseOffset).exclusions.count + phase_list(phaseOffset).inclusions.count)

            For pIndex = phase_list(phaseOffset).exclusions.offset To (phase_list(phaseOffset).exclusions.offset + phase_list(phaseOffset).exclusions.count) - 1
                PrintLine(fileNumber, "EXCLUDE OBJECT " + exclusion_list(pIndex).wildcard)
            Next pIndex
            For pIndex = phase_list(phaseOffset).inclusions.offset To (phase_list(phaseOffset).inclusions.offset + phase_list(phaseOffset).inclusions.count) - 1
                PrintLine(fileNumber, "INCLUDE OBJECT " + inclusion_list(pIndex).wildcard)
            Next pIndex
        Next phaseIndex

        FileClose(fileNumber)

    Next i_windowListIndex

End Sub
	
''' <summary>
''' Returns the index of the first record with this link number. When no record matches, the result
''' is the Integer default 0.
''' </summary>
Function find_layer(ByRef layer_number As Integer) As Integer
        Dim x As Integer
        For x = 0 To layer_list_count - 1 Step 1
            If layer_list(x).layer_number = layer_number Then
                find_layer = x
                Exit For
            End If
        Next x
End Function

''' <summary>
''' Flags only the first record with this link number. scan_window calls it for each phase link, so
''' layers shown in exported windows are exported even if they were not picked.
''' </summary>
Sub mark_layer(ByRef layer_number As Integer)
    Dim x As Integer
    For x = 0 To layer_list_count - 1 Step 1
        If layer_list(x).layer_number = layer_number Then
            layer_list(x).forExport = True
            Exit For
        End If
    Next x
End Sub
	
''' <summary>
''' Flags the first record whose name matches exactly, including case. It is used for names picked
''' in the layer list, which were added from the same records.
''' </summary>
Sub mark_layer_for_export(ByRef layer_name As String)
    Dim x As Integer
    For x = 0 To layer_list_count - 1 Step 1
        If StrComp(layer_list(x).layer_name, layer_name) = 0 Then
            layer_list(x).forExport = True
            debug_msg(2, "Marked layer " & layer_name & " for export")
            Exit For
        End If
    Next x
End Sub

''' <summary>
''' Opens one window file and, when it is 2D, appends its name, extent, phases and phase entry lists
''' to the shared lists. It also queues a WINDOW line for the .tdf. A 3D window is closed and adds
''' nothing.
''' </summary>
Sub scan_window(ByRef window_name As String)
Dim window_entry As String
	Dim window_path As String
	Dim RestOfLine As String
	Dim InLinePos As Integer
	Dim phase_pen As Integer
	Dim phase_hue As Integer
	Dim phase_status As PhStat
    Dim phase_link_name As String
	Dim phase_lname As String
	Dim phase_cname As String
	Dim num As Integer
	Dim x1 As Double
	Dim x2 As Double
	Dim y1 As Double
	Dim y2 As Double


    debug_msg(2, "Adding window " + window_name + " to tdf structure")

    Try
        window_path = w_alias_dir + window_name + ".wnd"
        Cad.OpenWnd(window_path, False)
        Cad.SetWndName(window_path)

        ' Cuts the name after each backslash in turn, keeping only the file part for the lists.
        ' For example, "S\T\B" becomes "T\B" and then "B".
        If InStr(1, window_name, "\") Then
            strLen = InStr(1, LCase(window_name), "\")
            While strLen
                window_name = Mid(window_name, strLen + 1)
                strLen = InStr(1, LCase(window_name), "\")
            End While
        End If
		
        Select Case Cad.GetSetWndDimension()
            Case WndDimension.wd3D
                debug_msg(2, "Ignoring window " + window_name + " - 3D view")
                Cad.WindowArrange(Arrange.MinimiseAll)
                Cad.CloseWindow(Save.Unconditional)
            Case WndDimension.wd2D
                'Update List of exported entities for report...
                ReDim Preserve transfer_defns(transfer_defn_cnt + 1)
                transfer_defns(transfer_defn_cnt).entity_type = 0 'WINDOW
                transfer_defns(transfer_defn_cnt).entity_name = window_name
                transfer_defn_cnt = transfer_defn_cnt + 1
                ReDim Preserve window_list(window_list_count + 1)
                'save window name
                Cad.SetUnits("mm", 2)
                Cad.SetAxesScale(1)
                window_list(window_list_count).window_name = window_name
                'save window extent
                Cad.GetZoomArea(x1, y1, x2, y2)
                window_list(window_list_count).extent.x1 = x1
                window_list(window_list_count).extent.y1 = y2
                window_list(window_list_count).extent.x2 = x2
                window_list(window_list_count).extent.y2 = y1
                window_list(window_list_count).phases.offset = phase_list_count

                num = 1

                ' Phases are visited from number 1 upward until CurPhaseNum reports that the
                ' number does not exist.
                While Cad.CurPhaseNum(num) = True
                    Cad.GetCurPhaseName(phase_link_name)
                    ReDim Preserve phase_list(phase_list_count + 1)
                    'save phase link
                    phase_list(phase_list_count).drawing_index = Cad.GetCurPhaseLink
                    mark_layer(phase_list(phase_list_count).drawing_index)

                    'save phase status
                    phase_status = Cad.GetCurPhaseStatus()

                    ' An unused phase is exported as blank and invisible. Every other phase keeps
                    ' its status and is marked visible.
                    If phase_status = PhStat.NotInUse Then
                        phase_list(phase_list_count).drawing_status = PhStat.Blank
                        phase_list(phase_list_count).phase_visibility = 0
                    Else
                        phase_list(phase_list_count).drawing_status = phase_status
                        phase_list(phase_list_count).phase_visibility = 1
                    End If

                    'save phase styles
                    Cad.GetCurPhaseLStyle(phase_lname)
                    Cad.GetCurPhaseCStyle(phase_cname)
                    phase_list(phase_list_count).forced_linestyle = phase_lname
                    phase_list(phase_list_count).forced_charstyle = phase_cname
                    'save phase pen number
                    phase_pen = Cad.GetCurPhasePen()
                    ' Pen 0 is stored as -1.
                    If phase_pen = 0 Then
                        phase_list(phase_list_count).forced_pen = -1
                    Else
                        phase_list(phase_list_count).forced_pen = phase_pen
                    End If

                    'save phase hue
                    phase_hue = Cad.GetCurPhaseColour
                    ' A hue equal to the phase number mod 30 is stored as -1, e.g. phase 31 with
                    ' hue 1; other hues are stored one lower, as build_windows adds one.
                    If phase_hue = num Mod 30 Then
                        phase_list(phase_list_count).modhue = -1
                    Else
                        phase_list(phase_list_count).modhue = phase_hue - 1
                    End If

                    phase_list(phase_list_count).inclusions.offset = inclusion_list_count
                    phase_list(phase_list_count).exclusions.offset = exclusion_list_count
                    ' The phase entries arrive as CRLF-separated lines, and a final CRLF is
                    ' appended so the last line is terminated too. The loop stops at the first
                    ' empty line, where InStr returns 1. For example, "A" CRLF "NOT B" gives
                    ' inclusion "A" and exclusion "B".
                    Cad.GetCurPhaseInc(RestOfLine)
                    RestOfLine = RestOfLine + vbCrLf
                    InLinePos = InStr(RestOfLine, vbCrLf)
                    While InLinePos > 1
                        window_entry = Left(RestOfLine, InLinePos - 1)
                        RestOfLine = Mid(RestOfLine, InLinePos + 2)
                        InLinePos = InStr(RestOfLine, vbCrLf)
                        ' Entries starting with "NOT" are exclusions and keep the text after those
                        ' three characters less the spaces after them, so "NOT *X" is stored as "*X".
                        If StrComp(Left(window_entry, 3), "NOT") = 0 Then
                            ReDim Preserve exclusion_list(exclusion_list_count + 1)
                            exclusion_list(exclusion_list_count).wildcard = LTrim(Mid(window_entry, 4))
                            exclusion_list_count = exclusion_list_count + 1
                        Else
                            ReDim Preserve inclusion_list(inclusion_list_count + 1)
                            inclusion_list(inclusion_list_count).wildcard = window_entry
                            inclusion_list_count = inclusion_list_count + 1
                        End If
                    End While
                    ' Each count is taken as the growth of its list since this phase's offsets
                    ' were saved.
                    phase_list(phase_list_count).exclusions.count = exclusion_list_count - phase_list(phase_list_count).exclusions.offset
                    phase_list(phase_list_count).inclusions.count = inclusion_list_count - phase_list(phase_list_count).inclusions.offset
                    phase_list_count = phase_list_count + 1
                    num = num + 1
                End While

                Cad.WindowArrange(Informatix.MGDS.Arrange.MinimiseAll)
                Cad.CloseWindow(Informatix.MGDS.Save.Unconditional)

                ' The phase count is set only after the loop, from how far phase_list grew. If an
                ' ApiException skips this step, window_list_count stays unchanged.
                window_list(window_list_count).phases.count = phase_list_count - window_list(window_list_count).phases.offset
                window_list_count = window_list_count + 1
        End Select
	
    Catch ex As Informatix.MGDS.ApiException

        'catch error from MGDS trying to determine window dimension
        conversation_error()

    End Try

End Sub
	
''' <summary>
''' Resets the shared lists, lets the user choose a window alias, and lists its window files. It
''' loads every project layer with its L*DF value through a temporary window, then shows the export
''' dialog. Afterwards it marks the picked layers and scans the picked windows into the window
''' lists.
''' </summary>
Sub select_export_entities()
    Dim l_index As Integer
    Dim layer_link As Integer
    Dim rvalue As String
    Dim windowIndex As Integer
    Dim layerIndex As Integer
    Dim currentWindowName As String
    Dim currentLayerName As String

    debug_msg(1, "Initialising export selection dialog")

    ' Clears the lists and the dialog's lists that an earlier transfer filled, so each export
    ' starts afresh, as read_tdf does for the import.
    window_list_count = 0
    phase_list_count = 0
    inclusion_list_count = 0
    exclusion_list_count = 0
    transfer_defn_cnt = 0
    layer_list_count = 0
    GDSExportFrm.DefInstance.WindowExportList.Items.Clear()
    GDSExportFrm.DefInstance.LayerExportList.Items.Clear()

    'Get list of layers
    'Get list of windows
    'Get list of attributes by layer
    debug_msg(2, "Scanning for windows")

    select_export_alias(project_file)

    fileCount = 0
    ' BuildWndListWorker trims this many leading characters, w_alias_dir with its trailing
    ' backslash, from every listed path.
    dirLen = Len(w_alias_dir) + 1
    BuildWndListWorker(w_alias_dir)
    ' BuildWndListWorker changed into the alias folder, so this step moves to its parent.
    ChDir("..")

    debug_msg(2, "Scanning for layers")
    debug_msg(2, "Creating temporary window")
    Try

        'Create temporary window
        Informatix.MGDS.Cad.CreateWnd()
        Informatix.MGDS.Cad.WindowArrange(Informatix.MGDS.Arrange.VerticalTile)

        Informatix.MGDS.CF.Initialise()

        ' The "*" pattern walks every layer of the project. The loop ends when the returned link
        ' is zero or negative.
        layer_link = Informatix.MGDS.CF.FindFirstPrjLayer(project_file, "*", vbNullString, vbNullString)
        Do While layer_link > 0

            Informatix.MGDS.Cad.CreateLinkedLayer(layer_link, 1)
            Informatix.MGDS.Cad.OwnLayer(layer_link)
            Informatix.MGDS.Cad.GetCurLayName(currentLayerName)

            ' Phase 1 is made editable before the layer's L*DF attribute is read.
            Informatix.MGDS.Cad.CurPhaseNum(1)
            Informatix.MGDS.Cad.CurPhaseStatus(PhStat.Editable) ' editable

            Try
                Informatix.MGDS.Cad.GetAttVal("L*DF", rvalue)
            Catch apiExc As Informatix.MGDS.ApiException

                ' A layer without an L*DF record gets one holding "MicroGDS Export", which is then
                ' read back as its value.
                If apiExc.ErrorOccurred(Informatix.MGDS.AppErrorType.AppInformation, AppError.AttributeRecordNotFound) Then
                    Informatix.MGDS.Cad.AttVal("L*DF", "MicroGDS Export")
                    Informatix.MGDS.Cad.GetAttVal("L*DF", rvalue)
                End If

            Finally

                ' Finally runs whether or not GetAttVal threw, so every layer is recorded, listed,
                ' removed from the temporary window, and the walk still advances.
                l_index = add_layer(currentLayerName, layer_link, rvalue)

                'Update Layer Order form
                GDSExportFrm.DefInstance.LayerExportList.Items.Add(currentLayerName)

                Informatix.MGDS.Cad.DeleteLayer(layer_link, Informatix.MGDS.Save.Always)
                layer_link = Informatix.MGDS.CF.FindNextPrjLayer()

            End Try

        Loop

        Informatix.MGDS.CF.Shutdown()

        'Delete temporary window
        debug_msg(1, "Deleting temporary window")
        Informatix.MGDS.Cad.WindowArrange(Informatix.MGDS.Arrange.MinimiseAll)
        Informatix.MGDS.Cad.CloseWindow(Informatix.MGDS.Save.Unconditional)

        ' The dialog is modal, so the selections below are read only after the user closes it.
        GDSExportFrm.DefInstance.ShowDialog()

        For layerIndex = 0 To GDSExportFrm.DefInstance.LayerExportList.SelectedItems.Count - 1
            If GDSExportFrm.DefInstance.LayerExportList.SelectedIndex > -1 Then
                currentLayerName = GDSExportFrm.DefInstance.LayerExportList.SelectedItems(layerIndex).ToString
                mark_layer_for_export(currentLayerName)
            End If
        Next layerIndex

        ' The selected entries are paths relative to the alias, as BuildWndListWorker listed them.
        ' scan_window opens each one under w_alias_dir.
        For windowIndex = 0 To GDSExportFrm.DefInstance.WindowExportList.SelectedItems.Count - 1
            If GDSExportFrm.DefInstance.WindowExportList.SelectedIndex > -1 Then
                currentWindowName = GDSExportFrm.DefInstance.WindowExportList.SelectedItems(windowIndex).ToString
                scan_window(currentWindowName)
            End If
        Next windowIndex

    Catch apiExc As ApiException

        conversation_error()

    End Try

End Sub
	
''' <summary>
''' Asks for the .tdf path, then opens a log with the same base name in the same folder. A cancelled
''' dialog or an empty name leads to cancel_transfer and transfer_abort. The existence check applies
''' only when For_Import is set.
''' </summary>
Sub select_transfer_dir()
	logfile = CShort(FreeFile)
	On Error GoTo cancel_transfer
	If For_Import Then
		StatusForm.DefInstance.SelectTDF.CheckFileExists = True
	Else
		StatusForm.DefInstance.SelectTDF.CheckFileExists = False
	End If
	StatusForm.DefInstance.SelectTDF.DefaultExt = "tdf"
	StatusForm.DefInstance.SelectTDF.CheckPathExists = True
	StatusForm.DefInstance.SelectTDF.FileName = ""
	StatusForm.DefInstance.SelectTDF.Title = "Create Transfer Definition File"
	StatusForm.DefInstance.SelectTDF.Filter = "Transfer Definition Files (*.tdf)|*.tdf"
	StatusForm.DefInstance.SelectTDF.FilterIndex = 1
    StatusForm.DefInstance.SelectTDF.ShowDialog()
	On Error GoTo 0
	td_file = StatusForm.DefInstance.SelectTDF.FileName
	If td_file <> "" Then
		' td_file keeps the name part and td_path the folder with its trailing separator.
		td_file = Mid(td_file, InStrRev(td_file, IO.Path.DirectorySeparatorChar) + 1)
		td_path = StatusForm.DefInstance.SelectTDF.FileName
		If td_path <> "" Then
			td_path = Mid(td_path, 1, InStrRev(td_path, IO.Path.DirectorySeparatorChar))
			' The log name is the .tdf name up to its first dot. For example, "C:\T\job.tdf" gives
			' td_path "C:\T\", td_file "job.tdf" and the log "C:\T\job.log".
			FileOpen(logfile, td_path & Left(td_file, InStr(td_file, ".") - 1) & ".log", OpenMode.Output)
			logfile_open = 1
			debug_msg(2, "Exporting to transfer definition file " & td_path & td_file)
			Exit Sub
		End If
	End If
	
cancel_transfer: 
	debug_msg(1, "User pressed Cancel when asked to select a TDF - Exiting...")
	MsgBox("No transfer definition file selected", MsgBoxStyle.Exclamation, "GDS Transfer")
	
	transfer_abort("No transfer definition file selected")
	
End Sub
	
''' <summary>
''' Writes the .tdf with a DRAWING line for each exported layer, followed by a WINDOW line for each
''' scanned 2D window. Entities of types 1 and 2 produce no line.
''' </summary>
Sub write_td_file()
	
	Dim fileNumber As Integer
	Dim layerIndex As Integer
	Dim definitionIndex As Integer
	
    'Create tdf file...
    debug_msg(1, "Creating transfer definiton file " + td_file)
    fileNumber = FreeFile()
    FileOpen(fileNumber, td_path & td_file, OpenMode.Output)

    For layerIndex = 0 To layer_list_count - 1
        If layer_list(layerIndex).forExport = True Then
            If (StrComp(layer_list(layerIndex).att_val, "") <> 0) Then
                PrintLine(fileNumber, "DRAWING " & layer_list(layerIndex).layer_name & " " & layer_list(layerIndex).att_val)
            Else
                PrintLine(fileNumber, "DRAWING " & layer_list(layerIndex).layer_name & " " & project_file)
            End If
        End If
    Next layerIndex

    For definitionIndex = 0 To (transfer_defn_cnt - 1)
        Select Case transfer_defns(definitionIndex).entity_type
            Case 0 'WINDOW
                PrintLine(fileNumber, "WINDOW " + transfer_defns(definitionIndex).entity_name)
            Case 1 'TEXTSTYLE
            Case 2 ' LINESTYLE
        End Select
    Next definitionIndex

    FileClose(fileNumber)

End Sub
	
	
''' <summary>
''' Lists the project's aliases for the user to choose from. It then resolves the chosen aliasName
''' to an absolute folder in w_alias_dir and records whether that alias is expandable.
''' </summary>
Sub select_export_alias(ByRef project_file As String)
Dim pid As Integer
Dim aid As Integer
Dim dir_name As String
Dim isExpandable As Boolean

    debug_msg(1, "Selected project is " + project_file)
    pid = CF.DBOpen(project_file)

    ' Find Alias
    aid = CF.QAliasOpen(pid, True, "*", Informatix.MGDS.AliasName.All)

    AliasForm.DefInstance.alias_list.Items.Clear()

    If CF.QAliasHasCurrentRecord(aid) = True Then
        Do
            CF.QAliasGetName(aid, aliasName)
            CF.DBAliasDeref(pid, aliasName, Informatix.MGDS.AliasName.All, isExpandable, dir_name)
            ' expandable is overwritten for each listed alias. Only the value set after the dialog
            ' is used afterwards.
            expandable = isExpandable
            AliasForm.DefInstance.alias_list.Items.Add(aliasName)
        Loop While CF.QAliasMoveNext(aid) = True
    End If
		
    AliasForm.DefInstance.Text = "Window Alias Names"
    AliasForm.DefInstance.Frame1.Text = "Select an alias to export Windows from"
    AliasForm.DefInstance.Enabled = True
    AliasForm.DefInstance.ShowDialog()
	
    ' aliasName is resolved again as it stands after the dialog, which gives the directory and
    ' expandable flag used for the window scan.
    CF.DBAliasDeref(pid, aliasName, Informatix.MGDS.AliasName.All, isExpandable, dir_name)

    expandable = isExpandable
    w_alias_name = aliasName
    CF.DBMakeAbsolute(pid, dir_name, w_alias_dir)

    ' The trailing backslash lets BuildWndListWorker and scan_window append file names directly
    ' and fixes the dirLen arithmetic.
    w_alias_dir = w_alias_dir + "\"
    CF.QAliasClose(aid)

    debug_msg(2, "Selected Window alias is " + w_alias_name)
    debug_msg(2, "Alias physical location is " + w_alias_dir)

    CF.DBClose(pid)

End Sub

End Module
