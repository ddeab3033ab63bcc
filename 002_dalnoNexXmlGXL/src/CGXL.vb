' Exports an IDAO database to an XML file, and separately loads a library database into a gIGL
' document tree. DatabaseToGxl opens a CXmlTextWriter on the target file and passes it down a
' chain of private writers. DbToXml writes a Database element holding filtered properties, then a
' Schema section (table definitions with columns and indexes, then relations), then a Data section
' with one Table element per non-empty table. Tables named ChrW(127) plus GIDPAGE, GIDLAYER or
' GIDENTITY are routed to PageToGxl, LayerToGxl and EntityToGxl, which read fixed column lists.
' All the writers share one writer object, so every ElementStart must be matched by an ElementEnd
' in nesting order. LibraryToGiGL walks pages, their layers and each layer's entities with nested
' recordsets and returns the filled GDocument; each Sub and Function rethrows failures as a new
' Exception prefixed with its own name.
Option Explicit On



Imports dalnoNex.IDAO
Imports dalnoNex.XML.TextWriter

''' <summary>
''' Apart from the database manager, the only instance state is the current writer, which
''' DatabaseToGxl replaces on each call, so one instance serves one export at a time.
''' </summary>
Public Class CGXL

    ''' <summary>
    ''' _DBM is used only by LibraryToGiGL to open the library file; the export path gets its
    ''' database from the caller.
    ''' </summary>
    Friend _DBM As New DatabaseManager
    ''' <summary>
    ''' Starts as a writer built with no file. DatabaseToGxl replaces it with one bound to the
    ''' target file, and after the export it still refers to that closed writer.
    ''' </summary>
    Private _tw As New CXmlTextWriter

    ''' <summary>
    ''' Lets callers read or swap the writer, but DatabaseToGxl assigns a new writer before writing,
    ''' so a writer set here is not used by the next export.
    ''' </summary>
    Public Property MyTextWriter() As CXmlTextWriter
        Get
            MyTextWriter = _tw
        End Get
        Set(ByVal Value As CXmlTextWriter)
            _tw = Value
        End Set
    End Property

    ''' <summary>
    ''' Entry point for the export: opens the file, frames the content with DocumentStart and
    ''' DocumentEnd, then closes it. The flag tracks whether a Close is still owed, so the Catch can
    ''' close the file after a failure without closing it twice.
    ''' </summary>
    <CLSCompliant(False)> Public Sub DatabaseToGxl(ByRef proDatabase As IDatabase, ByVal pvsGxlFile As String)
        Dim lbWriterOpen As Boolean = False
        Try
            MyTextWriter = New CXmlTextWriter(pvsGxlFile)
            lbWriterOpen = True
            MyTextWriter.DocumentStart()
            DbToXml(proDatabase, MyTextWriter)

            MyTextWriter.DocumentEnd()
            ' The flag is cleared before Close, so a failure inside Close itself is not followed
            ' by a second Close in the Catch.
            lbWriterOpen = False
            MyTextWriter.Close()
        Catch ex As Exception
            If lbWriterOpen Then
                ' Errors from this cleanup Close are swallowed so that the message of the original
                ' failure is the one rethrown.
                Try
                    MyTextWriter.Close()
                Catch
                End Try
            End If
            ' Only the message text carries over, so nested failures read as a chain, outermost
            ' first. For example, a failing column in the schema pass surfaces as "Error in :
            ' DatabaseToGxl:Error in : DbToXml:Error in : SchemaToXml:Error in :
            ' SchemaTablesToXml:..." and ends with the first message.
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Sub 'DatabaseToGXL

    ''' <summary>
    ''' Database-level Properties come first and are skipped when the collection is Nothing. Schema
    ''' is written before Data, so a reader meets every table definition and XmlAlias before any
    ''' rows.
    ''' </summary>
    Private Sub DbToXml(ByRef proDatabase As IDatabase, ByRef proXmlTextWriter As CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("Database")
            proXmlTextWriter.AttributeString("name", proDatabase.Name)
            If Not proDatabase.Properties Is Nothing Then
                Me.PropertiesToXml(proDatabase.Properties, proXmlTextWriter)
            End If
            SchemaToXml(proDatabase, proXmlTextWriter)
            DataToXml(proDatabase, proXmlTextWriter)
            proXmlTextWriter.ElementEnd()
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Sub 'DbToXml

    ''' <summary>
    ''' Only wraps the row dump in a Data element; choosing which tables to dump happens in
    ''' DataTablesToXml.
    ''' </summary>
    Private Sub DataToXml(ByRef proDatabase As IDatabase, ByRef proXmlTextWriter As CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("Data")
            DataTablesToXml(proDatabase, proXmlTextWriter)
            proXmlTextWriter.ElementEnd()
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Sub

    Private Sub DataTablesToXml(ByRef proDatabase As IDatabase, ByRef proXmlTextWriter As CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("Tables")
            Dim loTableDef As ITabledef

            For Each loTableDef In proDatabase.TableDefs
                ' Skips system tables: a name longer than four characters whose first four letters
                ' are "msys" in any case, such as "MSysObjects". A name of exactly "MSys" is four
                ' characters long and is exported. The length test also keeps Substring(0, 4) from
                ' failing on shorter names.
                If loTableDef.Name.Length > 4 Then
                    If loTableDef.Name.Substring(0, 4).ToLower = "msys" Then
                        ' The jump goes to the label just before Next, so it acts as a continue
                        ' for this table.
                        GoTo NextLoTableDef
                    End If
                End If
                Me.DataTableToXml(proDatabase, loTableDef, proXmlTextWriter)
NextLoTableDef:
            Next
            proXmlTextWriter.ElementEnd()
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The recordset opened here decides whether anything is written: an empty table yields no
    ''' Table element at all. For the three ChrW(127) tables it serves only that check, and the
    ''' matching writer opens its own recordset.
    ''' </summary>
    Private Sub DataTableToXml(ByRef proDatabase As IDatabase, ByRef proTabledef As ITabledef, ByRef proXmlTextwriter As CXmlTextWriter)
        Dim loRecordset As IRecordset = Nothing
        Try

            Dim lvsSQL As String = "SELECT * FROM "
            ' The table name is bracketed so that names with spaces or other non-identifier
            ' characters still form a valid query.
            lvsSQL &= "[" & proTabledef.Name & "]"

            loRecordset = proDatabase.OpenRecordset(lvsSQL, IDAO_constants.RecordsetTypeEnum.dbOpenForwardOnly, IDAO_constants.RecordsetOptionEnum.dbReadOnly)

            If Not loRecordset.EOF Then
                With proXmlTextwriter
                    ' Matches the full table name; any other table whose name starts with
                    ' ChrW(127) falls through to the generic dump.
                    Select Case proTabledef.Name
                        Case ChrW(127) & "GIDPAGE"
                            PageToGxl(proDatabase, proTabledef, proXmlTextwriter)
                        Case ChrW(127) & "GIDLAYER"
                            LayerToGxl(proDatabase, proTabledef, proXmlTextwriter)
                        Case ChrW(127) & "GIDENTITY"
                            EntityToGxl(proDatabase, proTabledef, proXmlTextwriter)
                        Case Else
                            .ElementStart("Table")
                            .AttributeString("name", proTabledef.Name)
                            .ElementStart("Rows")
                            ' Do...Loop Until works here because the EOF test above guarantees at
                            ' least one row; each pass writes one row element and advances the
                            ' cursor.
                            Do
                                .ElementStart("row")
                                Dim loField As IField
                                For Each loField In loRecordset.Fields
                                    ' A value is written only when it is not Nothing and its text
                                    ' is non-blank after trimming. Nulls (DBNull prints as empty),
                                    ' empty strings and whitespace-only strings are left out, so
                                    ' the row element simply lacks that column. Byte arrays pass
                                    ' this test because their ToString gives the type name, not
                                    ' the content.
                                    If Not loField.Value Is Nothing AndAlso loField.Value.ToString.Trim > "" Then
                                        ' Column names go through Library.ToXmlName because a
                                        ' database column name need not be a valid XML element
                                        ' name. The schema records the mapping under XmlAlias.
                                        ' Binary values are written as base64, as in PageToGxl.
                                        If TypeOf loField.Value Is Byte() Then
                                            .ElementByte(Library.ToXmlName(loField.Name), CType(loField.Value, Byte()))
                                        Else
                                            .ElementString(Library.ToXmlName(loField.Name), loField.Value.ToString)
                                        End If
                                    End If
                                Next
                                .ElementEnd()
                                loRecordset.MoveNext()
                            Loop Until loRecordset.EOF
                            .ElementEnd()
                            .ElementEnd()
                    End Select
                End With
            End If
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        Finally
            ' Closes the recordset on both success and failure. It stays Nothing if OpenRecordset
            ' itself failed.
            If loRecordset IsNot Nothing Then loRecordset.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Within Schema, table definitions are written before relations.
    ''' </summary>
    Private Sub SchemaToXml(ByRef proDatabase As IDatabase, ByRef proXmlTextWriter As CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("Schema")
            SchemaTablesToXml(proDatabase.TableDefs, proXmlTextWriter)
            SchemaRelationsToXml(proDatabase.Relations, proXmlTextWriter)
            proXmlTextWriter.ElementEnd()
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one Relation element per relation, in collection order.
    ''' </summary>
    Private Sub SchemaRelationsToXml(ByRef proRelations As IRelations, ByRef proXmlTextWriter As CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("Relations")
            Dim loRelation As IRelation
            For Each loRelation In proRelations
                SchemaRelationToXml(loRelation, proXmlTextWriter)
            Next
            proXmlTextWriter.ElementEnd()
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Each relation field becomes a ColumnMap that pairs its local Name with its ForeignName,
    ''' while Table and ForeignTable come from the relation itself.
    ''' </summary>
    Private Sub SchemaRelationToXml(ByRef proRelation As IRelation, ByRef proXmlTextWriter As CXmlTextWriter)
        Try
            With proXmlTextWriter
                .ElementStart("Relation")
                .AttributeString("name", proRelation.Name)
                .ElementString("Table", proRelation.Table)
                .ElementString("ForeignTable", proRelation.ForeignTable)
                .ElementStart("ColumnMaps")
                Dim loField As IField
                For Each loField In proRelation.Fields
                    .ElementStart("ColumnMap")
                    .ElementString("Column", loField.Name)
                    .ElementString("ForeignColumn", loField.ForeignName)
                    .ElementEnd()
                Next 'Each loColumnMap
                .ElementEnd() 'ColumnMaps
                .ElementEnd() 'Relation
            End With
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same name filter as DataTablesToXml, so both sections cover the same tables. The
    ''' difference is that an empty table still gets a TableDefinition here but no Table element
    ''' under Data.
    ''' </summary>
    Private Sub SchemaTablesToXml(ByRef proTabledefs As ITabledefs, ByRef proXmlTextWriter As CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("TableDefinitions")
            Dim loTableDef As ITabledef
            For Each loTableDef In proTabledefs
                ' Both branches call SchemaTableToXml, so the only table skipped is one whose name
                ' is longer than four characters and starts with "msys".
                If loTableDef.Name.Length > 4 Then
                    If loTableDef.Name.Substring(0, 4).ToLower = "msys" Then
                        GoTo NextLoTableDef
                    End If
                    SchemaTableToXml(loTableDef, proXmlTextWriter)
                Else
                    SchemaTableToXml(loTableDef, proXmlTextWriter)
                End If
NextLoTableDef:
            Next
            proXmlTextWriter.ElementEnd()
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes Columns, then Indexes when that collection exists, then Properties only when it holds
    ''' at least one item. The column writer differs: it writes Properties whenever the collection
    ''' is not Nothing, even when it is empty.
    ''' </summary>
    Private Sub SchemaTableToXml(ByRef proTabledef As ITabledef, ByRef proXmlTextwriter As CXmlTextWriter)
        Try
            With proXmlTextwriter
                .ElementStart("TableDefinition")
                .AttributeString("name", proTabledef.Name)
                .ElementStart("Columns")
                Dim loColumn As IField
                For Each loColumn In proTabledef.Fields
                    SchemaTableColumnToXml(loColumn, proXmlTextwriter)
                Next
                .ElementEnd()

                ' An Indexes element is written, possibly empty, whenever the collection exists.
                If Not proTabledef.Indexes Is Nothing Then
                    'Sep 12 2007 -- don't save foreign indexes (the leftovers from broken relationships)
                    .ElementStart("Indexes")
                    Dim loIndex As IIndex
                    For Each loIndex In proTabledef.Indexes
                        If loIndex.Foreign Then
                            Continue For
                        End If
                        SchemaTableIndexToXml(loIndex, proXmlTextwriter)
                    Next
                    .ElementEnd()
                End If

                If Not proTabledef.Properties Is Nothing AndAlso proTabledef.Properties.Count > 0 Then
                    PropertiesToXml(proTabledef.Properties, proXmlTextwriter)
                End If
                .ElementEnd()
            End With
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Sub 'SchemaTableToXml

    ''' <summary>
    ''' The name attribute keeps the database name. XmlAlias is written only when Library.ToXmlName
    ''' changes that name, and the data rows use the alias as their element name, so a reader maps
    ''' row elements back to columns through it.
    ''' </summary>
    Private Sub SchemaTableColumnToXml(ByRef proField As IField, ByRef proXmlTextWriter As CXmlTextWriter)
        Try
            With proXmlTextWriter
                .ElementStart("Column")
                .AttributeString("name", proField.Name)
                Dim lvsXmlAlias As String = Library.ToXmlName(proField.Name)
                If proField.Name <> lvsXmlAlias Then
                    .ElementString("XmlAlias", lvsXmlAlias)
                End If
                ' Flags are written only when true, so a missing element means false. The
                ' allowNull element is taken from AllowZeroLength.
                If proField.AllowZeroLength = True Then
                    .ElementString("allowNull", CStr(True))
                End If
                ' autoIncrement is a bit test on Attributes, so other attribute bits set alongside
                ' it do not affect the check.
                If (proField.Attributes And IDAO_constants.FieldAttributeEnum.dbAutoIncrField) > 0 Then
                    .ElementString("autoIncrement", CStr(True))
                End If
                If proField.Caption <> "" Then
                    .ElementString("caption", proField.Caption)
                End If
                If proField.CaptionIsVertical = True Then
                    .ElementString("captionIsVertical", CStr(True))
                End If
                If proField.Description <> "" Then
                    .ElementString("description", proField.Description)
                End If
                ' ordinalPosition, size and type are written for every column, whatever their
                ' values.
                .ElementString("ordinalPosition", proField.OrdinalPosition.ToString)
                .ElementString("size", proField.Size.ToString)
                ' type holds a coarse name; DataTypeToXml shows which source types share one
                ' string.
                .ElementString("type", DataTypeToXml(proField.Type))

                ' now do the properties...
                If Not proField.Properties Is Nothing Then
                    PropertiesToXml(proField.Properties, proXmlTextWriter)
                End If
                .ElementEnd()
            End With
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Sub 'SchemaTableColumnToXml

    ''' <summary>
    ''' Only the index name and its column names, in field order, are written; no other index
    ''' attribute is recorded.
    ''' </summary>
    Private Sub SchemaTableIndexToXml(ByRef proIndex As IIndex, ByRef proXmlTextWriter As CXmlTextWriter)
        Try
            With proXmlTextWriter
                .ElementStart("Index")
                .AttributeString("name", proIndex.Name)
                .ElementStart("Columns")
                Dim loField As IField
                For Each loField In proIndex.Fields
                    .ElementString("Column", loField.Name)
                Next
                .ElementEnd() 'Columns
                .ElementEnd() 'Index
            End With
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Sub 'SchemaTableIndexToXml

    ''' <summary>
    ''' Keeps only properties whose name starts with "gint" in any case and whose value is non-blank
    ''' after trimming. Each one becomes an element named after the property itself, not passed
    ''' through Library.ToXmlName. The Properties element is written even when no property passes.
    ''' </summary>
    Private Sub PropertiesToXml(ByVal proProperties As IProperties, ByRef proXmlTextWriter As CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("Properties")
            Dim loProperty As IProperty
            For Each loProperty In proProperties
                With proXmlTextWriter
                    ' Length > 3 means at least four characters, which keeps Substring(0, 4) in
                    ' range: "gint" alone passes, while "gin" is skipped.
                    If loProperty.Name.Length > 3 Then
                        If loProperty.Name.Substring(0, 4).ToLower = "gint" AndAlso loProperty.Value.ToString.Trim > "" Then
                            .ElementString(loProperty.Name, loProperty.Value.ToString)
                        End If
                    End If
                End With
            Next
            proXmlTextWriter.ElementEnd()
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Several source types collapse to one string: dbBigInt, dbInteger and dbNumeric give
    ''' "integer"; dbText and dbMemo give "string"; dbDate, dbTime and dbTimeStamp give "date". The
    ''' original type cannot be recovered from the file. Unlisted values yield a text marker instead
    ''' of raising.
    ''' </summary>
    Private Function DataTypeToXml(ByVal pveDataType As IDAO_constants.DataTypeEnum) As String
        Try
            Select Case pveDataType
                Case IDAO_constants.DataTypeEnum.dbBigInt : Return ("integer")
                Case IDAO_constants.DataTypeEnum.dbBinary : Return ("binary")
                Case IDAO_constants.DataTypeEnum.dbBoolean : Return ("boolean")
                Case IDAO_constants.DataTypeEnum.dbByte : Return ("byte")
                Case IDAO_constants.DataTypeEnum.dbChar : Return ("char")
                Case IDAO_constants.DataTypeEnum.dbCurrency : Return ("currency")
                Case IDAO_constants.DataTypeEnum.dbDate : Return ("date")
                Case IDAO_constants.DataTypeEnum.dbDecimal : Return ("decimal")
                Case IDAO_constants.DataTypeEnum.dbDouble : Return ("double")
                Case IDAO_constants.DataTypeEnum.dbFloat : Return ("float")
                Case IDAO_constants.DataTypeEnum.dbGUID : Return ("GUID")
                Case IDAO_constants.DataTypeEnum.dbInteger : Return ("integer")
                Case IDAO_constants.DataTypeEnum.dbLong : Return ("long")
                Case IDAO_constants.DataTypeEnum.dbLongBinary : Return ("BLOB")
                Case IDAO_constants.DataTypeEnum.dbMemo : Return ("string")
                Case IDAO_constants.DataTypeEnum.dbNumeric : Return ("integer")
                Case IDAO_constants.DataTypeEnum.dbSingle : Return ("single")
                Case IDAO_constants.DataTypeEnum.dbText : Return ("string")
                Case IDAO_constants.DataTypeEnum.dbTime : Return ("date")
                Case IDAO_constants.DataTypeEnum.dbTimeStamp : Return ("date")
                Case IDAO_constants.DataTypeEnum.dbTypeNotSet : Return ("type not set")
                Case IDAO_constants.DataTypeEnum.dbVarBinary : Return ("BLOB")
                Case Else : Return "unknown IDAO DataType"
            End Select
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Exports the page table with a fixed column list instead of SELECT *, so other columns are
    ''' not written. Unlike the generic dump, field names go out unchanged, a value is skipped only
    ''' when Nothing or empty (whitespace is kept), and Properties goes through ElementByte as
    ''' base64. The query names the table directly; proTabledef supplies only the name attribute.
    ''' </summary>
    <CLSCompliant(False)> Public Sub PageToGxl(ByRef proDatabase As IDatabase, ByRef proTabledef As ITabledef, ByRef proXmlTextwriter As CXmlTextWriter)

        Dim loRecordset As IRecordset = Nothing
        Try
            Dim lvsSQL As String = "SELECT PageType, PageID, Name, Description, Properties FROM [" & ChrW(127) & "GIDPAGE] "

            loRecordset = proDatabase.OpenRecordset(lvsSQL, IDAO_constants.RecordsetTypeEnum.dbOpenForwardOnly, IDAO_constants.RecordsetOptionEnum.dbReadOnly)

            ' An empty table writes nothing, matching the generic dump.
            If Not loRecordset.EOF Then
                With proXmlTextwriter
                    .ElementStart("Table")
                    .AttributeString("name", proTabledef.Name)
                    .ElementStart("Rows")
                    Do
                        .ElementStart("row")
                        Dim loField As IField
                        For Each loField In loRecordset.Fields
                            ' DBNull prints as an empty string, so null columns are left out of
                            ' the row.
                            If Not (loField.Value Is Nothing OrElse loField.Value.ToString = "") Then
                                If loField.Name = "Properties" Then
                                    ' The CType requires the stored value to be a Byte array.
                                    .ElementByte(loField.Name, CType(loField.Value, Byte()))
                                Else
                                    .ElementString(loField.Name, loField.Value.ToString)
                                End If
                            End If
                        Next
                        .ElementEnd()
                        loRecordset.MoveNext()
                    Loop Until loRecordset.EOF
                    .ElementEnd()
                    .ElementEnd()
                End With
            End If
        Catch ex As Exception
            Throw New Exception("Error in : " & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        Finally
            If loRecordset IsNot Nothing Then loRecordset.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Has the same shape as PageToGxl but for the layer table and its own fixed columns; each
    ''' selected column is written as text through ElementString.
    ''' </summary>
    <CLSCompliant(False)> Public Sub LayerToGxl(ByRef proDatabase As IDatabase, ByRef proTabledef As ITabledef, ByRef proXmlTextwriter As CXmlTextWriter)

        Dim loRecordset As IRecordset = Nothing
        Try
            Dim lvsSQL As String = "SELECT LayerID, Name, Description, Color, Hidden, Locked FROM [" & ChrW(127) & "GIDLAYER] "

            loRecordset = proDatabase.OpenRecordset(lvsSQL, IDAO_constants.RecordsetTypeEnum.dbOpenForwardOnly, IDAO_constants.RecordsetOptionEnum.dbReadOnly)

            If Not loRecordset.EOF Then
                With proXmlTextwriter
                    .ElementStart("Table")
                    .AttributeString("name", proTabledef.Name)
                    .ElementStart("Rows")
                    Do
                        .ElementStart("row")
                        Dim loField As IField
                        For Each loField In loRecordset.Fields
                            If Not (loField.Value Is Nothing OrElse loField.Value.ToString = "") Then
                                If loField.Name = "Properties" Then
                                    .ElementByte(loField.Name, CType(loField.Value, Byte()))
                                Else
                                    .ElementString(loField.Name, loField.Value.ToString)
                                End If
                            End If
                        Next
                        .ElementEnd()
                        loRecordset.MoveNext()
                    Loop Until loRecordset.EOF
                    .ElementEnd()
                    .ElementEnd()
                End With
            End If
        Catch ex As Exception
            Throw New Exception("Error in : " & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        Finally
            If loRecordset IsNot Nothing Then loRecordset.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Has the same shape as PageToGxl but for the entity table: Coor and Properties both go
    ''' through ElementByte, and EntityID and Type are written as text.
    ''' </summary>
    <CLSCompliant(False)> Public Sub EntityToGxl(ByRef proDatabase As IDatabase, ByRef proTabledef As ITabledef, ByRef proXmlTextwriter As CXmlTextWriter)

        Dim loRecordset As IRecordset = Nothing
        Try
            Dim lvsSQL As String = "SELECT EntityID, Type, Coor, Properties FROM [" & ChrW(127) & "GIDENTITY] "

            loRecordset = proDatabase.OpenRecordset(lvsSQL, IDAO_constants.RecordsetTypeEnum.dbOpenForwardOnly, IDAO_constants.RecordsetOptionEnum.dbReadOnly)

            If Not loRecordset.EOF Then
                With proXmlTextwriter
                    .ElementStart("Table")
                    .AttributeString("name", proTabledef.Name)
                    .ElementStart("Rows")
                    Do
                        .ElementStart("row")
                        Dim loField As IField
                        For Each loField In loRecordset.Fields
                            If Not (loField.Value Is Nothing OrElse loField.Value.ToString = "") Then
                                If loField.Name = "Coor" Then
                                    .ElementByte(loField.Name, CType(loField.Value, Byte()))
                                ElseIf loField.Name = "Properties" Then
                                    .ElementByte(loField.Name, CType(loField.Value, Byte()))
                                Else
                                    .ElementString(loField.Name, loField.Value.ToString)
                                End If
                            End If
                        Next
                        .ElementEnd()
                        loRecordset.MoveNext()
                    Loop Until loRecordset.EOF
                    .ElementEnd()
                    .ElementEnd()
                End With
            End If
        Catch ex As Exception
            Throw New Exception("Error in : " & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        Finally
            If loRecordset IsNot Nothing Then loRecordset.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Builds an in-memory tree instead of XML. Each page row becomes a GPage, its layers are
    ''' fetched with a per-page query and their entities with a per-layer query, giving Page, then
    ''' Layer, then Entity in the GDocument. The database is opened here and closed in Finally
    ''' whether or not the load succeeds.
    ''' </summary>
    Public Function LibraryToGiGL(ByVal pvsLibraryFileName As String) As Xml.gIGL.GDocument
        Dim loDatabase As IDatabase = Nothing
        Dim loRS As IRecordset = Nothing
        Dim loLayerRS As IRecordset = Nothing
        Dim loEntityRS As IRecordset = Nothing
        Try

            Dim lvsSQLPage As String = "SELECT PageType, PageID, Name, Description, Properties FROM [" _
                                    & ChrW(127) & "GIDPAGE] "
            ' These queries end in "= " and get the parent ID appended as text, so the ID goes
            ' into the SQL unquoted; page ID 3 gives "... WHERE PageID = 3".
            Dim lvsSQLLayer As String = "SELECT LayerID, Name, Description, Color, Hidden, Locked FROM [" _
                                    & ChrW(127) & "GIDLAYER] WHERE PageID = "

            Dim lvsSQLEntity As String = "SELECT EntityID, Type, Coor, Properties FROM [" _
                                    & ChrW(127) & "GIDENTITY] WHERE LayerID = "

            'create the database object
            loDatabase = _DBM.OpenDatabase(pvsLibraryFileName, False, True, "")

            Dim loDoc As New dalnoNex.Xml.gIGL.GDocument
            ' The document ID is the file name that was passed in.
            loDoc.ID = pvsLibraryFileName

            loRS = loDatabase.OpenRecordset(lvsSQLPage, IDAO_constants.RecordsetTypeEnum.dbOpenForwardOnly, IDAO_constants.RecordsetOptionEnum.dbReadOnly)
            Do While Not loRS.EOF
                Dim lvsSQL As String
                Dim loPage As New Xml.gIGL.GPage
                With loPage
                    ' Type, Color, Hidden and Locked are assigned from the raw field value without
                    ' conversion. IDs, names and descriptions go through ToString, so a null
                    ' Description becomes an empty string.
                    .Type = loRS.Fields("PageType").Value
                    .ID = loRS.Fields("PageID").Value.ToString
                    .Name = loRS.Fields("Name").Value.ToString
                    .Description = loRS.Fields("Description").Value.ToString
                    .Properties = CType(loRS.Fields("Properties").Value, Byte())
                End With
                lvsSQL = lvsSQLLayer & loPage.ID

                Dim lvsSQLEntities As String
                ' A new layer recordset is opened for each page and a new entity recordset for
                ' each layer, so at most one of each is open at a time, nested inside the page
                ' recordset.
                loLayerRS = loDatabase.OpenRecordset(lvsSQL, IDAO_constants.RecordsetTypeEnum.dbOpenForwardOnly,
               IDAO_constants.RecordsetOptionEnum.dbReadOnly)
                Do While Not loLayerRS.EOF
                    Dim loLayer As New Xml.gIGL.GLayer
                    With loLayer
                        .ID = loLayerRS.Fields("LayerID").Value.ToString
                        .Name = loLayerRS.Fields("Name").Value.ToString
                        .Description = loLayerRS.Fields("Description").Value.ToString
                        .Color = loLayerRS.Fields("Color").Value
                        .Hidden = loLayerRS.Fields("Hidden").Value
                        .Locked = loLayerRS.Fields("Locked").Value
                    End With
                    lvsSQLEntities = lvsSQLEntity & loLayer.ID
                    loEntityRS = loDatabase.OpenRecordset(lvsSQLEntities, IDAO_constants.RecordsetTypeEnum.dbOpenForwardOnly,
                    IDAO_constants.RecordsetOptionEnum.dbReadOnly)
                    Do While Not loEntityRS.EOF
                        Dim loEntity As New Xml.gIGL.GEntity
                        With loEntity
                            .ID = loEntityRS.Fields("EntityID").Value.ToString
                            .Type = loEntityRS.Fields("Type").Value
                            .Coor = CType(loEntityRS.Fields("Coor").Value, Byte())
                            .Properties = CType(loEntityRS.Fields("Properties").Value, Byte())
                        End With
                        loLayer.Entities.Add(loEntity)
                        loEntityRS.MoveNext()
                    Loop
                    ' Each recordset is closed and then cleared right after its loop so that
                    ' Finally does not close it again. If a failure happens mid-loop, the variable
                    ' still refers to the open recordset and Finally closes it.
                    loEntityRS.Close()
                    loEntityRS = Nothing
                    loPage.Layers.Add(loLayer)
                    loLayerRS.MoveNext()
                Loop
                loLayerRS.Close()
                loLayerRS = Nothing
                loDoc.Pages.Add(loPage)
                loRS.MoveNext()
            Loop
            loRS.Close()
            loRS = Nothing
            ' The result is assigned only after every page is read; on failure the method throws
            ' rather than returning a partial document.
            LibraryToGiGL = loDoc
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        Finally
            ' Cleanup runs innermost first (entities, then layers, then pages) and closes the
            ' database last.
            If loEntityRS IsNot Nothing Then loEntityRS.Close()
            If loLayerRS IsNot Nothing Then loLayerRS.Close()
            If loRS IsNot Nothing Then loRS.Close()
            If loDatabase IsNot Nothing Then loDatabase.Close()
        End Try

    End Function

End Class
