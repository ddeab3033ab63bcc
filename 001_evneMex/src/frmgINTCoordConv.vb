''' <summary>
''' Lets the user convert one X/Y coordinate between two coordinate systems through the shared
''' evneMex object, which must be set first. Each system-select button asks evneMex for a system and
''' rebuilds that side's units combo. A degree-based system gets a single disabled Degrees entry
''' with offset 2; any other system gets Meters and Feet with offset 0. Convert passes the systems
''' and each combo's index plus offset to evneMex, converts x, y and a zero z, and formats the
''' result by destination units. The source Validating handlers use the geodetic flag set during
''' source selection to range-check longitude and latitude.
''' </summary>
Public Class frmgINTCoordConv
    'you must set evneMexObject prior to using the form
    Public Property evneMexObject() As evneMex
        Get
            Return moGgc
        End Get
        Set(ByVal Value As evneMex)
            moGgc = Value
        End Set
    End Property
    ''' <summary>
    ''' Shared, so every instance of this form uses whichever evneMex object was set last, not one
    ''' per form.
    ''' </summary>
    Private Shared moGgc As evneMex
    Private miSourceUnitsOffset As Integer 'used to map the combo box index when manipulating Source Units
    Private miDestUnitsOffset As Integer 'used to map the combo box index when manipulating Dest Units
    ''' <summary>
    ''' Set only by cmdSrcSysSelect_Click and stays False until a degree-based source system is
    ''' chosen; both source Validating handlers read it to enforce longitude and latitude ranges.
    ''' </summary>
    Private mbSourceUnitsAreGeodetic As Boolean

    Private Sub cmdConvert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdConvert.Click
        Dim x As Double
        Dim y As Double
        Dim z As Double
        ' Three decimals by default, which is kept if DestinationUnits matches none of the Select
        ' cases below.
        Dim sFormat As String = "000"

        ' All four fields are required; the text is trimmed only for this test, and CDbl below
        ' reads the untrimmed text.
        If Not IsNumeric(Trim(txtSrcX.Text)) Or Not IsNumeric(Trim(txtSrcY.Text)) Or Len(Trim(txtSrcSystem.Text)) = 0 Or Len(Trim(txtDestSystem.Text)) = 0 Then
            MsgBox("Please specifiy source and destination systems as well as source X and Y values.", MsgBoxStyle.Information, "Field Entry Required")
            Exit Sub
        End If

        x = CDbl(txtSrcX.Text)
        y = CDbl(txtSrcY.Text)
        ' The user never enters a Z, so the conversion always starts from zero height.
        z = 0.0

        moGgc.SourceCoordinateSystem = txtSrcSystem.Text
        moGgc.DestinationCoordinateSystem = txtDestSystem.Text
        ' Unit value is the combo index plus offset: a degree system gives 0 + 2 = 2, Meters gives
        ' 0 + 0 = 0 and Feet gives 1 + 0 = 1.
        moGgc.SourceUnits = cmbSrcUnits.SelectedIndex + miSourceUnitsOffset
        moGgc.DestinationUnits = cmbDestUnits.SelectedIndex + miDestUnitsOffset

        ' The values shown afterwards are read from x and y after this call. On failure both
        ' outputs are cleared so no result from an earlier conversion stays on screen.
        If Not moGgc.ConvertCoordinateSucceededFnB(x, y, z) Then
            txtDestX.Text = ""
            txtDestY.Text = ""
            MsgBox("The coordinate could not be converted between the chosen systems.", MsgBoxStyle.Exclamation, "Conversion Failed")
            Exit Sub
        End If

        Select Case moGgc.DestinationUnits
            Case evneMex.enProjectUnits.Degrees
                sFormat = "0000000"
            Case evneMex.enProjectUnits.Feet
                sFormat = "00"
            Case evneMex.enProjectUnits.Meters
                sFormat = "000"
        End Select

        ' With Meters, x = 1234.5 shows as "1,234.500"; with Feet it shows as "1,234.50"; with
        ' Degrees it keeps seven decimals.
        txtDestX.Text = Format(x, "#,##0." & sFormat)
        txtDestY.Text = Format(y, "#,##0." & sFormat)

    End Sub

    Private Sub frmgINTCoordConv_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' "0.0" passes IsNumeric, so focus can leave these boxes before the user types anything.
        txtSrcX.Text = "0.0"
        txtSrcY.Text = "0.0"
        txtDestX.Text = "0.0"
        txtDestY.Text = "0.0"

        txtSrcSystem.TabIndex = 0
        cmdSrcSysSelect.TabIndex = 1
        txtSrcX.TabIndex = 2
        txtSrcY.TabIndex = 3
        txtDestSystem.TabIndex = 5
        cmdDestSysSelect.TabIndex = 6
        txtDestX.TabIndex = 7
        txtDestY.TabIndex = 8
        cmdConvert.TabIndex = 10

        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Icon = Nothing
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
    End Sub

    Private Sub cmdSrcSysSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSrcSysSelect.Click
        Dim sSystem As String
        ' The current text is passed in; an empty return leaves the field, combo, labels and
        ' geodetic flag unchanged.
        sSystem = moGgc.PromptUserForCoordSysFnS(txtSrcSystem.Text)
        If Len(sSystem) > 0 Then
            txtSrcSystem.Text = sSystem
            If moGgc.GetSystemUnitBaseUnitFnI(sSystem) = evneMex.enBaseType.Degree Then
                lblSrcUnits.Visible = True
                lblSrcUnits.Enabled = False
                cmbSrcUnits.Visible = True
                cmbSrcUnits.Enabled = False
                cmbSrcUnits.Items.Clear()
                ' Offset 2 makes the only item, at index 0, map to unit value 2 in
                ' cmdConvert_Click; the combo is disabled because Degrees is the only choice.
                miSourceUnitsOffset = 2
                cmbSrcUnits.Items.Insert(2 - miSourceUnitsOffset, "Degrees")
                cmbSrcUnits.SelectedIndex = 2 - miSourceUnitsOffset 'degrees
                lblSrcX.Text = "Longitude"
                lblSrcY.Text = "Latitude"
                mbSourceUnitsAreGeodetic = True
            Else
                lblSrcUnits.Visible = True
                lblSrcUnits.Enabled = True
                cmbSrcUnits.Visible = True
                cmbSrcUnits.Enabled = True
                cmbSrcUnits.Items.Clear()
                ' Offset 0 makes the combo index equal the unit value: Meters 0, Feet 1.
                miSourceUnitsOffset = 0
                cmbSrcUnits.Items.Insert(0 - miSourceUnitsOffset, "Meters")
                cmbSrcUnits.Items.Insert(1 - miSourceUnitsOffset, "Feet")
                cmbSrcUnits.SelectedIndex = 0 - miSourceUnitsOffset 'meters
                lblSrcX.Text = "East"
                lblSrcY.Text = "North"
                mbSourceUnitsAreGeodetic = False
            End If
        End If
    End Sub

    Private Sub cmdDestSysSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDestSysSelect.Click
        Dim sSystem As String
        sSystem = moGgc.PromptUserForCoordSysFnS(txtDestSystem.Text)
        If Len(sSystem) > 0 Then
            txtDestSystem.Text = sSystem
            If moGgc.GetSystemUnitBaseUnitFnI(sSystem) = evneMex.enBaseType.Degree Then
                lblDestUnits.Visible = True
                lblDestUnits.Enabled = False
                cmbDestUnits.Visible = True
                cmbDestUnits.Enabled = False
                cmbDestUnits.Items.Clear()
                ' Mirrors the source side but sets no geodetic flag, because no destination field
                ' has a Validating handler.
                miDestUnitsOffset = 2
                cmbDestUnits.Items.Insert(2 - miDestUnitsOffset, "Degrees")
                cmbDestUnits.SelectedIndex = 2 - miDestUnitsOffset 'degrees
                lblDestX.Text = "Longitude"
                lblDestY.Text = "Latitude"
            Else
                lblDestUnits.Visible = True
                lblDestUnits.Enabled = True
                cmbDestUnits.Visible = True
                cmbDestUnits.Enabled = True
                cmbDestUnits.Items.Clear()
                miDestUnitsOffset = 0
                cmbDestUnits.Items.Insert(0 - miDestUnitsOffset, "Meters")
                cmbDestUnits.Items.Insert(1 - miDestUnitsOffset, "Feet")
                cmbDestUnits.SelectedIndex = 0 - miDestUnitsOffset 'meters
                lblDestX.Text = "East"
                lblDestY.Text = "North"
            End If
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub txtSrcX_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtSrcX.Validating
        ' Setting Cancel keeps focus in the box until the text is numeric.
        If Not IsNumeric(txtSrcX.Text) Then
            e.Cancel = True
            MsgBox("You must specify a numeric value")
            Exit Sub
        End If
        ' The range check applies only to a degree-based source; projected eastings are not
        ' bounded.
        If mbSourceUnitsAreGeodetic Then
            If CDbl(txtSrcX.Text) < -180.0 Or CDbl(txtSrcX.Text) > 180.0 Then
                e.Cancel = True
                MsgBox("You must specify a valid longitude between -180' to 180'")
                Exit Sub
            End If
        End If
    End Sub

    Private Sub txtSrcY_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtSrcY.Validating
        If Not IsNumeric(txtSrcY.Text) Then
            e.Cancel = True
            MsgBox("You must specify a numeric value")
            Exit Sub
        End If
        If mbSourceUnitsAreGeodetic Then
            ' Latitude is limited to -90 to 90, half the longitude range.
            If CDbl(txtSrcY.Text) < -90.0 Or CDbl(txtSrcY.Text) > 90.0 Then
                e.Cancel = True
                MsgBox("You must specify a valid latitude between -90' to 90'")
                Exit Sub
            End If
        End If
    End Sub

End Class
