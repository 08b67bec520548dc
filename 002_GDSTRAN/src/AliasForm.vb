' Lets the user pick an alias from a list: the first entry is preselected on load, and OK copies
' the chosen text into aliasName, closing only when it is non-empty. DefInstance lazily creates
' one shared default instance, and the constructor adopts itself as that instance.
Option Strict Off
Option Explicit On
Friend Class AliasForm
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
#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As AliasForm
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As AliasForm
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				' The flag makes the constructor store this new form as the default instance, and
				' it is cleared straight after.
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New AliasForm()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 
	
    Private Sub btn_OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btn_OK.Click
        aliasName = DefInstance.alias_list.Text
        ' An empty selection keeps the form open.
        If aliasName = "" Then
            MsgBox("No alias selected, please select an alias", MsgBoxStyle.OKOnly, "Selection error")
        Else
            Me.Close()
        End If
    End Sub

	Private Sub AliasForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' The list must hold at least one item here, since Items.Item(0) throws otherwise.
		DefInstance.alias_list.Text = DefInstance.alias_list.Items.Item(0).ToString
	End Sub
End Class
