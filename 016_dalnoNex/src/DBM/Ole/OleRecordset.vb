' Presents a server-side SQL cursor, opened through the connection's provider under a name unique
' to each instance, as an IRecordset. Each navigation method sends a FETCH statement, rebuilds
' Fields from the single row returned and updates the shared position state (_CurrentRecord,
' _AbsolutePosition, _BOF, _EOF). The Find, Seek, GetRows and edit methods then rely on that
' state. The Find methods and Seek turn text criteria into Criteria objects and step row by row
' with MoveNext or MovePrevious until every criterion matches or an end is reached, reporting the
' outcome in NoMatch. Edits follow AddNew or Edit and are written by Update as a parameterized
' INSERT or a positioned UPDATE, while Delete removes the cursor's current row. Most methods catch
' failures and rethrow a new exception whose message is prefixed with "Error in" and the method
' name, carrying only the original message text.
Imports System.Reflection
Imports dalnoNex.IDAO
Imports dalnoNex.IDAO.IDAO_Constants

Namespace DBM.Ole
Friend Class OleRecordset : Implements dalnoNex.IDAO.IRecordset

    ''' <summary>
    ''' Everything that touches the database goes through _Connection.Provider: opening and closing
    ''' the cursor, fetches, statements, the table name and RecordCount.
    ''' </summary>
    Private _Connection As dalnoNex.RAL.CRALConnection
    ''' <summary>
    ''' _CriteriaString and _Criteria form a one-entry cache holding the last string BuildCriteria
    ''' parsed and its Criteria list. The Find methods reuse it when exactly the same string,
    ''' compared case-sensitively, is passed again.
    ''' </summary>
    Private _CriteriaString As String
    Private _Criteria As ArrayList
    ''' <summary>
    ''' Server cursor name used by CursorOpen and CursorClose, by every FETCH and by the WHERE
    ''' CURRENT OF clauses of Delete and Update.
    ''' </summary>
    Private _CursorName As String
    ''' <summary>
    ''' Select text the cursor was opened with; the clone constructor opens a second cursor over the
    ''' same text.
    ''' </summary>
    Private _SqlStatement As String

    ''' <summary>
    ''' Position reported to callers and used as the Bookmark text; each fetch sets it equal to
    ''' _CurrentRecord, and it is -1 before any fetch.
    ''' </summary>
    Private _AbsolutePosition As Integer = -1
    ''' <summary>
    ''' After the parameterless constructors both BOF and EOF are True, since New sets _EOF. The SQL
    ''' constructor then sets BOF False and sets EOF from the provider's record count.
    ''' </summary>
    Private _BOF As Boolean = True
    Private _DateCreated As DateTime
    ''' <summary>
    ''' dbEditNone, dbEditInProgress after Edit or dbEditAdd after AddNew; Update picks UPDATE or
    ''' INSERT from it and resets it to dbEditNone on success.
    ''' </summary>
    Private _EditMode As EditModeEnum
    Private _EOF As Boolean
    ''' <summary>
    ''' Columns and values of the row last fetched. Each fetch replaces it with a new OleFields,
    ''' which stays empty when the fetch returned no row.
    ''' </summary>
    Private _Fields As IFields
    Private _Filter As String
    Private _Index As String
    Private _LastModified As String
    Private _LastUpdated As DateTime
    Private _Name As String
    ''' <summary>
    ''' Result of the last Find or Seek: False when the cursor stopped on a matching row, True when
    ''' the scan reached BOF or EOF.
    ''' </summary>
    Private _NoMatch As Boolean
    Private _Properties As OleProperties
    Public Event Recordset_Close As IRecordset.Recordset_CloseEventHandler
    Private _Sort As String
    ''' <summary>
    ''' Table definitions Seek uses to find the index named by Index; set only through the Friend
    ''' Tabledefs property or copied by the clone constructor.
    ''' </summary>
    Private _Tabledefs As OleTableDefs
    Private _Transactions As Boolean
    Private _Type As Object
    Private _Updatable As Boolean
    Private _ValidationRule As String
    Private _ValidationText As String

    ''' <summary>
    ''' Sets defaults only. No connection is attached and no cursor is opened, so navigation and
    ''' editing need one of the other constructors.
    ''' </summary>
    Sub New()
        _Criteria = New ArrayList
        _CriteriaString = ""
        _CurrentRecord = -1
        ' Removing the hyphens from the GUID gives each instance a distinct cursor name written as
        ' a plain SQL identifier, and the leading C means the name never starts with a digit.
        _CursorName = "C" + Library.UUID.cGUID.GetGUID.Replace("-", "")

        _DateCreated = Now
        _EditMode = EditModeEnum.dbEditNone
        _EOF = True
        _Fields = New OleFields
        _Filter = ""
        _Index = ""
        _LastUpdated = _DateCreated
        _Name = ""
        _NoMatch = False
        _Properties = New OleProperties
        _Sort = ""
        _SqlStatement = ""
        _Transactions = False
        _Type = RecordsetTypeEnum.dbNotSet
        _Updatable = False
        _ValidationRule = ""
        _ValidationText = ""
    End Sub

    ''' <summary>
    ''' Attaches a connection without opening a cursor.
    ''' </summary>
    Sub New(ByVal pvoConnection As RAL.CRALConnection)
        MyClass.New()
        _Connection = pvoConnection
    End Sub

    ''' <summary>
    ''' Clone constructor. MyClass.New gives the copy a new cursor name, which is opened over the
    ''' source's _Connection and _SqlStatement and fetches the source's current row; the criteria
    ''' cache is not copied. Fields and Properties are the same objects as the source's until either
    ''' recordset fetches and replaces its own _Fields.
    ''' </summary>
    Sub New(ByVal pvoNetRecordset As OleRecordset)
        MyClass.New()
        _AbsolutePosition = pvoNetRecordset.AbsolutePosition
        _BOF = pvoNetRecordset.BOF
        _CurrentRecord = pvoNetRecordset.CurrentRecord
        _DateCreated = pvoNetRecordset.DateCreated
        _EditMode = pvoNetRecordset.EditMode
        _EOF = pvoNetRecordset.EOF
        _Fields = pvoNetRecordset.Fields
        _Filter = pvoNetRecordset.Filter
        _Index = pvoNetRecordset.Index
        _LastModified = pvoNetRecordset.LastModified
        _LastUpdated = pvoNetRecordset.LastUpdated
        _Name = pvoNetRecordset.Name
        _Properties = pvoNetRecordset.Properties
        _Sort = pvoNetRecordset.Sort
        _Transactions = pvoNetRecordset.Transactions
        _Type = pvoNetRecordset.Type
        _Updatable = pvoNetRecordset.Updatable
        _ValidationRule = pvoNetRecordset.ValidationRule
        _ValidationText = pvoNetRecordset.ValidationText
        _Connection = pvoNetRecordset._Connection
        _SqlStatement = pvoNetRecordset._SqlStatement
        _Tabledefs = pvoNetRecordset._Tabledefs
        _Connection.Provider.CursorOpen(_SqlStatement, _CursorName)
        ' The new cursor starts before the first row, and the source's row is fetched again only
        ' when the source sat on a row with a position above 0. Otherwise Fields stays the object
        ' shared with the source.
        If Not _BOF And Not _EOF And _CurrentRecord > 0 Then MyClass.MoveTo(_CurrentRecord)
    End Sub

    Sub New(ByVal pvoConnection As RAL.CRALConnection, ByVal pvsSqlSelect As String, ByVal pveType As RecordsetTypeEnum, ByVal pveOptions As RecordsetOptionEnum)
        MyClass.New()
        Try
            _Connection = pvoConnection
            _SqlStatement = pvsSqlSelect
            ' CursorOpen's return value becomes Updatable.
            _Updatable = _Connection.Provider.CursorOpen(pvsSqlSelect, _CursorName)
            _AbsolutePosition = -1
            _BOF = False
            ' EOF comes from the provider's RecordCount at open: 0 rows gives EOF True. Otherwise
            ' both flags are False even though no row has been fetched and Fields is still empty.
            If _Connection.Provider.RecordCount > 0 Then
                _EOF = False
            Else
                _EOF = True

            End If
        Catch ex As Exception
            ' Inside a constructor GetCurrentMethod.Name is ".ctor", so the message reads "Error
            ' in .ctor : ..." followed by the provider's message.
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    Public Property AbsolutePosition() As Integer Implements IRecordset.AbsolutePosition
        Get
            Return _AbsolutePosition
        End Get
        Set(ByVal value As Integer)
            ' The value is stored first and then MoveTo fetches that absolute row, overwriting
            ' _AbsolutePosition with the position it actually reached.
            _AbsolutePosition = value
            MoveTo(value)
        End Set
    End Property

    ''' <summary>
    ''' Prepares Fields for a new row in place. Nothing is fetched, so Fields keeps the current
    ''' row's columns and only their values are reset for Update to insert.
    ''' </summary>
    Public Sub AddNew() Implements IRecordset.AddNew
        Try
            _EditMode = EditModeEnum.dbEditAdd
            ' The position advances by one so CancelUpdate can step back. LastModified after
            ' Update reports this advanced number.
            _CurrentRecord = _CurrentRecord + 1

            ' mark (pending) new fields with provider unique identifier
            For Each loField As OleField In Fields
                If (loField.Attributes And FieldAttributeEnum.dbAutoIncrField) > 0 Then
                    ' Auto-increment columns get the provider's CurrentIdentity; Update leaves
                    ' these columns out of the INSERT, so the value is only visible locally.
                    loField._Value = _Connection.Provider.CurrentIdentity
                Else
                    loField._Value = loField.DefaultValue
                End If
            Next
        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    Public ReadOnly Property BOF() As Boolean Implements IRecordset.BOF
        Get
            Return _BOF
        End Get
    End Property

    ''' <summary>
    ''' A bookmark is the absolute position as text. Setting it parses the text with CInt, so
    ''' non-numeric text throws, and then fetches that row with MoveTo.
    ''' </summary>
    Public Property Bookmark() As String Implements IRecordset.Bookmark
        Get
            Return _AbsolutePosition.ToString
        End Get
        Set(ByVal value As String)
            MoveTo(CInt(value))
        End Set
    End Property

    Public Sub Cancel() Implements IRecordset.Cancel
        ' Always throws NotSupportedException carrying this method's name.
        Throw New NotSupportedException(MethodBase.GetCurrentMethod.Name)
    End Sub

    Public Sub CancelUpdate() Implements IRecordset.CancelUpdate
        Try
            ' After AddNew the position is stepped back and the row the cursor is on is fetched
            ' again. Values set by editing stay in Fields until the next fetch replaces them.
            If _EditMode = EditModeEnum.dbEditAdd Then
                _CurrentRecord = _CurrentRecord - 1
                ' Move(0) sends FETCH RELATIVE 0, which fetches the cursor's current row again and
                ' rebuilds Fields. An empty Fields means there is no current row, so no fetch is
                ' made.
                If _Fields.Count > 0 Then Move(0)
            End If
            _EditMode = EditModeEnum.dbEditNone
        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    Public ReadOnly Property Clone() As IRecordset Implements IRecordset.Clone
        Get
            Try
                Dim lvoRecordset As OleRecordset = New OleRecordset(Me)
                Return lvoRecordset
            Catch ex As Exception
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Get
    End Property

    Public Sub Close() Implements IRecordset.Close
        Try
            ' Closes only this instance's named cursor; a clone opened its own cursor and is not
            ' affected.
            _Connection.Provider.CursorClose(_CursorName)
        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try

    End Sub

    Public ReadOnly Property DateCreated() As Date Implements IRecordset.DateCreated
        Get
            Return _DateCreated
        End Get
    End Property

    Public Sub Delete() Implements IRecordset.Delete
        Try
            ' Positioned delete of the row the cursor last fetched. The table comes from the
            ' provider's TableName, not from the select text. Fields, position and flags are left
            ' as they were.
            Dim lvsDelete As String = "DELETE " & _Connection.Provider.ToSqlName(_Connection.Provider.TableName) & " WHERE CURRENT OF " & _CursorName
            _Connection.Provider.Execute(lvsDelete)
        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    Public Sub Edit() Implements IRecordset.Edit
        ' Only switches the mode; Update then writes just the fields that report IsModified.
        _EditMode = EditModeEnum.dbEditInProgress
    End Sub

    Public ReadOnly Property EditMode() As EditModeEnum Implements IRecordset.EditMode
        Get
            Return _EditMode
        End Get
    End Property

    Public ReadOnly Property EOF() As Boolean Implements IRecordset.EOF
        Get
            Return _EOF
        End Get
    End Property

    Public Property Fields() As IFields Implements IRecordset.Fields
        Get
            Return _Fields
        End Get
        Set(ByVal value As IFields)
            _Fields = value
        End Set
    End Property

    Public Property Filter() As String Implements IRecordset.Filter
        Get
            Return _Filter
        End Get
        Set(ByVal value As String)
            _Filter = value
        End Set
    End Property

    ''' <summary>
    ''' Start searching at the beginning of the Recordset for a record that matches pvsCriteria.
    ''' </summary>
    ''' <param name="pvsCriteria"></param>
    Public Sub FindFirst(ByVal pvsCriteria As String) Implements IRecordset.FindFirst

        Dim lvoCriteria As New ArrayList
        Try
            ' MoveFirst runs before parsing so that Fields holds the first row's columns, which
            ' BuildCriteria needs to look up each column's type.
            MoveFirst()

            ' Plain string equality with the cached text; a differently spelled but equivalent
            ' condition is parsed again and replaces the cache.
            If pvsCriteria = _CriteriaString Then
                lvoCriteria = _Criteria
            Else
                lvoCriteria = BuildCriteria(pvsCriteria)
            End If

            FindForward(lvoCriteria)

        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Parses "column op value" clauses joined by " AND " (upper case, with single spaces around
    ''' it). Each clause is split on its first two single spaces. The value therefore keeps its
    ''' spaces, and a clause with fewer than three tokens throws.
    ''' </summary>
    Private Function BuildCriteria(ByVal pvsCriteria As String) As ArrayList
        Dim lvoCriteria As New ArrayList
        Try
            ' parse the criteria into criterion
            ' POT1:_Project_ID=1 AND POT1:_ETim>1 AND POT1:_EDate>1

            Dim lvasSeparators(0) As String
            ' The separator is case-sensitive. For example "A = 1 and B = 2" stays one clause,
            ' parsed as column A, operator = and value "1 and B = 2".
            lvasSeparators(0) = " AND "

            ' break pvsCriteria into separate clauses (separated by " AND ")
            ' POT1:_Project_ID = 1
            ' POT1:_ETim > 1
            ' POT1:_EDate > 1
            Dim lvaCriteriaDetail() As String = pvsCriteria.Split(lvasSeparators, StringSplitOptions.RemoveEmptyEntries)
            ' An empty criteria string yields no clauses and an empty list, which the Find loops
            ' treat as matching the first row they test.
            Dim lvas() As String
            Dim lviDataType As IDAO_Constants.DataTypeEnum
            Dim lvsCriteriaColumn As String
            Dim lvoCriterion As Criteria
            ' Example: "Qty >= 5 AND City = New York" gives the clauses "Qty >= 5" and "City = New
            ' York", which split into (Qty, >=, 5) and (City, =, New York).
            For Each lvsCriteria As String In lvaCriteriaDetail
                ' split each AND clause.
                ' POT1:_Project_ID = 1
                lvas = lvsCriteria.Split(New Char() {" "c}, 3)
                ' The column name must match a field of the current row, because its type is read
                ' from _Fields; Fields must therefore already hold a fetched row.
                lvsCriteriaColumn = lvas(0)

                ' get Field type so we'll know how to compare the values.
                Try
                    lviDataType = _Fields(lvsCriteriaColumn).Type
                Catch ex As Exception
                    ' Any failure of the lookup, including an empty Fields, is reported as a
                    ' missing field. Through the outer wrappers a FindFirst call ends as "Error in
                    ' FindFirst : Error in BuildCriteria : BuildCriteria: field (X) not in
                    ' Recordset."
                    Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod.Name & ": field (" & lvsCriteriaColumn & ") not in Recordset.")
                End Try

                ' The operator text is passed on as written, and Criteria receives the field's
                ' type to decide how to compare the value.
                lvoCriterion = New Criteria(lvsCriteriaColumn, lvas(1), lvas(2), lviDataType)

                lvoCriteria.Add(lvoCriterion)
            Next

            ' cache parsed criteria and its string
            _Criteria = lvoCriteria
            ' The cache is replaced only after every clause has parsed, so a failing string leaves
            ' the previous cache in place.
            _CriteriaString = pvsCriteria
            Return lvoCriteria

        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Tests the current row first, then steps with MoveNext until every criterion matches or EOF
    ''' is reached. On success the matching row stays current and NoMatch is False. On failure the
    ''' cursor is left past the end with EOF set, position -1, Fields empty and NoMatch True. The
    ''' list is only read.
    ''' </summary>
    Private Sub FindForward(ByRef proCriteria As ArrayList)
        Try
            Dim liStopCriteria As Integer = proCriteria.Count
            Dim liColumnFound As Boolean
            Dim liCriteria As Integer

            Dim loCriteria As Criteria

            ' assume column match
            liColumnFound = True

            ' Already at EOF: no row is tested and nothing is fetched.
            If _EOF Then
                _NoMatch = True
                Exit Sub
            End If

            ' test all the criteria against the current record
            For liCriteria = 0 To liStopCriteria - 1
                ' Criteria are combined with And, not AndAlso, so CompareFieldValue runs for every
                ' criterion even after one fails. Example: with Qty >= 5 and City = Oslo, a row
                ' holding 7 and Rome gives True And False = False, and the scan moves on.
                loCriteria = proCriteria(liCriteria)
                ' if all criteria match current record, we'll return true for "found"
                liColumnFound = liColumnFound And loCriteria.CompareFieldValue(Fields.Item(loCriteria.ColumnName).Value)
            Next

            ' found?
            If liColumnFound Then
                ' yes
                _NoMatch = False
                Exit Sub
            End If

            ' no
            MoveNext()

            ' loop until we find match of EOF
            Do Until _EOF
                ' Reset for each row so a mismatch on an earlier row does not carry over.
                liColumnFound = True
                For liCriteria = 0 To liStopCriteria - 1
                    loCriteria = proCriteria(liCriteria)
                    ' if all criteria match current record, we'll return true for "found"
                    liColumnFound = liColumnFound And loCriteria.CompareFieldValue(Fields.Item(loCriteria.ColumnName).Value)
                Next

                ' found?
                If liColumnFound Then
                    ' yes
                    _NoMatch = False
                    Exit Sub
                End If

                ' no
                MoveNext()
            Loop

            ' not found
            _NoMatch = True
        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of FindForward going backwards. Here the loop tests BOF before each pass, as the
    ''' forward loop tests EOF.
    ''' </summary>
    Private Sub FindReverse(ByRef proCriteria As ArrayList)
        Try
            Dim liStopCriteria As Integer = proCriteria.Count
            Dim liColumnFound As Boolean
            Dim liCriteria As Integer

            Dim loCriteria As Criteria

            ' assume column match
            liColumnFound = True

            ' At BOF no row is tested and nothing is fetched.
            If _BOF Then
                _NoMatch = True
                Exit Sub
            End If

            ' test all the criteria against the current record
            For liCriteria = 0 To liStopCriteria - 1
                loCriteria = proCriteria(liCriteria)
                ' if all criteria match current record, we'll return true for "found"
                liColumnFound = liColumnFound And loCriteria.CompareFieldValue(Fields.Item(loCriteria.ColumnName).Value)
            Next

            ' found?
            If liColumnFound Then
                ' yes
                _NoMatch = False
                Exit Sub
            End If

            ' no
            MovePrevious()

            ' loop until we find match or BOF
            Do Until _BOF
                liColumnFound = True
                For liCriteria = 0 To liStopCriteria - 1
                    loCriteria = proCriteria(liCriteria)
                    ' if all criteria match current record, we'll return true for "found"
                    liColumnFound = liColumnFound And loCriteria.CompareFieldValue(Fields.Item(loCriteria.ColumnName).Value)
                Next
                ' found?
                If liColumnFound Then
                    ' yes
                    _NoMatch = False
                    Exit Sub
                End If

                ' no
                MovePrevious()
            Loop

            ' not found
            _NoMatch = True
        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    Public Sub FindLast(ByVal pvsCriteria As String) Implements IRecordset.FindLast
        Dim lvoCriteria As New ArrayList
        Try
            ' MoveLast fills Fields before the criteria may be parsed, and the backward scan
            ' starts from the last row.
            MoveLast()

            If pvsCriteria = _CriteriaString Then
                'use cached criteria
                lvoCriteria = _Criteria
            Else
                lvoCriteria = BuildCriteria(pvsCriteria)
            End If

            FindReverse(lvoCriteria)
        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    Public Sub FindNext(ByVal pvsCriteria As String) Implements IRecordset.FindNext
        Dim lvoCriteria As New ArrayList
        Try
            ' Criteria are parsed against the current row's Fields before moving. On a freshly
            ' opened cursor, with no row fetched yet, a new string cannot be parsed and throws.
            If pvsCriteria = _CriteriaString Then
                'use cached criteria
                lvoCriteria = _Criteria
            Else
                lvoCriteria = BuildCriteria(pvsCriteria)
            End If
            ' The search starts on the row after the current one.
            MoveNext()
            ' If MoveNext ran past the end, FindForward sees EOF and sets NoMatch without testing
            ' a row.
            FindForward(lvoCriteria)
        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    Public Sub FindPrevious(ByVal pvsCriteria As String) Implements IRecordset.FindPrevious
        Dim lvoCriteria As New ArrayList
        Try
            If pvsCriteria = _CriteriaString Then
                'use cached criteria
                lvoCriteria = _Criteria
            Else
                lvoCriteria = BuildCriteria(pvsCriteria)
            End If

            ' As with FindNext, the search starts on the row before the current one.
            MovePrevious()
            ' If MovePrevious ran before the first row, FindReverse sees BOF and sets NoMatch
            ' without testing a row.
            FindReverse(lvoCriteria)
        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads rows from the current one forward into a two-dimensional array indexed (field, row),
    ''' moving the cursor as it goes. A count below 2, including the default -1, returns only the
    ''' current row. Example: on row 2 of 5 with pviNumRows 3, rows 2, 3 and 4 are copied and the
    ''' cursor is left on row 4. With pviNumRows 10 the loop stops at EOF after copying row 5,
    ''' leaving the cursor past the end.
    ''' </summary>
    Public ReadOnly Property GetRows(Optional ByVal pviNumRows As Integer = (-1)) As Object(,)
        Get
            Try
                Dim lviField As Integer
                Dim lvoArray As Object()
                Dim lvaFullTable As Object(,)
                Dim lviFullTableColumn As Integer
                Dim lviFullTableRow As Integer
                Dim lvcArrays As New ArrayList
                Dim lviNumRows As Integer

                If pviNumRows < 2 Then
                    lviNumRows = 1
                Else
                    lviNumRows = pviNumRows
                End If

                lvoArray = FieldsToArray()
                lvcArrays.Add(lvoArray)
                ' The field count comes from the first row; later rows come from the same select,
                ' so they have the same columns.
                Dim lviFieldCount As Integer = _Fields.Count

                lviFullTableColumn = 1
                If pviNumRows > 1 Then

                    Do
                        MoveNext()
                        If Not Me.EOF Then
                            lvoArray = FieldsToArray()
                            lvcArrays.Add(lvoArray)
                            lviFullTableColumn += 1
                        End If
                    Loop Until Me.EOF Or lviFullTableColumn = lviNumRows
                End If

                ' The first dimension is the field and the second the row, so the collected row
                ' arrays are transposed into it.
                ReDim lvaFullTable(lviFieldCount, lviFullTableColumn)
                lviFullTableRow = 0
                For Each lvoArray In lvcArrays
                    For lviField = 0 To lviFieldCount - 1
                        lvaFullTable(lviField, lviFullTableRow) = lvoArray(lviField)
                    Next
                    lviFullTableRow += 1
                Next

                Return lvaFullTable

            Catch ex As Exception
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Copies the current row's values in field order, so slot i holds field i.
    ''' </summary>
    Private Function FieldsToArray() As Object()
        Try
            Dim liColumn As Integer
            Dim lvaRecord() As Object
            ReDim lvaRecord(_Fields.Count)

            For liColumn = 1 To _Fields.Count
                lvaRecord(liColumn - 1) = _Fields.Item(liColumn - 1).Value
            Next

            Return lvaRecord
        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Function

    Public Property Index() As String Implements IRecordset.Index
        Get
            Return _Index
        End Get
        Set(ByVal value As String)
            _Index = value
        End Set
    End Property

    Public ReadOnly Property LastModified() As String Implements IRecordset.LastModified
        Get
            Return _LastModified
        End Get
    End Property

    Public ReadOnly Property LastUpdated() As Date Implements IRecordset.LastUpdated
        Get
            Return _LastUpdated
        End Get
    End Property

    ''' <summary>
    ''' Relative fetch from the cursor's current row; on success _CurrentRecord shifts by pviRows.
    ''' With no row returned, a forward move sets EOF and position RecordCount - 1, and a backward
    ''' or zero move sets BOF and position 0. For example, with 10 rows, Move(5) from row 8 leaves
    ''' EOF True and position 9.
    ''' </summary>
    Public Sub Move(ByVal pviRows As Integer) Implements IRecordset.Move
        Try
            Dim lvoFetchData As DataTable
            Dim liColumn As Integer
            Dim lvoField As Ole.OleField
            Dim lvsQuery As String
            lvsQuery = "FETCH RELATIVE " & pviRows.ToString & " FROM " & _CursorName

            lvoFetchData = _Connection.Provider.ExecuteFetch(lvsQuery)

            'clear current row status
            _Fields = New OleFields()

            If lvoFetchData.Rows.Count > 0 Then
                _BOF = False
                _EOF = False

                ' The arithmetic assumes the local counter matches the server's position. Example:
                ' at 3, Move(-2) fetches and records row 1.
                _CurrentRecord = _CurrentRecord + pviRows
                _AbsolutePosition = _CurrentRecord

                For liColumn = 0 To lvoFetchData.Columns.Count - 1
                    lvoField = New Ole.OleField(lvoFetchData.Columns(liColumn), lvoFetchData.Rows(0).Item(liColumn))
                    _Fields.Append(lvoField)
                Next
            Else
                ' Zero counts as backward here, so a failed Move(0) sets BOF.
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
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' FETCH ABSOLUTE to a row number. A negative number counts from the end on the server, and the
    ''' local position becomes RecordCount + pviRow + 1, so 10 rows and -2 give 9.
    ''' </summary>
    Friend Sub MoveTo(ByVal pviRow As Integer)
        Try
            Dim lvoFetchData As DataTable
            Dim liColumn As Integer
            Dim lvoField As Ole.OleField

            Dim lvsQuery As String = "FETCH ABSOLUTE " & pviRow.ToString & " FROM " & _CursorName

            lvoFetchData = _Connection.Provider.ExecuteFetch(lvsQuery)

            'clear current row status
            _Fields = New OleFields()

            If lvoFetchData.Rows.Count > 0 Then
                _BOF = False
                _EOF = False

                ' Zero falls into the negative branch and yields RecordCount + 1.
                If pviRow > 0 Then
                    _CurrentRecord = pviRow
                Else
                    _CurrentRecord = RecordCount + pviRow + 1
                End If
                _AbsolutePosition = _CurrentRecord

                For liColumn = 0 To lvoFetchData.Columns.Count - 1
                    lvoField = New Ole.OleField(lvoFetchData.Columns(liColumn), lvoFetchData.Rows(0).Item(liColumn))
                    _Fields.Append(lvoField)
                Next
            Else
                ' With no row returned, a positive row number sets EOF and a negative or zero
                ' number sets BOF, as in Move.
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
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The bookmark is an absolute position as text, and the target is that number plus pviRows,
    ''' fetched with FETCH ABSOLUTE. Example: bookmark "4" with pviRows 2 fetches row 6. With
    ''' pviRows -5 the target is -1, which counts from the end and is recorded locally as
    ''' RecordCount.
    ''' </summary>
    Public Sub Move(ByVal pviRows As Integer, ByVal pvoBookmark As String) Implements IRecordset.Move
        Try
            Dim lviRecordNumber As Integer = CInt(pvoBookmark) + pviRows
            MyClass.MoveTo(lviRecordNumber)
        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Positions are 1-based, so the first row is 1. An empty result sets BOF and position -1 but
    ''' leaves EOF unchanged.
    ''' </summary>
    Public Sub MoveFirst() Implements IRecordset.MoveFirst
        Try
            Dim lvoFetchData As DataTable
            Dim liColumn As Integer
            Dim lvoField As Ole.OleField
            Dim lvsQuery As String = "FETCH FIRST FROM " & _CursorName

            lvoFetchData = _Connection.Provider.ExecuteFetch(lvsQuery)

            'clear current row status
            _Fields = New OleFields()

            If lvoFetchData.Rows.Count > 0 Then

                _CurrentRecord = 1
                _AbsolutePosition = _CurrentRecord
                _BOF = False
                _EOF = False

                For liColumn = 0 To lvoFetchData.Columns.Count - 1
                    lvoField = New Ole.OleField(lvoFetchData.Columns(liColumn), lvoFetchData.Rows(0).Item(liColumn))
                    _Fields.Append(lvoField)
                Next
            Else
                _BOF = True
                _CurrentRecord = -1
                _AbsolutePosition = _CurrentRecord
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The last row's position is the provider's RecordCount. An empty result sets EOF and position
    ''' -1 but leaves BOF unchanged.
    ''' </summary>
    Public Sub MoveLast() Implements IRecordset.MoveLast
        Try
            Dim lvoFetchData As DataTable
            Dim liColumn As Integer
            Dim lvoField As Ole.OleField
            Dim lvsQuery As String = "FETCH LAST FROM " & _CursorName

            lvoFetchData = _Connection.Provider.ExecuteFetch(lvsQuery)

            'clear current row status
            _Fields = New OleFields()

            If lvoFetchData.Rows.Count > 0 Then

                _CurrentRecord = RecordCount
                _AbsolutePosition = _CurrentRecord
                _BOF = False
                _EOF = False

                For liColumn = 0 To lvoFetchData.Columns.Count - 1
                    lvoField = New Ole.OleField(lvoFetchData.Columns(liColumn), lvoFetchData.Rows(0).Item(liColumn))
                    _Fields.Append(lvoField)
                Next
            Else
                _EOF = True
                _CurrentRecord = -1
                _AbsolutePosition = _CurrentRecord
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    Public Sub MoveNext() Implements IRecordset.MoveNext
        Try
            Dim lvoFetchData As DataTable
            Dim liColumn As Integer
            Dim lvoField As Ole.OleField
            Dim lvsQuery As String = "FETCH NEXT FROM " & _CursorName
            lvoFetchData = _Connection.Provider.ExecuteFetch(lvsQuery)

            'clear current row status
            _Fields = New OleFields()

            If lvoFetchData.Rows.Count > 0 Then
                ' Coming from BOF the counter restarts at 0, so the increment below records 1
                ' whatever value the earlier fetch left.
                If _BOF Then
                    _CurrentRecord = 0
                End If
                _BOF = False
                _EOF = False

                _CurrentRecord = _CurrentRecord + 1
                _AbsolutePosition = _CurrentRecord

                For liColumn = 0 To lvoFetchData.Columns.Count - 1
                    lvoField = New Ole.OleField(lvoFetchData.Columns(liColumn), lvoFetchData.Rows(0).Item(liColumn))
                    _Fields.Append(lvoField)
                Next
            Else
                ' Running past the last row sets EOF and position -1, leaves BOF as it was, and
                ' leaves Fields empty.
                _EOF = True
                _CurrentRecord = -1
                _AbsolutePosition = _CurrentRecord
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    Public Sub MovePrevious() Implements IRecordset.MovePrevious
        Try
            Dim lvoFetchData As DataTable
            Dim liColumn As Integer
            Dim lvoField As Ole.OleField
            Dim lvsQuery As String = "FETCH PRIOR FROM " & _CursorName

            lvoFetchData = _Connection.Provider.ExecuteFetch(lvsQuery)

            'clear current row status
            _Fields = New OleFields()

            If lvoFetchData.Rows.Count > 0 Then
                ' Coming from past the end, the row fetched is the last one, so its position is
                ' RecordCount rather than a decrement from -1.
                If _EOF Then
                    _CurrentRecord = RecordCount
                Else
                    _CurrentRecord = _CurrentRecord - 1
                End If
                _BOF = False
                _EOF = False
                _AbsolutePosition = _CurrentRecord

                For liColumn = 0 To lvoFetchData.Columns.Count - 1
                    lvoField = New Ole.OleField(lvoFetchData.Columns(liColumn), lvoFetchData.Rows(0).Item(liColumn))
                    _Fields.Append(lvoField)
                Next
            Else
                ' Running before the first row sets BOF and position -1, leaves EOF unchanged, and
                ' leaves Fields empty.
                _BOF = True
                _CurrentRecord = -1
                _AbsolutePosition = _CurrentRecord
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    Public ReadOnly Property Name() As String Implements IRecordset.Name
        Get
            Return _Name
        End Get
    End Property

    Public ReadOnly Property NoMatch() As Boolean Implements IRecordset.NoMatch
        Get
            Return _NoMatch
        End Get
    End Property

    Public ReadOnly Property OpenRecordset(Optional ByVal pveType As RecordsetTypeEnum = RecordsetTypeEnum.dbNotSet, Optional ByVal pveOptions As RecordsetOptionEnum = RecordsetOptionEnum.dbNotSet) As IRecordset Implements IRecordset.OpenRecordset
        Get
            Try
                Dim lvoRecordset As OleRecordset = New OleRecordset
                Return lvoRecordset
            Catch ex As Exception
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Get
    End Property

    Public Property Properties() As IProperties Implements IRecordset.Properties
        Get
            Try
                Return _Properties
            Catch ex As Exception
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Get
        Set(ByVal pvoValue As IProperties)
            _Properties = pvoValue
        End Set
    End Property

    ''' <summary>
    ''' Read from the connection's provider on each call rather than stored in this recordset.
    ''' </summary>
    Public ReadOnly Property RecordCount() As Integer Implements IRecordset.RecordCount
        Get
            Return _Connection.Provider.RecordCount
        End Get
    End Property

    Public Sub ReQuery() Implements IRecordset.ReQuery
    End Sub

    ''' <summary>
    ''' Searches for a record in a table-type Recordset that matches pvsKey1, pvsKey2,..., pvsKey10
    ''' Each key value specifies a field value, beginning with the first field in the index.
    ''' The record is made the current record if found.
    ''' </summary>
    ''' <remarks>
    ''' - pvsComparison uses SQL-style format (&lt;, &lt;=, =, &gt;=, &gt;) and is performed based upon the left-most field in the Index property.
    ''' - pvsKey1, etc. must specify all field values preceding the field on which the criteria applies.
    ''' - if pvsComparison specifies an equality and the record is not found, the current record is undefined.
    ''' </remarks>
    Public Sub Seek(ByVal pvsComparison As String, ByVal pvsKey1 As String, Optional ByVal pvsKey2 As String = Nothing, Optional ByVal pvsKey3 As String = Nothing, Optional ByVal pvsKey4 As String = Nothing, Optional ByVal pvsKey5 As String = Nothing, Optional ByVal pvsKey6 As String = Nothing, Optional ByVal pvsKey7 As String = Nothing, Optional ByVal pvsKey8 As String = Nothing, Optional ByVal pvsKey9 As String = Nothing, Optional ByVal pvsKey10 As String = Nothing) Implements IRecordset.Seek

        Dim lviKey As Integer
        Dim lvoIndexFields As New ArrayList
        Dim lvoCriteria As New ArrayList
        Dim lvoStringValues As New ArrayList
        Dim lvoCriterion As Criteria
        Try
            ' Index must name an index of the provider's current table in _Tabledefs, so Tabledefs
            ' has to be set through the Friend property, or copied by Clone, before Seek.
            If Index = "" Then
                Throw New Exception("IDAO.Net.Recordset.Seek(): Index not set")
            End If
            If _Connection.Provider.TableName = "" Then
                Throw New Exception("IDAO.Net.Recordset.Seek(): TableName not set")
            End If
            ' build an array of all of the field names in the Index.
            Dim lvoTable As OleTableDef
            lvoTable = _Tabledefs(_Connection.Provider.TableName)
            Dim lvoIndex As OleIndex = lvoTable.Indexes(Index)

            For Each lvoField As OleField In lvoIndex.Fields
                lvoIndexFields.Add(lvoField.Name)
            Next


            ' Keys pair with the index's fields by position: key 1 with its first field, key 2
            ' with its second, and so on. Example: an index on (Region, Code) with Seek(">=", "N")
            ' gives the single criterion Region >= N, because key 2 is Nothing and skipped.
            lvoStringValues.Add(pvsKey1)
            lvoStringValues.Add(pvsKey2)
            lvoStringValues.Add(pvsKey3)
            lvoStringValues.Add(pvsKey4)
            lvoStringValues.Add(pvsKey5)
            lvoStringValues.Add(pvsKey6)
            lvoStringValues.Add(pvsKey7)
            lvoStringValues.Add(pvsKey8)
            lvoStringValues.Add(pvsKey9)
            lvoStringValues.Add(pvsKey10)

            ' make sure the value of all of the fields in the index is specified
            For lviKey = 0 To lvoIndexFields.Count - 1
                If lvoStringValues(lviKey) IsNot Nothing Then
                    ' Every key uses the same comparison, and the type passed is dbTypeNotSet
                    ' rather than the field's type.
                    lvoCriterion = New Criteria(lvoIndexFields(lviKey).ToString, pvsComparison, lvoStringValues(lviKey), IDAO_Constants.DataTypeEnum.dbTypeNotSet)
                    lvoCriteria.Add(lvoCriterion)
                End If
            Next


            ' "=" searches from the first row, the others from the current row. Operators
            ' other than the five listed throw after trimming, but the untrimmed string is what
            ' goes into each criterion.
            Select Case pvsComparison.Trim
                Case "<", "<="
                    FindReverse(lvoCriteria)
                    Exit Select
                Case "="
                    MoveFirst()
                    FindForward(lvoCriteria)
                    Exit Select
                Case ">", ">="
                    FindForward(lvoCriteria)
                    Exit Select
                Case Else
                    Throw New Exception(MethodBase.GetCurrentMethod.Name & ": Invalid Operand (" & pvsComparison & ")")
            End Select
        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    Public Property Sort() As String Implements IRecordset.Sort
        Get
            Return _Sort
        End Get
        Set(ByVal value As String)
            _Sort = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only; Seek reads the definitions and Clone copies them.
    ''' </summary>
    Friend WriteOnly Property Tabledefs() As OleTableDefs
        Set(ByVal value As OleTableDefs)
            _Tabledefs = value
        End Set
    End Property

    Public ReadOnly Property Transactions() As Boolean Implements IRecordset.Transactions
        Get
            Return _Transactions
        End Get
    End Property

    Public ReadOnly Property Type() As Object Implements IRecordset.Type
        Get
            Return _Type
        End Get
    End Property

    Public Sub Update() Implements IRecordset.Update
        Dim loParams As New ArrayList
        Dim loValues As New ArrayList
        Dim lvbFirstField As Boolean = True
        Dim lviColumn As Integer
        Dim lvaoValues() As Object
        Dim lviParameterNumber As Integer = 1
        Dim lvasParameters() As String
        Dim lvsSqlStatement As String

        Try
            ' Update without a prior Edit or AddNew throws and changes nothing.
            If EditMode = EditModeEnum.dbEditNone Then
                Throw New Exception("IDAO: Update() without AddNew() or Edit()")
            End If

            If EditMode = EditModeEnum.dbEditInProgress Then        ' UPDATE SQL TABLE WHEN EDITING AN EXISTING RECORD
                ' LastModified records the position number as text. Nothing is fetched afterwards,
                ' so Fields and position stay as they were.
                _LastModified = _CurrentRecord.ToString
                lvsSqlStatement = "UPDATE " & _Connection.Provider.ToSqlName(_Connection.Provider.TableName) & " SET "

                For lviColumn = 0 To _Fields.Count - 1

                    ' Only fields with IsModified go into SET, and auto-increment columns or a
                    ' field named ROWSTAT in any letter case are never written. Example: ID
                    ' (auto), Name (modified) and Qty (unchanged) give "UPDATE <table> SET <Name>
                    ' = @param1 WHERE CURRENT OF <cursor>".
                    If (_Fields(lviColumn).IsModified) AndAlso (Not ((_Fields(lviColumn).Attributes And IDAO_Constants.FieldAttributeEnum.dbAutoIncrField) > 0 Or Fields(lviColumn).Name.ToUpper = "ROWSTAT")) Then
                        If lvbFirstField Then
                            lvbFirstField = False
                        Else
                            lvsSqlStatement = lvsSqlStatement & ","
                        End If
                        lvsSqlStatement = lvsSqlStatement & _Connection.Provider.ToSqlName(_Fields.Item(lviColumn).Name) & " = " & "@param" & lviParameterNumber.ToString
                        ' Names and values are collected in step, so the Nth parameter name and
                        ' the Nth value stay paired in the arrays passed to ExecuteWP.
                        loParams.Add("@param" & lviParameterNumber.ToString)
                        lviParameterNumber = lviParameterNumber + 1
                        loValues.Add(Me.Fields(lviColumn).Value)
                    End If
                Next

                lvsSqlStatement = lvsSqlStatement & " WHERE CURRENT OF " & _CursorName

                ReDim lvasParameters(0 To loParams.Count)
                ReDim lvaoValues(0 To loParams.Count)
                For lviColumn = 0 To loParams.Count - 1
                    lvasParameters(lviColumn) = loParams(lviColumn).ToString
                    lvaoValues(lviColumn) = loValues(lviColumn)
                Next

                ' When no field qualified the statement is not sent, and the edit mode is still
                ' cleared below.
                If Not lvbFirstField Then
                    _Connection.Provider.ExecuteWP(lvsSqlStatement, lvasParameters, lvaoValues)
                End If

            ElseIf EditMode = EditModeEnum.dbEditAdd Then           ' INSERT SQL CLIENT DATA WHEN ADDING A NEW RECORD
                _LastModified = _CurrentRecord.ToString
                lvsSqlStatement = "INSERT INTO " & _Connection.Provider.ToSqlName(_Connection.Provider.TableName) & " ( "

                ' mark any modified (pending insert) fields in RELATIVE-TO-ABSOLUTE LIST
                For lviColumn = 0 To _Fields.Count - 1
                    ' Every field except auto-increment and ROWSTAT is inserted, modified or not,
                    ' so the defaults AddNew set are written for columns the caller did not touch.
                    ' Example: Name and Qty give "INSERT INTO <table> ( <Name>,<Qty>) VALUES (
                    ' @param1,@param2 )".
                    If Not ((_Fields(lviColumn).Attributes And IDAO_Constants.FieldAttributeEnum.dbAutoIncrField) > 0 Or Fields(lviColumn).Name.ToUpper = "ROWSTAT") Then   'dont modify autoincrement or rowstat fields
                        If lvbFirstField Then
                            lvbFirstField = False
                        Else
                            lvsSqlStatement = lvsSqlStatement & ","
                        End If
                        lvsSqlStatement = lvsSqlStatement & _Connection.Provider.ToSqlName(_Fields.Item(lviColumn).Name)
                        loParams.Add("@param" & lviParameterNumber.ToString)
                        lviParameterNumber = lviParameterNumber + 1
                        loValues.Add(Fields(lviColumn).Value)
                    End If
                Next


                lvsSqlStatement = lvsSqlStatement & ") VALUES ( "

                ReDim lvasParameters(0 To loParams.Count)
                ReDim lvaoValues(0 To loParams.Count)
                For lviColumn = 0 To loParams.Count - 1
                    lvsSqlStatement = lvsSqlStatement & loParams(lviColumn).ToString
                    If lviColumn < (loParams.Count - 1) Then
                        lvsSqlStatement = lvsSqlStatement & ","
                    End If
                    lvasParameters(lviColumn) = loParams(lviColumn).ToString
                    lvaoValues(lviColumn) = loValues(lviColumn)
                Next

                lvsSqlStatement = lvsSqlStatement & " )"

                _Connection.Provider.ExecuteWP(lvsSqlStatement, lvasParameters, lvaoValues)
            End If

            ' Reached only after the statement ran without error; a failure leaves the edit mode
            ' as it was.
            _EditMode = EditModeEnum.dbEditNone

        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    Public ReadOnly Property Updatable() As Boolean Implements IRecordset.Updatable
        Get
            Return _Updatable
        End Get
    End Property

    Public ReadOnly Property ValidationRule() As String Implements IRecordset.ValidationRule
        Get
            Return _ValidationRule
        End Get
    End Property

    Public ReadOnly Property ValidationText() As String Implements IRecordset.ValidationText
        Get
            Return _ValidationText
        End Get
    End Property

    ''' <summary>
    ''' 1-based position of the fetched row as tracked here. It becomes -1 when a First, Last, Next
    ''' or Previous fetch finds no row, and 0 or RecordCount - 1 when Move or MoveTo find none.
    ''' </summary>
    Private _CurrentRecord As Integer
    Public ReadOnly Property CurrentRecord() As Integer
        Get
            Return _CurrentRecord
        End Get
    End Property

    ''' <summary>
    ''' Reflects only EOF, so a recordset at BOF still reports True.
    ''' </summary>
    Public ReadOnly Property HasData() As Boolean
        Get
            Return Not _EOF
        End Get
    End Property
End Class

End Namespace
