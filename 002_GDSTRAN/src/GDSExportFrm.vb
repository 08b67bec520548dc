Option Strict Off
Option Explicit On
Friend Class GDSExportFrm
	Inherits System.Windows.Forms.Form

	Private Shared m_vb6FormDefInstance As GDSExportFrm
	Private Shared m_InitializingDefInstance As Boolean

	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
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

	Public Shared Property DefInstance() As GDSExportFrm
		Get
			' A disposed default is replaced, so callers never receive a closed form.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				' The flag lets the constructor adopt this new form as the default instance. It is
				' cleared straight after, so later New calls leave the default alone.
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New GDSExportFrm()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As GDSExportFrm)
			m_vb6FormDefInstance = Value
		End Set
	End Property

	Private Sub ExportCancelBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ExportCancelBtn.Click
		' Close this form
		GDSExportFrm.DefInstance.Hide()
		transfer_abort("Export cancelled")
	End Sub
	
	Private Sub ExportOKBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ExportOKBtn.Click
		' This closes the default instance, which is not Me when the form was created directly with
		' New. Closing a modal form hides it without disposing it, so its selections stay readable,
		' and under Mono (unlike Hide) it enables the other windows again.
		GDSExportFrm.DefInstance.Close()
	End Sub
	
	Private Sub WindowExportList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WindowExportList.SelectedIndexChanged
		
	End Sub
End Class
