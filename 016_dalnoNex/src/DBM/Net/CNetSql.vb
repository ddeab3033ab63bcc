Option Explicit On
Imports dalnoNex.IDAL
Imports dalnoNex.IDAO
Namespace DBM.Net
Friend Class CNetSql
    ''' <summary>
    ''' These are bit flags from the server's index status value; several can be set at once and are
    ''' tested with And.
    ''' </summary>
    Friend Const IX_IGNORE_DUP_KEY As Integer = 1 ' Create ignore_dup_key index.
    Friend Const IX_UNIQUE As Integer = 2
    Friend Const IX_IGNORE_DUP_ROWS As Integer = 4 ' Create ignore_dup_row index.
    Friend Const IX_CLUSTERED As Integer = 16 ' Create clustered index.
    Friend Const IX_HYPOTHETICAL As Integer = 32 ' Create hypothetical index.
    Friend Const IX_STATISTICS As Integer = 64
    Friend Const IX_PRIMARY As Integer = 2048
    Friend Const IX_UNIQUE_KEY As Integer = 4096
    Friend Const IX_AUTO_CREATE As Integer = 8388608
    Friend Const IX_STATS_NO_RECOMPUTE As Integer = 16777216

    Friend Shared Function IsEnterpriseName(ByVal pvsDatabaseName As String) As Boolean
        '
        'CLEARED /uses NetOpenDb 11/16/13
        Try
            ' A colon at index 0 does not count, so only a name with text before the colon is
            ' treated as an enterprise name.
            If pvsDatabaseName.IndexOf(":") > 0 Then
                IsEnterpriseName = True
            Else
                IsEnterpriseName = False
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & _
                                System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Function
    Friend Shared Function DAODataType(ByVal pviSqlDataType As Integer) As Integer
        '
        'Translate the SQL Server DataType into an integer Data type matching DAO
        '
        'Reference for conversion of SQL Server datatype codes to gINT
        'DAO datatype codes
        '
        'CLEARED /uses ReadJournal 11/17/13
        'CLEARED /uses CreateSchemaFromADOTable 11/18/13
        Try
            ' Codes not listed throw; 163, 240 and 241 are passed through unchanged as their own
            ' values.
            Select Case pviSqlDataType
                Case 34 : Return 11
                Case 36 : Return -3
                Case 48 : Return -3
                Case 52 : Return 3
                Case 56 : Return 4
                Case 59 : Return 6
                Case 60 : Return 5
                Case 61 : Return 8
                Case 62 : Return 7
                Case 98 : Return -3
                Case 99 : Return 12
                Case 104 : Return 1
                Case 127 : Return -3
                Case 163 : Return 163
                Case 165 : Return -3
                Case 167 : Return 10
                Case 173 : Return -3
                Case 175 : Return -3
                Case 231 : Return 10
                Case 239 : Return -3
                Case 240 : Return 240
                Case 241 : Return 241
                Case Else
                    Throw New NotSupportedException("DataType=" & pviSqlDataType.ToString)
            End Select
        Catch ex As Exception
            ' Every method here rewraps failures as a plain Exception with the method name
            ' prefixed, so callers cannot catch NotSupportedException by type and the inner stack
            ' is not kept.
            Throw New Exception("Error in " & _
                      System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Function
    '
    '=================================================================
    '
    Friend Shared Function DAODataTypeT(ByVal pvoType As System.Type) As Integer
        '
        'Translate the .NET DataType into an integer Data type matching DAO
        '
        'CLEARED /uses 11/18/13
        Try
            ' Select Case True takes the first matching case, and types are compared by identity,
            ' so a Nullable(Of T) or any other wrapper type falls to Case Else.
            Select Case True
                Case pvoType Is GetType(Boolean) : Return 1
                Case pvoType Is GetType(Byte) : Return 2
                Case pvoType Is GetType(Byte()) : Return 11 'array of bytes
                Case pvoType Is GetType(Char) : Return 18
                Case pvoType Is GetType(Date) : Return 8
                Case pvoType Is GetType(Decimal) : Return 20
                Case pvoType Is GetType(Double) : Return 7
                ' Integer, Short, UInteger and UShort are aliases of the Int and UInt types listed
                ' here, so they are matched by these earlier cases.
                Case pvoType Is GetType(Int16) : Return 3
                Case pvoType Is GetType(Int32) : Return 4
                ' Long is the same type as Int64, so a Long value is matched here and gets 16.
                Case pvoType Is GetType(Int64) : Return 16
                Case pvoType Is GetType(Integer) : Return 3
                Case pvoType Is GetType(Long) : Return 4
                Case pvoType Is GetType(SByte) : Return 3
                Case pvoType Is GetType(Short) : Return 3
                Case pvoType Is GetType(Single) : Return 6
                Case pvoType Is GetType(String) : Return 10
                Case pvoType Is GetType(UInt16) : Return 3
                Case pvoType Is GetType(UInt32) : Return 3
                ' ULong is the same type as UInt64, so it is matched here and gets 16.
                Case pvoType Is GetType(UInt64) : Return 16
                Case pvoType Is GetType(UInteger) : Return 3
                Case pvoType Is GetType(ULong) : Return 4
                Case pvoType Is GetType(UShort) : Return 3
                Case Else
                    Throw New NotSupportedException("DaoDataTypeT DataType=" & pvoType.ToString)
            End Select

        Catch ex As Exception
            Throw New Exception("Error in " & _
                                System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Function

    '
    '=================================================================
    '
    Friend Shared Function BuildTableColumns(ByVal pvoDataTable As DataTable) As VBA.Collection
        ' see also rdtResults in wfmReports.png
        '
        'CLEARED /uses GetTableDef 11/19/13
        Try
            Dim oCollFctry As New VBACollectionFactory.CollectionFactoryClass
            Dim oColl As VBA.Collection
            Dim oDataRow As DataRow
            Dim oField As New NetField
            Dim oTable As New NetTableDef
            ' Reflection.Missing stands in for the omitted Before/After arguments of VBA
            ' Collection.Add.
            Dim vDummy As Object = Reflection.Missing.Value
            Dim sPrevName As String = ""
            Dim sNewName As String = ""

            oColl = oCollFctry.NewVBACollection
            ' An empty input returns an empty collection rather than Nothing.
            If pvoDataTable.Rows.Count > 0 Then
                For Each oDataRow In pvoDataTable.Rows
                    If oDataRow.ItemArray(0).ToString <> sPrevName Then
                        ' An empty sPrevName marks the first row, so there is no earlier table to
                        ' close yet.
                        If sPrevName = "" Then
                            'do nothing
                        Else
                            'add the last field of the table to the collection
                            oTable.Fields.Append(oField)
                            'add the table to the collection
                            oColl.Add(oTable, oTable.Name, vDummy, vDummy)
                        End If
                        'get the next table name
                        sPrevName = oDataRow.ItemArray(0).ToString
                        'create the next table
                        oTable = New NetTableDef(sPrevName)
                        'make the first field of the table
                        sNewName = oDataRow.ItemArray(1).ToString
                        ' Row layout: 0 table, 1 column, 2 SQL Server type code, 3 size, 6
                        ' zero-length flag, 7 default, 8 ordinal position.
                        oField = New NetField(sNewName, IDAO_Constants.DataTypeEnum.dbTypeNotSet, -1)
                        '----
                        If CInt(oDataRow.ItemArray(6)) > 0 Then  ' allowzerolength
                            oField.AllowZeroLength = True
                        Else
                            oField.AllowZeroLength = False
                        End If
                        oField.DefaultValue = oDataRow.ItemArray(7).ToString
                        ' An unlisted type code throws here, and that aborts the whole build, not
                        ' just this column.
                        oField.Type = DAODataType(CInt(oDataRow.ItemArray(2)))
                        oField.Size = CInt(oDataRow.ItemArray(3))
                        'special code fixes the broken SQL system data
                        'To convert from a char table name to a unicode table name
                        'some programming is required
                        If CInt(oDataRow.ItemArray(2)) = 231 Then
                            ' CInt rounds halves to even, so an odd byte count loses the half,
                            ' e.g. 5 / 2 = 2.5 gives 2.
                            oField.Size = CInt(oField.Size / 2)
                        End If
                        ' Rows must arrive grouped by table name and, within a table, by column
                        ' name: a new table or field starts only when the value differs from the
                        ' previous row's, so a name that reappears later in the list is treated as
                        ' a new group.
                        oField.OrdinalPosition = CInt(oDataRow.ItemArray(8))
                    ElseIf oDataRow.ItemArray(1).ToString <> sNewName Then
                        If sNewName = "" Then
                            'do nothing
                        Else
                            'add the last field to the table
                            oTable.Fields.Append(oField)
                        End If
                        sNewName = oDataRow.ItemArray(1).ToString
                        'make a new field
                        oField = New NetField(sNewName, IDAO_Constants.DataTypeEnum.dbTypeNotSet, -1)
                        '---
                        If CInt((oDataRow.ItemArray(6))) > 0 Then  ' allowzerolength
                            oField.AllowZeroLength = True
                        Else
                            oField.AllowZeroLength = False
                        End If
                        oField.DefaultValue = (oDataRow.ItemArray(7)).ToString
                        oField.Type = DAODataType(CInt((oDataRow.ItemArray(2))))
                        oField.Size = CInt((oDataRow.ItemArray(3)))
                        'special code fixes the broken SQL system data
                        'To convert from a char table name to a unicode table name
                        'some programming is required
                        If CInt((oDataRow.ItemArray(2))) = 231 Then
                            oField.Size = CInt(oField.Size / 2)
                        End If
                        oField.OrdinalPosition = CInt(oDataRow.ItemArray(8))
                    End If
                Next
                'add the last field of the table to the collection
                oTable.Fields.Append(oField)
                'add the table to the collection
                oColl.Add(oTable, oTable.Name, vDummy, vDummy)
            End If
            Return oColl
        Catch ex As Exception
            Throw New Exception("Error in " & _
                      System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Function
    '
    '=================================================================
    '
    Friend Shared Function BuildTableIndexes(ByVal pvoDataTable As DataTable) As VBA.Collection
        'see also rdtResults in wfmReports.png
        '
        'CLEARED /uses GetTableDef 11/19/13
        Try
            Dim oCollFctry As New VBACollectionFactory.CollectionFactoryClass
            Dim oColl As VBA.Collection
            Dim oField As New NetField
            Dim oIndex As New NetIndex
            Dim oTable As New NetTableDef
            Dim iType As Integer = 0
            Dim sNewName As String = ""
            Dim sPrevName As String = ""
            Dim vDummy As Object = Reflection.Missing.Value

            oColl = oCollFctry.NewVBACollection
            If pvoDataTable.Rows.Count > 0 Then
                For Each oDataRow As DataRow In pvoDataTable.Rows
                    ' Rows must be grouped by table, then by index, with one row per index column;
                    ' row layout: 0 table, 1 index, 2 status flags, 3 column name.
                    If oDataRow.ItemArray(0).ToString <> sPrevName Then
                        If sPrevName = "" Then
                            'do nothing
                        Else
                            'add the last index of the table
                            oTable.Indexes.Append(oIndex)
                            'add the table to the collection
                            oColl.Add(oTable, oTable.Name, vDummy, vDummy)
                        End If
                        'get the next table name
                        sPrevName = oDataRow.ItemArray(0).ToString
                        'create the next table
                        oTable = New NetTableDef(sPrevName)
                        'make the first index of the table
                        sNewName = oDataRow.ItemArray(1).ToString
                        oIndex = New NetIndex(sNewName)
                        ' Only the primary and unique bits are carried over, e.g. a status of 2050
                        ' is 2048 + 2 and sets both.
                        iType = CInt(oDataRow.ItemArray(2))
                        'convert from sql server to daowti_primary
                        If (iType And IX_PRIMARY) > 0 Then
                            oIndex.Primary = True
                        Else
                            'do nothing
                        End If
                        If (iType And IX_UNIQUE) > 0 Then
                            oIndex.Unique = True
                        Else
                            'do nothing
                        End If
                        ' Index fields carry only a column name; type and size are left unset.
                        oField = New NetField(oDataRow.ItemArray(3).ToString, IDAO_Constants.DataTypeEnum.dbTypeNotSet, -1)
                        oIndex.Fields.Append(oField)
                    Else
                        ' A change of index name within the same table closes the current index,
                        ' and the status flags are read from that index's first row only.
                        If oDataRow.ItemArray(1).ToString <> sNewName Then
                            If sNewName = "" Then
                                'do nothing
                            Else
                                'add the last index to the table
                                oTable.Indexes.Append(oIndex)
                            End If
                            'get the next index name
                            sNewName = oDataRow.ItemArray(1).ToString
                            'create the next index
                            oIndex = New NetIndex(sNewName)
                            iType = CInt(oDataRow.ItemArray(2))
                            'convert from sql server to daowti_primary
                            If (iType And IX_PRIMARY) > 0 Then
                                oIndex.Primary = True
                            Else
                                'do nothing
                            End If
                            If (iType And IX_UNIQUE) > 0 Then
                                oIndex.Unique = True
                            Else
                                'do nothing
                            End If
                        End If
                        'append the current field to the current index
                        oField = New NetField(oDataRow.ItemArray(3).ToString, IDAO_Constants.DataTypeEnum.dbTypeNotSet, -1)
                        oIndex.Fields.Append(oField)
                    End If
                Next
                'add the last index of the table to the table's index collection
                oTable.Indexes.Append(oIndex)
                'add the table to the collection
                oColl.Add(oTable, oTable.Name, vDummy, vDummy)
            End If
            Return oColl
        Catch ex As Exception
            Throw New Exception("Error in " & _
                      System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The table is passed ByRef but is only read here.
    ''' </summary>
    Friend Shared Function BuildRelations(ByRef proDataTable As DataTable) As VBA.Collection
        'see also rdtResults in wfmReports.png
        '
        'CLEARED /uses GetTableDef 11/19/13
        Try
            Dim oCollFctry As New VBACollectionFactory.CollectionFactoryClass
            Dim oColl As VBA.Collection
            Dim oField As NetField
            Dim oRelation As New NetRelation
            Dim sNewName As String = ""
            Dim vDummy As Object = Reflection.Missing.Value

            oColl = oCollFctry.NewVBACollection
            If proDataTable.Rows.Count > 0 Then
                For Each oDataRow As DataRow In proDataTable.Rows
                    ' Rows must be grouped by relation name; row layout: 0 relation, 1 foreign
                    ' table, 2 foreign column, 3 table, 4 column.
                    If oDataRow.ItemArray(0).ToString <> sNewName Then
                        If sNewName = "" Then
                            'do nothing
                        Else
                            'add the last relation to the collection
                            oColl.Add(oRelation, sNewName, vDummy, vDummy)
                        End If
                        'get the next relation name
                        sNewName = oDataRow.ItemArray(0).ToString
                        'create the next relation
                        oRelation = New NetRelation(sNewName)
                        ' Table and ForeignTable are taken from the first row of each relation;
                        ' later rows add only field pairs.
                        oRelation.Table = oDataRow.ItemArray(3).ToString
                        oRelation.ForeignTable = oDataRow.ItemArray(1).ToString
                        'append the current field to the current relation
                        oField = New NetField(oDataRow.ItemArray(4).ToString, IDAO_Constants.DataTypeEnum.dbTypeNotSet, -1)
                        oField.ForeignName = oDataRow.ItemArray(2).ToString
                        oRelation.Fields.Append(oField)
                    Else
                        'append the current field to the current relation
                        oField = New NetField(oDataRow.ItemArray(4).ToString, IDAO_Constants.DataTypeEnum.dbTypeNotSet, -1)
                        oField.ForeignName = oDataRow.ItemArray(2).ToString
                        oRelation.Fields.Append(oField)
                    End If
                Next
                'add the last relation to the collection
                oColl.Add(oRelation, oRelation.Name, vDummy, vDummy)
            End If
            Return oColl
        Catch ex As Exception
            Throw New Exception("Error in " & _
                      System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Function

    '
    '=================================================================
    '
    Friend Shared Function GetTableProperties( _
    ByRef proConnection As IRALConnection, _
    ByVal pviProjectID As Integer, _
    ByVal pvsTableName As String) As dalnoNex.DBM.Net.NetProperties
        'CLEARED /uses GetTableDef 11/19/13
        Try

            Dim oTable As System.Data.DataTable
            Dim oColl As New dalnoNex.DBM.Net.NetProperties
            Dim sSQL As String
            Dim oDataRow As DataRow
            Dim oNetProp As NetProperty

            'then get and add the table properties
            sSQL = "SELECT PropertyName, PropertyValue " & _
                    " FROM WH_TableProperties " & _
                    " WHERE ProjectID = " & pviProjectID.ToString & _
                    "   AND TableName ='" & Replace(pvsTableName, "'", "''") & "'"
            oTable = proConnection.Provider.DataTableFill(sSQL)
            If oTable.Rows.Count > 0 Then
                For Each oDataRow In oTable.Rows
                    ' The value is passed through as the raw cell object, so a NULL PropertyValue
                    ' arrives as DBNull rather than Nothing.
                    oNetProp = New dalnoNex.DBM.Net.NetProperty(oDataRow.Item(0).ToString, _
                                                                     IDAO_Constants.DataTypeEnum.dbTypeNotSet, _
                                                                     oDataRow.Item(1), _
                                                                     False)
                    oColl.Append(oNetProp)
                Next
            End If
            ' When no properties are stored for the table, an empty collection is returned.
            Return oColl
        Catch ex As Exception
            Throw New Exception("Error in " & _
                      System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Function

End Class
End Namespace
