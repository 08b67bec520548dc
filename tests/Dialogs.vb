Imports System.Windows.Forms
Imports GDSTRAN

''' <summary>
''' Answers the programs' dialogs in order, as a user would, from a timer on the window thread.
''' Answers: menu:ITEM (a StatusForm menu item, once no dialog is open), file:PATH (a file
''' dialog), click:TEXT (a button of the open dialog or message box), alias:NAME,
''' export:[ascii];LAYERS;WINDOWS (names split by ","), replace:Replace|Merge|Cancel[,No].
''' It prints what it answers: a file dialog's title, the alias list, the export lists.
''' </summary>
Public Module Dialogs
    Private ReadOnly answers As New Queue(Of String)
    Private WithEvents timer As Timer
    Private lastForm As Form

    Public Sub Expect(ByVal ParamArray list() As String)
        For Each a In list
            answers.Enqueue(a)
        Next
        If timer Is Nothing Then
            timer = New Timer With {.Interval = 150}
            timer.Start()
        End If
    End Sub

    ''' <summary>Runs the transfer program from its start: Tests.exe answer... An exception that
    ''' escapes the program ends the run with code 3.</summary>
    Public Sub Main(ByVal args() As String)
        Expect(args)
        StatusForm.Main()
    End Sub

    Private Function Buttons(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(Buttons(x)))
    End Function

    Private Sub Click(ByVal f As Form, ByVal text As String)
        Dim b = Buttons(f).OfType(Of Button)().First(Function(x) x.Visible AndAlso x.Text.Replace("&", "") = text)
        Later(f, AddressOf b.PerformClick)
    End Sub

    Private Sub Later(ByVal f As Form, ByVal action As MethodInvoker)
        f.BeginInvoke(New MethodInvoker(Sub()
                                            Try
                                                action()
                                            Catch ex As Exception
                                                Console.WriteLine("Unhandled: " & ex.ToString())
                                                Environment.Exit(3)
                                            End Try
                                        End Sub))
    End Sub

    Private Sub Tick() Handles timer.Tick
        If answers.Count = 0 Then Return
        Dim shown = Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible).ToList()
        Dim a = answers.Peek()
        Dim kind = a.Split(":"c)(0)
        Dim value = a.Substring(kind.Length + If(a.Contains(":"), 1, 0))
        Dim f As Form = Nothing
        Select Case kind
            Case "menu" ' once the window has loaded (its Load checks Level 1) and no dialog is open
                If shown.Count = 1 AndAlso (StatusForm.DefInstance.mnu_debug_1.Checked Or StatusForm.DefInstance.mnu_debug_2.Checked) Then f = shown.OfType(Of StatusForm)().FirstOrDefault()
            Case "file" : f = shown.FirstOrDefault(Function(x) x.GetType().Name = "DialogForm")
            Case "alias" : f = shown.OfType(Of AliasForm)().FirstOrDefault()
            Case "export" : f = shown.OfType(Of GDSExportFrm)().FirstOrDefault()
            Case "replace" : f = shown.OfType(Of ReplaceForm)().FirstOrDefault()
            Case "click" : f = shown.LastOrDefault(Function(x) Not TypeOf x Is StatusForm)
        End Select
        If f Is Nothing OrElse f Is lastForm Then Return
        answers.Dequeue()
        lastForm = f
        AddHandler f.VisibleChanged, AddressOf Hidden
        Select Case kind
            Case "menu"
                Dim item = StatusForm.DefInstance.mnu_file.MenuItems.Cast(Of MenuItem)().Concat(StatusForm.DefInstance.mnu_debug.MenuItems.Cast(Of MenuItem)()).First(Function(m) m.Text.Replace("&", "") = value)
                lastForm = Nothing
                Later(f, AddressOf item.PerformClick)
            Case "file"
                Console.WriteLine("File dialog: " & f.Text)
                Buttons(f).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = value
                Click(f, "Open")
            Case "alias"
                Console.WriteLine("Aliases: " & Listed(CType(f, AliasForm).alias_list.Items, {}))
                CType(f, AliasForm).alias_list.Text = value
                Click(f, "OK")
            Case "export"
                Dim parts = value.Split(";"c)
                Dim form = CType(f, GDSExportFrm)
                Console.WriteLine("Layers: " & Listed(form.LayerExportList.Items, form.LayerExportList.SelectedItems) & " Windows: " & Listed(form.WindowExportList.Items, form.WindowExportList.SelectedItems))
                form.AsciiExportChk.Checked = parts(0) = "ascii"
                SelectItems(form.LayerExportList, parts(1))
                SelectItems(form.WindowExportList, parts(2))
                Click(f, "OK")
            Case "replace"
                If value.EndsWith(",No") Then CType(f, ReplaceForm).AskNoBtn.Checked = True
                Click(f, value.Split(","c)(0))
            Case "click"
                Click(f, value)
        End Select
    End Sub

    ''' <summary>A form that was answered may be shown again (a dialog reused) once it has closed.</summary>
    Private Sub Hidden(ByVal sender As Object, ByVal e As EventArgs)
        If sender Is lastForm AndAlso Not lastForm.Visible Then lastForm = Nothing
        RemoveHandler CType(sender, Form).VisibleChanged, AddressOf Hidden
    End Sub

    ''' <summary>A list's items as the tests read them, e.g. "A,*B" where B is selected.</summary>
    Private Function Listed(ByVal items As IEnumerable, ByVal selected As IEnumerable) As String
        Return String.Join(",", items.Cast(Of Object)().Select(Function(x) If(selected.Cast(Of Object)().Contains(x), "*", "") & x.ToString()))
    End Function

    Private Sub SelectItems(ByVal list As ListBox, ByVal names As String)
        For Each n In names.Split({","c}, StringSplitOptions.RemoveEmptyEntries)
            list.SetSelected(list.Items.IndexOf(n), True)
        Next
    End Sub
End Module
