''' <summary>
''' Takes a WGS84 longitude and latitude, asks the assigned evneMex object which projected
''' coordinate systems contain that point, and lists them. Selecting a listed system lets the user
''' ask the same object to prompt with that system's details. The evneMex object is state shared by
''' every handler and must be set through evneMexObject before the form loads. Validating handlers
''' reject non-numeric or out-of-range text as focus leaves each box.
''' </summary>
Public Class frmLocateProjectedSystem
    Private moGeocoord As evneMex

    Public Property evneMexObject() As evneMex
        Get
            Return moGeocoord
        End Get
        Set(ByVal value As evneMex)
            moGeocoord = value
        End Set
    End Property

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        ' The dialog reports OK however it is closed through this button, whether or not anything
        ' was listed or selected.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub frmLocateProjectedSystem_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' evneMexObject must be assigned before the form is shown, because Load reads its dialog
        ' title.
        Me.Text = moGeocoord.DialogTitle
        lstResults.Items.Clear()
    End Sub

    Private Sub cmdListProjectedSystems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdListProjectedSystems.Click
        Dim strListItem As String
        Dim astrFields() As String
        Dim strListOfCoords As String
        Dim astrResults() As String

        Me.Cursor = Windows.Forms.Cursors.WaitCursor

        lstResults.Items.Clear()
        ' The reply is one string of "|"-separated records, each holding "^"-separated fields; for
        ' example "k1^Name1|k2^Name2" becomes two list items, taking fields 0 and 1 of each
        ' record.
        strListOfCoords = moGeocoord.ProjectedSystemsThatContainWGS84LongLatFnS(CDbl(txtSrcX.Text), CDbl(txtSrcY.Text))

        'Loop thru & build the list; key and display text
        astrResults = Split(strListOfCoords, "|")
        For Each strListItem In astrResults
            astrFields = Split(strListItem, "^")
            lstResults.Items.Add(New gINTGeoSystemListItem(astrFields(0), astrFields(1)))
        Next

        Me.Cursor = Windows.Forms.Cursors.Default
    End Sub

    Private Sub txtSrcX_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtSrcX.Validating
        If Not IsNumeric(txtSrcX.Text) Then
            ' Cancelling the event keeps focus in the box until the text is corrected.
            e.Cancel = True
            MsgBox("You must specify a numeric value")
        ElseIf CDbl(txtSrcX.Text) < -180 Or CDbl(txtSrcX.Text) > 180 Then
            e.Cancel = True
            MsgBox("You must specify a valid longitude between -180' to 180'")
        End If
    End Sub

    Private Sub txtSrcY_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtSrcY.Validating
        If Not IsNumeric(txtSrcY.Text) Then
            e.Cancel = True
            MsgBox("You must specify a numeric value")
        ElseIf CDbl(txtSrcY.Text) < -90 Or CDbl(txtSrcY.Text) > 90 Then
            e.Cancel = True
            MsgBox("You must specify a valid latitude between -90' to 90'")
        End If
    End Sub

    Private Sub lstResults_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstResults.SelectedIndexChanged
        ' The details button is turned on only while an item is selected, which the details
        ' handler relies on when it reads SelectedItem.
        If lstResults.SelectedItems.Count > 0 Then
            cmdDetailsForSelected.Enabled = True
        Else
            cmdDetailsForSelected.Enabled = False
        End If
    End Sub

    Private Sub cmdDetailsForSelected_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDetailsForSelected.Click
        Dim oSysListItem As gINTGeoSystemListItem
        oSysListItem = lstResults.SelectedItem
        ' The item's key, not its display text, identifies the system to evneMex.
        moGeocoord.PromptUserForCoordSysFnS(oSysListItem.Key)
    End Sub
End Class
