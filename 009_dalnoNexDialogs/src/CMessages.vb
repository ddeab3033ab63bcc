''' <summary>
''' Exposes one frmMessages instance to COM clients through an auto-dual class interface, passing
''' the heading and list box properties straight through to that form.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class CMessages
	Private _Messages As New frmMessages

	Public Property Heading() As String
		Get
			Return _Messages.Heading
		End Get
		Set(ByVal value As String)
			_Messages.Heading = value
		End Set
	End Property

	Public Property Messages() As ListBox
		Get
			Return _Messages.Messages
		End Get
		Set(ByVal value As ListBox)
			_Messages.Messages = value
		End Set
	End Property

	''' <summary>
	''' Blocks until the wrapped form closes.
	''' </summary>
	Public Sub ShowDialog()
		_Messages.ShowDialog()
	End Sub
End Class 'End Class CMessages
