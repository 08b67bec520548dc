''' <summary>
''' Dialog that shows missing_drawing_name when loaded and offers cancel (hide it, then call
''' transfer_abort), ignore (close it) or ignore all (also set ignore_missing_drawings). A shared
''' default instance, built lazily by DefInstance and rebuilt once disposed, is the one every button
''' handler acts on.
''' </summary>
Friend Class NoBIFFORM
	Inherits System.Windows.Forms.Form

	Private Shared m_vb6FormDefInstance As NoBIFFORM
	Private Shared m_InitializingDefInstance As Boolean

	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			' True only while the DefInstance getter is constructing, so that new form becomes the
			' default instance.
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
		InitializeComponent()
	End Sub

	Public Shared Property DefInstance() As NoBIFFORM
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				' The flag brackets construction so the constructor stores Me as the default.
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New NoBIFFORM()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As NoBIFFORM)
			m_vb6FormDefInstance = Value
		End Set
	End Property
	
	Private Sub CancelBtn1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelBtn1.Click
		
		NoBIFFORM.DefInstance.Hide()
		transfer_abort("User pressed cancel")
		
	End Sub

    Private Sub NoBIFFORM_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Read once per load, so missing_drawing_name must be set before the form is shown.
        DrawingLabel.Text = missing_drawing_name
    End Sub

    Private Sub IgnoreAllBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles IgnoreAllBtn.Click

        ' Ignore only closes the dialog; this flag is what skips later missing drawings.
        ignore_missing_drawings = True
        NoBIFFORM.DefInstance.Close()

    End Sub
	
	Private Sub IgnoreBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles IgnoreBtn.Click
		' Leaves ignore_missing_drawings unchanged, so the next missing drawing asks again.
		NoBIFFORM.DefInstance.Close()
	End Sub
End Class
