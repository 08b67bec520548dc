' Imports drawings, window definitions and multiplots listed in a transfer definition (.tdf) into
' the open CAD project, and can also import a single .bif drawing together with its .cif assembly
' data. Import_Data sets the order: read_tdf fills transfer_defns, process_tdf reads each .wdf and
' .xmp into module-level lists, check_for_clashes matches drawings to existing layers,
' import_drawings loads each drawing into a layer, and build_windows and build_photos then save
' windows and photo views. Windows, phases and multiplots keep offset and count pairs that slice
' shared global arrays. Each window's phases, and each phase's wildcards, therefore stay
' contiguous only because the readers append them while they parse. read_CIF and FindMember share
' the assembly fields declared below while building assemblies from objects tagged with a BIF
' reference id.
Option Strict Off
Option Explicit On
Module IMPORT
    ''' <summary>
    ''' True once FindMember has indexed the project's objects by BIF reference id for the current
    ''' .cif file; read_CIF clears it so each file triggers a fresh scan.
    ''' </summary>
    Public cifScan As Boolean
    ''' <summary>
    ''' Link of the layer that was current right after the latest assembly was created; FindMember
    ''' makes it current before fetching each member, and the integer-attribute branch of read_CIF
    ''' uses it to find the parent object.
    ''' </summary>
    Public assemblyLink As Integer
    Public objALink As Integer
    ''' <summary>
    ''' read_CIF resets it to 0 for each file, and memberLink is grown so that this value is always
    ''' its upper bound.
    ''' </summary>
    Public maxMemberID As Integer ' used to locate largest member number in CIF file
    ''' <summary>
    ''' Indexed directly by the BIF reference id read from each object, so the object tagged 12 is
    ''' found at memberLink(12); ids with no tagged object keep default links.
    ''' </summary>
    Public memberLink() As Informatix.MGDS.Cad.ObjPair ' used to store link numbers of each member when creating Assembly
    ''' <summary>
    ''' Overwritten by each member fetched while assemblyOrigin is True, so the last such member
    ''' wins, then written back as the hook of the assembly's parent object.
    ''' </summary>
    Public refObj As Informatix.MGDS.Cad.Vector ' hook of object 0,0


    ''' <summary>
    ''' One drawing to import: drawing_name is the layer name, filename is the value written to the
    ''' layer's L*DF attribute, pathname is the .bif or .aif found on disk or empty, and layer stays
    ''' 0 until check_for_clashes or import_drawings stores a layer link.
    ''' </summary>
    Public Structure drawing_record_t
        Dim drawing_name As String
        Dim filename As String
        Dim pathname As String
        Dim layer As Short
        Dim replace_drawing As Boolean
    End Structure
    ''' <summary>
    ''' Rows 0 to drawing_list_count - 1 are valid; phase_list entries refer to rows by index, so
    ''' rows must never be removed or reordered once added.
    ''' </summary>
    Private drawing_list() As drawing_record_t
    Private drawing_list_count As Integer

    ''' <summary>
    ''' Holds the name of the drawing whose file was not found, set just before the missing-file
    ''' dialog is shown.
    ''' </summary>
    Public missing_drawing_name As String
    ''' <summary>
    ''' When True, add_drawing_check skips the missing-file dialog and only logs the missing file.
    ''' </summary>
    Public ignore_missing_drawings As Boolean

    ''' <summary>
    ''' The clashing fields carry one clash to ReplaceForm and back: the two name fields are filled
    ''' before the dialog, and clashing_replace_layer is copied into the drawing's replace_drawing
    ''' afterwards. Import_Data and open_BifFile set clashing_ask_again to True; if it is False the
    ''' dialog is skipped and the last clashing_replace_layer value is reused.
    ''' </summary>
    Public clashing_drawing_name As String
    Public clashing_fgb_name As String
    Public clashing_replace_layer As Boolean
    Public clashing_ask_again As Boolean

    ''' <summary>
    ''' True from the creation of an assembly in read_CIF until the first line that is neither a
    ''' member nor a rep line; FindMember only captures hooks while it is set.
    ''' </summary>
    Public assemblyOrigin As Boolean = False

    ''' <summary>
    ''' Returns the drawing_list index for a drawing name and file pair, adding a row the first time
    ''' the pair is seen. Repeated pairs return the existing index, so phases from several windows
    ''' share one row. The lookup compares the raw name, while the disk search uses the name after
    ''' filter_name. A drawing whose file is missing is still added, with an empty pathname, after
    ''' the optional warning dialog.
    ''' </summary>
    Public Function add_drawing_check(ByRef drawing_name As String, ByRef filename As String) As Integer
        Dim fixed_drawing_name As String
        Dim x As Integer
        Dim tmpStr As String
        Dim pathname As String

        filter_name(fixed_drawing_name, drawing_name)

        For x = 0 To drawing_list_count - 1
            If drawing_list(x).filename = filename And drawing_list(x).drawing_name = drawing_name Then
                add_drawing_check = x
                Exit Function
            End If
        Next x

        ' A .bif in the transfer folder is preferred; the .aif is only tried when Dir finds no
        ' .bif of that name.
        pathname = td_path & fixed_drawing_name & ".bif"

        ' Dir returns an empty string when no file matches the path.
        tmpStr = Dir(pathname)
        If tmpStr = "" Then
            pathname = td_path & fixed_drawing_name & ".aif"
            tmpStr = Dir(pathname)
            If tmpStr = "" Then
                debug_msg(0, "No .bif/.aif file found for " & drawing_name)
                missing_drawing_name = drawing_name
                pathname = ""

                ' A missing file only warns; the drawing is still added to the list, with no file,
                ' so import_drawings creates its layer empty.
                If ignore_missing_drawings = False Then
                    NoBIFFORM.DefInstance.ShowDialog()
                End If
            End If
        End If

        On Error GoTo 0

        ' Grows the upper bound to count + 1, so index drawing_list_count is always in range for
        ' the writes below.
        ReDim Preserve drawing_list(drawing_list_count + 1)


        drawing_list(drawing_list_count).drawing_name = drawing_name
        drawing_list(drawing_list_count).filename = filename
        drawing_list(drawing_list_count).pathname = pathname

        ' The new row's index is returned before the count moves past it: when two rows exist, the
        ' next new drawing gets index 2 and the count becomes 3.
        add_drawing_check = drawing_list_count
        drawing_list_count = drawing_list_count + 1
    End Function


    ' Creates photos from the window list for each multiplot.
    Public Sub build_photos()
        ' Each multiplot becomes one saved view holding one photo per entry in its slice of
        ' xmp_window_list. Source windows are matched by name against window_list and referenced
        ' by the path or name build_windows saved them under, so build_windows must run first. The
        ' photo's source extent and x-axis pair come from the entry's source block when it has
        ' one, otherwise from the window definition and the entry's own pair.
        Dim x, w, xw As Integer
        Dim rot_angle As Double
        Dim src_name As String
        Dim dest_ext As Informatix.MGDS.Cad.DblExtent
        Dim rot_ref, rot_vec As Informatix.MGDS.Cad.Vector
        Dim quality As Informatix.MGDS.Quality
        Dim rot_xax As Double
        Dim src_ext As Informatix.MGDS.Cad.DblExtent

        For x = 0 To xmultiplot_list_count - 1
            debug_msg(1, "Creating Photo Window " & xmultiplot_list(x).xmultiplot_name)

            ' Each multiplot gets a fresh window in millimetre user units before any photo is
            ' placed in it.
            Call Informatix.MGDS.Cad.CreateWnd()
            Call Informatix.MGDS.Cad.WindowArrange(Informatix.MGDS.Arrange.ARRANGE_SAME)
            Call Informatix.MGDS.Cad.SetUnits("mm", Informatix.MGDS.Units.u_user)

            Dim multiplotName As String
            ' In MGDS 3.62 or later, view names are the same as WND file names
            multiplotName = w_alias_dir & xmultiplot_list(x).xmultiplot_name & ".WND"

            ' On WorkStationOS the view is saved to a .WND file in the window alias folder; on
            ' other systems it becomes a named view with the multiplot name.
            Informatix.MGDS.Cad.SaveView()
            If mgds_sys = Informatix.MGDS.Sys.s_WorkStationOS Then
                Call Informatix.MGDS.Cad.SaveAs(multiplotName)
            Else
                Call Informatix.MGDS.Cad.NameSetWnd(xmultiplot_list(x).xmultiplot_name)
            End If

            Dim windowPath As String
            For w = 0 To xmultiplot_list(x).windows.count - 1
                ' xw is the absolute index into xmp_window_list: a multiplot with offset 4 gives
                ' entry 5 for w = 1.
                xw = w + xmultiplot_list(x).windows.offset

                quality = Informatix.MGDS.Quality.Q_COLOR_100

                ' The reference point, vector and rotation angle stay zero for every photo; only
                ' the x-axis angle rot_xax differs between photos.
                rot_ref.x = 0
                rot_ref.y = 0
                rot_ref.z = 0

                rot_vec.x = 0
                rot_vec.y = 0
                rot_vec.z = 0

                rot_angle = 0
                ' rot_xax is derived from the entry's x-axis pair read from the .xmp, second value
                ' first; it is replaced below when the entry names a source window.
                rot_xax = atan2(xmp_window_list(xw).rotation(1), xmp_window_list(xw).rotation(0))

                ' A named source window supplies both the rotation pair and, through
                ' find_source_window, the entry's own source_extent; otherwise the window's name
                ' and its .wdf extent are used.
                If xmp_window_list(xw).source_window_name <> "" Then

                    find_source_window(xmp_window_list(xw).source_window_name, src_name, src_ext.x1, src_ext.y1, src_ext.x2, src_ext.y2, xw)

                    rot_xax = atan2(xmp_window_list(xw).source_rotation(1), xmp_window_list(xw).source_rotation(0))

                    If mgds_sys = Informatix.MGDS.Sys.s_WorkStationOS Then
                        ' The photo source is the .WND path on WorkStationOS and the bare view
                        ' name elsewhere, matching how build_windows saved the window.
                        windowPath = w_alias_dir & src_name & ".WND"
                    Else
                        windowPath = src_name
                    End If
                Else
                    find_source_window(xmp_window_list(xw).window_name, src_name, src_ext.x1, src_ext.y1, src_ext.x2, src_ext.y2, xw)

                    If mgds_sys = Informatix.MGDS.Sys.s_WorkStationOS Then
                        windowPath = w_alias_dir & src_name & ".WND"
                    Else
                        windowPath = src_name
                    End If
                End If

                ' The destination rectangle is the corner pair read from the .xmp block for this
                ' entry.
                dest_ext.x1 = xmp_window_list(xw).extent.x1
                dest_ext.y1 = xmp_window_list(xw).extent.y1
                dest_ext.x2 = xmp_window_list(xw).extent.x2
                dest_ext.y2 = xmp_window_list(xw).extent.y2

                Call Informatix.MGDS.Cad.CreatePhotoLV(quality, rot_ref, rot_vec, rot_angle, rot_xax, src_ext, windowPath, dest_ext)
            Next
            Call Informatix.MGDS.Cad.DrawExtent()

            ' SaveView runs again after all photos are placed and before the window or view is
            ' closed.
            Informatix.MGDS.Cad.SaveView()

            If mgds_sys = Informatix.MGDS.Sys.s_WorkStationOS Then
                Call Informatix.MGDS.Cad.CloseWindow(Informatix.MGDS.Save.sav_Nos)
            Else
                Call Informatix.MGDS.Cad.CloseView()
            End If
        Next
    End Sub

    ' Reads each window definition from the window list, creates a window, and builds the required
    ' list of displayed phases (with link modifiers etc). Saves the window with the name from the
    ' window definition.
    Public Sub build_windows()
        ' For each window definition one CAD window is made with one linked phase per entry in its
        ' phase_list slice, so phase numbers run from 1 to count in .wdf order. Each phase links
        ' the drawing's layer, which import_drawings must already have stored in drawing_list. The
        ' window is then zoomed to its extent and saved under fixed_name, the name build_photos
        ' later uses as a source.
        Dim x As Integer
        Dim y As Integer, z As Integer
        Dim abs_ph_no As Integer

        Dim incexc_list As String
        Dim dispLink As Short
        Dim mod_link As Integer
        Dim ph_stat As Informatix.MGDS.PhStat

        For x = 0 To window_list_count - 1
            debug_msg(1, "Creating Window " & window_list(x).fixed_name)

            Informatix.MGDS.Cad.CreateWnd()
            Call Informatix.MGDS.Cad.WindowArrange(Informatix.MGDS.Arrange.ARRANGE_SAME)
            Call Informatix.MGDS.Cad.SetUnits("mm", Informatix.MGDS.Units.u_user)

            ' Axes scale is fixed at 1 while windows are built; Import_Data applies userScale
            ' again after build_photos.
            Call Informatix.MGDS.Cad.SetAxesScale(1)

            For y = 0 To window_list(x).phases.count - 1
                ' abs_ph_no indexes the shared phase_list, while y is the 0-based position of the
                ' phase within this window.
                abs_ph_no = y + window_list(x).phases.offset

                dispLink = drawing_list(phase_list(abs_ph_no).drawing_index).layer

                ' If modhue is negative, use pen from relative phase nummber, otherwise
                ' modhue is a cif for generating a graphic from a fgb.
                If phase_list(abs_ph_no).modhue < 0 Then
                    ' Pens cycle from 1 to 30: with a negative modhue the 31st phase (y = 30) gets
                    ' 30 Mod 30 + 1 = 1 again, and a modhue of 45 gives 45 Mod 30 + 1 = 16.
                    mod_link = y Mod 30 + 1
                Else
                    mod_link = phase_list(abs_ph_no).modhue Mod 30 + 1
                End If

                debug_msg(2, "Linking layer " & Str(dispLink) & ", pen " & Str(mod_link))

                Call Informatix.MGDS.Cad.CreateLinkedLayer(dispLink, mod_link)
                If mgds_sys = Informatix.MGDS.Sys.s_WorkStationOS Then
                    Call Informatix.MGDS.Cad.OwnLayer(dispLink)
                End If

                ' Phase numbers are 1-based while y starts at 0, so y + 1 is the phase just
                ' linked; a False result goes to conversation_error.
                If Informatix.MGDS.Cad.CurPhaseNum(y + 1) = False Then
                    conversation_error()
                End If

                ' read_wdf stores False for 'I' and True for 'V', and False equals 0 here, so 'I'
                ' phases get phstat_OnLayVi while 'V' phases take the E, H or B drawing status
                ' read from the .wdf.
                If phase_list(abs_ph_no).phase_visibility = 0 Then
                    ph_stat = Informatix.MGDS.PhStat.phstat_OnLayVi
                Else
                    ph_stat = phase_list(abs_ph_no).drawing_status
                End If

                Call Informatix.MGDS.Cad.CurPhaseStatus(ph_stat)

                ' Following block handles style name overrides between schlib and proj files.
                If phase_list(abs_ph_no).forced_linestyle <> "<none>" Then
                    Try
                        Call Informatix.MGDS.Cad.CurPhaseLStyle(phase_list(abs_ph_no).forced_linestyle)
                    Catch err As Exception
                        debug_msg(1, "Style override " & phase_list(abs_ph_no).forced_linestyle & ", not available in project")
                    End Try
                End If

                If phase_list(abs_ph_no).forced_charstyle <> "<none>" Then
                    Try
                        Call Informatix.MGDS.Cad.CurPhaseCStyle(phase_list(abs_ph_no).forced_charstyle)
                    Catch err As Exception
                        debug_msg(1, "Style override " & phase_list(abs_ph_no).forced_charstyle & ", not available in project")
                    End Try
                End If

                ' A forced pen of -1 means no pen override.
                If phase_list(abs_ph_no).forced_pen <> -1 Then
                    Call Informatix.MGDS.Cad.CurPhasePen(phase_list(abs_ph_no).forced_pen)
                End If

                ' The filter text lists every exclusion as "NOT wildcard" first, then every
                ' inclusion, each ended by CR LF: exclusion DOOR* and inclusion WALL* give "NOT
                ' DOOR*" CRLF "WALL*" CRLF, and a phase with neither passes an empty string.
                incexc_list = ""

                For z = phase_list(abs_ph_no).exclusions.offset To phase_list(abs_ph_no).exclusions.offset + phase_list(abs_ph_no).exclusions.count - 1
                    incexc_list = incexc_list & "NOT " & exclusion_list(z).wildcard & vbCr & vbLf
                Next

                For z = phase_list(abs_ph_no).inclusions.offset To phase_list(abs_ph_no).inclusions.offset + phase_list(abs_ph_no).inclusions.count - 1
                    incexc_list = incexc_list & inclusion_list(z).wildcard & vbCr & vbLf
                Next

                Call Informatix.MGDS.Cad.CurPhaseInc(incexc_list)
            Next

            ' Corners are passed as (x1, y2) then (x2, y1), that is low x with high y first and
            ' high x with low y second.
            Call Informatix.MGDS.Cad.ZoomArea(window_list(x).extent.x1, window_list(x).extent.y2, window_list(x).extent.x2, window_list(x).extent.y1, 0)

            Dim windowName As String
            windowName = w_alias_dir & window_list(x).fixed_name & ".WND"

            Informatix.MGDS.Cad.SaveView()

            ' On WorkStationOS the window is written as a .WND file in the window alias folder and
            ' closed with saving; on other systems the view is named fixed_name.
            If mgds_sys = Informatix.MGDS.Sys.s_WorkStationOS Then
                Call Informatix.MGDS.Cad.SaveAs(windowName)
                Call Informatix.MGDS.Cad.CloseWindow(Informatix.MGDS.Save.sav_Yes)
            Else
                ' If the view name is already in use the window is closed with sav_Yes instead of
                ' failing; any other API error is rethrown to the caller's handler.
                Try
                    Call Informatix.MGDS.Cad.NameSetWnd(window_list(x).fixed_name)
                    Call Informatix.MGDS.Cad.CloseView()
                Catch ae As Informatix.MGDS.ApiException
                    ' Error 1122: Name already exists in View
                    If ae.ErrorOccurred(Informatix.MGDS.AppErrorType.ae_App, Informatix.MGDS.AppError.MGDS_NAME_IN_USE) Then
                        Call Informatix.MGDS.Cad.CloseWindow(Informatix.MGDS.Save.sav_Yes)
                    Else
                        Throw
                    End If
                End Try
            End If
        Next
    End Sub

    ' Checks each drawing in the project for its associated layer (if it exists), and prompts
    ' the user what to do (i.e merge in or replace).
    Public Sub check_for_clashes()
        ' Marks each drawing that already has a layer in the project by storing that layer link
        ' and the replace choice, so import_drawings merges or replaces rather than creating a
        ' layer. On Windows the session's layers are matched by name, and a match counts only when
        ' an object in it yields an L*DF value, the attribute import_drawings writes. Elsewhere
        ' the project file is searched with FindFirstPrjLayer, and any result above 0 counts. An
        ' API error aborts the transfer.
        Dim conv As New Informatix.MGDS.Conversation()
        Dim x As Integer

        Try
            Dim layerName, baseName As String
            Dim layerIndex As Integer

            If mgds_sys = Informatix.MGDS.Sys.s_Windows Then
                ' The conversation is started only on Windows, while the Finally block stops it on
                ' every path.
                conv.Start(mgds_sessionId(0), 30000)

                For x = 0 To drawing_list_count - 1
                ' All layers are scanned once per drawing; the first layer with an equal name ends
                ' the scan whether or not it turns out to be a clash.
                If Informatix.MGDS.Cad.LayerScanStart("*", layerName, layerIndex) Then
                    Do
                        If layerName = drawing_list(x).drawing_name Then
                            If Informatix.MGDS.Cad.ObjectScanLayer(layerIndex, "", "**", Informatix.MGDS.ScanMode.scan_All, New Informatix.MGDS.Cad.Vector(0, 0, 0), New Informatix.MGDS.Cad.Vector(0, 0, 0)) Then
                                Try
                                    ' If the attribute cannot be read, the ApiException is
                                    ' swallowed and the drawing keeps layer 0, so import_drawings
                                    ' creates a new layer for it.
                                    Informatix.MGDS.Cad.GetAttVal("L*DF", baseName)

                                    debug_msg(1, "Drawing " & drawing_list(x).drawing_name & " found in layer " & layerIndex & " in project " & project_file)


                                    ' The dialog is shown only while clashing_ask_again is True;
                                    ' otherwise the clashing_replace_layer value left by an
                                    ' earlier answer is applied as it stands.
                                    If clashing_ask_again = True Then
                                        clashing_drawing_name = drawing_list(x).drawing_name
                                        clashing_fgb_name = drawing_list(x).filename
                                        ReplaceForm.DefInstance.ShowDialog()
                                    End If

                                    drawing_list(x).layer = layerIndex
                                    drawing_list(x).replace_drawing = clashing_replace_layer
                                Catch ae As Informatix.MGDS.ApiException
                                End Try
                            End If

                            Exit Do
                        End If
                    Loop While Informatix.MGDS.Cad.LayerNext(layerName, layerIndex)
                End If
                Next
            Else
                Call Informatix.MGDS.CF.Initialise()

                Dim layerLink As Integer

                For x = 0 To drawing_list_count - 1
                    baseName = Left(drawing_list(x).filename, 132)
                    ' A positive link means the project already holds a layer with this drawing
                    ' name matching the "*DF" pattern.
                    layerLink = Informatix.MGDS.CF.FindFirstPrjLayer(project_file, drawing_list(x).drawing_name, "*DF", Nothing)

                    If layerLink > 0 Then
                        debug_msg(1, "Drawing " & drawing_list(x).drawing_name & " found in layer " & layerLink & " in project " & project_file)

                        If clashing_ask_again = True Then
                            clashing_drawing_name = drawing_list(x).drawing_name
                            clashing_fgb_name = drawing_list(x).filename
                            ReplaceForm.DefInstance.ShowDialog()
                        End If

                        drawing_list(x).layer = layerLink
                        drawing_list(x).replace_drawing = clashing_replace_layer
                    End If
                Next

                ' The CF session stays open across all drawings and is shut down once after the
                ' loop.
                Call Informatix.MGDS.CF.Shutdown()
            End If
        Catch ae As Informatix.MGDS.ApiException
            ' Any API error during the scan is logged and ends the transfer.
            debug_msg(0, "Unable to initiate layer scan of project")
            transfer_abort("Unable to initiate layer scan of project")
        Finally
            conv.Stop()
        End Try
    End Sub

    ' Searches the newly created window list (winow_list) for the window with the name 'window'. Returns the fixed name and
    ' source extents.
    Public Sub find_source_window(ByRef window As String, ByRef fixed_name As String, ByRef xl As Double, ByRef yl As Double, ByRef xh As Double, ByRef yh As Double, ByVal xw As Integer)
        ' Scans every window without stopping early, so with duplicate names the last match sets
        ' the outputs; when nothing matches, fixed_name and the four extents keep whatever values
        ' the caller passed in. When multiplot entry xw has a source block, the extent comes from
        ' that entry even though the name is still matched against window_list.
        Dim x As Integer

        For x = 0 To window_list_count - 1
            If window_list(x).window_name = window Then
                fixed_name = window_list(x).fixed_name
                ' When multiplot entry xw names a source window, the source extent read from the
                ' multiplot file is used instead of the window's own extent.
                If xmp_window_list(xw).source_window_name = "" Then
                    xl = window_list(x).extent.x1
                    yl = window_list(x).extent.y1
                    xh = window_list(x).extent.x2
                    yh = window_list(x).extent.y2
                Else
                    xl = xmp_window_list(xw).source_extent.x1
                    yl = xmp_window_list(xw).source_extent.y1
                    xh = xmp_window_list(xw).source_extent.x2
                    yh = xmp_window_list(xw).source_extent.y2
                End If
            End If
        Next
    End Sub

    ' Opens the project specified in the argument
    ' Displays a box containing a list of available window and layer aliases to
    ' the user. Once user has selected an alias, it is stored in w_alias_name
    ' (window alias) or l_alias_name (layer alias) for use in the rest of the
    ' transfer.
    Public Sub select_import_alias(ByRef project_file As String)
        ' Called only on WorkStationOS. Opens the project database, lists window aliases in
        ' AliasForm, and takes the choice as w_alias_name, resolving it to an absolute folder in
        ' w_alias_dir; then lists layer aliases and takes the second choice as l_alias_name for
        ' CreateLayer. Both choices are read from aliasName after each dialog closes, so the form
        ' has to leave the selection there; otherwise aliasName holds the last name read by the
        ' listing loop.
        Dim aliasIter, prj As Integer
        Dim dir_name As String

        debug_msg(1, "Selected project is " & project_file)

        ' no need to localise since projects are always English
        prj = Informatix.MGDS.CF.DBOpen(project_file)

        ' DBOpen returns -1 when the project cannot be opened, and the transfer is aborted.
        If prj = -1 Then
            transfer_abort("Error opening database")
        End If

        AliasForm.DefInstance.alias_list.Items.Clear()
        AliasForm.DefInstance.alias_list.Text = ""
        aliasIter = Informatix.MGDS.CF.QAliasOpen(prj, True, "*", Informatix.MGDS.AliasName.en_Window)

        If Informatix.MGDS.CF.QAliasHasCurrentRecord(aliasIter) Then
            Do
                Informatix.MGDS.CF.QAliasGetName(aliasIter, aliasName)

                ' no need to localise since projects are always English
                Informatix.MGDS.CF.DBAliasDeref(prj, aliasName, Informatix.MGDS.AliasName.en_Window, Nothing, dir_name)
                AliasForm.DefInstance.alias_list.Items.Add(aliasName)
            Loop While Informatix.MGDS.CF.QAliasMoveNext(aliasIter)
        End If

        AliasForm.DefInstance.alias_list.SelectedIndex = 0
        AliasForm.DefInstance.Text = "Window Alias Names"
        AliasForm.DefInstance.Frame1.Text = "Select an alias to import Windows into"
        AliasForm.DefInstance.Enabled = True

        AliasForm.DefInstance.ShowDialog()

        ' The chosen window alias is dereferenced again here; dir_name from the listing loop
        ' belongs to the last alias listed, not to the selection.
        w_alias_name = aliasName

        ' no need to localise since projects are always English
        Informatix.MGDS.CF.DBAliasDeref(prj, w_alias_name, Informatix.MGDS.AliasName.en_Window, Nothing, dir_name)
        ' The trailing separator lets build_windows and build_photos append a window name and
        ' ".WND" directly.
        Informatix.MGDS.CF.DBMakeAbsolute(prj, dir_name, w_alias_dir)
        w_alias_dir = w_alias_dir & "\"

        Informatix.MGDS.CF.QAliasClose(aliasIter)

        debug_msg(1, "Selected Window alias is " & w_alias_name)
        debug_msg(1, "Alias physical location is " & w_alias_dir)

        AliasForm.DefInstance.alias_list.Items.Clear()
        AliasForm.DefInstance.alias_list.Text = ""

        ' Cleared so the layer dialog does not start with the window alias still in aliasName.
        aliasName = ""

        aliasIter = Informatix.MGDS.CF.QAliasOpen(prj, True, "*", Informatix.MGDS.AliasName.en_Layer)
        If Informatix.MGDS.CF.QAliasHasCurrentRecord(aliasIter) Then
            Do
                Informatix.MGDS.CF.QAliasGetName(aliasIter, aliasName)

                ' no need to localise since projects are always English
                Informatix.MGDS.CF.DBAliasDeref(prj, aliasName, Informatix.MGDS.AliasName.en_Layer, Nothing, dir_name)

                AliasForm.DefInstance.alias_list.Items.Add(aliasName)
            Loop While Informatix.MGDS.CF.QAliasMoveNext(aliasIter)
        End If

        Informatix.MGDS.CF.QAliasClose(aliasIter)

        ' The database is closed before the layer dialog, so no database handle stays open while
        ' the user chooses.
        Informatix.MGDS.CF.DBClose(prj)

        AliasForm.DefInstance.alias_list.SelectedIndex = 0
        AliasForm.DefInstance.Text = "Layer Alias Names"
        AliasForm.DefInstance.Frame1.Text = "Select an alias to import layers into"
        AliasForm.DefInstance.Enabled = True

        AliasForm.DefInstance.ShowDialog()

        l_alias_name = aliasName

        debug_msg(2, "Selected layer alias is " & l_alias_name)
    End Sub

    ' Prompts user for the location of a .tdf file, then calls each subroutine in turn.
    Public Sub Import_Data()
        ' Runs a whole .tdf import. tdf records are read and expanded first and clashes resolved
        ' before the CAD conversation starts. Inside the conversation import_drawings must precede
        ' build_windows, which links the layers it stores, and build_windows must precede
        ' build_photos, which uses the saved windows. Cancelling the file dialog aborts the
        ' transfer.
        Dim tdf_name As String
        Dim conv As Informatix.MGDS.Conversation

        ' Reset to True so the replace dialog is shown for clashes found in this run.
        clashing_ask_again = True

        ' The log file number is reserved before the dialog; the log itself is opened only after a
        ' .tdf is chosen.
        logfile = FreeFile()

        With StatusForm.DefInstance.SelectTDF
            .DefaultExt = "tdf"
            .CheckPathExists = True
            .CheckFileExists = True
            .FileName = ""
            .Title = "Select Transfer Definition File"
            .Filter = "Transfer Definition Files (*.tdf)|*.tdf"
            .FilterIndex = 1
            .ShowDialog()
        End With

        tdf_name = StatusForm.DefInstance.SelectTDF.FileName

        If tdf_name <> "" Then
            ' Keeps only the file name. td_path below keeps the folder with its trailing
            ' separator, and the .wdf, .xmp and drawing files are looked up there.
            tdf_name = Mid(tdf_name, InStrRev(tdf_name, IO.Path.DirectorySeparatorChar) + 1)
            td_path = StatusForm.DefInstance.SelectTDF.FileName

            If td_path <> "" Then 'User wants to process transfer definition file
                ' Keeps everything up to and including the last separator: "C:\jobs\site.tdf"
                ' gives td_path "C:\jobs\" and tdf_name "site.tdf".
                td_path = Mid(td_path, 1, InStrRev(td_path, IO.Path.DirectorySeparatorChar))
                ' The log is named after the .tdf up to its first dot and placed beside it, so
                ' "site.tdf" and "site.v2.tdf" both log to "site.log".
                FileOpen(logfile, td_path & Left(tdf_name, InStr(tdf_name, ".") - 1) & ".log", OpenMode.Output)
                logfile_open = 1
                debug_msg(1, "Selected transfer definition file " & td_path & tdf_name)

                If mgds_sys = Informatix.MGDS.Sys.s_WorkStationOS Then
                    select_import_alias(project_file)
                Else
                    ' Off WorkStationOS no alias is chosen, and CreateLayer later receives Nothing
                    ' as the layer alias.
                    w_alias_name = Nothing
                    l_alias_name = Nothing
                End If

                read_tdf(td_path & tdf_name)

                process_tdf()

                ' check_for_clashes runs before this conversation starts and manages its own
                ' conversation on Windows.
                check_for_clashes()
                conv = New Informatix.MGDS.Conversation()
                Try
                    conv.Start(mgds_sessionId(0), 30000)

                    ' If the project does not contain CURPHASE, set up the table.
                    check_for_style_table()

                    ' Do we need to worry about existing symbols with a symbol id (colour)
                    ' greater than the one specified for LinkColourTable? We would need to
                    ' resymbolise them in the .bif files. My feeling is that, if we come upon
                    ' a project which has symbols with colour > the TEC limit, then we must
                    ' be talking about bored customers who will then come bored of niggling
                    ' little bugs in strange corners of the product.

                    Call Informatix.MGDS.Cad.ScreenUpdateMode(Informatix.MGDS.ScreenUpdate.Su_Off)

                    ' Layers are no longer created from the .tdf file.
                    ' Instead, the drawing list is scanned for presence, and optionally
                    ' renamed. Drawings (layers) that do not exist in the project are
                    ' created and filled in from the .bif file.
                    import_drawings()
                    ' build_windows reads drawing_list layer links filled by import_drawings, and
                    ' build_photos reads the windows build_windows saved.
                    build_windows()
                    build_photos()

                    ' save models at user scale
                    Informatix.MGDS.Cad.SetAxesScale(userScale)
                Catch ae As Informatix.MGDS.ApiException
                    ' Any API error in these steps shows a message and aborts; the Finally block
                    ' still stops the conversation.
                    MsgBox("Conversation error, aborting.", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "GDS Transfer")
                    transfer_abort("Conversation error, aborting.")
                Finally
                    conv.Stop()
                End Try

                FileClose(logfile)

                transfer_end()
            End If
        Else
            debug_msg(1, "User pressed Cancel when asked to select a TDF - Exiting...")
            MsgBox("No transfer definition file selected", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "GDS Transfer")
            transfer_abort("No transfer definition file selected")
        End If
    End Sub

    ''' <summary>
    ''' Loads each drawing_list row into a project layer through one temporary window. Rows already
    ''' holding a layer link are linked into the window, their phase made current and editable, and
    ''' their file is opened into that layer with the replace choice. Other rows get a new layer
    ''' under l_alias_name, filled from the file when there is one. Every row then gets its L*DF
    ''' attribute written, and its .cif read when it has a file.
    ''' </summary>
    Public Sub import_drawings()
        Dim x, lay_link, ph_no As Integer
        Dim tdfWinName As String
        Dim cifName As String

        ' tempWndStatus lets this routine and open_BifFile share one temporary window; it is
        ' cleared again at the end.
        If Not tempWndStatus Then
            debug_msg(2, "Creating temporary window")
            Call Informatix.MGDS.Cad.CreateWnd()
            tempWndStatus = True
        End If

        ' The temporary window's name is kept so that, off WorkStationOS, it can be deleted by
        ' name afterwards.
        Informatix.MGDS.Cad.GetSetWndName(tdfWinName)
        Call Informatix.MGDS.Cad.WindowArrange(Informatix.MGDS.Arrange.ARRANGE_SAME)
        Call Informatix.MGDS.Cad.SetUnits("mm", Informatix.MGDS.Units.u_user)

        ' The userScale read here is applied again at the end of Import_Data, after build_windows
        ' has set the scale to 1.
        Call Informatix.MGDS.Cad.GetSetAxesScale(userScale)

        For x = 0 To drawing_list_count - 1
            If drawing_list(x).layer > 0 Then
                If drawing_list(x).replace_drawing Then
                    debug_msg(1, "Replacing drawing " & drawing_list(x).drawing_name)
                Else
                    debug_msg(1, "Merging drawing " & drawing_list(x).drawing_name)
                End If

                lay_link = drawing_list(x).layer
                Call Informatix.MGDS.Cad.CreateLinkedLayer(lay_link, 1)

                ' Not an error if fails - test object 1 until current phase gets to the required link
                ph_no = 1

                ' Phases are tried from 1 upward until the current phase's link equals lay_link:
                ' if the linked layer sits in phase 3, phases 1 and 2 are selected first. A phase
                ' number that cannot be selected goes to conversation_error.
                If Informatix.MGDS.Cad.CurPhaseNum(ph_no) = False Then conversation_error()

                While Informatix.MGDS.Cad.GetCurPhaseLink() <> lay_link
                    ph_no = ph_no + 1
                    If Informatix.MGDS.Cad.CurPhaseNum(ph_no) = False Then conversation_error()
                End While

                ' On WorkStationOS, failure to take ownership of the existing layer ends the
                ' transfer.
                If mgds_sys = Informatix.MGDS.Sys.s_WorkStationOS Then
                    Try
                        Call Informatix.MGDS.Cad.OwnLayer(lay_link)
                    Catch ae As Informatix.MGDS.ApiException
                        debug_msg(0, "Unable to gain ownership to layer " & lay_link)
                        transfer_abort("Unable to gain ownership to layer " & lay_link)
                    End Try
                End If

                ' The phase is set to editable before the file is opened into its layer.
                Call Informatix.MGDS.Cad.CurPhaseStatus(Informatix.MGDS.PhStat.phstat_OnLayEd)

                If drawing_list(x).pathname <> "" Then
                    If drawing_list(x).replace_drawing Then
                        ' The replace choice from the clash dialog is passed as the third
                        ' argument, True for replace and False for merge.
                        Call Informatix.MGDS.Cad.OpenBifInLayer(drawing_list(x).pathname, lay_link, True)
                    Else
                        Call Informatix.MGDS.Cad.OpenBifInLayer(drawing_list(x).pathname, lay_link, False)
                    End If
                End If
            Else
                debug_msg(1, "Importing drawing " & drawing_list(x).drawing_name)

                ' l_alias_name is Nothing off WorkStationOS, where no alias is selected.
                Call Informatix.MGDS.Cad.CreateLayer(drawing_list(x).drawing_name, l_alias_name)
                lay_link = Informatix.MGDS.Cad.GetSetLayLink()

                If drawing_list(x).pathname <> "" Then
                    Call Informatix.MGDS.Cad.OpenBifInLayer(drawing_list(x).pathname, lay_link, True)
                End If

                ' Stored so build_windows can link this layer into every window that shows the
                ' drawing.
                drawing_list(x).layer = lay_link
            End If

            Call Informatix.MGDS.Cad.CurLayLink(lay_link)
            Call Informatix.MGDS.Cad.CurLayName(drawing_list(x).drawing_name)

            Call Informatix.MGDS.Cad.SetLayer(lay_link)

            Dim dfname As String
            ' The file name is cut to 132 characters and written to L*DF on object link 1;
            ' check_for_clashes reads this attribute on a later import to recognise the layer. API
            ' errors here are ignored.
            dfname = Left(drawing_list(x).filename, 132)
            Try
                Call Informatix.MGDS.Cad.CurObjLink(1)
                Call Informatix.MGDS.Cad.AttVal("L*DF", dfname)
            Catch ae As Informatix.MGDS.ApiException
            End Try


            ' Read the associated CIF file created by GDS 4.81 bifout.
            ' The CIF file has the same name as the .bif file.
            ' Replaces the last three characters of the path, so "plan.bif" and "plan.aif" both
            ' give "plan.cif"; a drawing with no file has none.
            If drawing_list(x).pathname <> "" Then
                cifName = Mid(drawing_list(x).pathname, 1, Len(drawing_list(x).pathname) - 3) & "cif"
                read_CIF(cifName, lay_link)
            End If

            ' On WorkStationOS each layer is disowned with sav_Nos and then deleted from the
            ' window with sav_Yes before the next row is handled.
            If mgds_sys = Informatix.MGDS.Sys.s_WorkStationOS Then
                Call Informatix.MGDS.Cad.DisownLayer(lay_link, Informatix.MGDS.Save.sav_Nos)
                Call Informatix.MGDS.Cad.DeleteLayer(lay_link, Informatix.MGDS.Save.sav_Yes)
            End If
        Next

        ' Delete temp window
        debug_msg(1, "Deleting temporary window")
        ' The temporary window is closed on WorkStationOS, or deleted by the name recorded at the
        ' start elsewhere.
        If mgds_sys = Informatix.MGDS.Sys.s_WorkStationOS Then
            Call Informatix.MGDS.Cad.CloseWindow(Informatix.MGDS.Save.sav_Yes)
        Else
            Call Informatix.MGDS.Cad.DeleteWndName(tdfWinName)
        End If
        tempWndStatus = False
    End Sub


    ' Searches the newly created transfer definition list for the drawings used in
    ' each window, and calls add_drawing_check, so that adds the drawings into 
    ' the drawing list.
    Public Sub process_tdf()
        ' Expands the transfer_defns records in file order: window records read a .wdf, which also
        ' registers its drawings; drawing records register one drawing directly; xmultiplot
        ' records read a .xmp. Any other type aborts the transfer.
        Dim x As Integer
        Dim dr As String
        Dim f As String
        Dim pos As Integer

        For x = 0 To transfer_defn_cnt - 1
            Select Case transfer_defns(x).entity_type
                Case 0
                    debug_msg(1, "Reading window definition " & transfer_defns(x).entity_name)

                    read_wdf(transfer_defns(x).entity_name)
                Case 1
                    debug_msg(1, "Importing drawing " & transfer_defns(x).entity_name)

                    pos = InStr(transfer_defns(x).entity_name, " ")
                    dr = Trim(Left(transfer_defns(x).entity_name, pos))
                    f = Trim(Mid(transfer_defns(x).entity_name, pos))

                    status = add_drawing_check(dr, f)
                Case 2
                    debug_msg(1, "Importing xmultiplot " & transfer_defns(x).entity_name)

                    read_xmp(transfer_defns(x).entity_name)
                Case Else
                    debug_msg(1, "Bad transfer entity_type " & Str(transfer_defns(x).entity_type))
                    MsgBox("Internal error - bad transfer entity type", MsgBoxStyle.Exclamation, "GDS transfer")
                    transfer_abort("Internal error - bad transfer entity type")
            End Select
        Next
    End Sub

    ' Reads the project file specified as an input argument into the lists above to
    ' be used later in the transfer only once the project has been selected.
    Public Sub read_tdf(ByRef filename As String)
        ' Resets the counts of the window, multiplot window, multiplot, phase, drawing and
        ' transfer lists, then reads the .tdf line by line into transfer_defns. Blank lines are
        ' skipped. A record type is found from the line's leading word, matched
        ' case-insensitively: "window" gives 0, "drawing" 1, "xmultiplot" 2. Unknown records and
        ' records without a name abort.
        Dim line As String
        Dim type As Integer
        Dim spc As Integer
        Dim fileno As Integer
        Dim name As String

        ReDim window_list(0)
        window_list_count = 0

        ReDim xmp_window_list(0)
        xmp_window_list_count = 0
        xmultiplot_list_count = 0
        phase_list_count = 0

        ReDim drawing_list(0)
        drawing_list_count = 0

        ReDim transfer_defns(0)
        transfer_defn_cnt = 0

        debug_msg(1, "Processing tdf file " & filename)

        fileno = FreeFile()

        FileOpen(fileno, filename, OpenMode.Input, , , 80)

        Do Until EOF(fileno)
            line = LineInput(fileno)

            If line = "" Then
                Continue Do
            End If

            debug_msg(2, line)

            ' InStr returning 1 means the line starts with the word, so "windows" or "Drawing"
            ' also match.
            If InStr(LCase(line), "window") = 1 Then
                type = 0
            ElseIf InStr(LCase(line), "drawing") = 1 Then
                type = 1
            ElseIf InStr(LCase(line), "xmultiplot") = 1 Then
                type = 2
            Else

                debug_msg(1, "Unknown tdf record type skipped: " & line)
                transfer_abort("Unknown tdf record type skipped: " & line)
            End If

            spc = InStr(line, " ")

            If spc > 1 Then
                ReDim Preserve transfer_defns(transfer_defn_cnt + 1)

                transfer_defns(transfer_defn_cnt).entity_type = type

                ' The name is everything after the first space, trimmed, so "window Ground Floor"
                ' gives "Ground Floor".
                name = Trim(Mid(line, spc))

                ' For xmultiplot records only the first word after the keyword is kept, so
                ' "xmultiplot SHEET1 A1" gives "SHEET1".
                If type = 2 Then
                    spc = InStr(name, " ")
                    name = Trim(Left(name, spc))
                End If

                transfer_defns(transfer_defn_cnt).entity_name = name

                transfer_defn_cnt = transfer_defn_cnt + 1

                debug_msg(2, "Added entity " & line & " to tdf structure")
            Else

                debug_msg(1, "Illformed tdf record skipped: " & line)
                transfer_abort("Illformed tdf record skipped: " & line)
            End If
        Loop

        FileClose(fileno)

        debug_msg(2, "Read " & Str(transfer_defn_cnt) & " transfer definition records")
    End Sub

    Public Sub read_wdf(ByRef window As String)
        ' Reads one window definition file: a skipped header line, a field holding the window
        ' bounds, then phase records until end of file. Each phase record gives one phase_list
        ' entry, appends its exclusion and inclusion wildcards, and registers its drawing through
        ' add_drawing_check. The window owns the phase_list slice appended here. A file that
        ' cannot be opened is skipped with a message; a parse error aborts.
        Dim fileLine, pl_name, ld As String
        Dim name As String
        Dim x, fileNum As Integer
        Dim ld_stat, pl_ph_state As String
        Dim pl_ch, pl_ls As String
        Dim pl_pen, int_phs, ph_excl, ph_incl, pl_hue As Integer
        Dim tmpStr As String
        Dim minX, minY, maxX, maxY As Double
        Dim offsetInFile As Int64

        name = ""

        ' Only ASCII letters and digits survive; every other character becomes "_", so "Ground
        ' Floor-1" gives "Ground_Floor_1" and the file td_path & "GROUND_FLOOR_1.WDF".
        For x = 1 To Len(window)
            tmpStr = Mid(window, x, 1)

            If (Right$(tmpStr, 1) >= "0" And Right$(tmpStr, 1) <= "9") Or (Right$(tmpStr, 1) >= "A" And Right$(tmpStr, 1) <= "Z") Or (Right$(tmpStr, 1) >= "a" And Right$(tmpStr, 1) <= "z") Then
                name = name + Chr(AscW(tmpStr))
            Else
                name = name + "_"
            End If
        Next x

        pl_name = td_path & UCase(name & ".WDF")

        debug_msg(1, "Processing wdf file " & pl_name)

        ' Open failures go to WdfNotOpenable; once the file is open, errors are routed to
        ' WdfParseError instead.
        On Error GoTo WdfNotOpenable

        fileNum = FreeFile()

        FileOpen(fileNum, pl_name, OpenMode.Input, , , 80)

        ' window_list grows only after the open succeeds, so a skipped file leaves no row behind.
        ReDim Preserve window_list(window_list_count + 1)

        On Error GoTo WdfParseError

        ' Get first line
        ' This would have been trimmed to 80 chars on reading

        Dim WDFLine As String

        ' The first line is read and discarded.
        WDFLine = LineInput(fileNum)

        Dim parts(4) As String

        ' Create names
        Input(fileNum, parts(0))

        ' Now need to cycle past the first space, carriage return and linefeed
        parts(1) = Trim(Mid(parts(0), 1, InStr(parts(0), " ")))
        Debug.WriteLine(Len(parts(1)))
        parts(0) = Trim(Mid(parts(0), Len(parts(1)) + 1))
        Debug.WriteLine(parts(0))

        parts(2) = Trim(Mid(parts(0), 1, InStr(parts(0), " ")))
        Debug.WriteLine(Len(parts(2)))
        parts(0) = Trim(Mid(parts(0), Len(parts(2)) + 1))
        Debug.WriteLine(parts(0))

        parts(3) = Trim(Mid(parts(0), 1, InStr(parts(0), " ")))
        Debug.WriteLine(Len(parts(3)))
        parts(0) = Trim(Mid(parts(0), Len(parts(3)) + 1))


        ' No last space in the bounds
        parts(4) = Trim(Mid(parts(0), 1))


        ' The bounds are read in the order minX, maxY, maxX, minY: "0 500 800 100" gives x from 0
        ' to 800 and y from 100 to 500.
        minX = CDbl(parts(1))
        maxY = CDbl(parts(2))
        maxX = CDbl(parts(3))
        minY = CDbl(parts(4))

        ' window_name keeps the raw name that find_source_window matches, while fixed_name is the
        ' sanitised name windows are saved under.
        window_list(window_list_count).window_name = window
        window_list(window_list_count).fixed_name = name
        window_list(window_list_count).extent = New Informatix.MGDS.Cad.DblExtent(minX, minY, maxX, maxY)
        ' The window's phases start at the current end of phase_list and run to wherever it ends
        ' after this file.
        window_list(window_list_count).phases.offset = phase_list_count

        Do Until EOF(fileNum)
            ' This should now be at the base of New Window
            Input(fileNum, offsetInFile)

            ' After Input takes the leading offset, the rest of the line holds the drawing name,
            ' then the file name after the first space.
            fileLine = LineInput(fileNum) ' Get rid of rest of this line

            pl_name = Trim(Left(fileLine, InStr(fileLine, " ")))
            ld = Trim(Mid(fileLine, InStr(fileLine, " ")))

            ' The fields after the name line are: drawing status, phase visibility, character
            ' style, line style, pen, modifier hue, and the count of wildcard lines that follow.
            Input(fileNum, ld_stat)
            Input(fileNum, pl_ph_state)
            Input(fileNum, pl_ch)
            Input(fileNum, pl_ls)
            Input(fileNum, pl_pen)
            Input(fileNum, pl_hue)
            Input(fileNum, int_phs)

            ' Need to resize arrays to make space in them.

            ReDim Preserve phase_list(phase_list_count + 1)

            phase_list(phase_list_count).drawing_index = add_drawing_check(pl_name, ld)

            If ld_stat = "E" Then
                phase_list(phase_list_count).drawing_status = Informatix.MGDS.PhStat.phstat_OnLayEd
            ElseIf ld_stat = "H" Then
                phase_list(phase_list_count).drawing_status = Informatix.MGDS.PhStat.phstat_OnLayEx
            ElseIf ld_stat = "B" Then
                phase_list(phase_list_count).drawing_status = Informatix.MGDS.PhStat.phstat_OnLayBk
            Else
                debug_msg(0, "Bad drawing status " & ld_stat)
                MsgBox("Bad drawing status " & ld_stat, MsgBoxStyle.Exclamation, "GDS Transfer")
                transfer_abort("Bad drawing status " & ld_stat)
            End If

            ' 'I' and 'V' are the only accepted visibility codes; anything else aborts.
            If pl_ph_state = "I" Then
                phase_list(phase_list_count).phase_visibility = False
            ElseIf pl_ph_state = "V" Then
                phase_list(phase_list_count).phase_visibility = True
            Else
                debug_msg(0, "Bad phase visibility " & pl_ph_state)
                MsgBox("Bad phase visibility " & pl_ph_state, MsgBoxStyle.Exclamation, "GDS Transfer")
                transfer_abort("Bad phase visibility " & pl_ph_state)
            End If

            phase_list(phase_list_count).forced_linestyle = pl_ls
            phase_list(phase_list_count).forced_charstyle = pl_ch
            phase_list(phase_list_count).forced_pen = pl_pen
            phase_list(phase_list_count).modhue = pl_hue
            phase_list(phase_list_count).exclusions.offset = exclusion_list_count
            phase_list(phase_list_count).inclusions.offset = inclusion_list_count


            ' Exactly int_phs lines are consumed; lines that start with neither keyword are
            ' counted but add nothing.
            For x = 1 To int_phs
                fileLine = LineInput(fileNum)

                If UCase(Left(fileLine, 14)) = "EXCLUDE OBJECT" Then
                    ' Mid from 16 skips the 14-character keyword and one separator: "EXCLUDE
                    ' OBJECT DOOR* x" gives "DOOR* x", and the wildcard keeps the text through the
                    ' first space.
                    fileLine = Mid(fileLine, 16)
                    ph_excl = InStr(fileLine, " ")

                    ReDim Preserve exclusion_list(exclusion_list_count + 1)

                    If ph_excl = 0 Then
                        exclusion_list(exclusion_list_count).wildcard = fileLine
                    Else
                        exclusion_list(exclusion_list_count).wildcard = Left(fileLine, InStr(fileLine, " "))
                    End If

                    exclusion_list_count = exclusion_list_count + 1
                ElseIf UCase(Left(fileLine, 14)) = "INCLUDE OBJECT" Then
                    fileLine = Mid(fileLine, 16)
                    ph_incl = InStr(fileLine, " ")

                    ReDim Preserve inclusion_list(inclusion_list_count + 1)

                    If ph_incl = 0 Then
                        inclusion_list(inclusion_list_count).wildcard = fileLine
                    Else
                        inclusion_list(inclusion_list_count).wildcard = Left(fileLine, InStr(fileLine, " "))
                    End If
                    inclusion_list_count = inclusion_list_count + 1
                End If
            Next

            ' Each phase's wildcards are the slices appended since the offsets were recorded
            ' above.
            phase_list(phase_list_count).exclusions.count = exclusion_list_count - phase_list(phase_list_count).exclusions.offset
            phase_list(phase_list_count).inclusions.count = inclusion_list_count - phase_list(phase_list_count).inclusions.offset

            phase_list_count = phase_list_count + 1
        Loop

        FileClose(fileNum)

        ' Counts every phase appended since the window's offset, which is why phases must not be
        ' appended elsewhere while this file is read.
        window_list(window_list_count).phases.count = phase_list_count - window_list(window_list_count).phases.offset

        window_list_count = window_list_count + 1

        Exit Sub

WdfNotOpenable:
        debug_msg(0, "Unable to open file " & pl_name & " - continuing")
        MsgBox("Unable to open file " & pl_name & " - continuing", MsgBoxStyle.Exclamation, "GDS Transfer")
        Exit Sub

WdfParseError:
        debug_msg(0, "Error parsing file " & pl_name & " - exiting")
        MsgBox("Error parsing file " & pl_name & " - exiting", MsgBoxStyle.Exclamation, "GDS Transfer")
        transfer_abort("Error parsing file " & pl_name & " - exiting")
    End Sub

    Public Sub read_xmp(ByRef xmp_name As String)
        ' Reads one multiplot file, adding a row to xmultiplot_list and one xmp_window_list entry
        ' per block. A block holds a window name, two corner lines, a scale and an x-axis pair,
        ' each value after the ':' on its line. The next line is a single space when there is no
        ' source window; otherwise it starts a source block of name, two corners and axis pair,
        ' and one more line is consumed. Open failure skips the multiplot; a parse error aborts.
        Dim fileName As String
        Dim wndName As String
        Dim num As Integer
        Dim x1, y1, x2, y2 As Double
        Dim ox As Double, oy As Double
        Dim sfactor As Double
        Dim ln As String

        ' The name is upper-cased together with the extension, so "sheet1" opens td_path &
        ' "SHEET1.XMP".
        fileName = td_path & UCase(xmp_name & ".xmp")

        debug_msg(1, "Processing xmp file " & fileName)

        On Error GoTo XMPNotOpenable

        num = FreeFile()

        FileOpen(num, fileName, OpenMode.Input, , , 80)

        ' The multiplot row is added only after the file opens, so a skipped file leaves no row
        ' behind.
        ReDim Preserve xmultiplot_list(xmultiplot_list_count + 1)
        xmultiplot_list(xmultiplot_list_count).xmultiplot_name = xmp_name
        xmultiplot_list(xmultiplot_list_count).windows.offset = xmp_window_list_count

        On Error GoTo XMPParseError

        Do Until EOF(num)
            ln = LineInput(num)
            wndName = Trim(Mid(ln, InStr(ln, ":") + 1))

            ln = LineInput(num)
            ' The value part is split at its first space: "Corner: 10 20" gives "10 20", so x2 =
            ' 10 and y2 = 20.
            ln = Trim(Mid(ln, InStr(ln, ":") + 1))
            x2 = CDbl(Trim(Left(ln, InStr(ln, " "))))
            y2 = CDbl(Trim(Mid(ln, InStr(ln, " "))))

            ln = LineInput(num)
            ln = Trim(Mid(ln, InStr(ln, ":") + 1))
            x1 = CDbl(Trim(Left(ln, InStr(ln, " "))))
            y1 = CDbl(Trim(Mid(ln, InStr(ln, " "))))

            ln = LineInput(num)
            ln = Trim(Mid(ln, InStr(ln, ":") + 1))
            sfactor = CDbl(ln)

            ln = LineInput(num)
            ln = Trim(Mid(ln, InStr(ln, ":") + 1))
            ox = CDbl(Trim(Left(ln, InStr(ln, " "))))
            oy = CDbl(Trim(Mid(ln, InStr(ln, " "))))


            ReDim Preserve xmp_window_list(xmp_window_list_count + 1)
            ' The rotation arrays are sized 0 to 2, and only elements 0 and 1 are filled.
            ReDim xmp_window_list(xmp_window_list_count).rotation(2)
            ReDim xmp_window_list(xmp_window_list_count).source_rotation(2)

            xmp_window_list(xmp_window_list_count).window_name = wndName
            ' The extent is built with the first-read corner as its first point.
            xmp_window_list(xmp_window_list_count).extent = New Informatix.MGDS.Cad.DblExtent(x2, y2, x1, y1)
            xmp_window_list(xmp_window_list_count).scalef = sfactor
            xmp_window_list(xmp_window_list_count).rotation(0) = ox
            xmp_window_list(xmp_window_list_count).rotation(1) = oy

            ln = LineInput(num)

            ' Only a line that is exactly one space means no source window.
            If ln <> " " Then
                wndName = Trim(Mid(ln, InStr(ln, ":") + 1))

                ln = LineInput(num)
                ln = Trim(Mid(ln, InStr(ln, ":") + 1))
                x2 = CDbl(Trim(Left(ln, InStr(ln, " "))))
                y2 = CDbl(Trim(Mid(ln, InStr(ln, " "))))

                ln = LineInput(num)
                ln = Trim(Mid(ln, InStr(ln, ":") + 1))
                x1 = CDbl(Trim(Left(ln, InStr(ln, " "))))
                y1 = CDbl(Trim(Mid(ln, InStr(ln, " "))))

                ln = LineInput(num)
                ln = Trim(Mid(ln, InStr(ln, ":") + 1))
                ox = CDbl(Trim(Left(ln, InStr(ln, " "))))
                oy = CDbl(Trim(Mid(ln, InStr(ln, " "))))


                ReDim Preserve xmp_window_list(xmp_window_list_count + 1)
                xmp_window_list(xmp_window_list_count).source_window_name = wndName
                xmp_window_list(xmp_window_list_count).source_extent = New Informatix.MGDS.Cad.DblExtent(x2, y2, x1, y1)
                xmp_window_list(xmp_window_list_count).source_rotation(0) = ox
                xmp_window_list(xmp_window_list_count).source_rotation(1) = oy

                ' One more line after the source block is read and discarded before the next
                ' block.
                ln = LineInput(num)

            End If

            xmp_window_list_count = xmp_window_list_count + 1
        Loop

        FileClose(num)

        ' The multiplot owns every entry appended since its offset was recorded.
        xmultiplot_list(xmultiplot_list_count).windows.count = xmp_window_list_count - xmultiplot_list(xmultiplot_list_count).windows.offset

        xmultiplot_list_count = xmultiplot_list_count + 1

        Exit Sub

XMPNotOpenable:
        debug_msg(0, "Unable to open file " & fileName & " - continuing")

        MsgBox("Unable to open file " & fileName & " - continuing", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "GDS Transfer")

        Exit Sub

XMPParseError:
        debug_msg(0, "Error parsing file " & fileName & " - exiting")

        MsgBox("Error parsing file " & fileName & " - exiting", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "GDS Transfer")

        transfer_abort("Error parsing file " & fileName & " - exiting")
    End Sub


    Public Sub read_CIF(ByVal sInFile As String, ByVal layLink As Integer)

        ' Reads the .cif beside a drawing file and builds assemblies in the current layer. Lines
        ' are dispatched by their leading code: 410 creates an assembly, member and rep lines
        ' fetch tagged objects into it, 210 and 212 set integer and text attributes named "R" plus
        ' the description, 220 appends text lines, and 214 and 216 are ignored. A missing file is
        ' logged and skipped.
        Dim objLine As String
        Dim attLine As String
        Dim attDef As String
        Dim textLine As String
        Dim pos As Integer
        Dim ID As String
        Dim xmlName As String
        Dim currDescName As String
        Dim layType As String
        Dim oType As String
        Dim txtNum As Integer
        Dim tempStr As String
        Dim memberStr As String
        Dim tempDesc As String

        Dim cifFile As System.IO.StreamReader
        Try
            cifFile = System.IO.File.OpenText(sInFile)
            Dim Count As Integer
            Count = 0
            debug_msg(1, "Creating Assemblies from " & sInFile)
            ' The member index and the largest id are reset so each file rebuilds them on its
            ' first member line.
            cifScan = False
            maxMemberID = 0 ' initialise
            ReDim memberLink(maxMemberID)
            Do While cifFile.Peek() >= 0
                objLine = cifFile.ReadLine()
                ' The line must start with "410"; the next line holds the assembly id, and the
                ' line after that is skipped.
                If (InStr(objLine, "410") = 1) Then ' ##########  Create new Assembly ###################
                    ID = LTrim(cifFile.ReadLine())
                    Call Informatix.MGDS.Cad.CreateAssembly(ID, Nothing)
                    assemblyOrigin = True
                    debug_msg(2, "Assembly " & ID & " created at 0,0")
                    ' The current layer's path is kept in tempStr, and assemblyLink is resolved
                    ' from it for FindMember and the attribute branches.
                    Call Informatix.MGDS.Cad.LayerPathFromLink(Informatix.MGDS.Cad.GetCurLayLink(), tempStr)
                    assemblyLink = Informatix.MGDS.Cad.LayerLinkFromPath(tempStr)

                    objLine = cifFile.ReadLine()

                ElseIf (InStr(objLine, "#MEMBER") = 4) Or (InStr(objLine, "#REP") = 4) Then ' ###################  attach member to Assembly #####################
                    ' Member and rep lines must have the marker at column 4; the number is the
                    ' text after the first space following '#', so "   #MEMBER 12" gives member
                    ' 12.
                    Count = Count + 1
                    pos = InStr(objLine, "#")
                    pos = InStr(pos + 1, objLine, " ")
                    memberStr = LTrim(Mid(objLine, pos))

                    FindMember(CInt(memberStr), Count)

                Else

                    ' On the first other line after an assembly is created, if an Assembly layer
                    ' with a Plain object is current, the parent object is reset and given refObj
                    ' as its hook, taken from the members just fetched; the flag is cleared only
                    ' here.
                    If assemblyOrigin = True Then
                        ' When creating an Assembly origin is always 0,0.
                        Call Informatix.MGDS.Cad.GetCurLayType(layType)
                        Call Informatix.MGDS.Cad.GetCurObjType(oType)
                        If (layType = "Assembly" And oType = "Plain") Then
                            Call Informatix.MGDS.Cad.CurLayLink(Informatix.MGDS.Cad.GetLayerOfParent(Informatix.MGDS.Cad.LayerLinkFromPath(tempStr), objALink))
                            Call Informatix.MGDS.Cad.CurObject(Informatix.MGDS.Cad.GetLayerOfParent(Informatix.MGDS.Cad.LayerLinkFromPath(tempStr), objALink), objALink)
                            Call Informatix.MGDS.Cad.ResetObject()
                            Call Informatix.MGDS.Cad.CurObjHook(refObj)
                            assemblyOrigin = False ' must reset
                        End If
                    End If

                    ' Code 210 attaches an integer attribute to the assembly; its value is on the
                    ' next line.
                    If (InStr(1, objLine, "210") = 1) Then ' Found an Integer being attached to the current object.

                        ' Find the second 0 in the line.
                        pos = InStr(objLine, "0")
                        ' The description name is the right-trimmed text after the second '0' on
                        ' the line, and it is prefixed with "R" to form the attribute name.
                        pos = InStr(pos + 1, objLine, "0")
                        ' now pos holds the start of "D0 IntegerDescName" in the line.
                        ' obtain the descripion.
                        ' from here onwards all member are attributes of the Assembly
                        attDef = RTrim(Mid(objLine, pos + 1))

                        ' GetXMLAttrstyle throws an ApiException when the attribute style is
                        ' missing; an IntegerMnemonic of that name with range 1 to 5000 and one
                        ' value is then added to the project.
                        Try
                            ' should work if variable already generated.
                            Call Informatix.MGDS.Cad.GetXMLAttrstyle(xmlName, "R" & attDef)
                        Catch ae As Informatix.MGDS.ApiException
                            ' generate variable and add to current Project.
                            Dim varText As String
                            Call Informatix.MGDS.Cad.GetXMLDoctype(varText, "IntegerMnemonic")
                            xmlName = varText & "<IntegerMnemonic Name='R" & attDef & "' Prompt='Imported from CIF file' MaxNumList='1' Min='1' Max='5000' ShowThousands='false'/>"
                            Call Informatix.MGDS.Cad.SetXMLAttrstyle(xmlName)
                        End Try
                        ' MemberID at start of next Line
                        Call Informatix.MGDS.Cad.GetCurLayType(layType)
                        Call Informatix.MGDS.Cad.GetCurObjType(oType)
                        If (layType = "Assembly" And oType = "Plain") Then
                            Call Informatix.MGDS.Cad.CurLayLink(Informatix.MGDS.Cad.GetLayerOfParent(assemblyLink, objALink))
                            Call Informatix.MGDS.Cad.CurObject(Informatix.MGDS.Cad.GetLayerOfParent(assemblyLink, objALink), objALink)
                            Call Informatix.MGDS.Cad.ResetObject()
                        End If
                        ' The next line is the integer value, left-trimmed and written to the
                        ' attribute.
                        attLine = LTrim(cifFile.ReadLine())
                        Call Informatix.MGDS.Cad.AttVal("R" & attDef, attLine)

                    ElseIf (InStr(1, objLine, "212") = 1) Then ' Found Annnotation/Text being attached to the current object.

                        ' Find the second 0 in the line.
                        pos = InStr(objLine, "0")
                        pos = InStr(pos + 1, objLine, "0")
                        ' now pos holds the start of "D0 TextDescName" in the line.
                        ' obtain the descripion.
                        ' from here onwards all member are attributes of the Assembly
                        attDef = RTrim(Mid(objLine, pos + 1))

                        ' Text descriptions get a TextMnemonic allowing 65535 lines when the style
                        ' does not exist yet.
                        Try
                            ' should work if variable already generated.
                            Call Informatix.MGDS.Cad.GetXMLAttrstyle(xmlName, "R" & attDef)
                        Catch ae As Informatix.MGDS.ApiException
                            ' generate variable and add to current Project.
                            Call Informatix.MGDS.Cad.Echo(ae.Message)
                            Dim varText As String
                            Call Informatix.MGDS.Cad.GetXMLDoctype(varText, "TextMnemonic")
                            xmlName = varText & "<TextMnemonic Name='R" & attDef & "' Prompt='Imported from CIF file' MaxLines='65535'/>"
                            Call Informatix.MGDS.Cad.SetXMLAttrstyle(xmlName)
                        End Try

                        Call Informatix.MGDS.Cad.GetCurLayType(layType)
                        Call Informatix.MGDS.Cad.GetCurObjType(oType)
                        If (layType = "Assembly" And oType = "Plain") Then
                            Call Informatix.MGDS.Cad.CurLayLink(Informatix.MGDS.Cad.GetLayerOfParent(Informatix.MGDS.Cad.LayerLinkFromPath(tempStr), objALink))
                            Call Informatix.MGDS.Cad.CurObject(Informatix.MGDS.Cad.GetLayerOfParent(Informatix.MGDS.Cad.LayerLinkFromPath(tempStr), objALink), objALink)
                            Call Informatix.MGDS.Cad.ResetObject()
                        End If

                        ' Following 220 lines append to this description; the part counter
                        ' restarts for each 212 line.
                        currDescName = attDef
                        txtNum = 0
                    ElseIf (InStr(1, objLine, "214") = 1) Then
                        ' skip - ignore these lines.
                        ' These give the relationship between Ann and Text for
                        ' line continuation
                    ElseIf (InStr(1, objLine, "216") = 1) Then
                        ' skip - ignore these lines.
                        ' These give the justification of each line.

                    ElseIf (InStr(1, objLine, "220") = 1) Then
                        ' Found string (Text).
                        ' Create a default text mne for the line if no text already.

                        Try
                            ' If the attribute has no value yet, GetAttVal throws, the Catch reads
                            ' the next line as the whole value, and Finally writes it.
                            Call Informatix.MGDS.Cad.GetAttVal("R" & currDescName, tempDesc)
                            ' append to previous line.
                            textLine = Trim(cifFile.ReadLine())
                            ' Each text line is joined with CR LF; once the total reaches 800
                            ' characters the new line starts a new part instead: 790 existing
                            ' characters plus 2 plus a 10-character line gives 802, so that line
                            ' becomes the first value of the next part.
                            tempDesc = tempDesc & vbCrLf & textLine
                            ' Is the text 800 characters or longer?
                            If (Len(tempDesc) >= 800) Then
                                ' Yes - so create new description.
                                ' assign line to a new description.
                                txtNum = txtNum + 1
                                ' Parts are numbered from 1 per description, so "NOTE" continues
                                ' in "NOTE-pt1", then "NOTE-pt2".
                                currDescName = attDef & "-pt" & txtNum
                                Try
                                    Call Informatix.MGDS.Cad.GetXMLAttrstyle(xmlName, "R" & currDescName)
                                Catch ae As Informatix.MGDS.ApiException
                                    ' generate variable and add to current Project.
                                    Call Informatix.MGDS.Cad.Echo(ae.Message)
                                    Dim varText As String
                                    Call Informatix.MGDS.Cad.GetXMLDoctype(varText, "TextMnemonic")
                                    xmlName = varText & "<TextMnemonic Name='R" & currDescName & "' Prompt='Imported from CIF file' MaxLines='65535'/>"
                                    Call Informatix.MGDS.Cad.SetXMLAttrstyle(xmlName)
                                End Try
                                tempDesc = textLine
                            End If
                        Catch err As Exception
                            tempDesc = Trim(cifFile.ReadLine())
                        Finally
                            ' Finally writes whichever value was built, whether the attribute was
                            ' appended to, split, or newly started.
                            Call Informatix.MGDS.Cad.AttVal("R" & currDescName, tempDesc)
                        End Try
                        ' end of loop looking for the text.
                        ' we will continue to loop untill we reach the next Integer or Annotation section.
                        ' if we Peek ahead and get an Annotation section then the description name will
                        ' be concatinated with a -pt1, -pt2 ... to indicate line continuation in the MNE.
                        ' New MNEs are created automatically when required.
                    End If

                End If


            Loop

        Catch ex As IO.FileNotFoundException
            ' Only a missing file is tolerated here; other exceptions reach the caller after the
            ' Finally closes the reader.
            debug_msg(1, "No associated CIF file - continuing")
        Finally
            If cifFile IsNot Nothing Then cifFile.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Makes CIF member memberID current and fetches it into the assembly layer. On the first call
    ''' per .cif it scans objects with ObjectScan("E") and stores, for each object carrying an
    ''' R*BIFReferenceID value, its layer and object links at memberLink(id), growing the array to
    ''' the largest id. While assemblyOrigin is True the member's hook is copied to refObj.
    ''' </summary>
    Public Sub FindMember(ByVal memberID As Integer, ByVal n As Integer)
        If cifScan = False Then
            If Informatix.MGDS.Cad.ObjectScan("E") Then
                Do
                    Dim s As String
                    Call Informatix.MGDS.Cad.GetAttVal("R*BIFReferenceID", s)
                    If s <> "" Then
                        If CInt(s) > maxMemberID Then
                            ReDim Preserve memberLink(CInt(s))
                            maxMemberID = CInt(s)
                        End If
                        memberLink(CInt(s)).llink = Informatix.MGDS.Cad.GetCurLayLink()
                        memberLink(CInt(s)).vlink = Informatix.MGDS.Cad.GetCurObjLink()
                    End If
                Loop While Informatix.MGDS.Cad.ObjectNext()
                ' cifScan is set only when the scan started; when ObjectScan finds nothing, the
                ' next member line scans again.
                cifScan = True
            End If
        End If
        Call Informatix.MGDS.Cad.CurObject(memberLink(memberID).llink, memberLink(memberID).vlink)

        If assemblyOrigin = True Then
            ' When creating an Assembly origin is always 0,0.
            Call Informatix.MGDS.Cad.GetCurObjHook(refObj)
        End If

        ' The assembly's layer is made current before ObjectGet is called with the member's layer
        ' and object links.
        Call Informatix.MGDS.Cad.CurLayLink(assemblyLink)
        Call Informatix.MGDS.Cad.ObjectGet(memberLink(memberID).llink, memberLink(memberID).vlink, False)
    End Sub


    Public Sub open_BifFile()
        ' Imports one user-chosen .bif as a single drawing named after the file, then reads the
        ' .cif beside it, all inside one conversation. A clash with an existing layer is resolved
        ' as in check_for_clashes, and the layer is linked or created as in import_drawings.
        ' Cancelling the dialog returns without ending the transfer. Off Windows every matching
        ' project layer is visited, so the last match's link and choice are kept.
        Dim conv As Informatix.MGDS.Conversation
        Dim lay_link, ph_no As Integer
        Dim tdfWinName As String

        Dim td_filename, drawName, cifName As String

        ' Reset to True so the replace dialog is shown if the drawing already exists.
        clashing_ask_again = True

        logfile = FreeFile()

        With StatusForm.DefInstance.SelectTDF
            .DefaultExt = "bif"
            .CheckPathExists = True
            .CheckFileExists = True
            .FileName = ""
            .Title = "Select BIF file"
            .Filter = "Classic GDS BIF file (*.bif)|*.bif"
            .FilterIndex = 1

            If .ShowDialog = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
        End With

        td_path = StatusForm.DefInstance.SelectTDF.FileName

        ' td_filename is set only when the chosen file ends in "bif", which the dialog's filter
        ' and file checks lead to.
        If LCase(Mid(td_path, InStrRev(td_path, ".") + 1)) = "bif" Then
            td_filename = Mid(td_path, InStrRev(td_path, IO.Path.DirectorySeparatorChar) + 1)
            debug_msg(1, "Selected BIF file " & td_path)
        End If

        If mgds_sys = Informatix.MGDS.Sys.s_WorkStationOS Then
            select_import_alias(project_file)
        Else
            w_alias_name = Nothing
            l_alias_name = Nothing
        End If

        ' drawing_list is cut back to a single row that holds only this drawing.
        ReDim drawing_list(0)
        ' The name is the file name up to its first dot: "C:\data\plan.bif" gives drawing "plan",
        ' and the .cif read later is "C:\data\plan.cif".
        drawing_list(0).drawing_name = Mid(td_filename, 1, InStr(td_filename, ".") - 1)
        drawing_list(0).pathname = td_path

        conv = New Informatix.MGDS.Conversation()
        Try
            conv.Start(mgds_sessionId(0), 30000)
            If Not tempWndStatus Then
                debug_msg(2, "Creating temporary window")
                Call Informatix.MGDS.Cad.CreateWnd()
                tempWndStatus = True
            End If
            Informatix.MGDS.Cad.GetSetWndName(tdfWinName)
            Call Informatix.MGDS.Cad.WindowArrange(Informatix.MGDS.Arrange.ARRANGE_SAME)

            ' Layers are no longer created from the .tdf file.
            ' Instead, the drawing list is scanned for presence, and optionally
            ' renamed. Drawings (layers) that do not exist in the project are
            ' created and filled in from the .bif file.
            If mgds_sys = Informatix.MGDS.Sys.s_Windows Then

                ' On Windows the drawing name is passed as the layer pattern, and the first match
                ' counts as a clash without the L*DF check used in check_for_clashes.
                If Informatix.MGDS.Cad.LayerScanStart(drawing_list(0).drawing_name, drawName, lay_link) Then
                    debug_msg(1, "Drawing " & drawing_list(0).drawing_name & " found in layer " & lay_link & " in project " & project_file)

                    If clashing_ask_again = True Then
                        clashing_drawing_name = drawing_list(0).drawing_name
                        ReplaceForm.DefInstance.ShowDialog()
                    End If

                    drawing_list(0).layer = lay_link
                    drawing_list(0).replace_drawing = clashing_replace_layer
                End If
            Else
                Call Informatix.MGDS.CF.Initialise()

                ' Every project layer found for the name is visited, and each one overwrites the
                ' stored link and replace choice.
                lay_link = Informatix.MGDS.CF.FindFirstPrjLayer(project_file, drawing_list(0).drawing_name, Nothing, Nothing)

                While lay_link > 0
                    debug_msg(1, "Drawing " & drawing_list(0).drawing_name & " found in layer " & lay_link & " in project " & project_file)

                    If clashing_ask_again = True Then
                        clashing_drawing_name = drawing_list(0).drawing_name
                        ReplaceForm.DefInstance.ShowDialog()
                    End If

                    drawing_list(0).layer = lay_link
                    drawing_list(0).replace_drawing = clashing_replace_layer

                    lay_link = Informatix.MGDS.CF.FindNextPrjLayer()
                End While

                Call Informatix.MGDS.CF.Shutdown()
            End If
            ' From here the steps follow import_drawings: an existing layer is linked, its phase
            ' found and made editable, and the file opened with the replace choice; otherwise a
            ' new layer is created and filled.
            If drawing_list(0).layer > 0 Then
                If drawing_list(0).replace_drawing Then
                    debug_msg(1, "Replacing drawing " & drawing_list(0).drawing_name)
                Else
                    debug_msg(1, "Merging drawing " & drawing_list(0).drawing_name)
                End If

                lay_link = drawing_list(0).layer
                conv.Start(mgds_sessionId(0), 30000)
                Call Informatix.MGDS.Cad.CreateLinkedLayer(lay_link, 1)

                ' Not an error if fails - test object 1 until current phase gets to the required link
                ph_no = 1
                If Informatix.MGDS.Cad.CurPhaseNum(ph_no) = False Then conversation_error()
                While Informatix.MGDS.Cad.GetCurPhaseLink() <> lay_link
                    ph_no = ph_no + 1
                    If Informatix.MGDS.Cad.CurPhaseNum(ph_no) = False Then conversation_error()
                End While

                If mgds_sys = Informatix.MGDS.Sys.s_WorkStationOS Then
                    Try
                        Call Informatix.MGDS.Cad.OwnLayer(lay_link)
                    Catch ae As Informatix.MGDS.ApiException
                        debug_msg(0, "Unable to gain ownership to layer " & lay_link)
                        transfer_abort("Unable to gain ownership to layer " & lay_link)
                    End Try
                End If

                Call Informatix.MGDS.Cad.CurPhaseStatus(Informatix.MGDS.PhStat.phstat_OnLayEd)

                If drawing_list(0).pathname <> "" Then
                    If drawing_list(0).replace_drawing Then
                        Call Informatix.MGDS.Cad.OpenBifInLayer(drawing_list(0).pathname, lay_link, True)
                    Else
                        Call Informatix.MGDS.Cad.OpenBifInLayer(drawing_list(0).pathname, lay_link, False)
                    End If
                End If
            Else
                debug_msg(1, "Importing drawing " & drawing_list(0).drawing_name)

                Call Informatix.MGDS.Cad.CreateLayer(drawing_list(0).drawing_name, l_alias_name)
                lay_link = Informatix.MGDS.Cad.GetSetLayLink()

                If drawing_list(0).pathname <> "" Then
                    Call Informatix.MGDS.Cad.OpenBifInLayer(drawing_list(0).pathname, lay_link, True)
                End If

                drawing_list(0).layer = lay_link
            End If

            Call Informatix.MGDS.Cad.CurLayLink(lay_link)
            Call Informatix.MGDS.Cad.CurLayName(drawing_list(0).drawing_name)
            Call Informatix.MGDS.Cad.SetLayer(lay_link)

            ' Read the associated CIF file created by GDS 4.81 bifout.
            ' The CIF file has the same name as the .bif file.
            cifName = Mid(drawing_list(0).pathname, 1, Len(drawing_list(0).pathname) - 3) & "cif"

            ' The .cif is read every time, since pathname always holds the chosen file; a missing
            ' .cif is only logged.
            Call read_CIF(cifName, lay_link)

            If mgds_sys = Informatix.MGDS.Sys.s_WorkStationOS Then
                Call Informatix.MGDS.Cad.DisownLayer(lay_link, Informatix.MGDS.Save.sav_Nos)
                Call Informatix.MGDS.Cad.DeleteLayer(lay_link, Informatix.MGDS.Save.sav_Yes)
            End If

            ' Delete temp window
            debug_msg(1, "Deleting temporary window")
            If mgds_sys = Informatix.MGDS.Sys.s_WorkStationOS Then
                Call Informatix.MGDS.Cad.CloseWindow(Informatix.MGDS.Save.sav_Yes)
            Else
                ' If we've replaced a WND, we also replace the view
                ' otherwise we delete the temp view
                If clashing_replace_layer = False Then
                    Call Informatix.MGDS.Cad.NameSetWnd(drawing_list(0).drawing_name)
                End If

                Call Informatix.MGDS.Cad.CloseView()
            End If
            tempWndStatus = False
        Catch ae As Informatix.MGDS.ApiException
            MsgBox("Conversation error, aborting.", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "GDS Transfer")
            debug_msg(1, ae.Message)
            transfer_abort("Conversation error, aborting.")
        Finally
            conv.Stop()
        End Try

        FileClose(logfile)

        transfer_end()

    End Sub
End Module
