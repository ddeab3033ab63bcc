Imports System.Data.Sql
Imports System.Threading

Friend Class frmDbSelect
    Inherits System.Windows.Forms.Form

    'thread to get server list
    Private thServerList As Thread
    ''' <summary>
    ''' These flags and mdtServerList are written by thServerList and read on the UI thread.
    ''' mbServerListRetrieving also drives the wait tooltip in cboServer_DropDown.
    ''' </summary>
    Private mbServerListRetrieving As Boolean = False   'flags set when thServerList started
    Private mbServerListRetrieved As Boolean = False
    Private mdtServerList As System.Data.DataTable      'datatable holding the server names

    'Tooltip that is displayed if server list retrieval is in progress
    Private mCToolTip As DbSelect8.clsTooltip       'm prefix indicates private module-level variable, C refers to class

    'current clsDbServer object
    Private WithEvents oServer As DbSelect8.clsDbServer
    ''' <summary>
    ''' pbCancel arrives False; a handler sets it True to keep the dialog open.
    ''' </summary>
    Friend Event OkClicked(ByVal psConnectionString As String, ByVal psConnectionStringODBC As String, ByRef pbCancel As Boolean)
    Friend Property DatabaseName() As String
        Get
            Return txtDbName.Text
        End Get
        Set(ByVal Value As String)
            Me.txtDbName.Text = Value
            ' The lookup is by key, which UpdateDbList sets to the lower-cased name, so a value in
            ' another case may not select anything.
            Dim oIndex As Integer = Me.lvDb.Items.IndexOfKey(Value)
            If oIndex > -1 Then 'select the item in the list
                Me.lvDb.Items(oIndex).Selected = True
                Me.lvDb.SelectedItems.Item(0).EnsureVisible()
            End If
        End Set
    End Property
    Public Property DatabaseMustExist() As Boolean
    Public Property InputProjectID() As Integer
    Public Property OutputProjectIdList() As String
    Friend Property Password() As String
        Get
            Return txtPassword.Text
        End Get
        Set(ByVal Value As String)
            txtPassword.Text = Value
        End Set
    End Property
    Friend Property Provider() As DbSelect8.clsDbProvider
    ''' <summary>
    ''' Linear search over the combo items. It returns -1 when the provider type has not been added.
    ''' </summary>
    Private ReadOnly Property ProviderListIndex(ByVal pviProviderType As DAL.Constants.ProviderTypes) As Integer
        Get
            Dim iIndex As Integer
            For iIndex = 0 To Me.cboDataProvider.Items.Count - 1
                If CType(Me.cboDataProvider.Items.Item(iIndex), DbSelect8.clsDbProvider).ProviderType = pviProviderType Then Return iIndex
            Next
            Return -1
        End Get
    End Property
    Friend Property ProviderType() As DAL.Constants.ProviderTypes
        Get
            ' Provider must already be set. The constructor ensures this by adding SQL Server.
            Return Provider.ProviderType
        End Get
        Set(ByVal Value As DAL.Constants.ProviderTypes)
            ' iNullProvider is ignored, so the current provider stays selected.
            If Value <> DAL.Constants.ProviderTypes.iNullProvider Then
                Call AddProviderToList(Value)
            End If
        End Set
    End Property
    Public Property ServerName() As String
        Get
            Return Me.cboServer.Text
        End Get
        Set(ByVal Value As String)
            ' Value must not be Nothing, since Trim is called on it. A blank name also empties the
            ' database list.
            If Value.Trim.Length = 0 Then
                Me.cboServer.Text = Value
                If Not Me.lvDb.Items Is Nothing Then Me.lvDb.Items.Clear()
            Else
                Me.AddServerToList(Value)
                ' Names are stored upper-cased by AddServerToList, so the lookup must be
                ' upper-cased too. Selecting the entry triggers a database list request.
                Me.cboServer.SelectedIndex = Me.cboServer.Items.IndexOf(Value.ToUpper)

            End If
        End Set
    End Property
    Friend Property UserName() As String
        Get
            Return txtUserName.Text
        End Get
        Set(ByVal Value As String)
            txtUserName.Text = Value
        End Set
    End Property
    Friend Property WindowsAuthentication() As Boolean
        Get
            Return chkWinAuthentication.Checked
        End Get
        Set(ByVal Value As Boolean)
            chkWinAuthentication.Checked = Value
        End Set
    End Property
    Private Sub btnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCancel.Click
        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            ' Hide keeps the instance alive for reuse; frmDbSelect_Shown clears DialogResult on
            ' the next show.
            Me.Hide()
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
    Private Sub btnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnOK.Click
        Try
            ReturnFromDialog()
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
    Private Sub ReturnFromDialog()
        Dim bCancel As Boolean
        Dim resetVal As Boolean
        Dim psConnectionString As String
        Dim psConnectionStringODBC As String
        Dim connMaster As String
        Dim oConnection As RAL.CRALConnection

        Try
            'bCancel initially set to false, used to indicate whether the next section of code
            'should be executed.
            bCancel = False

            'exit sub if OK is disabled
            If btnOK.Enabled = False Then Exit Sub

            'Check for invalid characters in the database name. These are:
            ' '    single quote
            ' =     equal sign
            '*      asterisk
            '&      ampersand
            '\      backslash
            '/      forward slash
            '<      less than
            '>      greater than
            '"      double quote
            ';      semicolon
            '[      open bracket
            ']      close bracket
            '?      question mark
            If InStr(Me.txtDbName.Text, "'") <> 0 Then
                MessageBox.Show("Database name contains an invalid character (')", "Invalid Database Name", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If InStr(Me.txtDbName.Text, "=") <> 0 Then
                MessageBox.Show("Database name contains an invalid character (=)", "Invalid Database Name", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If InStr(Me.txtDbName.Text, "*") <> 0 Then
                MessageBox.Show("Database name contains an invalid character (*)", "Invalid Database Name", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If InStr(Me.txtDbName.Text, "&") <> 0 Then
                MessageBox.Show("Database name contains an invalid character (&)", "Invalid Database Name", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If InStr(Me.txtDbName.Text, "\") <> 0 Then
                MessageBox.Show("Database name contains an invalid character (\)", "Invalid Database Name", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If InStr(Me.txtDbName.Text, "/") <> 0 Then
                MessageBox.Show("Database name contains an invalid character (/)", "Invalid Database Name", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If InStr(Me.txtDbName.Text, "<") <> 0 Then
                MessageBox.Show("Database name contains an invalid character (<)", "Invalid Database Name", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If InStr(Me.txtDbName.Text, ">") <> 0 Then
                MessageBox.Show("Database name contains an invalid character (>)", "Invalid Database Name", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If InStr(Me.txtDbName.Text, Chr(34)) <> 0 Then  'Double quote is ASCII 34
                MessageBox.Show("Database name contains an invalid character (" & Chr(34) & ")", "Invalid Database Name", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If InStr(Me.txtDbName.Text, ";") <> 0 Then
                MessageBox.Show("Database name contains an invalid character (;)", "Invalid Database Name", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If InStr(Me.txtDbName.Text, "[") <> 0 Then
                MessageBox.Show("Database name contains an invalid character ([)", "Invalid Database Name", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If InStr(Me.txtDbName.Text, "]") <> 0 Then
                MessageBox.Show("Database name contains an invalid character (])", "Invalid Database Name", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If InStr(Me.txtDbName.Text, "?") <> 0 Then
                MessageBox.Show("Database name contains an invalid character (?)", "Invalid Database Name", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            'Attempt database connection if DatabaseMustExist flag is set.
            If Me.DatabaseMustExist = True Then ' check that the database exists
                Try
                    ' Any failure while checking existence cancels the OK and shows the error; a
                    ' missing database gets its own message.
                    connMaster = Provider.ConnectionStringFnS(ServerName, "Master", UserName, Password, WindowsAuthentication, False)
                    oConnection = New Global.dalnoNex.RAL.CRALConnection(Provider.ProviderType, connMaster)
                    If oConnection.Provider.DatabaseExists(Me.txtDbName.Text) = False Then
                        System.Windows.Forms.MessageBox.Show("The specified database name '" & Me.txtDbName.Text & "' does not exist." & vbCrLf & "Please specify a valid database name.", Me.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                        bCancel = True
                    End If
                Catch ex As Exception
                    System.Windows.Forms.MessageBox.Show(ex.Message, "Error opening selected database", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    bCancel = True
                Finally
                    If Not oConnection Is Nothing Then oConnection.Close()
                End Try
            End If

            'Now continue execution by setting connection strings and raising the OkClicked event
            If bCancel = False Then
                ' Both strings are built only once every check has passed. The ODBC variant
                ' differs only in the last argument. bCancel is passed ByRef to OkClicked, so a
                ' handler that sets it True stops the dialog from closing.
                psConnectionString = Provider.ConnectionStringFnS(Me.ServerName, Me.DatabaseName, UserName, Password, WindowsAuthentication, False)
                psConnectionStringODBC = Provider.ConnectionStringFnS(Me.ServerName, Me.DatabaseName, UserName, Password, WindowsAuthentication, True)
                Try
                    oConnection = New Global.dalnoNex.RAL.CRALConnection
                    oConnection.ProviderType = Provider.ProviderType
                    'if return db must exist, try to connect to the dbname
                    'otherwise connect to master
                    If Me.DatabaseMustExist = True Then  'try to connect to the named database
                        ' When the database must exist, the test targets that database itself.
                        ' Otherwise it uses the master database, so a name for a database not yet
                        ' created is accepted.
                        oConnection.ConnectionString = psConnectionString
                    Else
                        connMaster = Provider.ConnectionStringFnS(ServerName, "Master", UserName, Password, WindowsAuthentication, False)
                        oConnection.ConnectionString = connMaster
                    End If
                    oConnection.Close()
                Catch ex As Exception
                    ' An error here shows its message and leaves the dialog open for correction.
                    oConnection = Nothing
                    Me.DialogResult = System.Windows.Forms.DialogResult.None
                    System.Windows.Forms.MessageBox.Show(ex.Message, "Error opening selected database", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End Try

                ' raise the OKClicked event, pass constructed connection strings back
                ' to the calling form.
                RaiseEvent OkClicked(psConnectionString, psConnectionStringODBC, bCancel)

            End If

            ' on entry to the event procedure bCancel is initially set to false
            ' event procedures in calling form should set bCancel true if they want
            ' to cancel the close operation

            ' if calling routine sets bCancel true, set resetVal false to set the
            ' dialogresult property to None, allowing the user to continue entering
            ' datasource details

            If bCancel = True Then
                resetVal = False
            Else
                resetVal = True
            End If

            If resetVal = False Then
                'Reset the result property prevents the dialog being closed
                'on execution of the method
                Me.DialogResult = System.Windows.Forms.DialogResult.None
                Exit Sub
            Else
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                ' This flag is one-shot: after an accepted OK it is False again, so a caller that
                ' reuses the form must set it before each show.
                Me.DatabaseMustExist = False    'reset flag to original state
                ' Hide rather than Close keeps the form and its properties readable by the caller
                ' after ShowDialog returns.
                Me.Hide()
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
    Private Sub ServerChanged()
        '---------------------------------------------------------------------------------------
        ' Procedure : ServerChanged
        ' Purpose   : Clear the database dependent selections when the server changes
        '---------------------------------------------------------------------------------------
        '
        Try
            DatabaseChanged()   'clear the database selection
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Project selections belong to one database, so they are cleared whenever the database or
    ''' server changes.
    ''' </summary>
    Private Sub DatabaseChanged()
        '---------------------------------------------------------------------------------------
        ' Procedure : DatabaseChanged
        ' Purpose   : Clear ProjectId Selection if database name is changed. Done because
        '           : new database may not contain project with same ID number.
        '---------------------------------------------------------------------------------------
        '
        Try
            Call ClearInputProjectID()
            Call ClearOutputProjectList()

        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try

    End Sub
    Private Sub ClearInputProjectID()
        ' 0 and an empty list are the cleared values for the two project properties.
        Me._InputProjectID = 0
    End Sub
    Private Sub ClearOutputProjectList()

        Try
            Me._OutputProjectIdList = ""
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try

    End Sub
    Private Sub chkWinAuthentication_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkWinAuthentication.CheckedChanged
        Try
            If chkWinAuthentication.Checked = True Then
                Me.lblUserName.Enabled = False
                ' Switching to Windows authentication discards any typed credentials, so they are
                ' never sent with integrated login.
                Me.UserName = ""
                Me.txtUserName.Enabled = False
                Me.lblPassword.Enabled = False
                Me.Password = ""
                Me.txtPassword.Enabled = False
                Me.txtUserName.BackColor = Color.FromKnownColor(KnownColor.Window)
                Me.txtPassword.BackColor = Color.FromKnownColor(KnownColor.Window)
            Else
                Me.lblUserName.Enabled = True
                Me.txtUserName.Enabled = True
                Me.lblPassword.Enabled = True
                Me.txtPassword.Enabled = True
                ' Credential fields get the same highlight as the required fields set in
                ' Initialize while SQL login is in use.
                Me.txtUserName.BackColor = System.Drawing.ColorTranslator.FromWin32(&H80FFFF)
                Me.txtPassword.BackColor = System.Drawing.ColorTranslator.FromWin32(&H80FFFF)
            End If
            ' A change of login method needs a fresh database list, because access may differ.
            Me.PopulateDBList()
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try

    End Sub
    Private Sub SortListview(ByVal piSortColumn As Integer)
        Dim oLvwSorter As DbSelect8.clsListViewSorter
        Dim iIndex As Integer
        Try
            oLvwSorter = CType(Me.lvDb.ListViewItemSorter, DbSelect8.clsListViewSorter)
            ' The arrow image is cleared from the old sort column before the column may change, so
            ' only one header ever shows an arrow.
            If oLvwSorter.SortColumn < Me.lvDb.Columns.Count Then Me.lvDb.Columns.Item(oLvwSorter.SortColumn).ImageIndex = -1

            'keep the current sortcolumn unless a new column was clicked
            If piSortColumn < 0 Then
                piSortColumn = oLvwSorter.SortColumn
            End If
            oLvwSorter.SortColumn = piSortColumn
            'ensure that the sortcolumn is valid
            If oLvwSorter.SortColumn >= Me.lvDb.Columns.Count Then oLvwSorter.SortColumn = 0

            'update the column header image to indicate the sort column
            Select Case oLvwSorter.Order
                ' Image 3 is SortUp.bmp and image 2 is SortDown.bmp in imgLst.
                Case SortOrder.Ascending
                    Me.lvDb.Columns.Item(oLvwSorter.SortColumn).ImageIndex = 3
                Case SortOrder.Descending
                    Me.lvDb.Columns.Item(oLvwSorter.SortColumn).ImageIndex = 2
                Case Else 'remove the image index
                    Me.lvDb.Columns.Item(oLvwSorter.SortColumn).ImageIndex = -1
            End Select

            oLvwSorter = Nothing
            ' sort on the column
            Me.lvDb.Sort()
            'Make sure active database in the lvDb listview is selected
            iIndex = Me.lvDb.Items.IndexOfKey(Me.txtDbName.Text.ToLower)
            If iIndex > -1 Then 'select the item in the list
                Me.lvDb.Items.Item(iIndex).Selected = True
                Me.lvDb.SelectedItems.Item(0).EnsureVisible()
            End If

        Catch ex As Exception
            Throw New Exception("Error in SortListview: " & ex.Message)
        End Try

    End Sub
    Private Sub lvDb_ColumnClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles lvDb.ColumnClick
        '---------------------------------------------------------------------------------------
        ' Procedure : lvDb_ColumnClick
        ' Purpose   : On clicking a column header, toggle the sort order and
        '           : call SortListview to ensure that the display is correct.
        '---------------------------------------------------------------------------------------
        '
        Dim oLvwSorter As DbSelect8.clsListViewSorter
        Try
            oLvwSorter = CType(Me.lvDb.ListViewItemSorter, DbSelect8.clsListViewSorter)
            ' The order toggles even when a different column is clicked. The new column therefore
            ' starts in the opposite order to the previous sort. Any order other than Ascending
            ' becomes Ascending.
            If oLvwSorter.Order = SortOrder.Ascending Then
                oLvwSorter.Order = SortOrder.Descending
            Else
                oLvwSorter.Order = SortOrder.Ascending
            End If
            oLvwSorter = Nothing
            SortListview(eventArgs.Column)
        Catch ex As Exception
            Throw New Exception("Error in lvDb_ColumnClick: " & ex.Message)
        End Try

    End Sub
    Private Sub lvDb_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvDb.DoubleClick
        Try
            If Me.lvDb.SelectedItems.Count > 0 Then
                ' Double-click picks the name and tries to accept it immediately, with the same
                ' checks as OK.
                Me.txtDbName.Text = Me.lvDb.SelectedItems.Item(0).Text
                Me.lvDb.SelectedItems(0).EnsureVisible()
                Me.ReturnFromDialog()
            End If
        Catch ex As Exception
            Throw New Exception("Error in lvDb_DoubleClick: " & ex.Message)
        End Try
    End Sub
    Private Sub lvDb_MouseUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lvDb.MouseUp
        ' Synchronises Db text with lvDb selection
        Try
            If Me.lvDb.SelectedItems.Count > 0 Then
                ' Only a mouse selection copies the name into the box. The box stays editable, so
                ' unlisted names can still be entered.
                Me.txtDbName.Text = Me.lvDb.SelectedItems.Item(0).Text
            End If
        Catch ex As Exception
            Throw New Exception("Error in lvDb_MouseUp: " & ex.Message)
        End Try

    End Sub
    Private Sub lvDb_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvDb.SelectedIndexChanged
        Try
        Catch ex As Exception
            Throw New Exception("Error in lvDb_SelectedIndexChanged: " & ex.Message)
        End Try
    End Sub
    Friend Sub AddProviderToList(ByVal pviProviderType As DAL.Constants.ProviderTypes)
        Try
            If pviProviderType <> DAL.Constants.ProviderTypes.iNullProvider Then
                If Me.ProviderListIndex(pviProviderType) < 0 Then ' the provider type is not present
                    Me.Provider = New DbSelect8.clsDbProvider(pviProviderType)
                    Me.cboDataProvider.Items.Add(Me.Provider)
                End If
                ' cboDataProvider is Sorted, so an added item may not sit at the end. The index is
                ' looked up again after the Add.
                Me.cboDataProvider.SelectedIndex = Me.ProviderListIndex(pviProviderType)
            End If
        Catch ex As Exception
            Throw New Exception("Error in AddProviderToList: " & ex.Message)
        End Try
    End Sub
    Private Sub AddServerToList(ByVal pvsServer As String)
        Try
            With Me.cboServer
                ' Upper-casing means names that differ only in case are stored once. Any failure
                ' is ignored and the list is left as it was.
                If Not .Items.Contains(pvsServer.ToUpper) Then  'Server not in list
                    .Items.Add(pvsServer.ToUpper)
                End If
            End With
        Catch ex As Exception
        End Try
    End Sub
    Private Sub btnNetHood_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnNetHood.Click
        '---------------------------------------------------------------------------------------
        ' Procedure : btnNetHood_Click
        ' Purpose   : Browse network for a computer
        '---------------------------------------------------------------------------------------
        '
        Dim oBrowser As DbSelect8.clsNetworkBrowser, sServer As String
        Try
            oBrowser = New DbSelect8.clsNetworkBrowser
            sServer = oBrowser.BrowseForComputerFnS("Select a server", Me.Handle.ToInt32)
            If sServer.Length > 0 Then
                Me.ServerName = sServer.ToUpper
            End If
        Catch ex As Exception
            Throw New Exception("Error in btnNetHood_Click: " & ex.Message)
        End Try
    End Sub
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Enable WIndows XP Style Controls
        System.Windows.Forms.Application.EnableVisualStyles()

        'Force view into details mode
        Me.lvDb.View = System.Windows.Forms.View.Details

        ' Setting this adds the provider and sets the combo's SelectedIndex. That raises
        ' cboDataProvider_SelectedIndexChanged, which leaves the server list to Initialize while
        ' the form is still being constructed.
        Me.ProviderType = DAL.Constants.ProviderTypes.SQLServer

        mdtServerList = Nothing
        mbServerListRetrieved = False

        ' ValidateSelection enables OK once a server and a database name are both present.
        Me.btnOK.Enabled = False
    End Sub
    ''' <summary>
    ''' Call after construction. It highlights the required fields and starts the background server
    ''' enumeration.
    ''' </summary>
    Public Sub Initialize()
        Try
            'Set appropriate values for user interface
            Me.cboServer.BackColor = System.Drawing.ColorTranslator.FromWin32(&H80FFFF)
            Me.txtDbName.BackColor = System.Drawing.ColorTranslator.FromWin32(&H80FFFF)
            Me.cboDataProvider.BackColor = System.Drawing.ColorTranslator.FromWin32(&H80FFFF)

            ' Start server list retrieval
            Me.ServerListGetAsync(True)
        Catch ex As Exception
            Throw New Exception("Error in Initialize(): " & ex.Message)
        End Try
    End Sub
    Private Sub ValidateSelection()
        '---------------------------------------------------------------------------------------
        ' Procedure : ValidateSelection
        ' Purpose   : Enable OK button if both server and database names are non-blank
        '---------------------------------------------------------------------------------------
        '
        Try
            Me.btnOK.Enabled = ((Me.cboServer.Text.Trim.Length > 0) And (Me.txtDbName.Text.Trim.Length > 0))
        Catch ex As Exception
            Throw New Exception("Error in ValidateSelection: " & ex.Message)
        End Try

    End Sub
    Private Sub frmDbSelect_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Try

            'return in response to key pressed events for All cases
            Select Case e.KeyCode
                Case System.Windows.Forms.Keys.Enter, System.Windows.Forms.Keys.Return
                    ' KeyPreview is True, so Enter and Escape act from any control on the form.
                    ' The handlers ignore their arguments, so Nothing is passed.
                    btnOK_Click(Nothing, Nothing)
                    Exit Sub
                Case System.Windows.Forms.Keys.Escape
                    btnCancel_Click(Nothing, Nothing)
                    Exit Sub
            End Select

        Catch ex As Exception
            Throw New Exception("Error in frmDbSelect_KeyDown: " & ex.Message)
        End Try

    End Sub
    Private Sub frmDbSelect_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            ' The form is hidden rather than closed, so a result left from a previous show must be
            ' cleared.
            Me.DialogResult = Windows.Forms.DialogResult.None
            ' Designer sets the box Checked, so CheckedChanged does not fire on first show.
            ' Calling it here syncs the credential fields and requests the database list.
            chkWinAuthentication_CheckedChanged(Nothing, Nothing)
        Catch ex As Exception
            MsgBox("Error in frmDbSelect_Shown: " & ex.Message)
        End Try
    End Sub
    Private Sub ServerListGetAsync(ByVal pbReset As Boolean)
        '---------------------------------------------------------------------------------------
        ' Procedure : ServerListGetAsync
        ' Purpose   : Start procedure that populates the server dropdown in a new thread
        ' Input:
        '   pbReset  If true, does not assume that a previous server list can be updated
        '            also facilitates canceling a server list retrieval in progress should
        '            the calling routine require that the server list be reset (e.g. once the data
        '            provider is changed).
        '			 The datatable object that holds the list of servers is also cleared when
        '			 pbReset = true.
        ' Returns   : None
        '----------------------------------------------------------------------------------------
        '
        Try
            ' A reset clears any cached server table so the next enumeration starts fresh.
            Me.ServerListGetCancel()    'Cancel any previous retrieval

            'When Reset requested, mark the previous results as invalid
            If pbReset Then
                'Mark as not retrieved, Does not clear list as it is possible that this procedure
                'is being called to update the list after the provider has changed. In this case, we
                'may want to leave the list visible in the control
                mdtServerList = Nothing
                mbServerListRetrieved = False
            End If

            'If already retrieving a list, we have two options
            'If Reset, then cancel the previous retrieve call, setting Retrieving = False
            'If no reset, and already retrieving, then just exit sub
            If Me.mbServerListRetrieving Then
                If pbReset Then
                    Me.ServerListGetCancel()
                Else
                    Exit Sub
                End If
            End If


            'Clear the results of any previous retrieval, indicating a fresh retrieve call needs to be made
            If pbReset Then
                mbServerListRetrieved = False
                mdtServerList = Nothing
            End If

            'Start the server list retrieval in the background
            thServerList = New Threading.Thread(AddressOf ServerListGet)
            ' A background thread is stopped when the application's foreground threads end, so
            ' exiting never waits for a slow enumeration.
            thServerList.IsBackground = True    'Should not terminate the application
            thServerList.Start()

        Catch ex As Exception
            Throw New Exception("Error in ServerListGetAsync: " & ex.Message)
        End Try

    End Sub
    Private Sub ServerListGet()
        '---------------------------------------------------------------------------------------
        ' Procedure : ServerListGet
        ' Purpose   : Retrieve the list of servers to display in the server combo box
        '----------------------------------------------------------------------------------------
        '
        Dim oInstances As System.Data.Sql.SqlDataSourceEnumerator

        Try
            ' Setting mbServerListRetrieving makes cboServer_DropDown show the wait tooltip until
            ' this finishes.
            Me.mbServerListRetrieving = True    'Signal to enumerator loop to continue
            Me.mbServerListRetrieved = False    'Unknown state

            Try
                Select Case Me.ProviderType
                    Case DAL.Constants.ProviderTypes.SQLServer
                        oInstances = SqlDataSourceEnumerator.Instance
                        ' GetDataSources waits for replies from SQL Server instances on the
                        ' network, which is why this normally runs on thServerList.
                        Me.mdtServerList = oInstances.GetDataSources
                    Case Else
                        ' Only SQL Server instances can be enumerated. Other providers leave the
                        ' combo as it is for manual entry.
                        Me.mbServerListRetrieving = False   'Retrieval failed, nothing more to do
                        Exit Sub
                End Select

            Catch ex As Exception
                'Retrieval failed, reset the flags and exit
                Me.mbServerListRetrieving = False
                Me.mbServerListRetrieved = False
                Me.mdtServerList = Nothing
                Exit Sub
            End Try


            'Update flags to indicate retrieve complete
            Me.mbServerListRetrieved = True
            ' Retrieved is set before the combo update, because UpdateServerList ignores the table
            ' unless this flag is True.
            Me.mbServerListRetrieving = False

            ' Now update the controls that use the List
            If Me.cboServer.InvokeRequired Then
                ' The combo may only be touched on the thread that created it. Invoke runs
                ' UpdateServerList there and waits for it to finish.
                Me.cboServer.Invoke(New UpdateListProc(AddressOf UpdateServerList))
            Else
                Call Me.UpdateServerList()
            End If

        Catch ex As Exception
            Throw New Exception("Error in ServerListGet: " & ex.Message)
        End Try

    End Sub
    Private Sub ServerListGetCancel()
        Try
            If Me.mbServerListRetrieving Then
                Try
                Catch ex As ThreadAbortException
                End Try
                Me.mbServerListRetrieving = False
            End If
            Me.mbServerListRetrieved = False
        Catch ex As Exception
            Throw New Exception("Error in ServerListGetCancel: " & ex.Message)
        End Try
    End Sub
    Private Sub cboDataProvider_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboDataProvider.SelectedIndexChanged
        Try
            'Set current provider
            Me.Provider = CType(Me.cboDataProvider.SelectedItem, DbSelect8.clsDbProvider)
            'if the server list has not been retrieved, mark for update
            If Me.mdtServerList Is Nothing Then Me.mbServerListRetrieved = False
            ' During construction no handle exists yet and Initialize starts the retrieval;
            ' afterwards the enumeration runs in the background through ServerListGetAsync.
            If Me.IsHandleCreated Then Me.ServerListGetAsync(True)  'Retrieve the server list

        Catch ex As Exception
            Throw New Exception("Error in cboDataProvider_SelectedIndexChanged: " & ex.Message)
        End Try
    End Sub
    Private Sub txtDbName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDbName.TextChanged
        Try
            ValidateSelection()
        Catch ex As Exception
            Throw New Exception("Error in txtDbName_TextChanged: " & ex.Message)
        End Try
    End Sub
    Private Sub cboServer_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboServer.KeyUp
        Try
            ' Typing in the combo does not raise SelectedIndexChanged, so OK enablement is
            ' re-checked on every key.
            ValidateSelection()
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try

    End Sub
    Private Sub cboServer_Validated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboServer.Validated
        Try
            ' Clearing the server name on leaving the box also clears databases listed for the old
            ' server.
            If Me.cboServer.Text.Trim.Length <= 0 Then Me.lvDb.Items.Clear()
        Catch ex As Exception
            Throw New Exception("Error in cboServer_Validated: " & ex.Message)
        End Try
    End Sub
    Private Sub cboServer_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboServer.SelectedIndexChanged
        Try
            PopulateDBList()
            ValidateSelection()
        Catch ex As Exception
            Throw New Exception("Error in cboServer_SelectedIndexChanged: " & ex.Message)
        End Try
    End Sub
    Private Sub cboServer_DropDown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboServer.DropDown
        Try
            ' Advise the user if server list retrieval is still in progress
            If Me.mbServerListRetrieving Then
                If Me.mCToolTip Is Nothing Then Me.mCToolTip = New DbSelect8.clsTooltip
                Me.mCToolTip.DisplayTooltip(Me.cboServer.Handle.ToInt32, "A list of servers is being retrieved and should become available shortly." & vbNewLine & "Please wait a few moments and try again.", Me.Text, 5)
            End If

        Catch ex As Exception
            Throw New Exception("Error in cboServer_DropDown: " & ex.Message)
        End Try
    End Sub
    Private Sub UpdateServerList()
        '---------------------------------------------------------------------------------------
        ' Procedure : UpdateServerList
        ' Purpose   : Update the ComboBox list when the Server List Retrieve thread completes
        '----------------------------------------------------------------------------------------
        '
        Dim oRow As DataRow
        Dim sServer As String
        Try
            'Add the new datatable contents to the combobox, avoiding duplicates
            If Me.mbServerListRetrieved AndAlso Not Me.mdtServerList Is Nothing AndAlso _
               Me.mdtServerList.Rows.Count > 0 Then

                'Remove the tooltip now that the list can be populated
                If Not Me.mCToolTip Is Nothing Then
                    Me.mCToolTip.RemoveToolTip()
                    Me.mCToolTip = Nothing
                End If

                'Clear the combobox and then add the server list
                Me.cboServer.Items.Clear()

                'Add all of the servers to the combobox list
                With mdtServerList
                    sServer = ""
                    For Each oRow In .Rows
                        If Not oRow.IsNull("ServerName") Then
                            sServer = oRow.Item("ServerName").ToString
                            If Not oRow.IsNull("InstanceName") Then
                                ' A default instance has a null InstanceName and is listed by
                                ' server name alone. Otherwise the entry reads as "HOST\INST".
                                sServer = sServer & "\" & oRow.Item("InstanceName").ToString
                            End If
                            Me.AddServerToList(sServer.ToUpper)

                        End If
                    Next
                End With

                ' If the combo box has the a server selected already, figure out the index for it 
                ' so the dropdown shows the selection
                ' (the If statement may not be necessary, but there may be a race condtion where
                ' it is possible for the dropdown to get populated before the connection is complete.
                ' if the index is invalid on setting it gives a runtime error, therefore the 
                ' If statement checks if the value exists before trying to set the index.
                ' Surround it with its own Try/catch just to be safe.
                Try
                    If Me.cboServer.Items.Contains(Me.cboServer.Text.ToUpper) Then
                        ' Setting SelectedIndex raises cboServer_SelectedIndexChanged, which
                        ' starts a database list request for that server.
                        Me.cboServer.SelectedIndex = Me.cboServer.Items.IndexOf(Me.cboServer.Text.ToUpper)
                    End If
                Catch ex As Exception
                    'Ignore failed attempts to set item index
                End Try

            End If

        Catch ex As Exception
        End Try

    End Sub
    Private Sub UpdateDbList()
        Dim iColChrCount As Integer
        Dim iColumnCount As Integer
        Dim iRowCount As Integer
        Dim iSortColumn As Integer
        Dim oColumn As System.Data.DataColumn
        Dim oContextColumn As System.Windows.Forms.ColumnHeader
        Dim oRow As System.Data.DataRow
        Dim oLvwItem As System.Windows.Forms.ListViewItem
        Dim oSorter As DbSelect8.clsListViewSorter

        Try

            'reset variables used to hold counts of columns and rows
            iColumnCount = -1
            iSortColumn = 0
            'exit sub if data is not yet ready,the caller is no longer visible
            'or the caller is no longer active (i.e. is closed or disposed).
            If Not Me.Visible Or Me.oServer Is Nothing Then Exit Sub

            'exit if there are no databases available
            If Me.oServer.Databases Is Nothing Then Exit Sub

            Try
                If Not Me.lvDb.ListViewItemSorter Is Nothing Then
                    iSortColumn = CType(Me.lvDb.ListViewItemSorter, DbSelect8.clsListViewSorter).SortColumn
                End If
            Catch ex As Exception    ' do nothing - any error handled by control
            End Try
            '
            Me.lvDb.BeginUpdate()
            Try
            Me.lvDb.Clear()
            Me.lvDb.Columns.Clear()
            ' The sorter is removed while rows are added so the list is not re-sorted on each
            ' insert. It is restored after the rebuild.
            Me.lvDb.ListViewItemSorter = Nothing
            oColumn = Nothing
            With Me.oServer.Databases
                'For each column in the dataset
                For Each oColumn In .Columns
                    ' iColumnCount starts at -1, so after this loop it is the last column index,
                    ' not the count. For example, 3 columns give 2, and the subitem loop below
                    ' then covers columns 1 and 2.
                    iColumnCount = iColumnCount + 1
                    oContextColumn = Me.lvDb.Columns.Add(oColumn.ColumnName)
                    oContextColumn.AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)
                    oContextColumn = Nothing
                Next
                'populate the control
                For Each oRow In .Rows
                    ' A row with no name in the first column has no text or key to show, so it is
                    ' skipped.
                    If Not oRow.IsNull(0) Then
                        ' The key is the lower-cased name, which is why SortListview looks up
                        ' txtDbName lower-cased. Image index 1 is database.bmp in imgLst.
                        oLvwItem = Me.lvDb.Items.Add(oRow.Item(0).ToString.ToLower, oRow.Item(0).ToString, 1)
                        For iRowCount = 1 To iColumnCount
                            If Not oRow.IsNull(iRowCount) Then
                                oLvwItem.SubItems.Add(oRow.Item(iRowCount).ToString)
                            Else
                                oLvwItem.SubItems.Add("")
                            End If
                        Next
                        oLvwItem = Nothing
                    End If
                Next
                'Determine column widths
                For iRowCount = 0 To iColumnCount
                    ' The header-sized width is kept before sizing to content. If the content is
                    ' narrower, for example a 40-pixel value under a 90-pixel header, the column
                    ' is set back to header size so the header stays readable.
                    iColChrCount = Me.lvDb.Columns.Item(iRowCount).Width
                    Me.lvDb.AutoResizeColumn(iRowCount, ColumnHeaderAutoResizeStyle.ColumnContent)
                    If Me.lvDb.Columns.Item(iRowCount).Width < iColChrCount Then
                        Me.lvDb.AutoResizeColumn(iRowCount, ColumnHeaderAutoResizeStyle.HeaderSize)
                    End If
                Next
            End With
            'set up for sorting on column by selecting a clsListViewSorter object

            oSorter = New Global.dalnoNex.Dialogs.DbSelect8.clsListViewSorter
            ' The previous sort column carries over from the old sorter. If the new data has fewer
            ' columns, SortListview resets it to 0.
            oSorter.SortColumn = iSortColumn 'sort on column used before
            Me.lvDb.ListViewItemSorter = oSorter
            SortListview(-1)    'Pass -1 to indicate current sort column
            Finally
                Me.lvDb.EndUpdate()
            End Try
        Catch ex As Exception
        End Try
    End Sub
    Private Sub oServer_DbListRetrieved() Handles oServer.DbListRetrieved
        Try
            'exit sub if the caller is no longer visible
            If Not Me.Visible Then Exit Sub
            'Delegate the update if necessary
            If Me.lvDb.InvokeRequired Then
                ' DbListRetrieved may be raised off the UI thread, so the rebuild is marshalled
                ' the same way as the server list.
                Me.lvDb.Invoke(New UpdateListProc(AddressOf UpdateDbList))
            Else
                Me.UpdateDbList()
            End If
        Catch ex As Exception
            ' Ignore exceptions
        End Try
    End Sub
    Private Sub ClearDbList()
        Try
            Me.lvDb.Items.Clear()
            Me.lvDb.Refresh()
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
    Private Sub PopulateDBList()
        '---------------------------------------------------------------------------------------
        ' Procedure : PopulateDBList
        ' Purpose   : Request the list of database names from the selected server
        '---------------------------------------------------------------------------------------
        '
        Try
            'set the connection and command strings
            If Me.ServerName.Trim <> "" Then

                ClearDbList()
                ' SQL login needs a user name; without one the list stays cleared and no request
                ' is made.
                If Not Me.WindowsAuthentication And Me.UserName = "" Then Exit Sub

                If Not Me.Provider Is Nothing Then
                    If Me.ProviderType <> DAL.Constants.ProviderTypes.iNullProvider Then
                        ' Assigning a new object to a WithEvents field unhooks the previous one,
                        ' so a DbListRetrieved raised by an earlier clsDbServer no longer reaches
                        ' this form.
                        Me.oServer = New DbSelect8.clsDbServer(Me.ProviderType, Me.ServerName)
                        Me.oServer.ConnectionString = Me.Provider.ConnectionStringFnS(Me.ServerName, Me.Provider.MasterDBName, Me.UserName, Me.Password, Me.WindowsAuthentication, False)
                        Me.oServer.DbListGet()
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Error in PopulateDBList: " & ex.Message)
        End Try
    End Sub

    Private Sub btnRefresh_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnRefresh.Click
        '---------------------------------------------------------------------------------------
        ' Procedure : btnRefresh_Click
        ' Purpose   : At the user's request, refresh the list of available databases
        ' Notes     : A username must be entered prior to refresh unless Windows
        '           : authentication is used
        '---------------------------------------------------------------------------------------

        Try

            ' A placeholder row prompts for the user name instead of an empty list.
            If Not Me.WindowsAuthentication And Me.UserName.Length = 0 Then
                Call Me.ClearDbList()
                Me.lvDb.Items.Add("Please enter a valid User Name")
                Me.txtUserName.Focus()
                Beep()
                Exit Sub
            End If

            Try
                Call Me.ClearDbList()
                ' Failures from the request are swallowed so the OK button state is still updated
                ' below.
                If Not Me.Provider Is Nothing Then
                    If Me.ProviderType <> DAL.Constants.ProviderTypes.iNullProvider Then
                        Me.oServer = New DbSelect8.clsDbServer(Me.ProviderType, Me.ServerName)
                        Me.oServer.ConnectionString = Me.Provider.ConnectionStringFnS(Me.ServerName, Me.Provider.MasterDBName, Me.UserName, Me.Password, Me.WindowsAuthentication, False)
                        Me.oServer.DbListGet()
                    End If
                End If
            Catch ex As Exception
            End Try

            Call Me.ValidateSelection()


        Catch ex As Exception
            Throw New Exception("Error in btnRefresh_Click: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Used with Invoke to run the list rebuilds on the UI thread.
    ''' </summary>
    Private Delegate Sub UpdateListProc()

End Class
