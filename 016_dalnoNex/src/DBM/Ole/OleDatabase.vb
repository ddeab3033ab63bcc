' A database object over one RAL connection that keeps local lists of properties, query defs,
' relations, table defs and recordsets. OpenDatabase sets the name and then loads the schema from
' the provider: BuildTableDefs1 fills the table defs with fields and indexes, and BuildRelations
' fills the relations. Both loaders group provider rows by watching for a change in a key column,
' so rows with the same key must come in one run. OpenRecordset hands the loaded table defs to
' each new recordset, so the schema should be loaded first. Failures are rethrown as plain
' Exceptions whose messages start with "Error in" and the method name.
Option Explicit On
Option Strict On

Namespace DBM.Ole
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class OleDatabase
    Implements IDAO.IDatabase

#Region "Local Variables and properties"
    ''' <summary>
    ''' Bit flags that are tested against the index type column. For example, a type of &amp;H802
    ''' sets both Primary and Unique.
    ''' </summary>
    Public Const IX_UNIQUE As Integer = &H2
    Public Const IX_PRIMARY As Integer = &H800

    ''' <summary>
    ''' Starts as a new, unopened connection, which the three-argument constructor or the Connection
    ''' setter replaces.
    ''' </summary>
    Private _Connection As New RAL.CRALConnection
    Public Property Connection() As RAL.CRALConnection Implements IDAO.IDatabase.Connection
        Set(ByVal value As RAL.CRALConnection)
            Me._Connection = value
        End Set
        Get
            Connection = Me._Connection
        End Get
    End Property

    ' IDatabase Interface
    Public Event Database_Close As IDAO.IDatabase.Database_CloseEventHandler
    Private _Name As String = "" ' local variable to hold property value
    Private _Properties As New OleProperties ' local variable to hold property value
    Private _QueryDefs As New OleQueryDefs  ' local variable to hold property value
    ''' <summary>
    ''' Declared WithEvents so that events raised by the recordset collection can be handled by this
    ''' class.
    ''' </summary>
    Private WithEvents _RecordSets As New OleRecordsets ' local variable to hold property value
    Private _Relations As New OleRelations ' local variable to hold property value
    Private _TableDefs As New OleTableDefs   ' local variable to hold property value
    Private _Transactions As Boolean = False
    Private _Updatable As Boolean = False ' local variable to hold property value
    Private _Version As String = "" ' local variable to hold property value
#End Region

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal pvsName As String)
        Me.New()
        Me._Name = pvsName
    End Sub
    ''' <summary>
    ''' The connection is stored as the caller's own reference, so closing this database closes the
    ''' caller's connection too.
    ''' </summary>
    Public Sub New(ByVal pvsName As String, ByRef pvoConnection As RAL.CRALConnection)
        Me.New()
        Me._Name = pvsName
        Me._Connection = pvoConnection
    End Sub


#Region "IDatabase Interfaces"
    Public Sub Close() Implements IDAO.IDatabase.Close
        Try
            Me._Connection.Close()
        Catch ex As System.Exception
            Throw (New System.Exception("Error in Close: " & ex.Message))
        End Try
    End Sub

    Public Function CreateProperty(Optional ByVal pvsName As String = Nothing, _
            Optional ByVal pveType As IDAO.IDAO_Constants.DataTypeEnum = IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet, _
            Optional ByVal pvoValue As Object = Nothing, _
            Optional ByVal pvbDDL As Boolean = False) As IDAO.IProperty Implements IDAO.IDatabase.CreateProperty
        Try
            ' The new property is added to Properties before it is returned, so creating two with
            ' the same name goes into that collection twice.
            Dim objNewProperty As New OleProperty(pvsName, pveType, pvoValue, pvbDDL)
            Me.Properties.Append(objNewProperty)
            Return objNewProperty
        Catch ex As System.Exception
            Throw (New System.Exception("Error in CreateProperty: " & ex.Message))
        End Try
    End Function

    Public Function CreateQueryDef(ByVal pvsName As String, ByVal pvsSQL As String) As IDAO.IQuerydef Implements IDAO.IDatabase.CreateQueryDef
        Try
            Dim objNewQueryDef As New OleQuerydef(pvsName, pvsSQL)
            ' A name that is blank after trimming still gives a returned query def, but it is not
            ' added to QueryDefs. A Nothing name makes Trim throw, which is reported as a
            ' CreateQueryDef error.
            If pvsName.Trim.Length > 0 Then
                Me.QueryDefs.Append(objNewQueryDef)
            End If
            Return objNewQueryDef
        Catch ex As System.Exception
            Throw (New System.Exception("Error in CreateQueryDef: " & ex.Message))
        End Try
    End Function

    Public Function CreateRelation(ByVal pvsName As String) As IDAO.IRelation Implements IDAO.IDatabase.CreateRelation
        Try
            Dim objNewRelation As New OleRelation(pvsName)
            Me.Relations.Append(objNewRelation)
            Return objNewRelation
        Catch ex As System.Exception
            Throw (New System.Exception("Error in CreateRelation: " & ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other Create methods, this one does not add the new table def to TableDefs; the
    ''' caller must append it.
    ''' </summary>
    Public Function CreateTableDef(Optional ByVal pvsTableName As String = Nothing) As IDAO.ITabledef Implements IDAO.IDatabase.CreateTableDef
        Try
            Dim objNewTableDef As OleTableDef
            ' A Nothing name uses the parameterless constructor, while an empty string is passed
            ' on as a name.
            If pvsTableName Is Nothing Then
                objNewTableDef = New OleTableDef
            Else
                objNewTableDef = New OleTableDef(pvsTableName)
            End If
            Return objNewTableDef
        Catch ex As System.Exception
            Throw (New System.Exception("Error in CreateTableDef: " & ex.Message))
        End Try
    End Function

    Public Sub Execute(ByVal pvsSource As String, _
              Optional ByVal pveOptions As IDAO.IDAO_Constants.RecordsetOptionEnum = IDAO.IDAO_Constants.RecordsetOptionEnum.dbNotSet) Implements IDAO.IDatabase.Execute
        Try
            ' Either branch passes only the source text to the provider; the options value is not
            ' forwarded.
            If pveOptions = IDAO.IDAO_Constants.RecordsetOptionEnum.dbNotSet Then
                _Connection.Provider.Execute(pvsSource)
            Else
                _Connection.Provider.Execute(pvsSource)
            End If
        Catch ex As System.Exception
            Throw (New System.Exception("Error in Execute: " & ex.Message))
        End Try
    End Sub

    Public Function LanguageEnumToString(ByVal pveEnum As IDAO.LanguageConstants.ABX_DB_LANGUAGE_ENUM) As String Implements IDAO.IDatabase.LanguageEnumToString
        Try
            Return IDAO.LanguageConstants.EnumToString(pveEnum)
        Catch ex As System.Exception
            Throw (New System.Exception("Error in LanguageEnumToString: " & ex.Message))
        End Try
    End Function


    Public ReadOnly Property Name() As String Implements IDAO.IDatabase.Name
        Get
            Name = Me._Name
        End Get
    End Property


    Public Sub NewPassword(ByVal pvsOldPassword As String, ByVal pvsNewPassword As String) Implements IDAO.IDatabase.NewPassword
        Throw New System.NotImplementedException("OleDatabase.NewPassword")
    End Sub

    ''' <summary>
    ''' Returns this same instance after reloading the schema. Table defs are built before
    ''' relations, and each rebuild replaces the earlier lists with new ones.
    ''' </summary>
    Public ReadOnly Property OpenDatabase(ByVal pvsName As String, _
        Optional ByVal pvbReadOnly As Boolean = False) As IDAO.IDatabase
        Get
            Try
                Me._Name = pvsName
                Me.BuildTableDefs()
                Me.BuildRelations()
                Return Me
            Catch ex As System.Exception
                Throw (New System.Exception("Error in OpenDatabase: " & ex.Message))
            End Try
        End Get
    End Property

    Public Function OpenRecordset(ByVal pvsSource As String, _
            Optional ByVal pveType As IDAO.IDAO_Constants.RecordsetTypeEnum = IDAO.IDAO_Constants.RecordsetTypeEnum.dbNotSet, _
            Optional ByVal pveOptions As IDAO.IDAO_Constants.RecordsetOptionEnum = IDAO.IDAO_Constants.RecordsetOptionEnum.dbNotSet) As IDAO.IRecordset Implements IDAO.IDatabase.OpenRecordset
        Try
            ' The recordset shares this database's connection and current table defs and is
            ' registered in RecordSets before it is returned.
            Dim objRset As New OleRecordset(Me._Connection, pvsSource, pveType, pveOptions)
            objRset.Tabledefs = CType(Me.TableDefs, OleTableDefs)
            Me.RecordSets.Append(CType(objRset, IDAO.IRecordset))
            Return objRset
        Catch ex As System.Exception
            Throw (New System.Exception("Error in OpenRecordset: " & ex.Message))
        End Try
    End Function


    Public ReadOnly Property Properties() As IDAO.IProperties Implements IDAO.IDatabase.Properties
        Get
            Properties = Me._Properties
        End Get
    End Property


    Public ReadOnly Property QueryDefs() As IDAO.IQuerydefs Implements IDAO.IDatabase.QueryDefs
        Get
            QueryDefs = Me._QueryDefs
        End Get
    End Property

    Public ReadOnly Property RecordSets() As IDAO.IRecordsets Implements IDAO.IDatabase.RecordSets
        Get
            RecordSets = Me._RecordSets
        End Get
    End Property


    Public ReadOnly Property Relations() As IDAO.IRelations Implements IDAO.IDatabase.Relations
        Get
            Relations = Me._Relations
        End Get
    End Property


    Public ReadOnly Property TableDefs() As IDAO.ITabledefs Implements IDAO.IDatabase.TableDefs
        Get
            TableDefs = Me._TableDefs
        End Get
    End Property


    Public ReadOnly Property Transactions() As Boolean Implements IDAO.IDatabase.Transactions
        Get
            Transactions = Me._Transactions
        End Get
    End Property


    Public ReadOnly Property Updatable() As Boolean Implements IDAO.IDatabase.Updatable
        Get
            Updatable = Me._Updatable
        End Get
    End Property


    Public ReadOnly Property Version() As String Implements IDAO.IDatabase.Version
        Get
            Version = Me._Version
        End Get
    End Property
#End Region
#Region "OleDatabase Interfaces"
    ''' <summary>
    ''' Rebuilds the relations from ListRelations rows. Column 0 is the relation name, column 3 the
    ''' table, column 1 the foreign table, and columns 2 and 4 one field pair. Example: rows FK1,
    ''' FK1, FK2 give FK1 with two fields and FK2 with one.
    ''' </summary>
    Public Sub BuildRelations()
        Dim strTableName As String = ""
        Dim objTmpRel As New OleRelation
        Dim drConstraint As System.Data.DataRow
        Try
            ' A fresh collection is made first, so an empty result leaves no relations at all
            ' rather than the old ones.
            Me._Relations = New OleRelations
            Dim dt As System.Data.DataTable = _Connection.Provider.ListRelations()
            If dt.Rows.Count > 0 Then
                For Each drConstraint In dt.Rows
                    ' A change of name closes the relation being built; its Table and ForeignTable
                    ' come only from the first row of its run.
                    If drConstraint.ItemArray(0).ToString() <> strTableName Then
                        ' Nothing is appended on the first row, because no relation has been built
                        ' yet.
                        If Not (strTableName = "") Then Me._Relations.Append(objTmpRel)
                        strTableName = drConstraint.ItemArray(0).ToString()
                        objTmpRel = New OleRelation(strTableName)
                        objTmpRel.Table = drConstraint.ItemArray(3).ToString()
                        objTmpRel.ForeignTable = drConstraint.ItemArray(1).ToString()
                        Dim objNewField As New OleField(drConstraint.ItemArray(2).ToString(), drConstraint.ItemArray(4).ToString())
                        objTmpRel.Fields.Append(objNewField)
                    Else
                        Dim objNewField As New OleField(drConstraint.ItemArray(2).ToString(), _
                                                            drConstraint.ItemArray(4).ToString())
                        objTmpRel.Fields.Append(objNewField)
                    End If
                Next
                ' The loop only appends a relation when the next one starts, so the last relation
                ' is appended here.
                Me._Relations.Append(objTmpRel)
            End If
        Catch ex As System.Exception
            Throw (New System.Exception("Error in BuildRelations: " & ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Wraps BuildTableDefs1, so its errors read "Error in BuildTableDefs: Error in
    ''' BuildTableDefs1: ...".
    ''' </summary>
    Friend Sub BuildTableDefs()
        Try
            BuildTableDefs1()
        Catch ex As System.Exception
            Throw (New System.Exception("Error in BuildTableDefs: " & ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' For each table name from the provider, builds a table def with one field per ColumnsOf row
    ''' and one index per run of ListIndexes rows with the same index name. All of them are appended
    ''' to a table defs collection that is new on each call.
    ''' </summary>
    Friend Sub BuildTableDefs1()
        Dim objTmpFld As New OleField
        Dim objTmpInd As New OleIndex
        Dim objTmpTd As New OleTableDef
        Dim datTypeCombined As Integer = 0
        Dim datIndexType As Integer = 0
        Dim datIdxRequired As Integer = 0
        Dim datMaxLength As Integer = 0
        Dim strDataName As String = ""
        Dim strIndexName As String = ""
        Dim strTableName As String = ""
        Dim aTables() As String
        Dim drColRow As System.Data.DataRow
        Dim drIdxRow As System.Data.DataRow
        Dim dt2 As System.Data.DataTable

        Dim strTable As String
        Try
            Me._TableDefs = New OleTableDefs
            aTables = _Connection.Provider.Tables()

            For Each strTable In aTables
                strTableName = strTable
                objTmpTd = New OleTableDef(strTableName)
                Dim dt As System.Data.DataTable = _Connection.Provider.ColumnsOf(strTableName)
                If dt.Rows.Count > 0 Then
                    For Each drColRow In dt.Rows
                        strDataName = drColRow.ItemArray(1).ToString()
                        datTypeCombined = CInt(drColRow.ItemArray(2))
                        ' A DBNull length column gives a length of 0.
                        If drColRow.ItemArray(3) Is DBNull.Value Then datMaxLength = 0 _
                        Else datMaxLength = CInt(drColRow.ItemArray(3))
                        ' For type code 231 the length is halved, and CInt rounds halves to even:
                        ' 100 gives 50, 101 gives 50, and 103 gives 52.
                        If datTypeCombined = 231 Then datMaxLength = CInt(datMaxLength / 2)
                        ' OleSql.DAODataType maps the provider's type code to the DAO data type
                        ' the field is given.
                        objTmpFld = New OleField(strDataName, CType(OleSql.DAODataType(datTypeCombined), IDAO.IDAO_Constants.DataTypeEnum), datMaxLength)
                        datIdxRequired = CInt(drColRow.ItemArray(6))
                        ' Any positive value in column 6 sets AllowZeroLength; zero or a negative
                        ' value leaves it unchanged.
                        If datIdxRequired > 0 Then
                            objTmpFld.AllowZeroLength = True
                        End If
                        objTmpTd.Fields.Append(objTmpFld)
                    Next
                End If

                dt2 = _Connection.Provider.ListIndexes(strTableName)
                ' This is reset for each table, so the first index row of a table never appends an
                ' index that was left over from the previous table.
                strIndexName = ""
                If dt2.Rows.Count > 0 Then
                    For Each drIdxRow In dt2.Rows
                        ' Column 1 is the index name. Rows for one index must be adjacent,
                        ' otherwise the same name is started again as a second index.
                        If drIdxRow.ItemArray(1).ToString() <> strIndexName Then
                            If strIndexName = "" Then
                            Else
                                objTmpTd.Indexes.Append(objTmpInd)
                            End If
                            strIndexName = drIdxRow.ItemArray(1).ToString()
                            objTmpInd = New OleIndex(strIndexName)
                            datIndexType = CInt(drIdxRow.ItemArray(2))
                            ' The flags are read only from the first row of each index; later rows
                            ' just add their column 3 field.
                            If (datIndexType And OleDatabase.IX_PRIMARY) > 0 Then objTmpInd.Primary = True
                            If (datIndexType And OleDatabase.IX_UNIQUE) > 0 Then objTmpInd.Unique = True
                        End If
                        ' Index fields carry only a name: an unset type and a length of -1.
                        objTmpFld = New OleField(drIdxRow.ItemArray(3).ToString(), IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet, -1)
                        objTmpInd.Fields.Append(objTmpFld)
                    Next
                    ' This appends the last index of the table, which the loop itself never
                    ' appends.
                    objTmpTd.Indexes.Append(objTmpInd)
                End If
                Me._TableDefs.Append(objTmpTd)
            Next

        Catch ex As System.Exception
            Throw (New System.Exception("Error in BuildTableDefs1: " & ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Reads the indexes of all tables in one ListIndexes call and groups them by table (column 0),
    ''' then by index (column 1). It returns a new list of table defs that hold only indexes and
    ''' leaves _TableDefs unchanged. Example: (T1,PK,A), (T1,PK,B), (T1,IX,C), (T2,PK,D) give T1
    ''' with PK[A,B] and IX[C], and T2 with PK[D].
    ''' </summary>
    Public Function BuildTableDefIndexes() As OleTableDefs
        Dim objTmpFld As New OleField
        Dim objTmpInd As New OleIndex
        Dim objReturnList As OleTableDefs
        Dim datIndexType As Integer = 0
        Dim strIndexName As String = ""
        Dim strTableName As String = ""
        Dim dt2 As System.Data.DataTable
        Dim objTmpTd As New OleTableDef
        Dim drIdxRow As System.Data.DataRow
        Try
            objReturnList = New OleTableDefs
            dt2 = _Connection.Provider.ListIndexes()
            If dt2.Rows.Count > 0 Then
                For Each drIdxRow In dt2.Rows
                    ' A new table closes both the index and the table being built, and its first
                    ' row always starts a new index, even if the index name matches the one
                    ' before.
                    If drIdxRow.ItemArray(0).ToString() <> strTableName Then
                        If strTableName = "" Then
                            ' do nothing, this is the first pass through the data
                        Else
                            objTmpTd.Indexes.Append(objTmpInd)
                            objReturnList.Append(objTmpTd)
                        End If
                        strTableName = drIdxRow.ItemArray(0).ToString()
                        objTmpTd = New OleTableDef(strTableName)
                        strIndexName = drIdxRow.ItemArray(1).ToString()
                        objTmpInd = New OleIndex(strIndexName)
                        datIndexType = CInt(drIdxRow.ItemArray(2))
                        If (datIndexType And OleDatabase.IX_PRIMARY) > 0 Then objTmpInd.Primary = True
                        If (datIndexType And OleDatabase.IX_UNIQUE) > 0 Then objTmpInd.Unique = True
                        objTmpFld = New OleField(drIdxRow.ItemArray(3).ToString(), IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet, -1)
                        objTmpInd.Fields.Append(objTmpFld)
                    Else
                        ' The same table with a different index name closes only the current
                        ' index, which stays on the same table def.
                        If drIdxRow.ItemArray(1).ToString() <> strIndexName Then
                            If strIndexName = "" Then
                                ' do nothing, this is the first pass through the data
                            Else
                                objTmpTd.Indexes.Append(objTmpInd)
                            End If
                            strIndexName = drIdxRow.ItemArray(1).ToString()
                            objTmpInd = New OleIndex(strIndexName)
                            datIndexType = CInt(drIdxRow.ItemArray(2))
                            If (datIndexType And OleDatabase.IX_PRIMARY) > 0 Then objTmpInd.Primary = True
                            If (datIndexType And OleDatabase.IX_UNIQUE) > 0 Then objTmpInd.Unique = True
                        End If
                        objTmpFld = New OleField(drIdxRow.ItemArray(3).ToString(), IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet, -1)
                        objTmpInd.Fields.Append(objTmpFld)
                    End If
                Next
                ' The last index and the last table are appended here, because the loop only
                ' appends them when a new one begins. An empty result returns an empty list.
                objTmpTd.Indexes.Append(objTmpInd)
                objReturnList.Append(objTmpTd)
            End If
            BuildTableDefIndexes = objReturnList

        Catch ex As System.Exception
            Throw (New System.Exception("Error in BuildTableDefIndexes: " & ex.Message))
        End Try
    End Function

#End Region
End Class
End Namespace
