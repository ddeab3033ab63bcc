Imports System.Reflection
Imports dalnoNex.IDAO
Imports dalnoNex.IDAO.IDAO_Constants

Namespace DBM.Ole
''' <summary>
''' Converts schema rows held in DataTables into VBA.Collection objects of OleTableDef, OleIndex and
''' OleRelation items, and maps OLE DB or .NET types to the integer type codes stored on OleField.
''' Each Build method walks its rows once and expects all rows for one table, index or relation to
''' be contiguous. A change in the key column appends the object being built to its parent or
''' collection, and a new object is started. BuildTableColumns calls DAODataType for each column's
''' type, and none of the methods share state, so they can be called in any order.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class OleSql

    ''' <summary>
    ''' Maps an OleDbType value to a fixed integer type code through a Select Case; for example,
    ''' OleDbType.VarWChar returns 12 and OleDbType.WChar returns 10.
    ''' </summary>
    Public Shared Function DAODataType(ByVal pviOleDataType As Integer) As Integer

        Try

            Select Case pviOleDataType
                Case Is = OleDb.OleDbType.Binary
                    Return 2
                Case Is = OleDb.OleDbType.SmallInt
                    Return 3
                Case Is = OleDb.OleDbType.Integer
                    Return 4
                Case Is = OleDb.OleDbType.Single
                    Return 6
                Case Is = OleDb.OleDbType.Double
                    Return 7
                Case Is = OleDb.OleDbType.Currency
                    Return 5
                Case Is = OleDb.OleDbType.Date
                    Return 8
                Case Is = OleDb.OleDbType.VarWChar
                    Return 12
                Case Is = OleDb.OleDbType.Boolean
                    Return 1
                Case Is = OleDb.OleDbType.WChar
                    Return 10
                Case Else
                    ' Any type without a case is rejected, so a schema with such a column makes
                    ' BuildTableColumns fail instead of storing an unset type.
                    Throw New NotSupportedException("DataType=" & pviOleDataType.ToString)
            End Select

        Catch pvoEx As Exception

            ' The NotSupportedException thrown above is caught here as well, so callers always
            ' receive a plain Exception whose message starts with the method name.
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod().Name & " : " & pvoEx.Message)

        End Try

    End Function

    ''' <summary>
    ''' Maps a .NET System.Type to the same integer codes by identity comparison of Type objects;
    ''' for example, System.String returns 10 and System.Int64 returns 16.
    ''' </summary>
    Public Shared Function DAODataTypeT(ByVal pvoType As System.Type) As Integer

        Try

            ' Select Case True tests each Case expression in order and runs the first one that is
            ' True.
            Select Case True
                Case pvoType Is GetType(System.Boolean)
                    Return 1

                Case pvoType Is GetType(System.Byte)
                    Return 2

                Case pvoType Is GetType(System.Char)
                    Return 18

                Case pvoType Is GetType(System.DateTime)
                    Return 8

                Case pvoType Is GetType(System.Decimal)
                    Return 20

                Case pvoType Is GetType(System.Double)
                    Return 7

                Case pvoType Is GetType(System.Int16)
                    Return 3

                Case pvoType Is GetType(System.Int32)
                    Return 4

                Case pvoType Is GetType(System.Int64)
                    Return 16

                Case pvoType Is GetType(System.Int32)
                    Return 3

                Case pvoType Is GetType(System.Int64)
                    Return 4

                Case pvoType Is GetType(System.SByte)
                    Return 3

                Case pvoType Is GetType(System.Int16)
                    Return 3

                Case pvoType Is GetType(System.Single)
                    Return 6

                Case pvoType Is GetType(System.String)
                    Return 10

                Case pvoType Is GetType(System.UInt16)
                    Return 3

                Case pvoType Is GetType(System.UInt32)
                    Return 3

                Case pvoType Is GetType(System.UInt64)
                    Return 16

                Case pvoType Is GetType(System.UInt32)
                    Return 3

                Case pvoType Is GetType(System.UInt64)
                    Return 4

                Case pvoType Is GetType(System.UInt16)
                    Return 3


                Case Else
                    ' A Nothing argument matches no case, and calling ToString on it here raises
                    ' an exception, which the Catch below rewraps.
                    Throw New NotSupportedException("DataType=" & pvoType.ToString)

            End Select

        Catch pvoEx As Exception

            Throw New Exception("Error in " & MethodBase.GetCurrentMethod().Name & " : " & pvoEx.Message)

        End Try

    End Function

    ''' <summary>
    ''' Builds one OleTableDef per table name, with one OleField per distinct field name, from rows
    ''' whose columns are read by position: 0 table, 1 field, 2 OLE type code, 3 size, 6 zero-length
    ''' flag, 7 default, 8 ordinal.
    ''' </summary>
    Public Shared Function BuildTableColumns(ByVal pvoDataTable As DataTable) As VBA.Collection

        Dim hoColFactory As VBACollectionFactory.CollectionFactory
        Dim hoColumnCollection As VBA.Collection
        Dim hoField As OleField
        Dim hoTable As OleTableDef
        Dim oDataRow As DataRow
        Dim rCollectionIndex As Object
        Dim rsTableName As String
        Dim rsFieldName As String

        Try

            'VBCOLLECTIONFACTORY REFERENCE NEEDED
            'MICROSOFT VB COLLECTION FACTORY 1.0 TYPE LIBRARY
            hoColFactory = New VBACollectionFactory.CollectionFactoryClass
            ' These are placeholders only, because the first row sees an empty rsTableName and
            ' replaces them before anything is appended.
            hoField = New OleField
            hoTable = New OleTableDef

            ' Missing.Value passed as the Before and After arguments of Collection.Add makes them
            ' count as omitted, so each item goes at the end.
            rCollectionIndex = Missing.Value
            rsTableName = ""
            rsFieldName = ""
            '********************************************************
            ' convert sql tabledef collection to ole
            ' of tabledef objects
            'table name
            'column name
            'data type
            'size
            'param type
            'attributes
            'allow zero length
            'default value
            'ordinal position
            '********************************************************
            hoColumnCollection = hoColFactory.NewVBACollection
            ' Fields and tables are appended only when the key changes, so an empty DataTable
            ' returns an empty collection, and otherwise the last field and table are flushed
            ' after the loop. A table whose rows are not contiguous would be added twice under the
            ' same key, which the collection rejects.
            If pvoDataTable.Rows.Count > 0 Then

                For Each oDataRow In pvoDataTable.Rows

                    '********************************************************
                    'check for another table to add
                    '********************************************************
                    If (oDataRow.ItemArray(0).ToString() = rsTableName) Then

                        '********************************************************
                        'check for another field to add
                        '********************************************************
                        If (oDataRow.ItemArray(1).ToString = rsFieldName) Then
                            'same field

                        Else

                            ' Later rows that repeat the current field name are ignored. A new
                            ' name first appends the finished field, unless none has been built
                            ' yet.
                            If rsFieldName = "" Then
                                'do nothing

                            Else
                                'add field to table column collection
                                hoTable.Fields.Append(hoField)

                            End If

                            rsFieldName = oDataRow.ItemArray(1).ToString

                            ' Each field starts with an unset type and a size of -1. The row
                            ' values below then overwrite both.
                            hoField = New OleField(rsFieldName, DataTypeEnum.dbTypeNotSet, -1)
                            ' CInt on a DBNull in any numeric column throws. The error is
                            ' rewrapped by the Catch, so one null value aborts the whole build.
                            If (CInt(oDataRow.ItemArray(6)) > 0) Then
                                hoField.AllowZeroLength = True
                            Else
                                hoField.AllowZeroLength = False
                            End If
                            hoField.DefaultValue = oDataRow.ItemArray(7).ToString()
                            ' DAODataType converts the OLE type code in column 2 and throws for
                            ' codes it does not list.
                            hoField.Type = DAODataType(CInt(oDataRow.ItemArray(2)))
                            hoField.Size = CInt(oDataRow.ItemArray(3))

                            'length/2
                            If (CInt(oDataRow.ItemArray(2)) = 231) Then
                                ' For type code 231, the stored size is halved. CInt rounds to
                                ' even, so 100 becomes 50, 7 becomes 4 and 5 becomes 2.
                                hoField.Size = CInt(hoField.Size / 2)
                            End If

                            hoField.OrdinalPosition = CInt(oDataRow.ItemArray(8))

                        End If

                    Else

                        ' An empty rsTableName means no table is open yet, so nothing is flushed
                        ' on the first row.
                        If (rsTableName = "") Then
                            'do nothing

                        Else

                            ' This closes the previous table: its last field is appended, and the
                            ' table is added to the result keyed by its name.
                            hoTable.Fields.Append(hoField)
                            hoColumnCollection.Add(hoTable, hoTable.Name, rCollectionIndex, rCollectionIndex)

                        End If

                        rsTableName = oDataRow.ItemArray(0).ToString
                        ' This branch repeats the field setup of the branch above, because the
                        ' first row of a new table is also the first field of that table.
                        hoTable = New OleTableDef(rsTableName)

                        rsFieldName = oDataRow.ItemArray(1).ToString

                        hoField = New OleField(rsFieldName, DataTypeEnum.dbTypeNotSet, -1)
                        If (CInt(oDataRow.ItemArray(6)) > 0) Then
                            hoField.AllowZeroLength = True
                        Else
                            hoField.AllowZeroLength = False
                        End If
                        hoField.DefaultValue = oDataRow.ItemArray(7).ToString()
                        hoField.Type = DAODataType(CInt(oDataRow.ItemArray(2)))
                        hoField.Size = CInt(oDataRow.ItemArray(3))

                        'length/2
                        If (CInt(oDataRow.ItemArray(2)) = 231) Then
                            hoField.Size = CInt(hoField.Size / 2)
                        End If

                        hoField.OrdinalPosition = CInt(oDataRow.ItemArray(8))

                    End If

                Next

                'add the last field to the table 
                hoTable.Fields.Append(hoField)
                'add the last table to the column collection
                hoColumnCollection.Add(hoTable, hoTable.Name, rCollectionIndex, rCollectionIndex)

            End If
            '********************************************************

            Return hoColumnCollection

        Catch pvoEx As Exception

            Throw New Exception("Error in " & MethodBase.GetCurrentMethod().Name & " : " & pvoEx.Message)

        End Try

    End Function

    ''' <summary>
    ''' Builds one OleTableDef per table name, holding its indexes, from rows read by position: 0
    ''' table, 1 index name, 2 index type bit flags, 3 field name. Each row adds one field to the
    ''' current index.
    ''' </summary>
    Friend Shared Function BuildTableIndexes(ByVal pvoDataTable As DataTable) As VBA.Collection

        Dim hoColFactory As VBACollectionFactory.CollectionFactory
        Dim hoIndexCollection As VBA.Collection
        Dim hoField As OleField
        Dim hoIndex As OleIndex
        Dim rCollectionIndex As Object
        Dim hoTable As OleTableDef
        Dim hiIndexType As Integer
        Dim rsIndexName As String
        Dim rsTableName As String
        Dim oDataRow As DataRow

        Try

            'VBCOLLECTIONFACTORY REFERENCE NEEDED
            'MICROSOFT VB COLLECTION FACTORY 1.0 TYPE LIBRARY
            hoColFactory = New VBACollectionFactory.CollectionFactoryClass
            ' These are placeholders replaced on the first row, in the same way as in
            ' BuildTableColumns.
            hoField = New OleField
            hoIndex = New OleIndex
            hoTable = New OleTableDef

            hiIndexType = 0
            rsIndexName = ""
            rsTableName = ""
            rCollectionIndex = Missing.Value
            '********************************************************
            ' convert sql index collection to ole
            ' of tabledef objects
            'table name
            'index name
            'index type
            'field name
            '********************************************************
            hoIndexCollection = hoColFactory.NewVBACollection
            ' An empty DataTable yields an empty collection. Otherwise the open index and table
            ' are flushed after the loop, because appending happens only when a key changes.
            If pvoDataTable.Rows.Count > 0 Then

                For Each oDataRow In pvoDataTable.Rows

                    '********************************************************
                    'check for another table to add
                    '********************************************************
                    If (oDataRow.ItemArray(0).ToString() = rsTableName) Then

                        '********************************************************
                        'check for another index to add
                        '********************************************************
                        If (oDataRow.ItemArray(1).ToString = rsIndexName) Then
                            'add another field

                        Else

                            ' A new index name within the same table first appends the finished
                            ' index to the table, unless none has been built yet.
                            If (rsIndexName = "") Then
                                'do nothing

                            Else

                                hoTable.Indexes.Append(hoIndex)

                            End If

                            rsIndexName = oDataRow.ItemArray(1).ToString

                            hoIndex = New OleIndex(rsIndexName)

                            ' The type column is tested as bit flags. For example, 2050 And 2048 =
                            ' 2048 sets Primary, and 2050 And 2 = 2 sets Unique, while 0 leaves
                            ' both False.
                            hiIndexType = CInt(oDataRow.ItemArray(2))
                            If ((hiIndexType And 2048) > 0) Then
                                hoIndex.Primary = True
                            End If

                            If (hiIndexType And 2) > 0 Then
                                hoIndex.Unique = True
                            End If

                        End If

                    Else

                        ' A new table name closes the previous table by appending its open index
                        ' and adding the table to the result under its name.
                        If (rsTableName = "") Then
                            'do nothing
                        Else

                            hoTable.Indexes.Append(hoIndex)
                            hoIndexCollection.Add(hoTable, hoTable.Name, rCollectionIndex, rCollectionIndex)

                        End If

                        ' The new table's first index is started here, so the row's field is still
                        ' added by the shared step after the If.
                        rsTableName = oDataRow.ItemArray(0).ToString
                        hoTable = New OleTableDef(rsTableName)

                        rsIndexName = oDataRow.ItemArray(1).ToString
                        hoIndex = New OleIndex(rsIndexName)

                        hiIndexType = CInt(oDataRow.ItemArray(2))
                        If ((hiIndexType And 2048) > 0) Then
                            hoIndex.Primary = True
                        End If

                        If (hiIndexType And 2) > 0 Then
                            hoIndex.Unique = True
                        End If

                    End If

                    ' This runs for every row, whichever branch was taken, so an index gets one
                    ' field per row in row order. Each field carries an unset type and a size of
                    ' -1.
                    hoField = New OleField(oDataRow.ItemArray(3).ToString, DataTypeEnum.dbTypeNotSet, -1)
                    hoIndex.Fields.Append(hoField)

                Next

                ' This flushes the index and table left open by the last row.
                hoTable.Indexes.Append(hoIndex)
                hoIndexCollection.Add(hoTable, hoTable.Name, rCollectionIndex, rCollectionIndex)

            End If
            '********************************************************

            Return hoIndexCollection

        Catch pvoEx As Exception

            Throw New Exception("Error in " & MethodBase.GetCurrentMethod().Name & " : " & pvoEx.Message)

        End Try

    End Function

    ''' <summary>
    ''' Builds one OleRelation per relation name from rows read by position: 0 relation name, 1
    ''' foreign table, 2 foreign field name, 3 table, 4 field name. Each row adds one field pair to
    ''' the current relation.
    ''' </summary>
    Friend Shared Function BuildRelations(ByRef proDataTable As DataTable) As VBA.Collection

        Dim hoColFactory As VBACollectionFactory.CollectionFactory
        Dim hoRelationCollection As VBA.Collection
        Dim hoField As OleField
        Dim hoRelation As OleRelation
        Dim rsRelationName As String
        Dim rCollectionIndex As Object
        Dim oDataRow As DataRow

        Try

            'VBCOLLECTIONFACTORY REFERENCE NEEDED
            'MICROSOFT VB COLLECTION FACTORY 1.0 TYPE LIBRARY
            hoColFactory = New VBACollectionFactory.CollectionFactoryClass
            ' This placeholder is replaced on the first row, because rsRelationName starts empty.
            hoRelation = New OleRelation()

            rsRelationName = ""
            rCollectionIndex = Missing.Value
            '********************************************************
            ' convert sql relations collection to ole
            ' 
            'relation name
            'child
            'foreign key
            'parent
            '********************************************************
            hoRelationCollection = hoColFactory.NewVBACollection
            ' An empty DataTable returns an empty collection without running the final Add below.
            If proDataTable.Rows.Count > 0 Then

                For Each oDataRow In proDataTable.Rows

                    ' A row that continues the current relation only contributes another field
                    ' pair: column 4 gives the field and column 2 gives its foreign name.
                    If (oDataRow.ItemArray(0).ToString() = rsRelationName) Then

                        hoField = New OleField(oDataRow.ItemArray(4).ToString, DataTypeEnum.dbTypeNotSet, -1)
                        hoField.ForeignName = oDataRow.ItemArray(2).ToString
                        hoRelation.Fields.Append(hoField)

                    Else

                        'must be a new relationship
                        If (rsRelationName = "") Then
                            'do nothing

                        Else

                            ' The finished relation is added under its name before the next one
                            ' starts. The rows of a relation must be contiguous, or the same key
                            ' would be added twice and rejected.
                            hoRelationCollection.Add(hoRelation, rsRelationName, rCollectionIndex, rCollectionIndex)

                        End If

                        rsRelationName = oDataRow.ItemArray(0).ToString
                        hoRelation = New OleRelation(rsRelationName)
                        ' Column 3 becomes Table and column 1 becomes ForeignTable. The field pair
                        ' for this first row is built the same way as in the continuing branch.
                        hoRelation.Table = oDataRow.ItemArray(3).ToString
                        hoRelation.ForeignTable = oDataRow.ItemArray(1).ToString

                        hoField = New OleField(oDataRow.ItemArray(4).ToString, DataTypeEnum.dbTypeNotSet, -1)
                        hoField.ForeignName = oDataRow.ItemArray(2).ToString
                        hoRelation.Fields.Append(hoField)

                    End If

                Next

                ' This adds the relation still open after the last row. Unlike the in-loop Add, it
                ' uses hoRelation.Name as the key.
                hoRelationCollection.Add(hoRelation, hoRelation.Name, rCollectionIndex, rCollectionIndex)

            End If

            ' Relations are stored directly in the returned collection, not grouped under a table
            ' as columns and indexes are.
            Return hoRelationCollection

        Catch pvoEx As Exception

            Throw New Exception("Error in " & MethodBase.GetCurrentMethod().Name & " : " & pvoEx.Message)

        End Try

    End Function

End Class
End Namespace
