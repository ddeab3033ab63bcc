' Presents a server-side SQL cursor through the IRecordset interface, holding one row at a time.
' Each navigation method sends a FETCH statement for the instance's own cursor name through the
' connection's Provider and rebuilds Fields from the first returned row. The same methods keep the
' 1-based position, BOF and EOF in step. The Find methods and Seek turn text or key values into
' Criteria objects and walk the cursor row by row, testing the Fields rebuilt at each step. Edits
' go through Edit or AddNew, then Update, which writes a parameterized positioned UPDATE or an
' INSERT; Close releases the cursor.
Option Explicit On
Option Strict On


Imports System.Reflection
Imports System.Data.OleDb
Imports dalnoNex.IDAO

Imports dalnoNex.IDAO.IDAO_Constants
Imports dalnoNex.RAL

Namespace DBM.Net
''' <summary>
''' AutoDual has COM generate a dual class interface covering the public members, so COM callers can
''' bind to them early or late.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class NetRecordset
  Implements IRecordset

  ''' <summary>
  ''' Supplies the Provider that opens, fetches from and closes the cursor, runs the DML and reports
  ''' RecordCount and TableName. It is Nothing after the parameterless constructor, and navigation,
  ''' Close, Delete, Update and RecordCount all reach the Provider through it.
  ''' </summary>
  Private _Connection As CRALConnection

  ''' <summary>
  ''' Text last parsed without error, paired with its parsed list in _Criteria. The Find methods
  ''' compare incoming text with it exactly, case included, before reusing the list.
  ''' </summary>
  Private _CriteriaString As String
  Private _Criteria As ArrayList

  ''' <summary>
  ''' Names the server cursor in the FETCH, DELETE and UPDATE text built here. The copy constructor
  ''' runs New first, so a clone gets a cursor of its own rather than the source's.
  ''' </summary>
  Private _CursorName As String
  ''' <summary>
  ''' SELECT text the cursor was opened over; the copy constructor reopens a new cursor with it.
  ''' </summary>
  Private _SqlStatement As String

  ''' <summary>
  ''' Starts with no current row: positions at -1 and both BOF and EOF set, so HasData is False
  ''' until a fetch returns a row.
  ''' </summary>
  Public Sub New()

    _AbsolutePosition = -1

    _BOF = True

    _Criteria = New ArrayList
    _CriteriaString = ""
    _CurrentRecord = -1
    ' The name is C followed by the GetGUID text with its hyphens removed, and Name starts equal
    ' to it.
    _CursorName = "C" & dalnoNex.Library.UUID.cGUID.GetGUID.Replace("-", "")

    _DateCreated = Now

    _EditMode = EditModeEnum.dbEditNone

    _EOF = True

    _Fields = New NetFields

    _Filter = ""

    _Index = ""

    _LastUpdated = _DateCreated

    _Name = _CursorName

    _NoMatch = False

    _Properties = New NetProperties

    _Sort = ""
    _SqlStatement = ""

    _Transactions = False

    _Type = RecordsetTypeEnum.dbNotSet

    _Updatable = False

    _ValidationRule = ""
    _ValidationText = ""

  End Sub

  ''' <summary>
  ''' Attaches a connection but opens no cursor and leaves the SQL text empty.
  ''' </summary>
  Public Sub New(ByVal pvoConnection As CRALConnection)
    Me.New()

    _Connection = pvoConnection

  End Sub

  ''' <summary>
  ''' The copy keeps the source's position, flags and field values, and shares the same Fields and
  ''' Properties objects. It gets a fresh cursor name from New, opens it over the source's
  ''' connection and SQL text, and fetches the source's current row through it.
  ''' </summary>
  Public Sub New(ByVal pvoNetRecordset As NetRecordset)
    Me.New()

    _AbsolutePosition = pvoNetRecordset.AbsolutePosition
    _BOF = pvoNetRecordset.BOF
    _CurrentRecord = pvoNetRecordset.CurrentRecord
    _DateCreated = pvoNetRecordset.DateCreated
    _EditMode = pvoNetRecordset.EditMode
    _EOF = pvoNetRecordset.EOF
    _Fields = CType(pvoNetRecordset.Fields(), NetFields)
    _Filter = pvoNetRecordset.Filter
    _Index = pvoNetRecordset.Index
    _LastModified = pvoNetRecordset.LastModified
    _LastUpdated = pvoNetRecordset.LastUpdated
    _Name = pvoNetRecordset.Name
    _Properties = CType(pvoNetRecordset.Properties(), NetProperties)

    _Sort = pvoNetRecordset.Sort
    _Transactions = pvoNetRecordset.Transactions
    _Type = pvoNetRecordset.Type
    _Updatable = pvoNetRecordset.Updatable
    _ValidationRule = pvoNetRecordset.ValidationRule
    _ValidationText = pvoNetRecordset.ValidationText

    _Connection = pvoNetRecordset._Connection
    _SqlStatement = pvoNetRecordset._SqlStatement
    _Tabledefs = pvoNetRecordset._Tabledefs
    ' A newly opened SQL cursor sits before its first row, so the source's row is fetched again
    ' below.
    _Connection.Provider.CursorOpen(_SqlStatement, _CursorName)
    ' MoveTo replaces _Fields with a new collection built from the fetched row, so from then on
    ' the copy no longer shares Fields with the source. A source at BOF or EOF, or at position 0
    ' or -1, is not fetched, and the copy keeps the shared Fields.
    If Not _BOF And Not _EOF And _CurrentRecord > 0 Then MoveTo(_CurrentRecord)

  End Sub

  ''' <summary>
  ''' Opens the cursor over pvsSqlSelect and stores CursorOpen's Boolean result as Updatable. With
  ''' rows available it lands on row 1 through MoveFirst.
  ''' </summary>
  Public Sub New(ByVal pvoConnection As CRALConnection, ByVal pvsSqlSelect As String, ByVal pveType As RecordsetTypeEnum, ByVal pveOptions As RecordsetOptionEnum)
    Me.New()

    Try
      _Connection = pvoConnection
      _SqlStatement = pvsSqlSelect

      _Updatable = _Connection.Provider.CursorOpen(pvsSqlSelect, _CursorName)
      _AbsolutePosition = -1
      ' BOF is cleared even for an empty result, so an empty recordset reports BOF False and EOF
      ' True.
      _BOF = False
      ' The count comes from the Provider, with no cursor name passed.
      If _Connection.Provider.RecordCount > 0 Then
        MoveFirst()
      Else
        _EOF = True
      End If

    Catch ex As Exception
      ' The same wrap is used throughout: only the inner Message text is carried, not the
      ' exception itself as InnerException. Nested wraps stack prefixes, so BuildCriteria failing
      ' inside FindFirst gives two "Error in" prefixes.
      Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

    End Try

  End Sub

  Private _AbsolutePosition As Integer
  ''' <summary>
  ''' Setting it fetches that absolute row through MoveTo, which then overwrites _AbsolutePosition
  ''' with the position it works out. Past either end the stored value becomes RecordCount - 1 or 0
  ''' instead of the value given. With 10 rows, setting 20 leaves EOF True and the property at 9.
  ''' </summary>
  Public Property AbsolutePosition() As Integer Implements IRecordset.AbsolutePosition
    Get
      Return _AbsolutePosition
    End Get
    Set(ByVal pviAbsolutePosition As Integer)
      _AbsolutePosition = pviAbsolutePosition

      MoveTo(pviAbsolutePosition)

    End Set
  End Property
  ''' <summary>
  ''' Prepares Fields in place for a new row without touching the database. Auto-increment fields
  ''' get the Provider's CurrentIdentity and the rest get their DefaultValue. The row is written
  ''' only when Update runs the INSERT.
  ''' </summary>
  Public Sub AddNew() Implements IRecordset.AddNew
    Dim proNetField As NetField

    Try

      _EditMode = EditModeEnum.dbEditAdd
      ' The position is advanced before Update, which records it as LastModified. CancelUpdate
      ' steps it back.
      _CurrentRecord += 1

      For Each proNetField In Fields
        If (proNetField.Attributes And 16) > 0 Then     ' dbAutoIncrField was set
          ' Update leaves auto-increment fields out of the INSERT, so this value is only what
          ' Fields shows until the row is fetched again.
          proNetField._Value = _Connection.Provider.CurrentIdentity()

        Else
          proNetField._Value = proNetField.DefaultValue

        End If
      Next

    Catch ex As Exception
      Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

    End Try

  End Sub

  Private _BOF As Boolean
  Public ReadOnly Property BOF() As Boolean Implements IRecordset.BOF
    Get
      Return _BOF

    End Get
  End Property
  ''' <summary>
  ''' A bookmark is the absolute position as text. Setting it parses with CInt, which throws on
  ''' non-numeric text, then calls MoveTo, so "4" fetches the fourth row. LastModified uses the same
  ''' format, so it can be assigned back here.
  ''' </summary>
  Public Property Bookmark() As String Implements IRecordset.Bookmark
    Get
      Return _AbsolutePosition.ToString
    End Get
    Set(ByVal Value As String)
      MoveTo(CInt(Value))
    End Set
  End Property
  ''' <summary>
  ''' Always throws NotSupportedException whose message is the method name, Cancel.
  ''' </summary>
  Public Sub Cancel() Implements IRecordset.Cancel
    Throw New NotSupportedException(MethodBase.GetCurrentMethod.Name)
  End Sub
  Public Sub CancelUpdate() Implements IRecordset.CancelUpdate

    Try

      ' After AddNew the position is stepped back and the row the cursor is on is fetched
      ' again. Field values set by edits stay in Fields.
      If _EditMode = EditModeEnum.dbEditAdd Then
        _CurrentRecord -= 1
        ' An empty Fields, as left by a fetch that returned no row, skips the refetch.
        If _Fields.Count > 0 Then Move(0)
      End If
      ' The mode ends as None after both Edit and AddNew, so a later Update throws until Edit or
      ' AddNew is called again.
      _EditMode = EditModeEnum.dbEditNone

    Catch ex As Exception
      Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

    End Try

  End Sub
  ''' <summary>
  ''' Each read builds a new NetRecordset with a second cursor on the connection. That cursor is
  ''' released only by the clone's own Close.
  ''' </summary>
  Public ReadOnly Property Clone() As IRecordset Implements IRecordset.Clone
    Get

      Try

        Return New NetRecordset(Me)

      Catch ex As Exception
        Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

      End Try

    End Get
  End Property
  ''' <summary>
  ''' Closes the server cursor, then raises Recordset_Close with Name. On a clone, Name is the
  ''' source's Name, not its own cursor name. DoEvents then processes pending Windows Forms messages
  ''' before Close returns, and position and Fields are left as they were.
  ''' </summary>
  Public Sub Close() Implements IRecordset.Close

    Try
      _Connection.Provider.CursorClose(_CursorName)

      RaiseEvent Recordset_Close(_Name)
      System.Windows.Forms.Application.DoEvents()

    Catch ex As Exception
      Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

    End Try

  End Sub

  Private _DateCreated As Date
  Public ReadOnly Property DateCreated() As Date Implements IRecordset.DateCreated
    Get
      Return _DateCreated
    End Get

  End Property
  ''' <summary>
  ''' Deletes the row the cursor is on with a positioned DELETE against the Provider's TableName.
  ''' Position, BOF, EOF and Fields are not changed, so Fields still shows the deleted row until the
  ''' next move.
  ''' </summary>
  Public Sub Delete() Implements IRecordset.Delete
    Dim psSql As String

    Try
      psSql = "DELETE " & _Connection.Provider.ToSqlName(_Connection.Provider.TableName) _
            & " WHERE CURRENT OF " & _CursorName

      _Connection.Provider.Execute(psSql)


    Catch ex As Exception
      Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

    End Try

  End Sub
  ''' <summary>
  ''' Only switches the mode; no row is refetched. Update then sends just the fields whose
  ''' IsModified is set.
  ''' </summary>
  Public Sub Edit() Implements IRecordset.Edit
    _EditMode = EditModeEnum.dbEditInProgress
  End Sub

  Private _EditMode As EditModeEnum
  Public ReadOnly Property EditMode() As EditModeEnum Implements IRecordset.EditMode
    Get
      Return _EditMode
    End Get

  End Property

  Private _EOF As Boolean
  Public ReadOnly Property EOF() As Boolean Implements IRecordset.EOF
    Get
      Return (_EOF)

    End Get
  End Property

  Private _Fields As NetFields
  ''' <summary>
  ''' Each fetch replaces _Fields with a new collection, so a reference taken from this getter goes
  ''' stale after a move. The setter's CType throws InvalidCastException for any IFields that is not
  ''' a NetFields.
  ''' </summary>
  Public Property Fields() As IFields Implements IRecordset.Fields
    Get
      Return _Fields
    End Get
    Set(ByVal Value As IFields)
      _Fields = CType(Value, NetFields)
    End Set
  End Property

  Private _Filter As String
  Public Property Filter() As String Implements IRecordset.Filter
    Get
      Return _Filter
    End Get
    Set(ByVal Value As String)
      _Filter = Value
    End Set
  End Property
  ''' <summary>
  ''' Moves to row 1 before getting the criteria, so new text is parsed against row 1's Fields. On
  ''' an empty recordset Fields is then empty and parsing throws field-not-found. A search ends on
  ''' the first matching row with NoMatch False, or at EOF with NoMatch True and CurrentRecord -1.
  ''' </summary>
  Public Sub FindFirst(ByVal pvsCriteria As String) Implements IRecordset.FindFirst
    Dim proCriteriaList As New ArrayList

    Try
      'Return to the first record before searching
      MoveFirst()

      If pvsCriteria = _CriteriaString Then
        proCriteriaList = _Criteria

      Else
        proCriteriaList = BuildCriteria(pvsCriteria)

      End If

      FindForward(proCriteriaList)

    Catch ex As Exception
      Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

    End Try

  End Sub
  ''' <summary>
  ''' Builds one Criteria per clause, each carrying the column's Type taken from the current Fields.
  ''' A column absent from the row last fetched makes the whole parse throw.
  ''' </summary>
  Private Function BuildCriteria(ByVal pvsCriteria As String) As ArrayList
    Dim proCriteriaList As New ArrayList
    Dim liType As DataTypeEnum
    Dim psColumnName As String
    Dim lsCriteria() As String, lsSeparators() As String
    Dim proCriteria As Criteria

    Try
      lsSeparators = New String() {" AND "}
      ' The string is cached once parsing succeeds, and FindFirst, FindLast, FindNext and FindPrevious
      ' reuse _Criteria when called again with the same text.
      ' Clauses are split on the exact text " AND " (upper case, with its spaces). Each clause is
      ' then split on its first two single spaces into column, operator and value, so "Qty >= 5 AND Name = Bob"
      ' gives two criteria. A value with spaces is kept whole, and a clause with fewer
      ' than three words throws.
      lsCriteria = pvsCriteria.Split(lsSeparators, StringSplitOptions.RemoveEmptyEntries)

      For Each psCriteria As String In lsCriteria
        ' lsSeparators is reused to hold the clause's words, and the operator goes to Criteria
        ' exactly as written. Two spaces in a row give an empty word, so "Qty  >= 5" yields column
        ' Qty, operator "" and value ">= 5".
        lsSeparators = psCriteria.Split(New Char() {" "c}, 3)
        psColumnName = lsSeparators(0)
        Try
          liType = _Fields(psColumnName).Type

        Catch exFieldNotInTable As Exception
          ' Any exception from the lookup becomes this message, which the outer Catch then
          ' prefixes again.
          Throw New Exception(MethodBase.GetCurrentMethod().Name & ": field (" & psColumnName & ") not in Recordset.")

        End Try

        proCriteria = New Criteria(psColumnName, lsSeparators(1), lsSeparators(2), liType)

        proCriteriaList.Add(proCriteria)
      Next

      _Criteria = proCriteriaList
      _CriteriaString = pvsCriteria
      Return proCriteriaList

    Catch ex As Exception
      Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

    End Try

  End Function

  ''' <summary>
  ''' Tests the current row first, then steps with MoveNext until a row passes every criterion or
  ''' EOF is reached. Each criterion's Item is called with the named field's value from the row just
  ''' fetched. The results are combined with And, so all of them are evaluated. An empty list
  ''' matches the current row at once. With no match the cursor ends past the last row with
  ''' CurrentRecord -1.
  ''' </summary>
  Private Sub FindForward(ByRef proCriteria As ArrayList)
    Dim liNumCriteria As Integer
    Dim i As Integer
    Dim bMatch As Boolean
    Dim proCriterion As Criteria

    Try
      liNumCriteria = proCriteria.Count
      bMatch = True

      If _EOF Then
        _NoMatch = True
        Exit Sub
      End If

      For i = 0 To liNumCriteria - 1
        proCriterion = CType(proCriteria.Item(i), Criteria)
        bMatch = bMatch And proCriterion.Item(Fields.Item(proCriterion.ColumnName).Value)
      Next

      ' Record in hand matches criteria.
      If bMatch Then
        _NoMatch = False
        Exit Sub
      End If

      ' If we got here, the current record did not match. Move ahead to the
      ' next record until a match happens or until the EOF is reached.

      MoveNext()
      ' The current row is tested before moving, so FindNext moves one row ahead before calling
      ' this search.
      Do While True
        If _EOF Then
          _NoMatch = True
          Exit Sub
        End If
        bMatch = True
        For i = 0 To liNumCriteria - 1
          proCriterion = CType(proCriteria.Item(i), Criteria)
          bMatch = bMatch And proCriterion.Item(Fields.Item(proCriterion.ColumnName).Value)
        Next

        ' Current record matched. Clear the NoMatch flag
        ' and return to the calling procedure.
        If bMatch Then
          _NoMatch = False
          Exit Sub
        End If

        MoveNext()

        If _EOF Then
          _NoMatch = True
          Exit Sub
        End If
      Loop

    Catch ex As Exception
      Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

    End Try

  End Sub
  ''' <summary>
  ''' Mirrors FindForward but steps with MovePrevious and stops at BOF. Running off the front leaves
  ''' BOF True, CurrentRecord -1 and NoMatch True.
  ''' </summary>
  Private Sub FindReverse(ByRef proCriteria As ArrayList)
    Dim liNumCriteria As Integer
    Dim i As Integer
    Dim bMatch As Boolean
    Dim proCriterion As Criteria

    Try
      liNumCriteria = proCriteria.Count
      bMatch = True

      If _BOF Then
        _NoMatch = True
        Exit Sub
      End If

      For i = 0 To liNumCriteria - 1
        proCriterion = CType(proCriteria.Item(i), Criteria)
        bMatch = bMatch And proCriterion.Item(Fields.Item(proCriterion.ColumnName).Value)
      Next

      ' Record in hand matches criteria.
      If bMatch Then
        _NoMatch = False
        Exit Sub
      End If

      ' If we got here, the current record did not match. Move back to the
      ' previous record until a match happens or until the BOF is reached.

      MovePrevious()
      Do While True
        If _BOF Then
          _NoMatch = True
          Exit Sub
        End If
        bMatch = True
        For i = 0 To liNumCriteria - 1
          proCriterion = CType(proCriteria.Item(i), Criteria)
          bMatch = bMatch And proCriterion.Item(Fields.Item(proCriterion.ColumnName).Value)
        Next

        ' Current record matched. Clear the NoMatch flag
        ' and return to the calling procedure.
        If bMatch Then
          _NoMatch = False
          Exit Sub
        End If

        MovePrevious()

        If _BOF Then
          _NoMatch = True
          Exit Sub
        End If
      Loop

    Catch ex As Exception
      Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

    End Try

  End Sub
  ''' <summary>
  ''' Starts from the last row, and new criteria text is parsed against that row's Fields. With 10
  ''' rows and a match only on row 7, rows 10, 9 and 8 are tested and rejected before it ends on 7.
  ''' With no match it ends with BOF True and CurrentRecord -1.
  ''' </summary>
  Public Sub FindLast(ByVal pvsCriteria As String) Implements IRecordset.FindLast
    Dim proCriteriaList As New ArrayList

    Try
      MoveLast()

      If pvsCriteria = _CriteriaString Then
        proCriteriaList = _Criteria

      Else
        proCriteriaList = BuildCriteria(pvsCriteria)

      End If

      FindReverse(proCriteriaList)

    Catch ex As Exception
      Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

    End Try

  End Sub
  ''' <summary>
  ''' Criteria are parsed against the row found last, before stepping. Called at EOF, the fetch
  ''' returns nothing, EOF stays True and NoMatch becomes True.
  ''' </summary>
  Public Sub FindNext(ByVal pvsCriteria As String) Implements IRecordset.FindNext
    Dim proCriteriaList As New ArrayList

    Try
      If pvsCriteria = _CriteriaString Then
        proCriteriaList = _Criteria

      Else
        proCriteriaList = BuildCriteria(pvsCriteria)

      End If

      MoveNext()
      FindForward(proCriteriaList)

    Catch ex As Exception
      Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

    End Try

  End Sub
  ''' <summary>
  ''' From EOF, MovePrevious first sets the count to RecordCount + 1 before decrementing, so the
  ''' first row tested is the last one, numbered RecordCount.
  ''' </summary>
  Public Sub FindPrevious(ByVal pvsCriteria As String) Implements IRecordset.FindPrevious
    Dim proCriteriaList As New ArrayList

    Try

      If pvsCriteria = _CriteriaString Then
        proCriteriaList = _Criteria

      Else
        proCriteriaList = BuildCriteria(pvsCriteria)

      End If

      MovePrevious()
      FindReverse(proCriteriaList)

    Catch ex As Exception
      Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

    End Try

  End Sub

  ''' <summary>
  ''' Collects the current row and, when pviNumRows is 2 or more, further rows by MoveNext until
  ''' that many are held or EOF is reached. Starting on row 5 of 6 with pviNumRows 3, it gathers
  ''' rows 5 and 6, reaches EOF on the next fetch and returns with EOF True. The cursor is left
  ''' where collection stopped.
  ''' </summary>
  Public ReadOnly Property GetRows(Optional ByVal pviNumRows As Integer = -1) As Object(,)
    Get
      Dim i As Integer
      Dim rowCount As Integer
      Dim oneRow() As Object
      Dim allRows As New ArrayList
      Dim result As Object(,)
      Dim cols As Integer
      Dim rowToPass As Integer

      Try
        If pviNumRows < 2 Then
          rowToPass = 1
        Else
          rowToPass = pviNumRows
        End If

        oneRow = Me.FieldsToArray
        allRows.Add(oneRow)
        rowCount = 1

        If pviNumRows > 1 Then
          Do
            Me.MoveNext()
            If Me.EOF = False Then
              oneRow = Me.FieldsToArray
              allRows.Add(oneRow)

              rowCount = rowCount + 1
            End If
          Loop Until ((Me.EOF = True) Or (rowCount = rowToPass))
        End If


        ' The first dimension gets one slot per array element and the second rowCount + 1, since
        ' VB bounds are upper bounds. Field i of the k-th gathered row goes to (i, k), and the
        ' copy stops before each array's trailing slot, so the last index in each dimension stays
        ' Nothing. Three fields and two rows give a 4 by 3 array.
        ReDim result(CType(allRows(0), Object()).Length - 1, rowCount)
        cols = 0

        For Each oneRow In allRows
          For i = 0 To (oneRow.Length - 2)
            result(i, cols) = oneRow(i)
          Next i

          cols = cols + 1
        Next

        Return result

      Catch ex As Exception
        Throw New Exception("Error in " & MethodBase.GetCurrentMethod().Name & " : " & ex.Message)

      End Try

    End Get
  End Property

  Private Function FieldsToArray() As Object()
    Dim i As Integer
    Dim curRowVals As Object()
    Try

      ' Count + 1 slots are allocated. Item is called with its zero-based positions 0 to Count - 1,
      ' stored from index 0, and the last slot stays Nothing.
      ReDim curRowVals(_Fields.Count)
      For i = 1 To _Fields.Count
        curRowVals(i - 1) = _Fields.Item(CType(i - 1, Object)).Value
      Next

      Return curRowVals

    Catch ex As Exception
      Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

    End Try

  End Function

  Private _Index As String
  ''' <summary>
  ''' Names the index that Seek looks up in the table definition; setting it does not move the
  ''' cursor.
  ''' </summary>
  Public Property Index() As String Implements IRecordset.Index
    Get
      Return _Index
    End Get
    Set(ByVal Value As String)
      _Index = Value
    End Set
  End Property

  Private _LastModified As String
  ''' <summary>
  ''' Position, as text, that Update recorded before its statement ran. After AddNew it is the
  ''' advanced position; after Edit it is the current one.
  ''' </summary>
  Public ReadOnly Property LastModified() As String Implements IRecordset.LastModified
    Get
      Return _LastModified
    End Get
  End Property
  Private _LastUpdated As Date
  Public ReadOnly Property LastUpdated() As Date Implements IRecordset.LastUpdated
    Get
      Return _LastUpdated
    End Get

  End Property

  ''' <summary>
  ''' Moves relative to the cursor's row and adds pviRows to CurrentRecord. Off the end it sets EOF
  ''' and CurrentRecord to RecordCount - 1; off the front, or Move(0) with no row, it sets BOF and
  ''' 0. Fields is left empty in both cases. On row 3 of 10, Move(4) lands on 7, while Move(9) gives
  ''' EOF with CurrentRecord 9.
  ''' </summary>
  Public Sub Move(ByVal pviRows As Integer) Implements IRecordset.Move
    Dim dt As DataTable
    Dim i As Integer
    Dim oNetField As NetField
    Dim psSql As String

    Try
      psSql = "FETCH RELATIVE " & pviRows.ToString & " FROM " & _CursorName
      dt = _Connection.Provider.ExecuteFetch(psSql)

      _Fields = New NetFields
      If dt.Rows.Count > 0 Then
        _BOF = False
        _EOF = False
        _CurrentRecord += pviRows

        _AbsolutePosition = _CurrentRecord

        ' Build the returned resultset
        For i = 0 To dt.Columns.Count - 1
          oNetField = New NetField(dt.Columns(i), dt.Rows(0).Item(i))
          _Fields._Append(oNetField)
        Next

      Else
        If pviRows > 0 Then
          _EOF = True
          _CurrentRecord = RecordCount - 1

        Else
          _BOF = True
          _CurrentRecord = 0
        End If

        _AbsolutePosition = _CurrentRecord
      End If

    Catch ex As Exception
      Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

    End Try

  End Sub
  ''' <summary>
  ''' Sets CurrentRecord from the row number asked for, not by counting steps, so it realigns the
  ''' count wherever the cursor was. Past either end it behaves like Move: EOF with RecordCount - 1,
  ''' or BOF with 0, and Fields empty.
  ''' </summary>
  Friend Sub MoveTo(ByVal pviRow As Integer)
    Dim dt As DataTable
    Dim i As Integer
    Dim oNetField As NetField
    Dim psSql As String

    Try
      psSql = "FETCH ABSOLUTE " & pviRow.ToString & " FROM " & _CursorName
      dt = _Connection.Provider.ExecuteFetch(psSql)

      _Fields = New NetFields
      If dt.Rows.Count > 0 Then
        _BOF = False
        _EOF = False
        ' A negative absolute row counts from the end, so with 10 rows, -1 gives position 10.
        If pviRow > 0 Then
          _CurrentRecord = pviRow

        Else
          _CurrentRecord = RecordCount + pviRow + 1
        End If

        _AbsolutePosition = _CurrentRecord

        ' Build the returned resultset
        For i = 0 To dt.Columns.Count - 1
          oNetField = New NetField(dt.Columns(i), dt.Rows(0).Item(i))
          _Fields._Append(oNetField)
        Next

      Else
        If pviRow > 0 Then
          _EOF = True
          _CurrentRecord = RecordCount - 1

        Else
          _BOF = True
          _CurrentRecord = 0
        End If

        _AbsolutePosition = _CurrentRecord
      End If

    Catch ex As Exception
      Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

    End Try

  End Sub
  ''' <summary>
  ''' Adds pviRows to the bookmark's position and fetches that absolute row, so bookmark "5" with -2
  ''' fetches row 3. By MoveTo's negative rule, a sum of -1 fetches the last row.
  ''' </summary>
  Public Sub Move(ByVal pviRows As Integer, ByVal pvoBookmark As String) Implements IRecordset.Move

    Try
      Dim anAbsolutePosition As Integer = CInt(pvoBookmark) + pviRows
      MoveTo(anAbsolutePosition)

    Catch ex As Exception
      Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

    End Try

  End Sub
  ''' <summary>
  ''' BOF and EOF are both cleared before fetching, so an empty result ends with EOF True but BOF
  ''' False, CurrentRecord -1 and Fields empty.
  ''' </summary>
  Public Sub MoveFirst() Implements IRecordset.MoveFirst
    Dim dt As DataTable
    Dim psSql As String
    Dim i As Integer
    Dim oNetField As NetField

    Try

      _BOF = False
      _EOF = False

      psSql = "FETCH FIRST FROM " & _CursorName
      dt = _Connection.Provider.ExecuteFetch(psSql)

      _Fields = New NetFields
      If dt.Rows.Count > 0 Then
        _CurrentRecord = 1
        _AbsolutePosition = _CurrentRecord

        ' Build the returned resultset
        For i = 0 To dt.Columns.Count - 1
          oNetField = New NetField(dt.Columns(i), dt.Rows(0).Item(i))
          _Fields._Append(oNetField)
        Next

      Else
        _EOF = True
        _CurrentRecord = -1
        _AbsolutePosition = _CurrentRecord

      End If

    Catch ex As Exception
      Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

    End Try

  End Sub

  ''' <summary>
  ''' 1-based number of the row Fields holds, with AbsolutePosition copied from it after each fetch.
  ''' With no row, MoveFirst, MoveNext, MovePrevious and MoveLast set it to -1, while Move and
  ''' MoveTo use RecordCount - 1 or 0.
  ''' </summary>
  Private _CurrentRecord As Integer
  ''' <summary>
  ''' CurrentRecord is taken from RecordCount, not from the cursor. With no row, EOF is set and BOF
  ''' keeps its value. Fields gets one blank NetField per column the empty result reports, so
  ''' Fields.Count still equals the column count.
  ''' </summary>
  Public Sub MoveLast() Implements IRecordset.MoveLast
    Dim dt As DataTable
    Dim i As Integer
    Dim oNetField As NetField
    Dim psSql As String

    Try
      psSql = "FETCH LAST FROM " & _CursorName
      dt = _Connection.Provider.ExecuteFetch(psSql)

      _Fields = New NetFields
      If dt.Rows.Count > 0 Then
        _CurrentRecord = Me.RecordCount
        _AbsolutePosition = _CurrentRecord

        _BOF = False
        _EOF = False

        ' Build the returned resultset
        For i = 0 To dt.Columns.Count - 1
          oNetField = New NetField(dt.Columns(i), dt.Rows(0).Item(i))
          _Fields._Append(oNetField)
        Next

      Else
        _EOF = True
        _CurrentRecord = -1
        _AbsolutePosition = _CurrentRecord

        For i = 0 To dt.Columns.Count - 1
          oNetField = New NetField
          _Fields._Append(oNetField)
        Next

      End If

    Catch ex As Exception
      Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

    End Try

  End Sub
  ''' <summary>
  ''' From BOF the count restarts at 0, so the first row fetched is numbered 1. For example, after
  ''' MovePrevious ran off the front and left CurrentRecord at -1, MoveNext lands on row 1. With no
  ''' next row, EOF is set, CurrentRecord becomes -1, Fields is empty and BOF keeps its value.
  ''' </summary>
  Public Sub MoveNext() Implements IRecordset.MoveNext
    Dim dt As DataTable
    Dim i As Integer
    Dim oNetField As NetField
    Dim psSql As String

    Try
      psSql = "FETCH NEXT FROM " & _CursorName
      dt = _Connection.Provider.ExecuteFetch(psSql)

      _Fields = New NetFields
      If dt.Rows.Count > 0 Then
        If _BOF Then
          _CurrentRecord = 0
        End If
        _BOF = False
        _EOF = False
        _CurrentRecord += 1
        _AbsolutePosition = _CurrentRecord

        ' Build the returned resultset
        For i = 0 To dt.Columns.Count - 1
          oNetField = New NetField(dt.Columns(i), dt.Rows(0).Item(i))
          _Fields._Append(oNetField)
        Next

      Else
        _EOF = True
        _CurrentRecord = -1
        _AbsolutePosition = _CurrentRecord

      End If

    Catch ex As Exception
      Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

    End Try

  End Sub
  ''' <summary>
  ''' With 10 rows, calling this from EOF numbers the fetched row 10. With no prior row, BOF is set,
  ''' CurrentRecord becomes -1, Fields is empty and EOF keeps its value.
  ''' </summary>
  Public Sub MovePrevious() Implements IRecordset.MovePrevious
    Dim dt As DataTable
    Dim i As Integer
    Dim oNetField As NetField
    Dim psSql As String

    Try
      psSql = "FETCH PRIOR FROM " & _CursorName
      dt = _Connection.Provider.ExecuteFetch(psSql)

      _Fields = New NetFields
      If dt.Rows.Count > 0 Then
        If _EOF Then
          _CurrentRecord = RecordCount + 1
        End If
        _BOF = False
        _EOF = False
        _CurrentRecord -= 1
        _AbsolutePosition = _CurrentRecord

        ' Build the returned resultset
        For i = 0 To dt.Columns.Count - 1
          oNetField = New NetField(dt.Columns(i), dt.Rows(0).Item(i))
          _Fields._Append(oNetField)
        Next

      Else
        _BOF = True
        _CurrentRecord = -1
        _AbsolutePosition = _CurrentRecord

      End If

    Catch ex As Exception
      Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

    End Try

  End Sub

  Private _Name As String
  Public ReadOnly Property Name() As String Implements IRecordset.Name
    Get
      Return _Name
    End Get
  End Property

  Private _NoMatch As Boolean
  Public ReadOnly Property NoMatch() As Boolean Implements IRecordset.NoMatch
    Get
      Return _NoMatch

    End Get
  End Property

  ''' <summary>
  ''' Ignores both arguments and returns an instance from the parameterless constructor, with no
  ''' connection and no cursor opened.
  ''' </summary>
  Public Overloads ReadOnly Property OpenRecordset(Optional ByVal pveType As RecordsetTypeEnum = RecordsetTypeEnum.dbNotSet _
                                 , Optional ByVal pveOptions As RecordsetOptionEnum = RecordsetOptionEnum.dbNotSet) As IRecordset Implements IRecordset.OpenRecordset
    Get

      Try
        Return New NetRecordset

      Catch ex As Exception
        Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

      End Try

    End Get
  End Property

  Private _Properties As NetProperties
  Public Property Properties() As IProperties Implements IRecordset.Properties
    Get

      Try
        Return _Properties

      Catch ex As Exception
        Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

      End Try

    End Get
    Set(ByVal Value As IProperties)
      _Properties = CType(Value, NetProperties)
    End Set
  End Property

  ''' <summary>
  ''' Read from the Provider on every call, so _Connection must be set. MoveLast, MoveTo, Move and
  ''' MovePrevious derive positions from it.
  ''' </summary>
  Public ReadOnly Property RecordCount() As Integer Implements IRecordset.RecordCount
    Get

      Return _Connection.Provider.RecordCount

    End Get
  End Property

  ''' <summary>
  ''' Raised by Close after the cursor is closed, carrying the recordset's Name.
  ''' </summary>
  Friend Event Recordset_Close As IRecordset.Recordset_CloseEventHandler

  Public Sub ReQuery() Implements IRecordset.ReQuery
  End Sub
  ''' <summary>
  ''' Needs Index and the Provider's TableName set, and Tabledefs assigned. Keys pair with the
  ''' index's fields by position, key 1 with the first field. A key left as Nothing adds no
  ''' criterion, and every criterion uses the same comparison. With an index on Region then Code,
  ''' Seek("=", "N", "7") searches from row 1 for Region = N and Code = 7, and NoMatch reports the
  ''' outcome.
  ''' </summary>
  Public Sub Seek(ByVal pvsComparison As String, ByVal pvsKey1 As String, Optional ByVal pvsKey2 As String = Nothing, _
                               Optional ByVal pvsKey3 As String = Nothing, _
                               Optional ByVal pvsKey4 As String = Nothing, _
                               Optional ByVal pvsKey5 As String = Nothing, _
                               Optional ByVal pvsKey6 As String = Nothing, _
                               Optional ByVal pvsKey7 As String = Nothing, _
                               Optional ByVal pvsKey8 As String = Nothing, _
                               Optional ByVal pvsKey9 As String = Nothing, _
                               Optional ByVal pvsKey10 As String = Nothing _
                               ) Implements IRecordset.Seek
    Dim bAllEmtpy As Boolean
    Dim liCount As Integer
    Dim proCriteriaList As ArrayList
    Dim proListOfKeyValues As ArrayList
    Dim proCriterion As Criteria
    Dim proNetIndex As NetIndex
    Dim proNetIndexFields As ArrayList
    Dim oNetTableDef As NetTableDef
    Dim oNetField As NetField

    Try
      bAllEmtpy = True  ' Begin by assuming all arguments are empty, and disprove this assumption
      proNetIndexFields = New ArrayList
      proListOfKeyValues = New ArrayList
      proCriteriaList = New ArrayList()

      ' Index is checked before TableName, so when both are unset the message is about Index.
      If Me.Index = "" Then
        Throw New Exception("IDAO.Net.Recordset.Seek(): Index not set")

      ElseIf Me._Connection.Provider.TableName = "" Then
        Throw New Exception("IDAO.Net.Recordset.Seek(): TableName not set")

      Else
        ' Make a list of field names std arguments represent
        oNetTableDef = CType(_Tabledefs(Me._Connection.Provider.TableName), NetTableDef)
        proNetIndex = CType(oNetTableDef.Indexes(Me.Index), NetIndex)
        For Each oNetField In proNetIndex.Fields
          proNetIndexFields.Add(oNetField.Name)
        Next
      End If

      proListOfKeyValues.Add(pvsKey1)
      proListOfKeyValues.Add(pvsKey2)
      proListOfKeyValues.Add(pvsKey3)
      proListOfKeyValues.Add(pvsKey4)
      proListOfKeyValues.Add(pvsKey5)
      proListOfKeyValues.Add(pvsKey6)
      proListOfKeyValues.Add(pvsKey7)
      proListOfKeyValues.Add(pvsKey8)
      proListOfKeyValues.Add(pvsKey9)
      proListOfKeyValues.Add(pvsKey10)

      'Create a valid criteria string from the parameters
      For liCount = 0 To proNetIndexFields.Count - 1
        ' Only the index's own field count is walked, so keys past it are ignored. Each Criteria
        ' gets dbTypeNotSet rather than the column's Type.
        If Not proListOfKeyValues(liCount) Is Nothing Then
          proCriterion = New Criteria(proNetIndexFields(liCount).ToString, _
                                      pvsComparison, _
                                      proListOfKeyValues.Item(liCount), _
                                      DataTypeEnum.dbTypeNotSet _
                                      )
          proCriteriaList.Add(proCriterion)
        End If
      Next liCount

      ' "=" searches from the first row. The operator is trimmed for this test but passed
      ' untrimmed to each Criteria.
      Select Case pvsComparison.Trim
        'The current index is not needful to the comparison. Ignore it.
        Case "<", "<="
          FindReverse(proCriteriaList)

        Case "="
          MoveFirst()
          FindForward(proCriteriaList)

        Case ">", ">="
          ' The search runs forward from the current row, not from the first row. "<" and "<="
          ' run backward from the current row.
          FindForward(proCriteriaList)

        Case Else
          Throw New Exception(MethodBase.GetCurrentMethod().Name & ": Invalid Operand (" & pvsComparison & ")")

      End Select

    Catch ex As Exception
      Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

    End Try


  End Sub

  Private _Sort As String
  Public Property Sort() As String Implements IRecordset.Sort
    Get
      Return _Sort
    End Get
    Set(ByVal Value As String)
      _Sort = Value
    End Set
  End Property

  Private _Tabledefs As NetTableDefs
  ''' <summary>
  ''' Write-only and must be assigned before Seek, which reads the table definition from it; the
  ''' copy constructor copies the reference.
  ''' </summary>
  Friend WriteOnly Property Tabledefs() As NetTableDefs
    Set(ByVal oNewNetTableDefs As NetTableDefs)
      _Tabledefs = oNewNetTableDefs
    End Set
  End Property

  Private _Transactions As Boolean
  Public ReadOnly Property Transactions() As Boolean Implements IRecordset.Transactions
    Get
      Return _Transactions
    End Get
  End Property

  ''' <summary>
  ''' Holds a RecordsetTypeEnum as Object; only the parameterless constructor assigns it, and the
  ''' copy constructor copies it.
  ''' </summary>
  Private _Type As Object
  Public ReadOnly Property Type() As Object Implements IRecordset.Type
    Get
      Return _Type
    End Get
  End Property

  Public Sub Update() Implements IRecordset.Update
    Dim proParamList As New ArrayList
    Dim proValueList As New ArrayList
    Dim bJustStarting As Boolean = True
    Dim i As Integer
    Dim proObjects() As Object
    Dim paramIndex As Integer = 1
    Dim params() As String
    Dim updCmd As String

    Try
      If EditMode = EditModeEnum.dbEditNone Then
        Throw New Exception("IDAO: Update() without AddNew() or Edit()")

      ElseIf EditMode = EditModeEnum.dbEditInProgress Then
        ' LastModified is recorded before the statement runs, so it changes even when the
        ' statement fails.
        _LastModified = _CurrentRecord.ToString

        updCmd = "UPDATE " & _Connection.Provider.ToSqlName(_Connection.Provider.TableName) & " SET "

        ' Only modified fields are included. With Name and Qty modified, the text becomes UPDATE
        ' <table> SET Name = @param1,Qty = @param2 WHERE CURRENT OF <cursor>, with names passed
        ' through ToSqlName.
        For i = 0 To _Fields.Count - 1
          If _Fields.Item(CType(i, Object)).IsModified _
              AndAlso (((_Fields.Item(CType(i, Object)).Attributes And 16) > 0) _
              Or (Me.Fields.Item(CType(i, Object)).Name.ToUpper = "ROWSTAT")) = False Then
            If bJustStarting Then
              bJustStarting = False
            Else
              updCmd &= ","
            End If

            updCmd &= _Connection.Provider.ToSqlName(_Fields.Item(CType(i, Object)).Name) _
                    & " = @param" & paramIndex.ToString
            proParamList.Add("@param" & paramIndex.ToString)
            paramIndex += 1
            proValueList.Add(Me.Fields.Item(CType(i, Object)).Value)
          End If
        Next i

        updCmd &= " WHERE CURRENT OF " & _CursorName

        ReDim params(proParamList.Count - 1)
        ReDim proObjects(proParamList.Count - 1)
        For i = 0 To proParamList.Count - 1
          params(i) = proParamList.Item(i).ToString
          proObjects(i) = proValueList.Item(i)
        Next
        ' With nothing modified no statement runs, yet the mode is still cleared below.
        If proParamList.Count > 0 Then
          _Connection.Provider.ExecuteWP(updCmd, params, proObjects)
        End If

      ElseIf EditMode = EditModeEnum.dbEditAdd Then
        _LastModified = _CurrentRecord.ToString

        updCmd = "INSERT INTO " & _Connection.Provider.ToSqlName(_Connection.Provider.TableName) & " ( "
        ' The INSERT takes every writable field whether modified or not, so values AddNew filled
        ' from DefaultValue are sent too. With columns A and B the text is INSERT INTO <table> (
        ' A,B) VALUES ( @param1,@param2 ).
        For i = 0 To _Fields.Count - 1
          If (((_Fields.Item(CType(i, Object)).Attributes And 16) > 0) _
              Or (Me.Fields.Item(CType(i, Object)).Name.ToUpper = "ROWSTAT")) = False Then
            If bJustStarting Then
              bJustStarting = False
            Else
              updCmd &= ","
            End If

            updCmd &= _Connection.Provider.ToSqlName(_Fields.Item(CType(i, Object)).Name)
            proParamList.Add("@param" & paramIndex.ToString)
            paramIndex += 1
            proValueList.Add(Me.Fields.Item(CType(i, Object)).Value)
          End If
        Next i
        updCmd &= ") VALUES ( "

        ReDim params(proParamList.Count - 1)
        ReDim proObjects(proParamList.Count - 1)
        For i = 0 To proParamList.Count - 1
          updCmd &= proParamList.Item(i).ToString
          If i < (proParamList.Count - 1) Then
            updCmd &= ","
          End If
          params(i) = proParamList.Item(i).ToString
          proObjects(i) = proValueList.Item(i)
        Next i
        updCmd &= " )"

        _Connection.Provider.ExecuteWP(updCmd, params, proObjects)

      End If

      _EditMode = EditModeEnum.dbEditNone

    Catch ex As Exception
      Throw New Exception("Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod.Name & ":" & ex.Message)

    End Try


  End Sub
  ''' <summary>
  ''' Holds CursorOpen's result from the SQL constructor; Update and Delete do not read it.
  ''' </summary>
  Private _Updatable As Boolean
  Public ReadOnly Property Updatable() As Boolean Implements IRecordset.Updatable
    Get
      Return _Updatable

    End Get
  End Property
  Private _ValidationRule As String
  Public ReadOnly Property ValidationRule() As String Implements IRecordset.ValidationRule
    Get
      Return _ValidationRule

    End Get
  End Property

  Private _ValidationText As String
  Public ReadOnly Property ValidationText() As String Implements IRecordset.ValidationText
    Get
      Return _ValidationText

    End Get
  End Property
  ''' <summary>
  ''' The copy constructor reads it to put a clone on the same row.
  ''' </summary>
  Public ReadOnly Property CurrentRecord() As Integer
    Get
      Return _CurrentRecord
    End Get
  End Property

  ''' <summary>
  ''' Reflects EOF only. After MoveFirst on an empty result it is False, but after MovePrevious runs
  ''' off the front it stays True while BOF is set.
  ''' </summary>
  Public ReadOnly Property HasData() As Boolean
    Get
      Return Not _EOF
    End Get
  End Property

End Class
End Namespace
