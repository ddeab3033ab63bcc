' Modal dialog that shows a heading and a list box of messages; OK disposes the form, and Save
' asks for a .txt path and writes every list item to it through CTextFile, rethrowing any failure
' with the method name prefixed.
Imports System.Windows.Forms
Imports System.Collections.Generic

Imports dalnoNex.Library.TextFile

Public Class frmMessages
	Public Property Heading() As String
		Get
			Return lblHeading.Text
		End Get
		Set(ByVal Value As String)
			lblHeading.Text = Value
		End Set
	End Property

	Public Property Messages() As ListBox
		Get
			Return lbMessages
		End Get
		Set(ByVal Value As ListBox)
			lbMessages = Value
		End Set
	End Property

	Private Sub frmOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles frmOK.Click
		Me.Dispose()
	End Sub

	Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
		Dim dgResult As DialogResult
		Try
			SaveFileDialog1.DefaultExt = "txt"
			SaveFileDialog1.Filter = "Text Files (*.txt)|*.txt"
			dgResult = SaveFileDialog1.ShowDialog
			' Only OK writes; cancelling leaves no file.
			Select Case dgResult
				Case Windows.Forms.DialogResult.OK
					ListboxToFile(lbMessages, SaveFileDialog1.FileName)
			End Select
		Catch ex As Exception
			Throw New Exception("Error in cmdSave.Click():" & ex.Message)
		End Try
	End Sub

	Private Sub ListboxToFile(ByRef prListBox As ListBox, ByVal FileName As String)
		Dim txtobj As CTextFile = Nothing
		Dim line As String
		Try
			txtobj = New CTextFile(FileName)
			'Then a for each loop to parse through the words in the list box and write them to a file
			For Each line In prListBox.Items
				txtobj.Write(line)
			Next
		Catch ex As Exception
			Throw New Exception("Error in ListboxToFile():" & ex.Message)
		Finally
			' Runs even after a failed Write so the file is closed; txtobj stays Nothing if the
			' constructor threw.
			If txtobj IsNot Nothing Then
				txtobj.Close()
			End If
		End Try
	End Sub
End Class
