' Adapts a single gInt8d.DRecordset to the IDAO.IRecordset interface so callers can navigate,
' edit, search and read metadata without touching the wrapped object. Most members forward to the
' same-named member of _RecordSet. Close instead calls CloseRecordset, two-argument Move calls
' MoveB, Type reads RecordsetType, and Seek always supplies ten key arguments to RecordsetSeek.
' Clone, OpenRecordset, Fields and Properties wrap the new underlying object in a fresh Jet
' wrapper. Each member turns any failure into a plain Exception carrying its own name and the
' original message.
Option Explicit On

Imports System.Runtime.InteropServices

Namespace DBM.Jet

    ''' <summary>
    ''' AutoDual makes all public members, including GetRows, which has no Implements clause,
    ''' callable from COM through a generated dual interface.
    ''' </summary>
    <ClassInterface(ClassInterfaceType.AutoDual)> _
    Friend Class JetRecordset
        Implements IDAO.IRecordset


        ''' <summary>
        ''' Every member dereferences this field, so a JetRecordset built with the parameterless
        ''' constructor fails on its first use with a wrapped error.
        ''' </summary>
        Private _RecordSet As gInt8d.DRecordset = Nothing

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The recordset is stored as given; nothing here opens or checks it, so a Nothing argument
        ''' is only detected when a member is later used.
        ''' </summary>
        Public Sub New(ByRef pvoRecordset As gInt8d.DRecordset)

            MyClass.New()

            Try
                _RecordSet = pvoRecordset
            Catch ex As Exception
                Throw New Exception("Error in New(recordset): " & ex.Message)
            End Try

        End Sub


        ''' <summary>
        ''' Both accessors pass straight through, so reading and setting the position follow
        ''' whatever ranges the wrapped recordset enforces; an out-of-range value comes back as an
        ''' 'Error in AbsolutePosition() set' exception.
        ''' </summary>
        Public Property AbsolutePosition() As Integer Implements IDAO.IRecordset.AbsolutePosition
            Get
                Try
                    AbsolutePosition = _RecordSet.AbsolutePosition
                Catch ex As Exception
                    ' Like every other member, this discards the original exception type and stack
                    ' and keeps only its message under a member-specific prefix, so callers can
                    ' tell failures apart only by message text.
                    Throw New Exception("Error in AbsolutePosition() get: " & ex.Message)
                End Try
            End Get
            Set(ByVal Value As Integer)
                Try
                    _RecordSet.AbsolutePosition = Value
                Catch ex As Exception
                    Throw New Exception("Error in AbsolutePosition() set: " & ex.Message)
                End Try
            End Set
        End Property

        Public Sub AddNew() Implements IDAO.IRecordset.AddNew
            Try
                _RecordSet.AddNew()
            Catch ex As Exception
                Throw New Exception("Error in AddNew(): " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' BOF and EOF are read live on every access, so they reflect the wrapped recordset's
        ''' position at that moment rather than any cached value.
        ''' </summary>
        Public ReadOnly Property BOF() As Boolean Implements IDAO.IRecordset.BOF
            Get
                Try
                    BOF = _RecordSet.BOF
                Catch ex As Exception
                    Throw New Exception("Error in BOF() get: " & ex.Message)
                End Try
            End Get
        End Property


        ''' <summary>
        ''' Bookmarks are carried as strings in both directions, so a value read here can be handed
        ''' back to the setter or to the two-argument Move without conversion.
        ''' </summary>
        Public Property Bookmark() As String Implements IDAO.IRecordset.Bookmark
            Get
                Try
                    Bookmark = _RecordSet.Bookmark
                Catch ex As Exception
                    Throw New Exception("Error in Bookmark() get: " & ex.Message)
                End Try
            End Get
            Set(ByVal Value As String)
                Try
                    _RecordSet.Bookmark = Value
                Catch ex As Exception
                    Throw New Exception("Error in Bookmark() set: " & ex.Message)
                End Try
            End Set
        End Property

        Public Sub Cancel() Implements IDAO.IRecordset.Cancel
            Try
                _RecordSet.Cancel()
            Catch ex As Exception
                Throw New Exception("Error in Cancel(): " & ex.Message)
            End Try
        End Sub

        Public Sub CancelUpdate() Implements IDAO.IRecordset.CancelUpdate
            Try
                _RecordSet.CancelUpdate()
            Catch ex As Exception
                Throw New Exception("Error in CancelUpdate(): " & ex.Message)
            End Try
        End Sub

        Public ReadOnly Property Clone() As IDAO.IRecordset Implements IDAO.IRecordset.Clone

            Get

                Dim oClone As gInt8d.DRecordset
                Dim oRecordset As JetRecordset

                Try

                    ' Each read asks the wrapped recordset for a new clone and wraps it in a new
                    ' JetRecordset, so two reads give two separate wrapper objects around two
                    ' separate Clone results.
                    oClone = _RecordSet.Clone
                    ' Clone is a property, so anything that evaluates it, including a debugger
                    ' watch, also creates a clone.
                    oRecordset = New JetRecordset(oClone)
                    Clone = oRecordset

                Catch ex As Exception
                    Throw New Exception("Error in Clone() get: " & ex.Message)
                End Try

            End Get
        End Property

        Public Sub Close() Implements IDAO.IRecordset.Close
            Try
                ' Close maps onto CloseRecordset, not a member named Close, on the wrapped object.
                _RecordSet.CloseRecordset()
            Catch ex As Exception
                Throw New Exception("Error in Close(): " & ex.Message)
            End Try
        End Sub

        Public ReadOnly Property DateCreated() As Date Implements IDAO.IRecordset.DateCreated
            Get
                Try
                    DateCreated = _RecordSet.DateCreated
                Catch ex As Exception
                    Throw New Exception("Error in DateCreated() get: " & ex.Message)
                End Try
            End Get
        End Property


        Public Sub Delete() Implements IDAO.IRecordset.Delete
            Try
                _RecordSet.Delete()
            Catch ex As Exception
                Throw New Exception("Error in Delete(): " & ex.Message)
            End Try
        End Sub


        Public Sub Edit() Implements IDAO.IRecordset.Edit
            Try
                _RecordSet.Edit()
            Catch ex As Exception
                Throw New Exception("Error in Edit(): " & ex.Message)
            End Try
        End Sub

        Public ReadOnly Property EditMode() As IDAO.IDAO_Constants.EditModeEnum Implements IDAO.IRecordset.EditMode
            Get

                Try
                    ' CType converts the wrapped value numerically, so the IDAO EditModeEnum
                    ' values must line up with the values the wrapped recordset reports.
                    EditMode = CType(_RecordSet.EditMode, IDAO.IDAO_Constants.EditModeEnum)
                Catch ex As Exception
                    Throw New Exception("Error in EditMode() get: " & ex.Message)
                End Try

            End Get
        End Property

        Public ReadOnly Property EOF() As Boolean Implements IDAO.IRecordset.EOF
            Get
                Try
                    EOF = _RecordSet.EOF
                Catch ex As Exception
                    Throw New Exception("Error in EOF() get: " & ex.Message)
                End Try
            End Get
        End Property


        Public Property Fields() As IDAO.IFields Implements IDAO.IRecordset.Fields
            Get

                Dim oFields As gInt8d.DFields
                Dim oJetFields As IDAO.IFields

                Try

                    With _RecordSet

                        ' Each read builds a new JetFields wrapper around the field collection
                        ' just read from the wrapped recordset.
                        oFields = .Fields
                        oJetFields = New JetFields(oFields)
                        .Fields = oFields

                    End With

                    Fields = oJetFields

                Catch ex As Exception
                    Throw New Exception("Error in Fields() get: " & ex.Message)
                End Try

            End Get

            Set(ByVal Value As IDAO.IFields)

                Throw New NotImplementedException("JetRecordset.Fields(Set)")

            End Set

        End Property

        Public Property Filter() As String Implements IDAO.IRecordset.Filter
            Get
                Try
                    Filter = _RecordSet.Filter
                Catch ex As Exception
                    Throw New Exception("Error in Filter() get: " & ex.Message)
                End Try
            End Get
            Set(ByVal Value As String)
                Try
                    _RecordSet.Filter = Value
                Catch ex As Exception
                    Throw New Exception("Error in Filter() set: " & ex.Message)
                End Try
            End Set
        End Property

        Public Sub FindFirst(ByVal pvsCriteria As String) Implements IDAO.IRecordset.FindFirst
            Try
                ' The criteria string is passed through unchanged; no parsing or quoting is done
                ' here, so callers must build it in the form the wrapped recordset expects.
                _RecordSet.FindFirst(pvsCriteria)
            Catch ex As Exception
                Throw New Exception("Error in FindFirst() : " & ex.Message)
            End Try
        End Sub

        Public Sub FindLast(ByVal pvsCriteria As String) Implements IDAO.IRecordset.FindLast
            Try
                _RecordSet.FindLast(pvsCriteria)
            Catch ex As Exception
                Throw New Exception("Error in FindLast() : " & ex.Message)
            End Try
        End Sub

        Public Sub FindNext(ByVal pvsCriteria As String) Implements IDAO.IRecordset.FindNext
            Try
                _RecordSet.FindNext(pvsCriteria)
            Catch ex As Exception
                Throw New Exception("Error in FindNext(): " & ex.Message)
            End Try
        End Sub

        Public Sub FindPrevious(ByVal pvsCriteria As String) Implements IDAO.IRecordset.FindPrevious
            Try
                _RecordSet.FindPrevious(pvsCriteria)
            Catch ex As Exception
                Throw New Exception("Error in FindPrevious(): " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' The value -1 marks that no count was given and selects the argument-less GetRows call;
        ''' any other value, for example GetRows(25), is forwarded as the row count, so -1 itself
        ''' can never be passed through as a count.
        ''' </summary>
        Public ReadOnly Property GetRows(Optional ByVal pviNumRows As Integer = -1) As Object(,)
            Get
                Try
                    If pviNumRows = -1 Then
                        GetRows = _RecordSet.GetRows()
                    Else
                        GetRows = _RecordSet.GetRows(pviNumRows)
                    End If
                Catch ex As Exception
                    Throw New Exception("Error in GetRows() get: " & ex.Message)
                End Try
            End Get
        End Property

        Public Property Index() As String Implements IDAO.IRecordset.Index
            Get
                Try
                    Index = _RecordSet.Index
                Catch ex As Exception
                    Throw New Exception("Error in Index() get: " & ex.Message)
                End Try
            End Get
            Set(ByVal Value As String)
                Try
                    _RecordSet.Index = Value
                Catch ex As Exception
                    Throw New Exception("Error in Index() set: " & ex.Message)
                End Try
            End Set
        End Property

        ''' <summary>
        ''' LastModified is typed as String like Bookmark, so its value can be passed to the
        ''' Bookmark setter without conversion.
        ''' </summary>
        Public ReadOnly Property LastModified() As String Implements IDAO.IRecordset.LastModified
            Get
                Try
                    LastModified = _RecordSet.LastModified
                Catch ex As Exception
                    Throw New Exception("Error in LastModified() get: " & ex.Message)
                End Try
            End Get
        End Property

        Public ReadOnly Property LastUpdated() As Date Implements IDAO.IRecordset.LastUpdated
            Get
                Try
                    LastUpdated = _RecordSet.LastUpdated
                Catch ex As Exception
                    Throw New Exception("Error in LastUpdated() get: " & ex.Message)
                End Try
            End Get
        End Property


        Public Sub Move(ByVal pviRows As Integer) Implements IDAO.IRecordset.Move
            Try
                _RecordSet.Move(pviRows)
            Catch ex As Exception
                Throw New Exception("Error in Move(rows): " & ex.Message)
            End Try
        End Sub

        Public Sub Move(ByVal pviRows As Integer, ByVal pvoBookmark As String) Implements IDAO.IRecordset.Move
            Try
                ' The two-argument form goes to MoveB rather than Move, passing the row offset
                ' first and the string bookmark second.
                _RecordSet.MoveB(pviRows, pvoBookmark)
            Catch ex As Exception
                Throw New Exception("Error in Move(rows, bookmark): " & ex.Message)
            End Try
        End Sub

        Public Sub MoveFirst() Implements IDAO.IRecordset.MoveFirst
            Try
                _RecordSet.MoveFirst()
            Catch ex As Exception
                Throw New Exception("Error in MoveFirst(): " & ex.Message)
            End Try
        End Sub

        Public Sub MoveLast() Implements IDAO.IRecordset.MoveLast
            Try
                _RecordSet.MoveLast()
            Catch ex As Exception
                Throw New Exception("Error in MoveLast(): " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' No boundary checks happen here; moving past either end is handled or rejected by the
        ''' wrapped recordset, and any error it raises surfaces as 'Error in MoveNext(): ...'.
        ''' </summary>
        Public Sub MoveNext() Implements IDAO.IRecordset.MoveNext
            Try
                _RecordSet.MoveNext()
            Catch ex As Exception
                Throw New Exception("Error in MoveNext(): " & ex.Message)
            End Try
        End Sub

        Public Sub MovePrevious() Implements IDAO.IRecordset.MovePrevious
            Try
                _RecordSet.MovePrevious()
            Catch ex As Exception
                Throw New Exception("Error in MovePrevious(): " & ex.Message)
            End Try
        End Sub

        Public ReadOnly Property Name() As String Implements IDAO.IRecordset.Name
            Get
                Try
                    Name = _RecordSet.Name
                Catch ex As Exception
                    Throw New Exception("Error in Name() get: " & ex.Message)
                End Try
            End Get
        End Property


        Public ReadOnly Property NoMatch() As Boolean Implements IDAO.IRecordset.NoMatch
            Get
                Try
                    NoMatch = _RecordSet.NoMatch
                Catch ex As Exception
                    Throw New Exception("Error in NoMatch() get: " & ex.Message)
                End Try
            End Get
        End Property

        Public ReadOnly Property OpenRecordset(Optional ByVal pveType As IDAO.IDAO_Constants.RecordsetTypeEnum = IDAO.IDAO_Constants.RecordsetTypeEnum.dbNotSet, Optional ByVal pveOptions As IDAO.IDAO_Constants.RecordsetOptionEnum = IDAO.IDAO_Constants.RecordsetOptionEnum.dbNotSet) As IDAO.IRecordset Implements IDAO.IRecordset.OpenRecordset
            Get

                Dim orecSet As gInt8d.DRecordset
                Dim ojetRecSet As IDAO.IRecordset

                Try
                    ' Both optional arguments default to the dbNotSet members of their enums and
                    ' are passed on as given, so an omitted type or option reaches the wrapped
                    ' OpenRecordset as dbNotSet rather than being left out.
                    orecSet = _RecordSet.OpenRecordset(pveType, pveOptions)
                    ojetRecSet = New JetRecordset(orecSet)

                    OpenRecordset = ojetRecSet

                Catch ex As Exception
                    Throw New Exception("Error in OpenRecordset() get: " & ex.Message)
                End Try

            End Get
        End Property

        Public Property Properties() As IDAO.IProperties Implements IDAO.IRecordset.Properties
            Get

                Try
                    ' Builds a new JetProperties around the wrapped property collection on every
                    ' read; nothing is kept in this class between reads.
                    Properties = New JetProperties(_RecordSet.Properties)
                Catch ex As Exception
                    Throw New Exception("Error in Properties() get: " & ex.Message)
                End Try

            End Get
            Set(ByVal Value As IDAO.IProperties)
                Throw New NotImplementedException("JetRecordset.Properties(Set)")
            End Set
        End Property

        Public ReadOnly Property RecordCount() As Integer Implements IDAO.IRecordset.RecordCount
            Get
                Try
                    ' Forwarded as is; this class adds no counting of its own, so the figure is
                    ' whatever the wrapped recordset reports at that moment.
                    RecordCount = _RecordSet.RecordCount
                Catch ex As Exception
                    Throw New Exception("Error in RecordCount() get: " & ex.Message)
                End Try
            End Get
        End Property

        Public Event Recordset_Close(ByVal pvsRecordsetName As String)

        Public Sub ReQuery() Implements IDAO.IRecordset.ReQuery
            Try
                _RecordSet.ReQuery()
            Catch ex As Exception
                Throw New Exception("Error in ReQuery(): " & ex.Message)
            End Try
        End Sub


        ''' <summary>
        ''' Omitted optional keys default to vbNullString, which in Visual Basic .NET is Nothing;
        ''' the chain below finds the highest-numbered key that is not Nothing and always calls
        ''' RecordsetSeek with exactly ten key arguments.
        ''' </summary>
        Public Sub Seek(ByVal pvsComparison As String, ByVal pvsKey1 As String, Optional ByVal pvsKey2 As String = vbNullString, Optional ByVal pvsKey3 As String = vbNullString, Optional ByVal pvsKey4 As String = vbNullString, Optional ByVal pvsKey5 As String = vbNullString, Optional ByVal pvsKey6 As String = vbNullString, Optional ByVal pvsKey7 As String = vbNullString, Optional ByVal pvsKey8 As String = vbNullString, Optional ByVal pvsKey9 As String = vbNullString, Optional ByVal pvsKey10 As String = vbNullString) Implements IDAO.IRecordset.Seek

            ' Example: Seek("=", "A", "B", "C") leaves pvsKey4 to pvsKey10 as Nothing, so the
            ' pvsKey3 branch runs and passes A, B, C followed by eight empty strings. A key
            ' explicitly set to "" counts as supplied because an empty string is not Nothing. A
            ' gap below the highest supplied key, such as key3 omitted while key5 is given, is
            ' forwarded as Nothing rather than "".
            Try
                ' handles all of the missing Optional parameters
                If pvsKey10 IsNot Nothing Then

                    ' All ten keys were supplied, so none is replaced.
                    _RecordSet.RecordsetSeek(pvsComparison, pvsKey1, pvsKey2, pvsKey3, pvsKey4, pvsKey5, pvsKey6, pvsKey7, pvsKey8, pvsKey9, pvsKey10)

                ElseIf pvsKey9 IsNot Nothing Then

                    _RecordSet.RecordsetSeek(pvsComparison, pvsKey1, pvsKey2, pvsKey3, pvsKey4, pvsKey5, pvsKey6, pvsKey7, pvsKey8, pvsKey9, "")

                ElseIf pvsKey8 IsNot Nothing Then

                    _RecordSet.RecordsetSeek(pvsComparison, pvsKey1, pvsKey2, pvsKey3, pvsKey4, pvsKey5, pvsKey6, pvsKey7, pvsKey8, "", "")


                ElseIf pvsKey7 IsNot Nothing Then

                    _RecordSet.RecordsetSeek(pvsComparison, pvsKey1, pvsKey2, pvsKey3, pvsKey4, pvsKey5, pvsKey6, pvsKey7, "", "", "")


                ElseIf pvsKey6 IsNot Nothing Then

                    _RecordSet.RecordsetSeek(pvsComparison, pvsKey1, pvsKey2, pvsKey3, pvsKey4, pvsKey5, pvsKey6, "", "", "", "")


                ElseIf pvsKey5 IsNot Nothing Then

                    _RecordSet.RecordsetSeek(pvsComparison, pvsKey1, pvsKey2, pvsKey3, pvsKey4, pvsKey5, "", "", "", "", "")

                ElseIf pvsKey4 IsNot Nothing Then

                    _RecordSet.RecordsetSeek(pvsComparison, pvsKey1, pvsKey2, pvsKey3, pvsKey4, "", "", "", "", "", "")

                ElseIf pvsKey3 IsNot Nothing Then

                    _RecordSet.RecordsetSeek(pvsComparison, pvsKey1, pvsKey2, pvsKey3, "", "", "", "", "", "", "")

                ElseIf pvsKey2 IsNot Nothing Then

                    _RecordSet.RecordsetSeek(pvsComparison, pvsKey1, pvsKey2, "", "", "", "", "", "", "", "")

                Else

                    ' Only pvsKey1 is forwarded, even if it is Nothing, and the nine remaining
                    ' slots are filled with empty strings.
                    _RecordSet.RecordsetSeek(pvsComparison, pvsKey1, "", "", "", "", "", "", "", "", "")

                End If

            Catch ex As Exception
                ' The comparison and key values are not included in the message, only the wrapped
                ' error text.
                Throw New Exception("Error in Seek(): " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Like Filter, the value goes straight to the wrapped recordset; this class triggers no
        ''' requery of its own, so any effect depends entirely on the wrapped object.
        ''' </summary>
        Public Property Sort() As String Implements IDAO.IRecordset.Sort
            Get
                Try
                    Sort = _RecordSet.Sort
                Catch ex As Exception
                    Throw New Exception("Error in Sort() get: " & ex.Message)
                End Try
            End Get
            Set(ByVal Value As String)
                Try
                    _RecordSet.Sort = Value
                Catch ex As Exception
                    Throw New Exception("Error in Sort() set: " & ex.Message)
                End Try
            End Set
        End Property


        Public ReadOnly Property Transactions() As Boolean Implements IDAO.IRecordset.Transactions
            Get
                Try
                    Transactions = _RecordSet.Transactions
                Catch ex As Exception
                    Throw New Exception("Error in Transactions() get: " & ex.Message)
                End Try
            End Get
        End Property

        Public ReadOnly Property Type() As Object Implements IDAO.IRecordset.Type
            Get
                Try
                    ' Returns RecordsetType as a plain Object, with no conversion to an IDAO enum,
                    ' unlike EditMode.
                    Type = _RecordSet.RecordsetType
                Catch ex As Exception
                    Throw New Exception("Error in Type() get: " & ex.Message)
                End Try
            End Get
        End Property


        Public ReadOnly Property Updatable() As Boolean Implements IDAO.IRecordset.Updatable
            Get
                Try
                    Updatable = _RecordSet.Updatable
                Catch ex As Exception
                    Throw New Exception("Error in Updatable() get: " & ex.Message)
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Update, CancelUpdate, AddNew and Edit are forwarded one-to-one; this class keeps no edit
        ''' state, so the order in which they must be called is enforced by the wrapped recordset,
        ''' whose current state EditMode reports.
        ''' </summary>
        Public Sub Update() Implements IDAO.IRecordset.Update
            Try
                _RecordSet.Update()
            Catch ex As Exception
                Throw New Exception("Error in Update(): " & ex.Message)
            End Try

        End Sub

        Public ReadOnly Property ValidationRule() As String Implements IDAO.IRecordset.ValidationRule
            Get
                Try
                    ValidationRule = _RecordSet.ValidationRule
                Catch ex As Exception
                    Throw New Exception("Error in ValidationRule() get: " & ex.Message)
                End Try
            End Get
        End Property

        Public ReadOnly Property ValidationText() As String Implements IDAO.IRecordset.ValidationText
            Get
                Try
                    ValidationText = _RecordSet.ValidationText
                Catch ex As Exception
                    Throw New Exception("Error in ValidationText() get: " & ex.Message)
                End Try
            End Get
        End Property

    End Class

End Namespace
