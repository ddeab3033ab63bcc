' Shows a list of ProjectWise documents and applies one action to all of them: check-in,
' server-copy refresh, or free for a user. The caller fills Documents or calls DocumentAdd, and
' may set UserID, Comment and Title, then shows the form. Each action button walks every document
' and records success or failure in the shared _Result and DialogResult. It then hides the form so
' the caller can still read those values.
Imports System.Windows.Forms
Imports Bentley.ProjectWise.Integration

Public Class frmPwCheckIn

    Public Property Comment() As String
        Get
            ' Whitespace is trimmed on read, so a comment of only spaces comes back empty.
            Return txtComment.Text.Trim
        End Get
        Set(ByVal value As String)
            txtComment.Text = value
        End Set
    End Property

    Public Property Documents() As PwDocuments
        Get
            Return _Documents
        End Get
        Set(ByVal value As PwDocuments)
            ' Assigning a new collection rebuilds the list box from its filenames, so the visible
            ' list and the collection start out matching.
            _Documents = value
            lbDocuments.Items.Clear()

            For Each pwDoc As PwDocument In _Documents
                lbDocuments.Items.Add(pwDoc.Filename)
            Next
        End Set
    End Property
    ''' <summary>
    ''' Starts as an empty collection, so DocumentAdd and the action buttons work even if Documents
    ''' is never assigned.
    ''' </summary>
    Private _Documents As New PwDocuments

    ''' <summary>
    ''' 1050 after check-in, server update or free, 2 after a failure or cancel;
    ''' 0 if no action has run.
    ''' </summary>
    Public ReadOnly Property Result() As Integer
        Get
            Return _Result
        End Get
    End Property
    ''' <summary>
    ''' Shared by all four button handlers and never reset between clicks.
    ''' </summary>
    Private _Result As Integer = 0

    Friend Property Title() As String
        Get
            Return Me.Text
        End Get
        Set(ByVal value As String)
            Me.Text = value
        End Set
    End Property

    Public Property UserID() As Integer
        Get
            Return _UserID
        End Get
        Set(ByVal value As Integer)
            _UserID = value
        End Set
    End Property
    ''' <summary>
    ''' Passed to Free for every document; stays 0 unless the caller sets it.
    ''' </summary>
    Private _UserID As Integer = 0

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Application.EnableVisualStyles()
    End Sub

    ''' <summary>
    ''' Appends to the same collection the Documents getter returns and to the list box, keeping
    ''' both in step.
    ''' </summary>
    Public Sub DocumentAdd(ByVal pvoDocument As PwDocument)
        Try

            Me.Documents.Append(pvoDocument)

            Me.lbDocuments.Items.Add(pvoDocument.Filename)

        Catch ex As Exception
            ' Every handler here wraps errors the same way: a new plain Exception whose message is
            ' the method name followed by the original message.
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    Private Sub cmdCheckIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCheckIn.Click
        Dim lngStatus As Integer
        Dim oDocument As PwDocument
        Dim blnFailed As Boolean = False
        Try

            ' A document that fails sets _Result and DialogResult to 2 and Cancel, and a later
            ' success does not set them back. With no documents the loop never runs and _Result
            ' keeps its earlier value, 0 on a fresh form.
            For Each oDocument In Me.Documents
                lngStatus = oDocument.CheckIn
                Select Case lngStatus
                    Case 1
                        If Not blnFailed Then
                            _Result = 1050
                            Me.DialogResult = System.Windows.Forms.DialogResult.OK
                        End If

                        ' The local copy is removed for each document whose check-in returned 1,
                        ' even after an earlier document failed.
                        oDocument.DeleteLocalCopy()
                    Case Else
                        blnFailed = True
                        _Result = 2
                        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                End Select

            Next

            ' Hiding rather than disposing leaves Result, Comment and Documents readable to the
            ' caller. If CheckIn throws, this line is skipped, and any DialogResult already set
            ' stays.
            Me.Hide()

        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    Private Sub cmdUpdateServerCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdateServerCopy.Click
        Dim lngStatus As Integer
        Dim oDocument As PwDocument
        Dim blnFailed As Boolean = False
        Try

            For Each oDocument In Me.Documents
                ' A successful refresh keeps the local copy, unlike check-in and free. For
                ' statuses 1, 0, 1, the first document sets 1050 and OK, and the second sets 2 and
                ' Cancel. The third then leaves 2 in place.
                lngStatus = oDocument.RefreshServerCopy()
                Select Case lngStatus
                    Case 1
                        If Not blnFailed Then
                            _Result = 1050

                            Me.DialogResult = System.Windows.Forms.DialogResult.OK
                        End If

                    Case Else
                        blnFailed = True
                        _Result = 2
                        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                End Select

            Next

            Me.Hide()

        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    Private Sub cmdFree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFree.Click
        Dim lngStatus As Integer
        Dim oDocument As PwDocument
        Dim blnFailed As Boolean = False
        Try

            For Each oDocument In Me.Documents
                ' On status 1 the local copy is deleted, as in check-in.
                lngStatus = oDocument.Free(Me.UserID)
                Select Case lngStatus
                    Case 1
                        If Not blnFailed Then
                            _Result = 1050
                            Me.DialogResult = System.Windows.Forms.DialogResult.OK
                        End If

                        oDocument.DeleteLocalCopy()
                    Case Else
                        blnFailed = True
                        _Result = 2
                        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                End Select
            Next

            Me.Hide()

        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' Sets the failure value without touching any document.
            _Result = 2

            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Hide()

        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub


End Class
