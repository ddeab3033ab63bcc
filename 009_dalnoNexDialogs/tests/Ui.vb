Imports System.Reflection

' Plays a user's part while a modal dialog is up: each step runs on its own tick of a UI timer,
' through BeginInvoke, so a step that opens another modal window does not hold up the next one.
Friend Module Ui

    ' Ten seconds after the last step, whatever is still open is closed, so a failing test ends.
    Friend Sub WhileModal(ByVal showModal As Action, ByVal ParamArray steps() As Action)
        Dim queue As New Queue(Of Action)(steps)
        Dim idle As Integer = 0
        Dim t As New Timer With {.Interval = 250}
        AddHandler t.Tick, Sub()
                               If Application.OpenForms.Count = 0 Then Return
                               Dim top As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                               If queue.Count > 0 Then
                                   top.BeginInvoke(queue.Dequeue())
                               ElseIf idle > 40 Then
                                   top.Close()
                               Else
                                   idle += 1
                               End If
                           End Sub
        t.Start()
        Try
            showModal()
        Finally
            t.Stop()
        End Try
    End Sub

    Friend Function OpenForm(Of T As Form)() As T
        For Each f As Form In Application.OpenForms
            If TypeOf f Is T Then Return DirectCast(f, T)
        Next
        Return Nothing
    End Function

    ' Closes the message box that is up and returns its caption and text as "caption: text".
    Friend Function CloseMessageBox() As String
        For Each f As Form In Application.OpenForms
            If f.GetType.Name = "MessageBoxForm" Then
                Dim text As Object = f.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)
                For Each c As Control In f.Controls
                    If TypeOf c Is Button Then DirectCast(c, Button).PerformClick() : Exit For
                Next
                Return f.Text & ": " & CStr(text)
            End If
        Next
        Return Nothing
    End Function

    ' Types a file name into the file dialog that is up and presses its Save/Open button.
    Friend Sub TypeFileName(ByVal dialog As FileDialog, ByVal fileName As String)
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        DirectCast(GetType(FileDialog).GetField("fileNameComboBox", flags).GetValue(dialog), ComboBox).Text = fileName
        DirectCast(GetType(FileDialog).GetField("openSaveButton", flags).GetValue(dialog), Button).PerformClick()
    End Sub

End Module
