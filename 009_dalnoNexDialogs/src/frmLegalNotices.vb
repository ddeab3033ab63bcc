Public Class frmLegalNotices
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal title As String, ByVal noticeText As String)
        Me.New()
        Me.Text = title
        rtbNotice.Text = noticeText
    End Sub

    Public Property Notice() As String
        Get
            Return rtbNotice.Text
        End Get
        Set(ByVal Value As String)
            rtbNotice.Text = Value
        End Set
    End Property

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Closing ends the modal loop and gives the owner back its input; disposing then frees the
        ' controls, so Notice cannot be read once OK is clicked.
        Me.Close()
        Me.Dispose()
    End Sub

End Class
