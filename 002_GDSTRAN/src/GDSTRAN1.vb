' Holds the shared state and startup flow for a GDS transfer tool that drives MicroGDS through its
' API, together with the record types and module-level arrays and counts used by the transfer
' routines. gdstran_Main finds or starts a MicroGDS session and opens a conversation. Within it,
' it reads the system type and project path and makes sure the L*DF mnemonic exists. It then stops
' the conversation and hands off to import, BIF opening or export according to For_Import and
' openBif. debug_msg is the common logging route to the status form, the console and an optional
' log file. transfer_abort ends the whole process.
Option Strict Off
Option Explicit On
Imports Informatix

Module GDSTRAN1

    Public Const pi As Double = 3.14159265359#

    Public Structure transfer_definition_t
        Dim entity_type As Integer
        Dim entity_name As String
    End Structure

    Public Structure window_record_t
        Dim window_name As String
        Dim fixed_name As String
        Dim extent As MGDS.Cad.DblExtent
        Dim phases As list_descriptor_t
    End Structure

    Public Structure entry_record_t
        Dim wildcard As String
    End Structure

    ''' <summary>
    ''' A count and offset pair, reused for a window's phases, a multiplot's windows, and a phase's
    ''' exclusions and inclusions.
    ''' </summary>
    Public Structure list_descriptor_t
        Dim count As Integer
        Dim offset As Integer
    End Structure

    Public Structure xmultiplot_window_t
        Dim window_name As String
        Dim extent As MGDS.Cad.DblExtent
        Dim scalef As Double
        Dim rotation() As Double
        Dim source_window_name As String
        Dim source_extent As MGDS.Cad.DblExtent
        Dim source_rotation() As Double

        ''' <summary>
        ''' Must be called before either rotation array is used, because a structure's arrays start
        ''' as Nothing; ReDim (2) gives three elements, indices 0 to 2.
        ''' </summary>
        Sub Initialize()
            ReDim rotation(2)
            ReDim source_rotation(2)
        End Sub
    End Structure

    Public Structure xmultiplot_record_t
        Dim xmultiplot_name As String
        Dim windows As list_descriptor_t
    End Structure

    Public Structure phase_record_t
        Dim drawing_index As Integer
        Dim drawing_status As MGDS.PhStat
        Dim phase_visibility As Integer
        Dim forced_linestyle As String
        Dim forced_charstyle As String
        Dim forced_pen As Integer
        Dim modhue As Integer
        Dim exclusions As list_descriptor_t
        Dim inclusions As list_descriptor_t
    End Structure

    Public mgds_sys As MGDS.Sys
    ''' <summary>
    ''' gdstran_Main resizes this to two elements, but only index 0 is read or written.
    ''' </summary>
    Public mgds_sessionId() As Integer
    Public For_Import As Boolean
    ''' <summary>
    ''' Threshold for debug_msg: a message is shown only when its level is at most this value.
    ''' </summary>
    Public debug_level As Short

    Public status As Integer

    Public tempWndStatus As Boolean
    Public msgboxStatus As MsgBoxResult

    ''' <summary>
    ''' When logfile_open is 1, debug_msg writes every message to file number logfile, whatever its
    ''' level; transfer_abort and transfer_end set it back to 0.
    ''' </summary>
    Public logfile, logfile_open As Short

    'Variables used to obtain MicroGDS file path
    Public rv, expandable, fileCount, dirLen, strLen As Integer
    Public userScale As Double
    Public project_file, aliasName As String
    Public w_alias_dir, w_alias_name As String
    Public l_alias_dir, l_alias_name As String
    Public style_filename As String

    Public td_path, td_file As String

    'Input structure
    Public transfer_defns() As transfer_definition_t
    Public transfer_defn_cnt As Integer
    Public inclusion_list() As entry_record_t
    Public inclusion_list_count As Integer
    Public exclusion_list() As entry_record_t
    Public exclusion_list_count As Integer
    Public phase_list() As phase_record_t
    Public phase_list_count As Integer
    Public window_list() As window_record_t
    Public window_list_count As Integer
    Public xmp_window_list() As xmultiplot_window_t
    Public xmp_window_list_count As Integer
    Public xmultiplot_list() As xmultiplot_record_t
    Public xmultiplot_list_count As Integer

    ''' <summary>
    ''' Win32 ANSI call that copies the value for a section and key of an INI file into a
    ''' caller-allocated buffer and returns the number of characters copied; nSize must not exceed
    ''' the buffer's length.
    ''' </summary>
    Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Public openBif As Boolean = False

    ''' <summary>
    ''' Returns the negated four-quadrant angle of (s, c) in radians: s=1, c=1 gives -pi/4; s=1,
    ''' c=-1 gives -3pi/4; s=0, c=-1 gives -pi; s=1, c=0 gives -pi/2.
    ''' </summary>
    Function atan2(ByRef s As Double, ByRef c As Double) As Double
        Dim theta As Double
        ' When c is within 1e-10 of zero the result is negated too: -pi/2 for positive s, +pi/2
        ' for zero or negative s.
        If (Math.Abs(c) < 0.0000000001) Then
            ' Avoid Div by zero
            If (s > 0) Then
                atan2 = -pi / 2
            Else
                atan2 = pi / 2
            End If
        Else
            ' Worked case s=-1, c=1: theta is pi/4, becomes -pi/4 for negative s, then pi/4 after
            ' the final negation.
            theta = Math.Atan(Math.Abs(s / c))
            If (c < 0) Then
                If (s < 0) Then
                    theta = theta - pi
                Else
                    theta = pi - theta
                End If
            Else
                If (s < 0) Then
                    theta = -theta
                End If
            End If
            theta = -theta
            atan2 = theta
        End If
    End Function
    Sub check_for_style_table()
        Dim level As Integer
        Dim msg As String

        Try
            ' Fills style_filename by reference with the name of the currently loaded table; a
            ' zero length means none is loaded.
            MGDS.Cad.GetStyleMapName(style_filename)
            If (Len(style_filename) > 0) Then
                msgboxStatus = MsgBox("You currently have the following style table loaded" & vbCr & style_filename & vbCr & "Do you wish to use this table?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "GDS Transfer")
                level = 1
                msg = "Style file " & style_filename & " detected"
                debug_msg(level, msg)
                ' Yes keeps the loaded table and skips the dialog; No unloads it so the dialog
                ' below picks its replacement.
                If (msgboxStatus = MsgBoxResult.Yes) Then
                    Exit Sub
                End If

                Call MGDS.Cad.UnloadStyleTable()
            Else
                level = 1
                msg = "No style file loaded in MicroGDS"
                debug_msg(level, msg)
                Call MGDS.Cad.Prompt("Select Style Mapping Table or Cancel for None")
            End If
            StatusForm.DefInstance.SelectTDF.DefaultExt = "smt"
            StatusForm.DefInstance.SelectTDF.CheckPathExists = True
            StatusForm.DefInstance.SelectTDF.CheckFileExists = True
            ' Clearing the name first means a cancelled dialog returns an empty FileName rather
            ' than a previous choice.
            StatusForm.DefInstance.SelectTDF.FileName = ""
            StatusForm.DefInstance.SelectTDF.Title = "Select Style Mapping Table"
            StatusForm.DefInstance.SelectTDF.Filter = "Style Mapping Tables (*.smt)|*.smt"
            StatusForm.DefInstance.SelectTDF.FilterIndex = 1
            StatusForm.DefInstance.SelectTDF.ShowDialog()
            style_filename = StatusForm.DefInstance.SelectTDF.FileName
            level = 1
            msg = "Loading style file " & style_filename
            debug_msg(level, msg)
            Call MGDS.Cad.LoadStyleTable(style_filename)
        Catch ex As Exception
            level = 1
            msg = "Style file open dialog cancelled - no style file selected"
            debug_msg(level, msg)
        End Try
    End Sub
    Sub conversation_error()
        Dim level As Integer
        Dim msg As String

        level = 0
        msg = "Error in conversation with MicroGDS - aborting...."
        debug_msg(level, msg)
        MsgBox("Error in conversation with MicroGDS - aborting....", MsgBoxStyle.Exclamation, "GDS Transfer")
        transfer_abort("Conversation error")
    End Sub

    Sub debug_msg(ByRef level As Integer, ByRef msg As String)
        ' Static, so it keeps across calls the approximate number of characters this sub has
        ' appended to the status box.
        Static pa As Integer

        ' Once past 32000, the text is cut to start at its 16000th character and the count is
        ' reduced by 16000; for example, 32010 becomes 16010, keeping the box well under 32K
        ' characters.
        If pa > 32000 Then
            StatusForm.DefInstance.StatusBox.Text = Mid(StatusForm.DefInstance.StatusBox.Text, 16000)
            pa = pa - 16000
        End If

        If debug_level >= level Then
            ' The extra 2 counts the vbCrLf appended below.
            pa = pa + Len(msg) + 2
            StatusForm.DefInstance.StatusBox.SelectedText = msg & vbCrLf
            ' Placing the caret past the end of the text scrolls the box to its last line.
            StatusForm.DefInstance.StatusBox.SelectionStart = 32767  'scroll to bottom of box
            Console.WriteLine(level & ", " & msg)
            StatusForm.DefInstance.Refresh()
        End If
        If logfile_open = 1 Then PrintLine(logfile, msg)
    End Sub
    ''' <summary>
    ''' Writes an upper-cased copy of buffer into fixed, with every character that is not a digit or
    ''' A to Z replaced by an underscore; for example, "ab-1 x" gives "AB_1_X", and an empty buffer
    ''' gives an empty result.
    ''' </summary>
    Sub filter_name(ByRef fixed As String, ByRef buffer As String)
        Dim work As String
        Dim k As Integer
        Dim c As Integer

        work = UCase(buffer)
        fixed = ""
        For k = 1 To Len(work)
            c = Asc(Mid(work, k, 1))
            If (c >= 48 And c <= 57) Or (c >= 65 And c <= 90) Or (c >= 97 And c <= 122) Then
                'digits, upp or low case letters
                fixed = fixed + Chr(c)
            Else
                fixed = fixed + "_"
            End If
        Next
    End Sub
    Sub gdstran_Main()
        Dim msg As String
        Dim level As Integer
        Dim gdsCnv As MGDS.Conversation
        Dim maxNameLen, minNameLen, maxHelpLen As Integer
        Dim attributeType As MGDS.AttributeType
        Dim mnem, name, value As String
        Dim err2 As MGDS.ApiException

        StatusForm.DefInstance.Visible = True
        ReDim mgds_sessionId(1)
        ' Writes at most one session ID into the array and returns how many were found; 0 means no
        ' MicroGDS session is running.
        rv = MGDS.Cad.GetSessionIDs(mgds_sessionId, 1)

        If (rv = 0) Then
            msg = "MicroGDS isn't running, do you wish to start MicroGDS?"
            msg = msg + vbCrLf + "Click Yes to start MicroGDS or No to close this application."
            Select Case MsgBox(msg, MsgBoxStyle.YesNo + MsgBoxStyle.Question, "GDS Transfer")
                Case MsgBoxResult.Yes
                    ' A returned ID of 0 means the start failed; on success this ID replaces the
                    ' empty slot used by the conversation below.
                    mgds_sessionId(0) = MGDS.Cad.StartMicroGDS(MGDS.StartFileType.MG_no_file, 30000)
                    If (mgds_sessionId(0) = 0) Then
                        msg = "Unable to start MicroGDS, please investigate."
                        rv = MsgBox(msg, MsgBoxStyle.Critical, "GDS Transfer")
                        Exit Sub
                    End If
                Case MsgBoxResult.No
                    Exit Sub
            End Select
        End If

        gdsCnv = New MGDS.Conversation
        Try
            ' Every MicroGDS call up to the Finally needs this conversation; Finally stops it on
            ' every path, including the early Exit Sub branches and any errors.
            gdsCnv.Start(mgds_sessionId(0), 30000)

            mgds_sys = MGDS.Cad.GetSystemType(maxNameLen, maxHelpLen)
            ' Export needs an open project. With a MAN document or no document, the code proceeds
            ' only for import or BIF opening. With no document, it first creates a MAN file and
            ' records the system as MAN.
            Select Case mgds_sys
                Case MGDS.Sys.MG_MicroGDS 'MICROGDS
                    MGDS.Cad.GetSetData(project_file)
                Case MGDS.Sys.MG_MAN
                    If (Not For_Import) And (Not openBif) Then
                        level = 1
                        msg = "You have not selected a MicroGDS project, cannot export a MAN file to TDF."
                        debug_msg(level, msg)
                        Exit Sub
                    Else
                        MGDS.Cad.GetSetData(project_file)
                    End If
                Case MGDS.Sys.MG_Nothing    'No Document
                    If (Not For_Import) And (Not openBif) Then
                        level = 1
                        msg = "You have not selected a MicroGDS project."
                        debug_msg(level, msg)
                        Exit Sub
                    Else
                        MGDS.Cad.CreateMANFile()
                        mgds_sys = MGDS.Sys.MG_MAN
                        MGDS.Cad.GetSetData(project_file)
                        MGDS.Cad.WindowArrange(MGDS.Arrange.MG_vertical_horizontal)
                    End If
            End Select
            ' An import into a document with no saved path gets a readable placeholder for the log
            ' messages below.
            If For_Import And project_file = "" Then
                level = 1
                msg = "You have not selected a MicroGDS project, Importing into MAN file"
                debug_msg(level, msg)
                project_file = "an unsaved MAN file"
            End If

            Try
                ' Throws an ApiException when L*DF is not yet defined. The Catch then defines it
                ' as segment text with minimum length 1, maximum 0 and help length 132.
                MGDS.Cad.GetMnemDefLV("L*DF", attributeType, minNameLen, maxNameLen, maxHelpLen, name, value)
            Catch err2
                mnem = "L*DF"
                attributeType = MGDS.AttributeType.MG_segment_text
                minNameLen = 1
                maxNameLen = 0
                maxHelpLen = 132
                name = "GDS Drawing/File Names"
                value = ""
                MGDS.Cad.MnemDefLV(mnem, attributeType, minNameLen, maxNameLen, maxHelpLen, name, value)
            End Try

        Catch err1 As MGDS.ApiException
            ' Any other API error inside the conversation ends the application through
            ' transfer_abort.
            MsgBox("Conversation error, aborting.", MsgBoxStyle.Exclamation, "GDS Transfer")
            transfer_abort(err1.Message)
        Finally
            gdsCnv.Stop()
        End Try

        ' For_Import is tested first, so it takes precedence over openBif; the chosen routine runs
        ' after the conversation has been stopped.
        If For_Import Then
            level = 1
            msg = "Initialised for import into " + project_file
            debug_msg(level, msg)
            StatusForm.DefInstance.Text = "GDS Transfer - Import"
            Call Import_Data()
        Else
            If openBif Then
                level = 1
                msg = "Initialised for import into " + project_file
                debug_msg(level, msg)
                open_BifFile()
            Else
                level = 1
                msg = "Initialised for export from project " + project_file
                debug_msg(level, msg)
                StatusForm.DefInstance.Text = "GDS Transfer - Export"
                Call export_data()
            End If
        End If

        level = 1
        msg = "Transfer session completed"
        debug_msg(level, msg)
    End Sub
    Sub transfer_abort(ByVal errMsg As String)
        MsgBox("Transfer session aborted" + vbCrLf + errMsg, MsgBoxStyle.OKOnly, "GDS Transfer")
        logfile_open = 0
        End
    End Sub
    Sub transfer_end()
        ' Now is concatenated as text, so the message shows the current date and time in the
        ' system's default format.
        MsgBox("Transfer session completed. " + Now(), MsgBoxStyle.OKOnly, "GDS Transfer")
        logfile_open = 0
    End Sub

End Module
