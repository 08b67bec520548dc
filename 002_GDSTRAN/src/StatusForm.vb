' A main window that starts the translation run and sets how much debug output it shows, with a
' lazily created shared instance in DefInstance. The Load event starts the debug level at 1, and
' the two debug menu items then switch it between 1 and 2, keeping their check marks in step. Each
' Popup handler forwards to the matching Click handler. Export, import and BIF-import each set
' For_Import and openBif to their own pair of values and then call the same gdstran_Main.
Imports System.Windows.Forms.SystemInformation
Imports Microsoft.VisualBasic

Friend Class StatusForm
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Shared backing field for DefInstance. It is rebuilt when it is Nothing or disposed, and
    ''' cleared when the form closes.
    ''' </summary>
    Private Shared m_vb6FormDefInstance As StatusForm
    ''' <summary>
    ''' True only while the DefInstance getter is constructing a new form.
    ''' </summary>
    Private Shared m_InitializingDefInstance As Boolean

    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New StatusForm)
    End Sub


    ''' <summary>
    ''' Reading this after the form has closed or been disposed returns a newly constructed
    ''' StatusForm, not the dead one.
    ''' </summary>
    Public Shared Property DefInstance() As StatusForm
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New StatusForm()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As StatusForm)
            m_vb6FormDefInstance = Value
        End Set
    End Property

    Private Sub ExitButton_Click()
        End
    End Sub
    Private Sub SelectTDF_Click()


    End Sub
    ''' <summary>
    ''' Sets the same level and check mark as mnu_debug_1_Click, but leaves mnu_debug_2's check
    ''' state unchanged.
    ''' </summary>
    Private Sub StatusForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        'this means level 1 and level 2 messages will be displayed
        debug_level = 1
        Me.mnu_debug_1.Checked = True

    End Sub

    ''' <summary>
    ''' Clearing the shared reference makes the next DefInstance read construct a fresh form.
    ''' </summary>
    Private Sub StatusForm_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        'UPGRADE_NOTE: Object DefInstance may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
        DefInstance = Nothing
    End Sub

    ''' <summary>
    ''' Forwarding Popup to Click means opening this item has the same effect as choosing it.
    ''' </summary>
    Sub mnu_debug_1_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnu_debug_1.Popup
        mnu_debug_1_Click(eventSender, eventArgs)
    End Sub
    ''' <summary>
    ''' The two debug items work as a pair: each sets debug_level and checks itself while unchecking
    ''' the other, so exactly one mark shows the current level.
    ''' </summary>
    Sub mnu_debug_1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnu_debug_1.Click
        debug_level = 1
        Me.mnu_debug_1.Checked = True
        Me.mnu_debug_2.Checked = False
    End Sub
    Sub mnu_debug_2_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnu_debug_2.Popup
        mnu_debug_2_Click(eventSender, eventArgs)
    End Sub
    Sub mnu_debug_2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnu_debug_2.Click
        debug_level = 2
        Me.mnu_debug_1.Checked = False
        Me.mnu_debug_2.Checked = True
    End Sub
    Sub mnu_exit_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnu_exit.Popup
        mnu_exit_Click(eventSender, eventArgs)
    End Sub
    Sub mnu_exit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnu_exit.Click
        Me.Close()
    End Sub
    Sub mnu_export_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnu_export.Popup
        mnu_export_Click(eventSender, eventArgs)
    End Sub
    ''' <summary>
    ''' Import and export run the same gdstran_Main; only For_Import and openBif, set first, differ.
    ''' </summary>
    Sub mnu_export_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnu_export.Click
        ' The three entry points differ only in this pair: export sets False/False, import
        ' True/False, and BIF import False/True.
        For_Import = False
        openBif = False
        gdstran_Main()
    End Sub
    Sub mnu_import_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnu_import.Popup
        mnu_import_Click(eventSender, eventArgs)
    End Sub
    Sub mnu_import_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnu_import.Click
        For_Import = True
        openBif = False
        gdstran_Main()
    End Sub

    ''' <summary>
    ''' For_Import and openBif are set before gdstran_Main runs.
    ''' </summary>
    Private Sub mnu_import_bif_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_import_bif.Click
        ' For_Import is False here, so BIF import is told apart from export only by openBif being
        ' True.
        For_Import = False
        openBif = True
        gdstran_Main()
    End Sub
End Class
