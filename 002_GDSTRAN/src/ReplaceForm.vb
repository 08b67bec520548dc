' Prompts the user about a clash found during import and records the choice in shared IMPORT
' fields. On load it shows the clashing drawing and filegroup names read from IMPORT, so those
' must be set before the form loads. The radio buttons set whether to ask again for later clashes.
' Merge and Replace close the form and set clashing_replace_layer, while Cancel closes it and
' aborts the transfer. A shared default instance is created lazily and rebuilt once disposed.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Friend Class ReplaceForm
	Inherits System.Windows.Forms.Form
	Private Sub AskNoBtn_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AskNoBtn.CheckedChanged
		' With Option Strict Off, eventSender is late-bound to its Checked property. Only the
		' button that becomes checked updates the setting, so the unchecking event from its
		' partner is ignored.
		If eventSender.Checked Then
			IMPORT.clashing_ask_again = False
		End If
	End Sub

	Private Sub AskYesBtn_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AskYesBtn.CheckedChanged
		If eventSender.Checked Then
			IMPORT.clashing_ask_again = True
		End If
	End Sub

	Private Sub ClashCancelBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ClashCancelBtn.Click
		ReplaceForm.DefInstance.Close()
		GDSTRAN1.transfer_abort("User pressed cancel")
	End Sub

	Private Sub ClashMergeBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ClashMergeBtn.Click
		ReplaceForm.DefInstance.Close()
		IMPORT.clashing_replace_layer = False
	End Sub

	Private Sub ClashReplaceBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ClashReplaceBtn.Click
		ReplaceForm.DefInstance.Close()
		IMPORT.clashing_replace_layer = True
	End Sub

	Private Sub ReplaceForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		ClashDrawLabel.Text = "Drawing " & IMPORT.clashing_drawing_name & " from filegroup"
		ClashFGBLabel.Text = IMPORT.clashing_fgb_name
	End Sub

#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As ReplaceForm
	Private Shared m_InitializingDefInstance As Boolean
	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			' While the DefInstance getter is constructing, this flag makes the new form the
			' default instance. Otherwise only the entry-point form type claims it.
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try 
					'For the start-up form, the first instance created is the default instance.
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public Shared Property DefInstance() As ReplaceForm
		Get
			' A disposed form cannot be reused, so a default instance that has been closed and
			' disposed is replaced by a new one on the next access.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New ReplaceForm
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 
End Class
