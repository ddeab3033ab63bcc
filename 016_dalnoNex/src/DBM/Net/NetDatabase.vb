' Exposes a live database connection as an IDatabase object. When opened, it reads the schema
' through the connection's provider into table, index and relation collections. It then handles
' events from those collections and turns each change into SQL run on the same connection.
' OpenDatabase drives the load: BuildTableDefs merges column rows and index rows by table name,
' and BuildRelations groups foreign-key rows by constraint name. Property rows in the WH_ property
' tables are read with direct queries, while additions go through _ExtendedProperties, which
' shares the connection. The connection must be set before OpenDatabase, Execute or any collection
' event, because each of those paths goes through Connection.Provider.
Imports System.Reflection.MethodBase

Imports dalnoNex.DAL
Imports dalnoNex.IDAO
Imports dalnoNex.IDAL
Imports dalnoNex.RAL
Imports dalnoNex.DBM.Any


Namespace DBM.Net

    ''' <summary>
    ''' AutoDual makes the runtime expose a dual COM class interface for NetDatabase, so COM clients
    ''' can call its public members by early or late binding.
    ''' </summary>
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
    Friend Class NetDatabase
        Implements IDatabase
        '- Member variables
        Private _ExtendedProperties As CExtendedProperties
        ''' <summary>
        ''' The connection's Provider does all the SQL work in this class. It is Nothing until the
        ''' two-argument constructor or the Connection setter assigns it, and Close does not reset
        ''' it.
        ''' </summary>
        Private _Connection As CRALConnection = Nothing
        ''' <summary>
        ''' Raised only by Close, with the database name, after the connection has been closed.
        ''' </summary>
        Friend Event Database_Close As IDatabase.Database_CloseEventHandler
        Private _Name As String = ""
        ''' <summary>
        ''' This is WithEvents because its Property_Append and Property_Delete events reach
        ''' ehPropertyAppend and ehPropertyDelete. BuildTableDefs1 replaces the object, and
        ''' assigning a WithEvents field moves the handlers onto the new instance.
        ''' </summary>
        Private WithEvents _Properties As New NetProperties
        ''' <summary>
        ''' Held without WithEvents, so no changes to query definitions reach the database from
        ''' here.
        ''' </summary>
        Private _QueryDefs As New NetQueryDefs
        ''' <summary>
        ''' OpenRecordset adds each recordset it opens to this collection.
        ''' </summary>
        Private _RecordSets As New NetRecordsets
        ''' <summary>
        ''' Its Relation_* events are turned into foreign-key DDL below. BuildRelations replaces the
        ''' whole collection each time the schema is read.
        ''' </summary>
        Private WithEvents _Relations As New NetRelations
        ''' <summary>
        ''' Its Table_* events become CREATE, ALTER and DROP statements below. BuildTableDefs1
        ''' rebuilds it from the provider's column list.
        ''' </summary>
        Private WithEvents _TableDefs As New NetTableDefs
        ''' <summary>
        ''' No code in this class assigns _Transactions, _Updatable or _Version after these initial
        ''' values, so the matching properties always return False, True and an empty string.
        ''' </summary>
        Private _Transactions As Boolean = False
        Private _Updatable As Boolean = True
        Private _Version As String = ""

        ''' <summary>
        ''' Every other constructor chains here through Me.New, so _ExtendedProperties is set on
        ''' every instance before any other member runs.
        ''' </summary>
        Public Sub New()
            Try
                _ExtendedProperties = New CExtendedProperties
            Catch ex As Exception
                ' Every Catch in this class follows this pattern: it throws a new Exception whose
                ' message is "Error in <declaring type>.<method>:" plus the caught message. Only
                ' the text is carried over, because the caught exception is not passed as
                ' InnerException. Nested calls stack the prefixes, for example "Error in
                ' ...BuildTableDefs:Error in ...BuildTableDefs1:...".
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Sets only the name, which leaves _Connection Nothing until the Connection property is
        ''' set.
        ''' </summary>
        Public Sub New(ByVal pvsName As String)
            Me.New()
            _Name = pvsName
        End Sub
        ''' <summary>
        ''' The same connection object goes to _ExtendedProperties, so property additions and
        ''' deletions run against the database that this object reads.
        ''' </summary>
        Public Sub New(ByVal pvsName As String, ByRef pvoConnection As CRALConnection)
            Me.New()
            _Name = pvsName
            _Connection = pvoConnection
            _ExtendedProperties.Connection = pvoConnection
        End Sub
        ''' <summary>
        ''' The steps run in a fixed order: the connection closes first, then _ExtendedProperties
        ''' loses its connection, and only then are listeners told by name. If _Connection is
        ''' Nothing, the first step fails and the exception is wrapped, so no event is raised.
        ''' </summary>
        Public Sub Close() Implements IDatabase.Close
            Try
                _Connection.Close()
                _ExtendedProperties.Connection = Nothing
                RaiseEvent Database_Close(_Name)
                ' DoEvents lets the Windows Forms message queue process pending messages before
                ' Close returns.
                System.Windows.Forms.Application.DoEvents()
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Setting the connection here also passes it to _ExtendedProperties, as the
        ''' two-argument constructor does, and Close clears it there.
        ''' </summary>
        Public Property Connection() As dalnoNex.RAL.CRALConnection Implements dalnoNex.IDAO.IDatabase.Connection
            Get
                ' Returns the same object that was assigned, or Nothing if no constructor or
                ' setter supplied one.
                Return _Connection
            End Get
            Set(ByVal pvoConnection As dalnoNex.RAL.CRALConnection)
                _Connection = pvoConnection
                _ExtendedProperties.Connection = pvoConnection
            End Set
        End Property
        ''' <summary>
        ''' Builds a detached NetProperty from the four arguments, and all of them are optional. The
        ''' new property is not added to Properties here, so ehPropertyAppend does not run until the
        ''' caller appends it.
        ''' </summary>
        Public Function CreateProperty(Optional ByVal pvsName As String = Nothing, _
        Optional ByVal pveType As IDAO_Constants.DataTypeEnum = IDAO_Constants.DataTypeEnum.dbTypeNotSet, _
        Optional ByVal pvoValue As Object = Nothing, _
        Optional ByVal pvbDDL As Boolean = False) As IProperty Implements IDatabase.CreateProperty
            Try
                Dim tdfProperty As New NetProperty(pvsName, pveType, pvoValue, pvbDDL)
                Return tdfProperty
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Returns a new NetQuerydef holding the name and SQL text. It is not added to QueryDefs,
        ''' and no SQL runs.
        ''' </summary>
        Public Function CreateQueryDef(ByVal pvsName As String, ByVal pvsSQL As String) As IQuerydef Implements IDatabase.CreateQueryDef
            Try
                Dim qdf As New NetQuerydef(pvsName, pvsSQL)
                Return qdf
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Creates a relation object only. The FOREIGN KEY statement is written by ehRelationAppend
        ''' when Relations raises Relation_Append for it.
        ''' </summary>
        Public Function CreateRelation(ByVal pvsName As String) As IRelation Implements IDatabase.CreateRelation
            Try
                Dim rel As New NetRelation(pvsName)
                Return rel
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Choosing between the constructors keys on Nothing alone. An empty string still takes the
        ''' named constructor, while an omitted argument takes the parameterless one.
        ''' </summary>
        Public Function CreateTableDef(Optional ByVal pvsTableName As String = Nothing) As ITabledef Implements IDatabase.CreateTableDef
            Try
                Dim ntbTabledef As NetTableDef
                If pvsTableName Is Nothing Then
                    ntbTabledef = New NetTableDef
                Else
                    ntbTabledef = New NetTableDef(pvsTableName)
                End If
                Return ntbTabledef
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Runs a command straight on the provider. It is not recorded in any collection and
        ''' returns no rows.
        ''' </summary>
        Public Sub Execute(ByVal pvsSource As String, Optional ByVal pveOptions As IDAO_Constants.RecordsetOptionEnum = IDAO_Constants.RecordsetOptionEnum.dbNotSet) Implements IDatabase.Execute
            Try
                ' When the options are left at dbNotSet, the one-argument overload is called so
                ' that no options value is passed. Any other value is handed through unchanged.
                If pveOptions = IDAO_Constants.RecordsetOptionEnum.dbNotSet Then
                    _Connection.Provider.Execute(pvsSource)
                Else
                    _Connection.Provider.Execute(pvsSource, pveOptions)
                End If
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Delegates the conversion to LanguageConstants.EnumToString; this class adds only the
        ''' error wrapping.
        ''' </summary>
        Public Function LanguageEnumToString(ByVal pveEnum As LanguageConstants.ABX_DB_LANGUAGE_ENUM) As String Implements dalnoNex.IDAO.IDatabase.LanguageEnumToString
            Try
                Return LanguageConstants.EnumToString(pveEnum)
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
            End Try
        End Function
        Public ReadOnly Property Name() As String Implements dalnoNex.IDAO.IDatabase.Name
            Get
                ' Holds whatever the constructor or the last OpenDatabase call stored; it is empty
                ' for a parameterless construction.
                Return _Name
            End Get
        End Property
        Public Sub NewPassword(ByVal pvsOldPassword As String, ByVal pvsNewPassword As String) Implements IDatabase.NewPassword
            ' Throws on every call, so password changes are not available through this class.
            Throw New NotImplementedException(System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Sub
        ''' <summary>
        ''' Although this is a read-only property, reading it changes state. It renames the object,
        ''' then replaces _TableDefs, _Properties and _Relations with fresh objects built from the
        ''' database. The connection must already be set, because both build steps read
        ''' _Connection.Provider. The read-only flag is accepted but not read.
        ''' </summary>
        Public ReadOnly Property OpenDatabase(ByVal pvsName As String, Optional ByVal pvbReadOnly As Boolean = False) As IDatabase
            Get
                Try
                    _Name = pvsName
                    ' Tables are built before relations. BuildTableDefs1 also reloads the project
                    ' properties into _Properties.
                    BuildTableDefs()
                    BuildRelations()
                    ' Returns this same instance rather than a new database object, so earlier
                    ' references see the reloaded collections.
                    Return Me
                Catch ex As Exception
                    Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
                End Try
            End Get
        End Property
        ''' <summary>
        ''' Builds the recordset on this database's connection and gives it the current TableDefs
        ''' collection. If the schema is reloaded later, it keeps the collection it was given.
        ''' </summary>
        Public Function OpenRecordset(ByVal pvsSource As String, Optional ByVal pveType As IDAO_Constants.RecordsetTypeEnum = IDAO_Constants.RecordsetTypeEnum.dbNotSet, Optional ByVal pveOptions As IDAO_Constants.RecordsetOptionEnum = IDAO_Constants.RecordsetOptionEnum.dbNotSet) As IRecordset Implements IDatabase.OpenRecordset
            Try
                Dim rstNew As New NetRecordset(_Connection, pvsSource, pveType, pveOptions)
                rstNew.Tabledefs = TableDefs
                ' Goes through the RecordSets property, which returns _RecordSets, so every
                ' recordset opened here stays listed there.
                RecordSets.Append(rstNew)
                Return rstNew
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Runs when the Properties collection raises Property_Append, and passes on the name, type
        ''' and value with a trailing 0. GetProjectProperties reads back only rows with ProjectID =
        ''' 0.
        ''' </summary>
        Private Sub ehPropertyAppend(ByVal pvoProperty As dalnoNex.IDAO.IProperty) Handles _Properties.Property_Append
            Try
                _ExtendedProperties.ProjectProperties.Add(pvoProperty.Name, pvoProperty.Type, pvoProperty.Value, 0)
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Runs on Property_Delete and passes only the name, with the same trailing 0 that
        ''' ehPropertyAppend uses.
        ''' </summary>
        Private Sub ehPropertyDelete(ByVal pvsPropertyName As String) Handles _Properties.Property_Delete
            Try
                _ExtendedProperties.ProjectProperties.Delete(pvsPropertyName, 0)
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
            End Try
        End Sub
        Public ReadOnly Property Properties() As IProperties Implements IDatabase.Properties
            Get
                Return _Properties
            End Get
        End Property
        Public ReadOnly Property QueryDefs() As IQuerydefs Implements IDatabase.QueryDefs
            Get
                Return _QueryDefs
            End Get
        End Property
        Public ReadOnly Property RecordSets() As IRecordsets Implements IDatabase.RecordSets
            Get
                Return _RecordSets
            End Get
        End Property
        ''' <summary>
        ''' Turns an appended relation into one ALTER TABLE ... ADD CONSTRAINT FOREIGN KEY statement
        ''' on the foreign table. For example, with Table "Customers", ForeignTable "Order Lines"
        ''' and one field (Name "ID", ForeignName "CustID"), it writes ALTER TABLE OrderLines'
        ''' quoted name WITH CHECK ADD CONSTRAINT FK_OrderLines_Customers FOREIGN KEY( CustID)
        ''' REFERENCES Customers (ID), with each name passed through ToSqlName.
        ''' </summary>
        Private Sub ehRelationAppend(ByVal pvoRelation As dalnoNex.IDAO.IRelation) Handles _Relations.Relation_Append
            Try
                Dim pvdRALProvider As IRALProvider
                Dim psSql As String
                Dim psConstraintName As String
                Dim piIDX As Integer
                Dim piIDX1 As Integer
                pvdRALProvider = Connection.Provider
                ' Spaces are removed, not replaced, so "Order Lines" becomes "OrderLines". The
                ' name depends only on the two table names, so any two relations between the same
                ' pair of tables get the same constraint name.
                psConstraintName = "FK_" & pvoRelation.ForeignTable.Replace(" ", "").Trim & "_" & pvoRelation.Table.Replace(" ", "").Trim()
                ' WITH CHECK makes the server check existing rows against the new key when the
                ' constraint is added.
                psSql = "ALTER TABLE " & pvdRALProvider.ToSqlName(pvoRelation.ForeignTable) & " WITH CHECK "
                psSql = psSql & "ADD CONSTRAINT " & pvdRALProvider.ToSqlName(psConstraintName)
                psSql = psSql & " FOREIGN KEY( "
                ' Relation fields are read by position. ForeignName gives the key columns on the
                ' foreign table, and Name gives the referenced columns on Table, so both lists
                ' come out in the same order.
                For piIDX = 0 To pvoRelation.Fields.Count - 1
                    If piIDX > 0 Then
                        psSql = psSql & ","
                    End If
                    psSql = psSql & pvdRALProvider.ToSqlName(pvoRelation.Fields(piIDX).ForeignName)
                Next
                psSql = psSql & ") "
                psSql = psSql & "REFERENCES " & pvdRALProvider.ToSqlName(pvoRelation.Table) & " ("
                ' This uses a second loop over the same fields, so the referenced column list
                ' matches the FOREIGN KEY list position by position.
                For piIDX1 = 0 To pvoRelation.Fields.Count - 1
                    If piIDX1 > 0 Then
                        psSql = psSql & ","
                    End If
                    psSql = psSql & pvdRALProvider.ToSqlName(pvoRelation.Fields(piIDX1).Name)
                Next
                psSql = psSql & ")"

                ' Cascading update and delete are written only when the relation's Attributes
                ' request them. BuildRelations reads the rules back from INFORMATION_SCHEMA.
                If (pvoRelation.Attributes And IDAO_Constants.RelationAttributeEnum.dbRelationUpdateCascade) <> 0 Then
                    ' A flag is set when the AND with Attributes gives any nonzero result. A
                    ' relation with both flags gets both clauses, update first.
                    psSql = psSql & " ON UPDATE CASCADE "
                End If
                If (pvoRelation.Attributes And IDAO_Constants.RelationAttributeEnum.dbRelationDeleteCascade) <> 0 Then
                    psSql = psSql & " ON DELETE CASCADE "
                End If
                ' The statement is built in full and run once, so a failure leaves no partial
                ' constraint behind from this handler.
                pvdRALProvider.Execute(psSql)
                pvdRALProvider = Nothing
            Catch e As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Runs on Relation_Delete and hands the table and relation names to the provider's
        ''' RelationDelete. No SQL is built here.
        ''' </summary>
        Private Sub ehRelationDelete(ByVal pvsTablename As String, ByVal pvsRelationName As String) Handles _Relations.Relation_Delete
            Try
                Dim relDelete As NetRelation
                ' The relation is fetched from the collection by name before the provider call. If
                ' it cannot be found, the Catch wraps the error.
                relDelete = Relations.Item(pvsRelationName)
                Dim pvdRALProvider As IRALProvider
                pvdRALProvider = Connection.Provider
                pvdRALProvider.RelationDelete(pvsTablename, pvsRelationName)
                pvdRALProvider = Nothing
            Catch e As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Sub
        ''' <summary>
        ''' The rename is left to the provider's RelationRename, which receives only the old and new
        ''' constraint names.
        ''' </summary>
        Private Sub ehRelationRename(ByVal pvsOldRelationName As String, ByVal pvsNewRelationName As String) Handles _Relations.Relation_Rename
            Try
                Dim pvdRALProvider As IRALProvider
                pvdRALProvider = Connection.Provider
                pvdRALProvider.RelationRename(pvsOldRelationName, pvsNewRelationName)
                pvdRALProvider = Nothing
            Catch e As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Changing the fields of an existing relation is not supported. This handler and the two
        ''' below throw on every call, so callers must delete the relation and append a new one.
        ''' </summary>
        Private Sub ehRelationFieldAppend(ByVal pvsRelationName As String, ByVal pvoField As dalnoNex.IDAO.IField) Handles _Relations.Relation_Field_Append
            Throw New NotSupportedException(System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Sub
        Private Sub ehRelationFieldDelete(ByVal pvsRelationName As String, ByVal pvsFieldName As String) Handles _Relations.Relation_Field_Delete
            Throw New NotSupportedException(System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Sub
        Private Sub ehRelationFieldRename(ByVal pvsRelationName As String, ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String) Handles _Relations.Relation_Field_Rename
            Throw New NotSupportedException(System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Sub
        ''' <summary>
        ''' Returns the collection that BuildRelations last built. Once OpenDatabase runs, this
        ''' reference no longer points to the earlier object.
        ''' </summary>
        Public ReadOnly Property Relations() As IRelations Implements IDatabase.Relations
            Get
                Return _Relations
            End Get
        End Property
        ''' <summary>
        ''' Creates the whole table in one statement: each column, then a primary-key constraint
        ''' from any index marked Primary. Every other non-foreign index is then created with its
        ''' own statement. Each column definition ends in a comma, so the constraint clause follows
        ''' straight after. For example, fields a and b with primary key on a give CREATE TABLE T(a
        ''' type,b type,constraint PK_T PRIMARY KEY NONCLUSTERED ( a ASC ) WITH (IGNORE_DUP_KEY =
        ''' OFF) ON [PRIMARY]) ON [PRIMARY].
        ''' </summary>
        Private Sub ehTableAppend(ByVal pvoTabledef As ITabledef) Handles _TableDefs.Table_Append
            Try
                Dim pvdRALProvider As IRALProvider
                Dim psSQl As String
                Dim fldLoop As NetField
                Dim idxLoop As NetIndex

                Dim piIDX As Integer
                Dim piIDX2 As Integer
                Dim plNullable As Boolean
                Dim psConstraintName As String

                pvdRALProvider = Connection.Provider
                psSQl = "CREATE TABLE " & pvdRALProvider.ToSqlName(pvoTabledef.Name) & "("
                For Each fldLoop In pvoTabledef.Fields
                    ' ToSqlType builds the full type text from type, size, attributes, Required
                    ' and default value. It also takes plNullable, which is not read afterwards.
                    psSQl = psSQl & pvdRALProvider.ToSqlName(fldLoop.Name) & " " & pvdRALProvider.ToSqlType(fldLoop.Type, fldLoop.Size, fldLoop.Attributes, fldLoop.Required, fldLoop.DefaultValue, plNullable) & ","
                Next
                For Each idxLoop In pvoTabledef.Indexes
                    If idxLoop.Primary Then
                        ' Spaces become underscores here, so table "Order Lines" gives
                        ' "PK_Order_Lines". The foreign-key names in ehRelationAppend drop spaces
                        ' instead.
                        psConstraintName = "PK_" & pvoTabledef.Name.Replace(" ", "_")
                        psSQl = psSQl & "constraint " & pvdRALProvider.ToSqlName(psConstraintName) & " PRIMARY KEY NONCLUSTERED ("
                        For piIDX2 = 0 To idxLoop.Fields.Count - 1
                            If piIDX2 > 0 Then

                                psSQl = psSQl & ","
                            End If

                            psSQl = psSQl & " " & pvdRALProvider.ToSqlName(idxLoop.Fields(piIDX2).Name)

                            ' Bit 1 of an index field's Attributes means descending.
                            ' BuildTableDefIndexes sets exactly this value for descending columns
                            ' it reads back.
                            If ((idxLoop.Fields(piIDX2).Attributes And 1) > 0) Then
                                psSQl = psSQl & " DESC "
                            Else
                                psSQl = psSQl & " ASC "
                            End If

                        Next

                        ' Primary keys are always NONCLUSTERED. Any Clustered setting on the
                        ' primary index is not consulted, though secondary indexes below do honour
                        ' it.
                        psSQl = psSQl & ") WITH (IGNORE_DUP_KEY = OFF) ON [PRIMARY]"
                    End If
                Next
                ' "ON [PRIMARY]" puts the table on the PRIMARY filegroup in SQL Server syntax. The
                ' table must exist before the index loop below can create indexes on it.
                psSQl = psSQl & ") ON [PRIMARY]"
                pvdRALProvider.Execute(psSQl)

                ' This is a second pass over the same indexes. Each remaining index gets its own
                ' CREATE INDEX run, so a failure part-way leaves the table and any earlier indexes
                ' in place.
                For Each idxLoop In pvoTabledef.Indexes
                    ' Iterate all indexes other than Primary and foreign key constraints
                    If (Not idxLoop.Primary) And (Not idxLoop.Foreign) Then
                        psSQl = "CREATE "

                        If idxLoop.Unique Then
                            psSQl = psSQl & "UNIQUE "
                        End If

                        If idxLoop.Clustered Then
                            psSQl = psSQl & " CLUSTERED INDEX "
                        Else
                            psSQl = psSQl & " NONCLUSTERED INDEX "
                        End If

                        psSQl = psSQl & pvdRALProvider.ToSqlName(idxLoop.Name) & " ON " & pvdRALProvider.ToSqlName(pvoTabledef.Name) & " ( "

                        For piIDX = 0 To idxLoop.Fields.Count - 1
                            If piIDX > 0 Then
                                psSQl = psSQl & ", "
                            End If

                            ' The sort suffix for each column comes from CField.SortOrder on the
                            ' field Attributes, not from the inline bit test used for the primary
                            ' key above.
                            psSQl = psSQl & pvdRALProvider.ToSqlName(idxLoop.Fields(piIDX).Name) & CField.SortOrder(idxLoop.Fields(piIDX).Attributes)
                        Next
                        ' No space separates the closing parenthesis from WITH. The options turn
                        ' off tempdb sorting, replacement of an existing index, duplicate-key
                        ' ignoring and online build.
                        psSQl = psSQl & ")" & "WITH (SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, IGNORE_DUP_KEY = OFF, ONLINE = OFF)"
                        psSQl = psSQl & " ON [PRIMARY]"
                        pvdRALProvider.Execute(psSQl)
                    End If
                Next
                pvdRALProvider = Nothing
            Catch e As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Table removal is left to the provider's TableDelete, which receives only the name.
        ''' </summary>
        Private Sub ehTableDelete(ByVal pvsTabledefName As String) Handles _TableDefs.Table_Delete
            Try
                Dim pvdRALProvider As IRALProvider
                pvdRALProvider = Connection.Provider
                pvdRALProvider.TableDelete(pvsTabledefName)
                pvdRALProvider = Nothing
            Catch e As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Passes both names to the provider's TableRename; no SQL is built here.
        ''' </summary>
        Private Sub ehTableRename(ByVal pvsOldTableName As String, ByVal pvsNewTableName As String) Handles _TableDefs.Table_Rename
            Try
                Dim pvdRALProvider As IRALProvider
                pvdRALProvider = Connection.Provider
                pvdRALProvider.TableRename(pvsOldTableName, pvsNewTableName)
                pvdRALProvider = Nothing
            Catch e As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Table-level properties are stored through _ExtendedProperties, keyed by table name, with
        ''' the same trailing 0 as project properties.
        ''' </summary>
        Private Sub ehTablePropertyAppend(ByVal pvsTableName As String, ByVal pvoProperty As dalnoNex.IDAO.IProperty) Handles _TableDefs.Table_Property_Append
            Try
                _ExtendedProperties.TableProperties.Add(pvsTableName, pvoProperty.Name, pvoProperty.Type, pvoProperty.Value, 0)
            Catch e As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Removal goes through _ExtendedProperties, whereas the column-property delete below runs
        ''' its own SQL.
        ''' </summary>
        Private Sub ehTablePropertyDelete(ByVal pvsTableName As String, ByVal pvsPropertyName As String) Handles _TableDefs.Table_Property_Delete
            Try
                _ExtendedProperties.TableProperties.Delete(pvsTableName, pvsPropertyName, 0)
            Catch e As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Adds one column with the same ToSqlName and ToSqlType calls that ehTableAppend uses, so
        ''' a column added later gets the same type text as one created with the table.
        ''' </summary>
        Private Sub ehTableFieldAppend(ByVal pvsTableName As String, ByVal pvoField As dalnoNex.IDAO.IField) Handles _TableDefs.Table_Field_Append
            Try
                Dim pvdRALProvider As IRALProvider
                pvdRALProvider = Connection.Provider
                Dim plNullable As Boolean
                pvdRALProvider.Execute("ALTER TABLE " & pvdRALProvider.ToSqlName(pvsTableName) & " ADD COLUMN " & pvdRALProvider.ToSqlName(pvoField.Name) & " " & pvdRALProvider.ToSqlType(pvoField.Type, pvoField.Size, pvoField.Attributes, pvoField.Required, pvoField.DefaultValue, plNullable))
                pvdRALProvider = Nothing
            Catch e As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Drops the named column from the named table in a single statement. Index or constraint
        ''' dependencies are left to the server to reject.
        ''' </summary>
        Private Sub ehTableFieldDelete(ByVal pvsTableName As String, ByVal pvsName As String) Handles _TableDefs.Table_Field_Delete
            Try
                Dim pvdRALProvider As IRALProvider
                pvdRALProvider = Connection.Provider
                pvdRALProvider.Execute("ALTER TABLE " & pvdRALProvider.ToSqlName(pvsTableName) & " DROP COLUMN " & pvdRALProvider.ToSqlName(pvsName))
                pvdRALProvider = Nothing
            Catch e As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Column renames go through the provider's ColumnRename rather than SQL built here.
        ''' </summary>
        Private Sub ehTableFieldRename(ByVal pvsTableName As String, ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String) Handles _TableDefs.Table_Field_Rename
            Try
                Dim pvdRALProvider As IRALProvider
                pvdRALProvider = Connection.Provider
                pvdRALProvider.ColumnRename(pvsTableName, pvsOldFieldName, pvsNewFieldName)
                pvdRALProvider = Nothing
            Catch e As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Column-level properties are keyed by table and column name. They are read back by
        ''' GetColumnProperties with ProjectID = 0.
        ''' </summary>
        Private Sub ehTableFieldPropertyAppend(ByVal pvsTableName As String, ByVal pvsFieldName As String, ByVal pvoProperty As dalnoNex.IDAO.IProperty) Handles _TableDefs.Table_Field_Property_Append
            Try
                _ExtendedProperties.ColumnProperties.Add(pvsTableName, pvsFieldName, pvoProperty.Name, pvoProperty.Type, pvoProperty.Value, 0)
            Catch e As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Deletes the property row directly from WH_ColumnProperties, and only when that table
        ''' exists; otherwise nothing happens and no error is raised. Table and column names are
        ''' trimmed before quotes are doubled, as GetColumnProperties does. The property name is
        ''' escaped but not trimmed.
        ''' </summary>
        Private Sub ehTableFieldPropertyDelete(ByVal pvsTableName As String, ByVal pvsFieldName As String, ByVal pvsPropertyName As String) Handles _TableDefs.Table_Field_Property_Delete
            Try
                Dim psSql As String
                Dim pvdRALProvider As IRALProvider
                pvdRALProvider = Connection.Provider

                'Temporary code until we find a way to specify column attributes in the provider
                If pvdRALProvider.TableExists("WH_ColumnProperties") Then
                    psSql = "DELETE FROM WH_ColumnProperties WHERE ProjectID = 0 " & _
                    " AND TableName = '" & pvsTableName.Trim.Replace("'", "''") & _
                    "' AND ColumnName = '" & pvsFieldName.Trim.Replace("'", "''") & _
                    "' AND PropertyName = '" & pvsPropertyName.Replace("'", "''") & "'"
                    pvdRALProvider.Execute(psSql)
                End If

                pvdRALProvider = Nothing

            Catch e As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Creates an index on an existing table. The index is always NONCLUSTERED, whatever its
        ''' Clustered setting, unlike the secondary indexes that ehTableAppend creates.
        ''' </summary>
        Private Sub ehTableIndexAppend(ByVal pvsTableName As String, ByVal pvoIndex As dalnoNex.IDAO.IIndex) Handles _TableDefs.Table_Index_Append
            Try
                Dim pvdRALProvider As IRALProvider
                Dim psSQl As String
                Dim piIDX As Integer
                Dim plFirst As Boolean
                pvdRALProvider = Connection.Provider
                plFirst = True

                psSQl = "CREATE "

                If pvoIndex.Unique Then
                    psSQl = psSQl & "UNIQUE "
                End If

                psSQl = psSQl & "NONCLUSTERED INDEX " & pvdRALProvider.ToSqlName(pvoIndex.Name) & " ON " & pvdRALProvider.ToSqlName(pvsTableName) & " ( "

                Dim fldLoop As IField
                For Each fldLoop In pvoIndex.Fields
                    ' plFirst decides whether a comma goes before the column. For fields x and y
                    ' (y with bit 1 set), the list becomes "x ASC , y DESC ".
                    If plFirst Then
                        psSQl = psSQl & pvdRALProvider.ToSqlName(fldLoop.Name)
                        plFirst = False
                    Else
                        psSQl = psSQl & ", " & pvdRALProvider.ToSqlName(fldLoop.Name)
                    End If
                    ' This is the same bit-1 test as the primary-key loop in ehTableAppend, so
                    ' descending columns are handled the same way on both paths.
                    If (fldLoop.Attributes And 1) <> 0 Then
                        psSQl = psSQl & " DESC "
                    Else
                        psSQl = psSQl & " ASC "
                    End If
                Next
                psSQl = psSQl & ") WITH (SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, IGNORE_DUP_KEY = OFF, ONLINE = OFF)"
                psSQl = psSQl & " ON [PRIMARY]"

                pvdRALProvider.Execute(psSQl)
                pvdRALProvider = Nothing
            Catch e As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Uses DROP INDEX name ON table, which names the owning table explicitly.
        ''' </summary>
        Private Sub ehTableIndexDelete(ByVal pvsTableName As String, ByVal pvsIndexName As String) Handles _TableDefs.Table_Index_Delete
            Try
                Dim pvdRALProvider As IRALProvider
                pvdRALProvider = Connection.Provider
                pvdRALProvider.Execute(" DROP INDEX " & pvdRALProvider.ToSqlName(pvsIndexName) & " ON " & pvdRALProvider.ToSqlName(pvsTableName))
                pvdRALProvider = Nothing
            Catch e As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Sub
        ''' <summary>
        ''' The provider's IndexRename receives the table plus the old and new index names.
        ''' </summary>
        Private Sub ehTableIndexRename(ByVal pvsTableName As String, ByVal pvsOldIndexName As String, ByVal pvsNewIndexName As String) Handles _TableDefs.Table_Index_Rename
            Try
                Dim pvdRALProvider As IRALProvider
                pvdRALProvider = Connection.Provider
                pvdRALProvider.IndexRename(pvsTableName, pvsOldIndexName, pvsNewIndexName)
                pvdRALProvider = Nothing
            Catch e As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Field-level changes to an existing index are not supported; this handler and the next
        ''' two always throw NotSupportedException.
        ''' </summary>
        Private Sub ehTableIndexFieldAppend(ByVal pvsTableName As String, ByVal pvsIndexName As String, ByVal pvoField As dalnoNex.IDAO.IField) Handles _TableDefs.Table_Index_Field_Append
            Throw New NotSupportedException(System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Sub
        Private Sub ehTableIndexFieldDelete(ByVal pvsTableName As String, ByVal pvsIndexName As String, ByVal pvsFieldName As String) Handles _TableDefs.Table_Index_Field_Delete
            Throw New NotSupportedException(System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Sub
        Private Sub ehTableIndexFieldRename(ByVal pvsTableName As String, ByVal pvsIndexName As String, ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String) Handles _TableDefs.Table_Index_Field_Rename
            Throw New NotSupportedException(System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Sub
        ''' <summary>
        ''' Returns the collection that BuildTableDefs1 last built. BuildTableDefs then fills in its
        ''' indexes from BuildTableDefIndexes.
        ''' </summary>
        Public ReadOnly Property TableDefs() As ITabledefs Implements IDatabase.TableDefs
            Get
                Return _TableDefs
            End Get
        End Property
        Public ReadOnly Property Transactions() As Boolean Implements IDatabase.Transactions
            Get
                Return _Transactions
            End Get
        End Property
        Public ReadOnly Property Updatable() As Boolean Implements IDatabase.Updatable
            Get
                Return _Updatable
            End Get
        End Property
        Public ReadOnly Property Version() As String Implements IDatabase.Version
            Get
                Return _Version
            End Get
        End Property
        '- Non Interface procedures
        Public Sub BuildRelations()
            Try
                Dim psCurRel As String
                Dim dt As System.Data.DataTable
                Dim colLoop As System.Data.DataRow
                Dim FieldLoop As NetField
                Dim FieldLoop1 As NetField

                Dim relLoop As NetRelation
                ' This placeholder relation is replaced on the first row, because psCurRel is
                ' still empty there and nothing is appended.
                relLoop = New NetRelation

                psCurRel = ""

                ' The old collection is discarded. Assigning the WithEvents field moves the
                ' Relation_* handlers onto the new instance.
                _Relations = New NetRelations
                dt = _Connection.Provider.ListRelations
                'dt contains every combination of foreign key from pk to fk

                If dt.Rows.Count > 0 Then
                    For Each colLoop In dt.Rows
                        If colLoop.ItemArray(0).ToString <> psCurRel Then
                            If psCurRel = "" Then

                            Else
                                ' Relations are added with _Append rather than Append.
                                _Relations._Append(relLoop)
                            End If

                            psCurRel = colLoop.ItemArray(0).ToString
                            relLoop = New NetRelation(psCurRel)
                            ' Column 3 becomes the referenced Table and column 1 the ForeignTable,
                            ' matching the sides that ehRelationAppend writes into REFERENCES and
                            ' ALTER TABLE.
                            relLoop.Table = colLoop.ItemArray(3).ToString
                            relLoop.ForeignTable = colLoop.ItemArray(1).ToString

                            ' Each new relation costs two extra queries, one per cascade rule,
                            ' both looked up by the constraint name.
                            If DeleteCascade(psCurRel) Then
                                relLoop.Attributes += IDAO_Constants.RelationAttributeEnum.dbRelationDeleteCascade
                            End If


                            If UpdateCascade(psCurRel) Then
                                relLoop.Attributes += IDAO_Constants.RelationAttributeEnum.dbRelationUpdateCascade

                            End If

                            ' Columns 2 and 4 become the two names of the field. The same pair is
                            ' read for later rows of the same constraint.
                            FieldLoop = New NetField(colLoop.ItemArray(2).ToString, colLoop.ItemArray(4).ToString)

                            relLoop.Fields.Append(FieldLoop)

                        Else

                            FieldLoop1 = New NetField(colLoop.ItemArray(2).ToString, colLoop.ItemArray(4).ToString)

                            relLoop.Fields.Append(FieldLoop1)

                        End If
                    Next

                    ' The last relation has no following row to close it, so it is appended after
                    ' the loop. With no rows the collection stays empty.
                    _Relations._Append(relLoop)

                End If
            Catch e As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Returns False whatever relation is passed in.
        ''' </summary>
        Private Function HasUniqueIndex(ByVal proRelation As NetRelation) As Boolean

            Try
                Return False
            Catch e As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Function
        ''' <summary>
        ''' Compares two field lists position by position: each index field's Name must equal the
        ''' relation field's ForeignName at the same position. For example, index (CustID) against
        ''' relation field ForeignName CustID gives True. Lists of different lengths, or the same
        ''' names in another order, give False, and two empty lists give True.
        ''' </summary>
        Private Function IndexFieldsMatchRelationFields(ByRef proIndexFields As IFields, ByRef proRelationFields As IFields) As Boolean

            Try
                Dim piIDX As Integer
                'First do a count
                If proIndexFields.Count = proRelationFields.Count Then
                    For piIDX = 0 To proIndexFields.Count - 1
                        If proIndexFields(piIDX).Name = proRelationFields(piIDX).ForeignName Then
                            'This effectively does nothing
                        Else
                            Return False
                        End If
                    Next
                Else
                    Return False
                End If
                Return True
            Catch e As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Function


        ''' <summary>
        ''' Looks up the delete rule in INFORMATION_SCHEMA.REFERENTIAL_CONSTRAINTS by constraint
        ''' name alone. It is True only for the exact text "CASCADE", so NO ACTION, SET NULL, SET
        ''' DEFAULT or no row at all give False.
        ''' </summary>
        Private Function DeleteCascade(ByVal ForeignKeyName As String) As Boolean
            Try
                Dim pvsDeleteRule As String = ""
                Dim pvSsql As String
                ' Single quotes in the name are doubled so that the name stays inside the string
                ' literal.
                pvSsql = "select DELETE_RULE from INFORMATION_SCHEMA.REFERENTIAL_CONSTRAINTS where CONSTRAINT_NAME = '" & ForeignKeyName.Replace("'", "''") & "'"
                pvsDeleteRule = _Connection.Provider.SqlCmdS(pvSsql)
                If pvsDeleteRule = "CASCADE" Then
                    Return True
                Else
                    Return False
                End If
            Catch e As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Function

        ''' <summary>
        ''' Does the same lookup for UPDATE_RULE, so only an exact "CASCADE" sets the update-cascade
        ''' flag in BuildRelations.
        ''' </summary>
        Private Function UpdateCascade(ByVal ForeignKeyName As String) As Boolean
            Try
                Dim pvsUpdateRule As String = ""
                Dim pvSsql As String
                pvSsql = "select UPDATE_RULE from INFORMATION_SCHEMA.REFERENTIAL_CONSTRAINTS where CONSTRAINT_NAME = '" & ForeignKeyName.Replace("'", "''") & "'"
                pvsUpdateRule = _Connection.Provider.SqlCmdS(pvSsql)
                If pvsUpdateRule = "CASCADE" Then
                    Return True
                Else
                    Return False
                End If
            Catch e As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Function
        ''' <summary>
        ''' Builds tables and columns first, then reads indexes as a separate table set and copies
        ''' each table's Indexes across by name. Tables with no index rows keep the Indexes their
        ''' constructor gave them, and index rows for a table with no column rows are dropped.
        ''' </summary>
        Friend Sub BuildTableDefs()
            Try
                Dim pvoTableDefIndexes As NetTableDefs

                ' This must run first, because the merge loop below walks the TableDefs that
                ' BuildTableDefs1 replaces.
                BuildTableDefs1()

                pvoTableDefIndexes = BuildTableDefIndexes()
                'Combine results
                Dim tdfLoop As NetTableDef
                For Each tdfLoop In TableDefs
                    If pvoTableDefIndexes.Exists(tdfLoop.Name) Then
                        ' The whole Indexes collection of the matching entry is assigned, not
                        ' merged field by field.
                        tdfLoop.Indexes = pvoTableDefIndexes(tdfLoop.Name).Indexes
                    End If
                Next
            Catch e As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Reads the provider's ListColumns rows and groups them into one table definition per run
        ''' of equal names in column 0, so rows must arrive grouped by table. Columns 1, 2, 3, 5 and
        ''' 6 give the column name, type code, size, attribute flag and nullable flag. Every table
        ''' and column also loads its stored properties, which means one or two extra queries per
        ''' row.
        ''' </summary>
        Friend Sub BuildTableDefs1()
            'Builds table definitions with individual calls

            Dim plAttributes As Integer
            Dim piNullable As Integer
            Dim plDatatype As Integer
            Dim plSize As Integer
            Dim psOldTable As String
            Dim NewField As NetField = New NetField
            Dim NewTableDef As NetTableDef = New NetTableDef
            Dim dt As System.Data.DataTable
            Dim colLoop As System.Data.DataRow
            Dim psColumnName As String
            plAttributes = 0
            piNullable = 0
            plDatatype = 0
            plSize = 0
            psColumnName = ""
            psOldTable = ""

            Try
                ' The project properties are loaded here as part of reading the tables, and they
                ' replace the WithEvents _Properties object.
                _Properties = GetProjectProperties()
                _TableDefs = New NetTableDefs
                dt = _Connection.Provider.ListColumns
                If dt.Rows.Count > 0 Then
                    For Each colLoop In dt.Rows
                        ' A new table name closes the previous table definition. On the first row
                        ' psOldTable is still empty, so nothing is appended.
                        If colLoop.ItemArray(0).ToString <> psOldTable Then
                            If psOldTable = "" Then

                            Else
                                _TableDefs._Append(NewTableDef)
                            End If

                            psOldTable = colLoop.ItemArray(0).ToString
                            NewTableDef = New NetTableDef(psOldTable)
                            ' Only names longer than four characters are tested. "WH_Tables" is
                            ' tested, but "WH_A" is not and so keeps its default Attributes.
                            If psOldTable.Length > 4 Then
                                If psOldTable.Substring(0, 3) = "WH_" Then
                                    NewTableDef.Attributes = &H80000002
                                End If
                            End If

                            ' Each table's stored properties come from WH_TableProperties when
                            ' that table exists, and otherwise form an empty collection.
                            NewTableDef.Properties = GetTableProperties(psOldTable)

                        End If

                        psColumnName = colLoop.ItemArray(1).ToString
                        ' These integer conversions are implicit. A DBNull in the type, size,
                        ' attribute or nullable column makes the cast fail, and the Catch wraps
                        ' it.
                        plDatatype = colLoop.ItemArray(2)
                        plSize = colLoop.ItemArray(3)

                        If plDatatype = 231 Then
                            ' For nvarchar fields, the CHARACTER_MAXIMUM_LENGTH reports 2 X the actual size
                            plSize = plSize / 2
                        End If

                        ' The provider's type code is mapped through CNetSql.DAODataType. For type
                        ' 231, a reported length of 100 has already been halved to 50 here.
                        NewField = New NetField(psColumnName, CNetSql.DAODataType(plDatatype), plSize)
                        piNullable = colLoop.ItemArray(6)

                        ' A positive nullable flag sets AllowZeroLength; zero or below sets
                        ' Required. Each column gets one of the two, never both.
                        If piNullable > 0 Then
                            NewField.AllowZeroLength = True
                        Else
                            NewField.Required = True
                        End If

                        ' Any positive value in column 5 sets Attributes to 16. Otherwise NetField
                        ' keeps the Attributes it was constructed with.
                        plAttributes = colLoop.ItemArray(5)
                        If plAttributes > 0 Then
                            NewField.Attributes = 16
                        End If

                        NewField.Properties = GetColumnProperties(psOldTable, psColumnName)

                        NewTableDef.Fields.Append(NewField)
                    Next
                    ' The last table has no following row to close it, so it is appended after the
                    ' loop. With no rows, TableDefs stays empty.
                    _TableDefs._Append(NewTableDef)
                End If
            Catch e As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Groups the provider's ListIndexes rows by table (column 0) and then by index (column 1),
        ''' adding one field per row; rows must arrive grouped. Tracing rows
        ''' (T1,IX_a,2050,colA,0),(T1,IX_a,2050,colB,1),(T1,IX_b,0,colC,0),(T2,PK,2048,id,0) gives
        ''' T1 with IX_a (primary and unique; colA, then colB descending) and IX_b, then T2 with PK.
        ''' </summary>
        Public Function BuildTableDefIndexes() As NetTableDefs
            Dim pvoTabledefs As NetTableDefs
            Dim piIndexAttributes As Integer
            Dim piFieldAttributes As Integer
            Dim plNewIndex As New NetIndex

            Dim fldLoop As IndexField
            Dim dt As System.Data.DataTable
            Dim colLoop As System.Data.DataRow

            Dim pstbDef As NetTableDef = New NetTableDef()
            piIndexAttributes = 0
            piFieldAttributes = 0
            Dim psOldIndex As String = ""
            Dim psOldTable As String = ""
            Try
                pvoTabledefs = New NetTableDefs
                dt = _Connection.Provider.ListIndexes

                If dt.Rows.Count > 0 Then

                    For Each colLoop In dt.Rows

                        ' A new table closes both the current index and the current table, in that
                        ' order, so the last index of each table is appended before its table is.
                        If colLoop.ItemArray(0).ToString <> psOldTable Then

                            If psOldTable = "" Then
                                'Do Nothing
                            Else
                                pstbDef.Indexes.Append(plNewIndex)
                                pvoTabledefs._Append(pstbDef)
                            End If

                            psOldTable = colLoop.ItemArray(0).ToString
                            pstbDef = New NetTableDef(psOldTable)

                            psOldIndex = colLoop.ItemArray(1).ToString
                            plNewIndex = New NetIndex(psOldIndex)
                            piIndexAttributes = colLoop.ItemArray(2)
                            ' Bit 2048 of the index attributes marks the primary key and bit 2
                            ' marks uniqueness. A value such as 2050 sets both.
                            If (piIndexAttributes And 2048) > 0 Then
                                plNewIndex.Primary = True
                            End If
                            If (piIndexAttributes And 2) > 0 Then
                                plNewIndex.Unique = True
                            End If

                            fldLoop = New IndexField(colLoop.ItemArray(3).ToString)
                            piFieldAttributes = colLoop.ItemArray(4)
                            ' Any nonzero field attribute becomes 1, the bit that ehTableAppend
                            ' and ehTableIndexAppend read as DESC.
                            If piFieldAttributes <> 0 Then
                                fldLoop.Attributes = 1
                            End If
                            plNewIndex.Fields.Append(fldLoop)

                        Else

                            ' On the same table, a change of index name appends the finished index
                            ' to the current table and starts a new one. When the name is
                            ' unchanged, the row only adds a field.
                            If colLoop.ItemArray(1).ToString <> psOldIndex Then

                                If psOldIndex = "" Then
                                    ' Do Nothing
                                Else
                                    pstbDef.Indexes.Append(plNewIndex)

                                End If

                                psOldIndex = colLoop.ItemArray(1).ToString
                                plNewIndex = New NetIndex(psOldIndex)

                                piIndexAttributes = colLoop.ItemArray(2)
                                If (piIndexAttributes And 2048) > 0 Then
                                    plNewIndex.Primary = True
                                End If
                                If (piIndexAttributes And 2) > 0 Then
                                    plNewIndex.Unique = True
                                End If
                            End If

                            fldLoop = New IndexField(colLoop.ItemArray(3).ToString)
                            piFieldAttributes = colLoop.ItemArray(4)
                            If piFieldAttributes <> 0 Then
                                fldLoop.Attributes = 1
                            End If
                            plNewIndex.Fields.Append(fldLoop)

                        End If
                    Next
                    ' After the loop, the last index and its table are still open, so both are
                    ' appended here.
                    pstbDef.Indexes.Append(plNewIndex)
                    pvoTabledefs._Append(pstbDef)
                End If
                ' With no rows, this returns an empty collection, and BuildTableDefs then copies
                ' no indexes.
                Return pvoTabledefs
            Catch e As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Function

        ''' <summary>
        ''' Loads the properties stored for project 0 when WH_ProjectProperties exists, and
        ''' otherwise returns an empty collection. The collection is filled before OpenDatabase
        ''' assigns it to _Properties, so the appends made while building it never reach
        ''' ehPropertyAppend.
        ''' </summary>
        Private Function GetProjectProperties() As NetProperties
            Try
                Dim pvdt As Data.DataTable
                Dim pvoProperties As New NetProperties
                Dim pvSsql As String

                'Temporary code until we find a way to specify project attributes in the provider
                If _Connection.Provider.TableExists("WH_ProjectProperties") Then
                    pvSsql = "SELECT PropertyName, PropertyType, PropertyValue FROM WH_ProjectProperties WHERE ProjectID = 0 "
                    pvdt = _Connection.Provider.DataTableFill(pvSsql)

                    pvoProperties = BuildProperties(pvdt)
                End If

                Return pvoProperties
            Catch e As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Function
        ''' <summary>
        ''' Reads the properties for one table by name from WH_TableProperties, limited to ProjectID
        ''' 0. Quotes are doubled before trimming, and a missing table yields an empty collection.
        ''' </summary>
        Private Function GetTableProperties(ByVal pvsTableName As String) As NetProperties
            Try
                Dim pvdt As Data.DataTable
                Dim pvoProperties As New NetProperties
                Dim pvSsql As String

                'Temporary code until we find a way to specify table attributes in the provider
                If _Connection.Provider.TableExists("WH_TableProperties") Then
                    pvSsql = "SELECT PropertyName, PropertyType, PropertyValue FROM WH_TableProperties WHERE ProjectID = 0 " & _
                    "AND TableName = '" & pvsTableName.Replace("'", "''").Trim & "'"
                    pvdt = _Connection.Provider.DataTableFill(pvSsql)

                    pvoProperties = BuildProperties(pvdt)
                End If

                Return pvoProperties
            Catch e As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Function
        ''' <summary>
        ''' Reads one column's properties by table and column name. ehTableFieldPropertyDelete
        ''' removes rows using the same trimmed names.
        ''' </summary>
        Private Function GetColumnProperties(ByVal pvsTableName As String, ByVal pvsColumnName As String) As NetProperties
            Try
                Dim pvdt As Data.DataTable
                Dim pvoProperties As New NetProperties
                Dim pvSsql As String

                'Temporary code until we find a way to specify column attributes in the provider
                If _Connection.Provider.TableExists("WH_ColumnProperties") Then
                    pvSsql = "SELECT PropertyName, PropertyType, PropertyValue FROM WH_ColumnProperties WHERE ProjectID = 0 " & _
                    "AND TableName = '" & pvsTableName.Replace("'", "''").Trim & _
                    "' AND ColumnName = '" & pvsColumnName.Trim.Replace("'", "''") & "'"

                    pvdt = _Connection.Provider.DataTableFill(pvSsql)

                    pvoProperties = BuildProperties(pvdt)
                End If

                Return pvoProperties
            Catch e As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Function
        ''' <summary>
        ''' Each row becomes one NetProperty, with its name, its type cast to DataTypeEnum and its
        ''' raw value, which may be DBNull. The DDL flag is always False. An empty table gives an
        ''' empty collection, and the rows are appended in the order the query returned them.
        ''' </summary>
        Private Function BuildProperties(ByVal dt As Data.DataTable) As NetProperties
            Try
                Dim pvoProperties As New NetProperties

                If dt.Rows.Count > 0 Then

                    For Each colLoop As System.Data.DataRow In dt.Rows
                        Dim tdfProperty As New NetProperty(colLoop("PropertyName").ToString, CType(colLoop("PropertyType"), IDAO.IDAO_Constants.DataTypeEnum), colLoop("PropertyValue"), False)
                        pvoProperties.Append(tdfProperty)
                    Next
                End If
                Return pvoProperties
            Catch e As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & e.Message)
            End Try
        End Function
    End Class

End Namespace
