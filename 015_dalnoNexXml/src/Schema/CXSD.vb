' Turns XML instance documents and compiled XML schemas into other shapes: an inferred DataSet, an
' inferred XmlSchemaSet, WinForms TreeNode hierarchies, and a nested CTable/CColumn model that can
' be flattened and written as CSV. A typical path is InferSchemaFromDocument to get a compiled
' set, then BuildSchemaTree to display it, or ToTable followed by TreeTable or CollapseColumns.
' ToCsv does the table build and collapse itself and streams the result to a file. The schema
' walkers read post-compilation properties such as ElementSchemaType and ContentTypeParticle, so
' the set must be compiled first. All members are Shared and keep no state between calls.
Imports System.Xml
Imports System.IO
Imports System.Reflection
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports dalnoNex.Utilities
Imports dalnoNex.Ole

Namespace Schema

    ''' <summary>
    ''' AutoDual exposes the public Shared members through a dual COM class interface.
    ''' </summary>
    <ClassInterface(ClassInterfaceType.AutoDual)>
    Public Class CXSD

        ''' <summary>
        ''' Every method except IncludeSchemas rethrows failures as a new exception prefixed with
        ''' its own name, so nested calls stack prefixes, e.g. "Error in ToTable : Error in
        ''' SchemaToTable : Error in ElementToTable : &lt;message&gt;".
        ''' </summary>
        Public Shared Function ToDataSet(pvsXmlFilename As String) As DataSet
            ' Notes :
            '   ReadXMLSchema seems to not include attributes as columns

            Try
                ToDataSet = New DataSet
                ' InferSchema builds tables and columns from the instance data itself, so
                ' attributes found in the file become columns too.
                ToDataSet.ReadXml(pvsXmlFilename, XmlReadMode.InferSchema)

            Catch ex As Exception
                ' Only the message text is carried into the new exception, prefixed with the
                ' method name.
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' Walks the Includes of pvoParent, resolving each SchemaLocation against pvoSourceUri, and
        ''' hands back pvoSchemas as it was passed in.
        ''' </summary>
        Public Shared Function IncludeSchemas(pvoParent As XmlSchema, pvoSourceUri As Uri, pvoSchemas As XmlSchemas,
                                              ByRef proAddedSchemas As Hashtable
                                                    ) As XmlSchemas

            Try

                Dim xsdExternal As XmlSchemaExternal
                ' Includes holds XmlSchemaExternal items (include, import, redefine), which is why
                ' each item is cast to that base type.
                Dim myEnumerator As IEnumerator = pvoParent.Includes.GetEnumerator()
                Dim srcUri As Uri
                While (myEnumerator.MoveNext())
                    xsdExternal = CType(myEnumerator.Current, XmlSchemaExternal)
                    srcUri = New Uri(pvoSourceUri, xsdExternal.SchemaLocation)

                End While

                Return pvoSchemas

            Catch ex As Exception
                ' Unlike the other members, failures here are shown in a message box and Nothing
                ' is returned instead of throwing.
                MsgBox(ex.Message, MsgBoxStyle.Critical, MethodBase.GetCurrentMethod.Name)
                Return Nothing
            End Try

        End Function
        ''' <summary>
        ''' Infers a schema from one instance document and returns it compiled, ready for
        ''' BuildSchemaTree, ToTable or ToCsv.
        ''' </summary>
        Public Shared Function InferSchemaFromDocument(pvsXmlFilename As String) As XmlSchemaSet

            ''Schema Inference--Consolidating Multiple Instance Documents into a Single Schema
            '<XmlSchemaInference (Xml SDK)" at https://msdn.microsoft.com/en-us/library/9bc5k63f(v=vs.84).aspx
            '   Uses XMLSchemaInference : 
            Dim xWriter As System.Xml.XmlReader = Nothing
            Try

                ' The reader is declared outside the Try so the Catch block can close it when
                ' inference fails.
                xWriter = XmlReader.Create(pvsXmlFilename)

                Dim xSchemaSet As XmlSchemaSet = New XmlSchemaSet
                Dim xInfer As XmlSchemaInference

                'you can create an instance of the XmlSchemaInference 
                xInfer = New XmlSchemaInference

                ' InferSchema returns a new set, replacing the empty one created just above.
                xSchemaSet = xInfer.InferSchema(xWriter)
                xWriter.Close()

                ' Compilation fills ElementSchemaType, ContentTypeParticle and ContentType, which
                ' every schema walker in this class reads; without it those properties are not
                ' populated.
                xSchemaSet.Compile() ' Is needed

                Return xSchemaSet

            Catch ex As Exception
                ' Closes the file handle on failure as well, since the success path closes it only
                ' after inference.
                If Not xWriter Is Nothing Then xWriter.Close()
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' Adds one TreeNode per schema, labelled with its target namespace, to proTree and fills
        ''' it through TreeSchema with the element hierarchy.
        ''' </summary>
        Public Shared Sub BuildSchemaTree(ByRef proTree As TreeNode, ByRef prxSchemaSet As XmlSchemaSet,
                                          Optional pvbTopLevelNamespacesOnly As Boolean = True,
                                          Optional pvbTopLevelSchemasOnly As Boolean = True
                                          )

            Try

                Dim xSchema As XmlSchema
                Dim proThisNode As TreeNode

                For Each xSchema In prxSchemaSet.Schemas

                    ' The node text is the schema's TargetNamespace, so a schema without one gives
                    ' a node with no text.
                    proThisNode = New TreeNode(xSchema.TargetNamespace)

                    Call TreeSchema(xSchema, proThisNode, pvbTopLevelSchemasOnly)

                    proTree.Nodes.Add(proThisNode)

                    ' With pvbTopLevelNamespacesOnly True only the first schema in the set is
                    ' shown.
                    If pvbTopLevelNamespacesOnly Then Exit For

                Next

            Catch ex As Exception
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try

        End Sub
        ''' <summary>
        ''' Each global element declaration becomes a subtree under proTree via TreeSchemaElement.
        ''' </summary>
        Private Shared Sub TreeSchema(ByRef pvxSchema As XmlSchema, ByRef proTree As TreeNode,
                                      Optional pvbTopLevelSchemasOnly As Boolean = True
                                          )
            'Adds the top level elements of the schema to the tree

            Try

                Dim element As XmlSchemaElement

                ' Elements is the table of global element declarations of the compiled schema, not
                ' nested local ones.
                For Each element In pvxSchema.Elements.Values

                    Call TreeSchemaElement(proTree, element)

                    ' With pvbTopLevelSchemasOnly True only the first global element is drawn.
                    If pvbTopLevelSchemasOnly Then Exit For
                Next

            Catch ex As Exception
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try

        End Sub
        ''' <summary>
        ''' Recursive worker that draws one particle: an element becomes a node, a choice is
        ''' flattened into the parent node, and any other particle kind (a nested sequence, xs:all,
        ''' xs:any) adds nothing.
        ''' </summary>
        Private Shared Sub TreeSchemaElement(ByRef proTree As TreeNode, proSchemaElement As XmlSchemaParticle
                                             )

            Try

                Dim sNodeName As String = "noName"
                Dim proThisNode As TreeNode
                Dim xSchemaElement As XmlSchemaElement
                Dim xSchemaType As XmlSchemaType
                Dim xSchemaComplexType As XmlSchemaComplexType
                Dim xSchemaDef As XmlSchemaSequence
                Dim xSchemaParticle, xParticle As XmlSchemaParticle
                Dim xSchemChoice As XmlSchemaChoice

                ' The name falls back to "noName" when neither Name nor RefName supplies one.
                If TypeOf (proSchemaElement) Is XmlSchemaElement Then

                    xSchemaElement = proSchemaElement
                    If xSchemaElement.Name IsNot Nothing Then
                        sNodeName = xSchemaElement.Name
                    ElseIf xSchemaElement.RefName IsNot Nothing Then
                        sNodeName = xSchemaElement.RefName.Name
                    End If
                    ' MaxOccurs is a Decimal and unbounded is Decimal.MaxValue, so a repeating
                    ' element such as maxOccurs="unbounded" named item shows as "item[c]".
                    If xSchemaElement.MaxOccurs > 1 Then sNodeName = sNodeName & "[c]"

                    proThisNode = New TreeNode(sNodeName)

                    ' Only complex types whose content particle is a sequence get child nodes;
                    ' simple-typed elements stay leaf nodes.
                    xSchemaType = CType(proSchemaElement, XmlSchemaElement).ElementSchemaType
                    If TypeOf (xSchemaType) Is XmlSchemaComplexType Then

                        xSchemaComplexType = CType(xSchemaType, XmlSchemaComplexType)
                        ' ContentTypeParticle is the effective content model after compilation, so
                        ' inherited or referenced content is seen here too.
                        If TypeOf (xSchemaComplexType.ContentTypeParticle) Is XmlSchemaSequence Then

                            xSchemaDef = CType(xSchemaComplexType.ContentTypeParticle, XmlSchemaSequence)

                            Dim myEnumerator As IEnumerator = xSchemaDef.Items.GetEnumerator()

                            While myEnumerator.MoveNext()

                                xParticle = CType(myEnumerator.Current, XmlSchemaParticle)
                                ' Children are added to this element's node, so the recursion
                                ' mirrors the schema nesting depth.
                                Call TreeSchemaElement(proThisNode, xParticle)
                            End While

                        ElseIf xSchemaComplexType.ContentType = XmlSchemaContentType.TextOnly Then

                        End If

                    End If

                    ' The node is attached only after its subtree is complete, and the Exit Sub
                    ' skips the choice branch.
                    proTree.Nodes.Add(proThisNode)
                    Exit Sub
                ElseIf TypeOf (proSchemaElement) Is XmlSchemaChoice Then

                    ' A choice gets no node of its own; its alternatives are drawn as siblings
                    ' directly under proTree.
                    xSchemChoice = proSchemaElement
                    Dim myEnumerator As IEnumerator = xSchemChoice.Items.GetEnumerator()

                    While myEnumerator.MoveNext()

                        xSchemaParticle = CType(myEnumerator.Current, XmlSchemaParticle)
                        Call TreeSchemaElement(proTree, xSchemaParticle)

                    End While
                    Exit Sub
                End If

            Catch ex As Exception
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try

        End Sub
        ''' <summary>
        ''' Draws a CTable hierarchy: one node per table, its columns as leaf children first, then
        ''' child tables recursively, so TreeTable(ToTable(set), root) shows what the table builder
        ''' produced.
        ''' </summary>
        Public Shared Sub TreeTable(ByRef proTable As CTable, ByRef proTree As TreeNode)

            Try

                Dim sNodeName As String
                ' Tables with MaxOccurs above 1 get "[c]", so a root table from SchemaToTable,
                ' whose MaxOccurs is 666, always shows the suffix.
                If proTable.MaxOccurs > 1 Then
                    sNodeName = proTable.name & "[c]"
                Else
                    sNodeName = proTable.name
                End If

                Dim zTreeNode As TreeNode
                zTreeNode = New TreeNode(sNodeName)

                Dim objColumn As CColumn
                Dim objTreeNode As TreeNode
                ' Column nodes are added before child-table nodes, so within each table node
                ' columns are listed first.
                For Each objColumn In proTable.columns
                    objTreeNode = New TreeNode(objColumn.name)
                    zTreeNode.Nodes.Add(objTreeNode)
                Next

                Dim childTable As CTable
                ' Recursion passes zTreeNode as the parent, nesting child tables under their
                ' owner.
                For Each childTable In proTable.ChildTables
                    Call TreeTable(childTable, zTreeNode)
                Next

                ' The subtree is attached to proTree only after it is fully built.
                proTree.Nodes.Add(zTreeNode)


            Catch ex As Exception
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try

        End Sub
        ''' <summary>
        ''' Writes the flattened child tables of each schema's global element to pvsFileName through
        ''' SchemaToCsv.
        ''' </summary>
        Public Shared Sub ToCsv(ByRef prxSchemaSet As XmlSchemaSet, pvsFileName As String,
                                Optional pvbTopLevelNamespacesOnly As Boolean = True,
                                Optional pvbTopLevelSchemasOnly As Boolean = True
                                          )
            'Don't use for batch scripts.  Not all tables contain complete column names.
            Dim proStreamWriter As StreamWriter = Nothing
            Try

                Dim xSchema As XmlSchema
                ' Append is False, so an existing file is overwritten on every call.
                proStreamWriter = New StreamWriter(pvsFileName, False)

                For Each xSchema In prxSchemaSet.Schemas

                    Call SchemaToCsv(xSchema, proStreamWriter, pvbTopLevelSchemasOnly)

                    ' As in BuildSchemaTree, True here limits output to the first schema in the
                    ' set.
                    If pvbTopLevelNamespacesOnly Then Exit For
                Next

                proStreamWriter.Close()

            Catch ex As Exception
                ' Closes the writer on the failure path as well, releasing the file before
                ' rethrowing.
                If Not proStreamWriter Is Nothing Then proStreamWriter.Close()
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try

        End Sub
        ''' <summary>
        ''' Builds the same CTable as SchemaToTable for each qualifying global element, then writes
        ''' each of its child tables, collapsed by CollapseColumns, to the shared writer; the root
        ''' table itself is never written.
        ''' </summary>
        Private Shared Sub SchemaToCsv(ByRef pvxSchema As XmlSchema, ByRef proStreamWriter As StreamWriter,
                                       Optional pvbTopLevelSchemasOnly As Boolean = True
                                          )
            ' Not yet debugged
            'Converts XML Schema Definition (XSD) to Entity Relationships of a relational database schema

            Try

                Dim element As XmlSchemaElement
                Dim thisElement As XmlSchemaParticle

                For Each element In pvxSchema.Elements.Values

                    If TypeOf (element) Is XmlSchemaElement Then

                        Dim sName As String = "noName"
                        If element.Name IsNot Nothing Then
                            sName = element.Name
                        ElseIf element.RefName IsNot Nothing Then
                            sName = element.RefName.Name
                        End If

                        ' Only elements with a complex type whose content is a sequence produce
                        ' output; simple-typed or choice-based roots are skipped silently.
                        Dim xSchemaType As XmlSchemaType = CType(element, XmlSchemaElement).ElementSchemaType
                        If TypeOf (xSchemaType) Is XmlSchemaComplexType Then

                            Dim xSchemaComplexType As XmlSchemaComplexType = CType(xSchemaType, XmlSchemaComplexType)
                            If TypeOf (xSchemaComplexType.ContentTypeParticle) Is XmlSchemaSequence Then

                                Dim xTable As CTable = New CTable(sName)
                                Dim xSchemaDef As XmlSchemaSequence = CType(xSchemaComplexType.ContentTypeParticle, XmlSchemaSequence)
                                ' Any value above 1 makes TreeTable add "[c]" and makes the
                                ' collapse routines treat the table as repeating.
                                xTable.MaxOccurs = 666
                                Dim myEnumerator As IEnumerator = xSchemaDef.Items.GetEnumerator()

                                While myEnumerator.MoveNext()

                                    thisElement = CType(myEnumerator.Current, XmlSchemaParticle)
                                    Call ElementToTable(thisElement, xTable)
                                End While

                                ' Unlike SchemaToTable, table names here carry no namespace
                                ' prefix.
                                If xTable.HasChildTables Then
                                    Dim CTableChild As CTable
                                    Dim CtableCollapsed As CTable
                                    For Each CTableChild In xTable.ChildTables
                                        CtableCollapsed = New CTable
                                        ' Each child table is collapsed and written independently,
                                        ' so repeating grandchildren appear as "-REF" columns
                                        ' followed by their own nested tables, depending on
                                        ' CTable.ToCsv.
                                        CtableCollapsed = CollapseColumns(CTableChild)
                                        Call CtableCollapsed.ToCsv(proStreamWriter)
                                    Next
                                End If

                            End If

                        End If

                    End If
                    If pvbTopLevelSchemasOnly Then Exit For
                Next

            Catch ex As Exception
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try

        End Sub
        ''' <summary>
        ''' Returns the CTable built by SchemaToTable; with pvbTopLevelNamespacesOnly False each
        ''' schema overwrites oTable, so the last schema's table is returned, and an empty set
        ''' returns a new empty CTable.
        ''' </summary>
        Public Shared Function ToTable(ByRef prxSchemaSet As XmlSchemaSet,
                                       Optional pvbTopLevelNamespacesOnly As Boolean = True,
                                       Optional pvbTopLevelSchemasOnly As Boolean = True
                                          ) As CTable
            Try

                Dim xSchema As XmlSchema
                Dim oTable As New CTable

                For Each xSchema In prxSchemaSet.Schemas

                    ' The result is replaced, not merged, on each pass of the loop.
                    oTable = SchemaToTable(xSchema, pvbTopLevelSchemasOnly)

                    If pvbTopLevelNamespacesOnly Then Exit For
                Next

                'Return object of data type CTable
                Return oTable

            Catch ex As Exception
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' Converts an XML Schema Definition (XSD) to an object of data type CTable 
        ''' </summary>
        ''' <param name="pvxSchema"></param>
        ''' <param name="pvbTopLevelSchemasOnly">    1) If <c>True</c> only process one level of the schema set.
        '''                                          2) Works in conjunction with pvbTopLevelNamespacesOnly; if both are false, processing continues for all nodes of the entire namespace.
        ''' </param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function SchemaToTable(ByRef pvxSchema As XmlSchema,
                                              Optional pvbTopLevelSchemasOnly As Boolean = True
                                          ) As CTable
            'Converts XML Schema Definition (XSD) to Entity Relationships of a relational database schema

            Try

                Dim element As XmlSchemaElement
                Dim thisElement As XmlSchemaParticle
                ' Starts empty so a schema with no qualifying element still returns a table rather
                ' than Nothing.
                Dim xTable As New CTable

                For Each element In pvxSchema.Elements.Values

                    If TypeOf (element) Is XmlSchemaElement Then

                        Dim sName As String = "noName"
                        Dim sNameSpace As String = "noNameSpace"
                        If element.Name IsNot Nothing Then
                            sName = element.Name
                        ElseIf element.RefName IsNot Nothing Then
                            sName = element.RefName.Name
                        End If
                        ' QualifiedName is set by compilation; an empty namespace leaves the
                        ' "noNameSpace" marker, which suppresses the prefix below.
                        If element.QualifiedName.Namespace <> "" Then
                            sNameSpace = element.QualifiedName.Namespace
                        End If

                        ' A namespaced name becomes "namespace:name", e.g. urn:x and order give
                        ' "urn:x:order".
                        If sNameSpace <> "noNameSpace" Then sName = sNameSpace & ":" & sName

                        Dim xSchemaType As XmlSchemaType = CType(element, XmlSchemaElement).ElementSchemaType
                        If TypeOf (xSchemaType) Is XmlSchemaComplexType Then

                            Dim xSchemaComplexType As XmlSchemaComplexType = CType(xSchemaType, XmlSchemaComplexType)
                            If TypeOf (xSchemaComplexType.ContentTypeParticle) Is XmlSchemaSequence Then
                                ' Each qualifying element replaces xTable, so when all global
                                ' elements are processed the last qualifying one wins.
                                xTable = New CTable(sName)
                                Dim xSchemaDef As XmlSchemaSequence = CType(xSchemaComplexType.ContentTypeParticle, XmlSchemaSequence)
                                ' The root is given a MaxOccurs above 1, so TreeTable marks it
                                ' "[c]".
                                xTable.MaxOccurs = 666
                                Dim myEnumerator As IEnumerator = xSchemaDef.Items.GetEnumerator()

                                While myEnumerator.MoveNext()
                                    'Note The the current XmlSchemaElement may contain child tables and more columns
                                    thisElement = CType(myEnumerator.Current, XmlSchemaParticle)
                                    Call ElementToTable(thisElement, xTable)

                                End While

                            End If

                        End If

                    End If
                    ' With the default True only the first global element in Elements is
                    ' converted.
                    If pvbTopLevelSchemasOnly Then Exit For
                Next

                'Return object of data type CTable
                Return xTable

            Catch ex As Exception
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' Recursively processes an XMLSchemaElement (until leaf nodes are encountered) and adds columns and child tables associated with the element to the object of data type CTable [proTable].
        ''' </summary>
        ''' <param name="proSchemaElement">   Any XML schema element</param>
        ''' <param name="proTable">   Reference to Table object of data type CTable.  
        '''                           Columns and possibly table objects of data type CTable will be added to this object by the routine.</param>
        ''' <remarks></remarks>
        Private Shared Sub ElementToTable(proSchemaElement As XmlSchemaParticle, ByRef proTable As CTable
                                              )
            ' Recursively maps one particle onto proTable: simple content becomes a column,
            ' sequence content becomes a child table, and a choice promotes the child tables it
            ' produces.
            Try

                Dim sNameSpace As String = "noNameSpace"
                Dim sName As String = "noName"
                ' Element names follow the same Name, RefName, "noName" order and namespace prefix
                ' as in SchemaToTable.
                If TypeOf (proSchemaElement) Is XmlSchemaElement Then

                    Dim thisElement As XmlSchemaElement = proSchemaElement

                    If thisElement.Name IsNot Nothing Then
                        sName = thisElement.Name
                    ElseIf thisElement.RefName IsNot Nothing Then
                        sName = thisElement.RefName.Name
                    End If
                    ' For a child named price in namespace urn:x the column or table name becomes
                    ' "urn:x:price".
                    If thisElement.QualifiedName.Namespace <> "" Then
                        sNameSpace = thisElement.QualifiedName.Namespace
                    End If

                    If sNameSpace <> "noNameSpace" Then sName = sNameSpace & ":" & sName

                    Dim xSchemaType As XmlSchemaType = thisElement.ElementSchemaType
                    If TypeOf (xSchemaType) Is XmlSchemaComplexType Then

                        Dim xSchemaComplexType As XmlSchemaComplexType = CType(xSchemaType, XmlSchemaComplexType)
                        If TypeOf (xSchemaComplexType.ContentTypeParticle) Is XmlSchemaSequence Then

                            ' The child table takes the element's MaxOccurs, which later decides
                            ' whether CollapseColumns flattens it into the parent or keeps it as a
                            ' one-to-many child with a "-REF" column.
                            Dim xChildTable As New CTable(sName)
                            Dim xSchemaDef As XmlSchemaSequence = CType(xSchemaComplexType.ContentTypeParticle, XmlSchemaSequence)

                            'SET FLAG TO INDICATE PARENT-CHILD RELATIONSHIP
                            ' IE 2 or more occurrences of this element can occur in the instance
                            ' documents.
                            xChildTable.MaxOccurs = thisElement.MaxOccurs

                            'Recursively add child elements of this element
                            Dim myEnumerator As IEnumerator = xSchemaDef.Items.GetEnumerator()

                            ' Each sequence item recurses into xChildTable, so nested sequences
                            ' build nested tables of any depth.
                            While myEnumerator.MoveNext()

                                Dim xChildNode As XmlSchemaParticle = CType(myEnumerator.Current, XmlSchemaParticle)

                                Call ElementToTable(xChildNode, xChildTable)

                            End While

                            ' Placement rule: a table that has child tables is kept if it has
                            ' columns or repeats; otherwise it is a pure wrapper and its child
                            ' tables are attached directly to proTable.
                            If xChildTable.HasChildTables Then
                                'This node had children (other tables) 
                                'either   XmlSchemaChoice 
                                '     or  XmlSchemaSequence	-- (complexType with child elements)

                                If xChildTable.HasColumns Then
                                    'Add current child table (may have child tables itself) 
                                    proTable.ChildTables.Add(xChildTable)
                                ElseIf xChildTable.MaxOccurs > 1 Then
                                    'Add current child table (may have child tables itself) 
                                    proTable.ChildTables.Add(xChildTable)
                                Else
                                    'Add all grandchild tables (skip childtable and add its childtables propertly)
                                    'Instance document elements cannot exist if there are leaf nodes in the schema
                                    'above them
                                    Dim gChildTable As CTable
                                    ' The wrapper itself is discarded here, so its name appears
                                    ' nowhere in the resulting model.
                                    For Each gChildTable In xChildTable.ChildTables
                                        proTable.ChildTables.Add(gChildTable)
                                    Next
                                End If

                            Else
                                'No grandchildren tables exist 
                                'Thus Instance documents can not occur unless this node exists
                                'Add current child table DESPITE IT HAVING No columns
                                proTable.ChildTables.Add(xChildTable)
                            End If

                            ' Returns early so the content-type checks below apply only to complex
                            ' types that are not sequences.
                            Exit Sub
                        End If

                        'Leaf Node.  Just add the column
                        '<xs:element name= "attreb" type="xs:string">
                        If xSchemaComplexType.ContentType = XmlSchemaContentType.TextOnly Then
                            ' Text-only complex content, such as an element with attributes and a
                            ' string value, becomes one column under the namespaced name.
                            Dim xColumn As New CColumn(sName)
                            proTable.columns.Add(xColumn)

                        ElseIf xSchemaComplexType.ContentType = XmlSchemaContentType.Empty Then
                            'NODE WITH ATTRIBUTES BUT NO VALUE (.EG.,<CustomForm />)

                            Dim xColumn As New CColumn(thisElement.Name)
                            ' Empty content uses thisElement.Name directly, so this column has
                            ' neither the namespace prefix nor the RefName fallback.
                            proTable.columns.Add(xColumn)

                        End If

                        Exit Sub

                    Else ' Not an XmlSchemaComplexType
                        '<xs:element name= "attreb" type="xs:string">
                        'leaf node
                        Dim xColumn As New CColumn(sName)
                        ' Simple-typed elements are leaf columns; complex types with other content
                        ' models (mixed, or element-only through a choice or all) add nothing
                        ' above.
                        proTable.columns.Add(xColumn)
                    End If

                ElseIf TypeOf (proSchemaElement) Is XmlSchemaChoice Then

                    ' A choice has no name of its own, so this holding table is named "noName"; it
                    ' only collects child tables.
                    Dim xChoiceTable As New CTable(sName)
                    Dim xChoice As XmlSchemaChoice = CType(proSchemaElement, XmlSchemaChoice)
                    ' The choice's MaxOccurs is stored on the holding table, which is not itself
                    ' added to proTable.
                    xChoiceTable.MaxOccurs = xChoice.MaxOccurs

                    'Recursively process child elements
                    Dim myEnumerator As IEnumerator = xChoice.Items.GetEnumerator()

                    While myEnumerator.MoveNext()
                        Dim xChildNode As XmlSchemaParticle = CType(myEnumerator.Current, XmlSchemaParticle)

                        Call ElementToTable(xChildNode, xChoiceTable)

                    End While

                    'Catch any child tables and add them to the choice table
                    Dim thisChoice As CTable
                    ' Only the child tables found inside the choice move to proTable; columns
                    ' gathered into the holding table stay behind with it.
                    For Each thisChoice In xChoiceTable.ChildTables
                        ' Each promoted alternative is marked as repeating, so CollapseColumns
                        ' keeps it as a separate table with a "-REF" column.
                        thisChoice.MaxOccurs = 666
                        proTable.ChildTables.Add(thisChoice)
                    Next

                    Exit Sub

                Else
                    ' NOT SURE WHAT TO DO HERE SO JUST PUT IT THERE
                    Dim xColumn As New CColumn(sName)
                    ' Any other particle kind, such as a nested sequence, xs:all or xs:any,
                    ' becomes a single column named "noName", since sName was never set for it.
                    proTable.columns.Add(xColumn)
                End If

            Catch ex As Exception
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)

            End Try

        End Sub
        ''' <summary>
        ''' Recursively collapses columns or child tables into the current table.  
        ''' </summary>
        ''' <param name="proRootTable">  Complexly nested table of columns and child tables</param>
        ''' <returns>Table of data type CTable</returns>
        ''' <remarks>   
        ''' Only columns within a table or within child tables that occur at most once are collapsed.  
        ''' Child tables with more than one occurance are converted to one-to-many relationships. 
        ''' </remarks>
        Public Shared Function CollapseColumns(ByRef proRootTable As CTable) As CTable
            ' Example: Order with column id, child Addr (MaxOccurs 1, column city) and child Line
            ' (unbounded, column sku) gives Order with id, Addr-city, Line-REF plus a collapsed
            ' child table Line.
            Try

                ' A new table is built, so the returned structure holds the collapsed layout
                ' separately from proRootTable's tree.
                Dim collapsedTable As New CTable(proRootTable.name)

                If proRootTable.HasColumns Then
                    Dim rootColumn As CColumn
                    For Each rootColumn In proRootTable.columns
                        ' The root's own columns come first, keeping their names unprefixed.
                        collapsedTable.columns.Add(rootColumn)
                    Next
                End If

                If proRootTable.HasChildTables Then

                    Dim currentChildTable As CTable
                    For Each currentChildTable In proRootTable.ChildTables

                        ' A repeating child is collapsed on its own and kept as a child table, and
                        ' the parent gets a "<child>-REF" column pointing to it.
                        If currentChildTable.MaxOccurs > 1 Then
                            'Convert this relationship into a 1:M row
                            Dim childTableCollapsed As CTable
                            childTableCollapsed = CollapseColumns(currentChildTable)
                            collapsedTable.ChildTables.Add(childTableCollapsed)
                            ' The "-REF" column is appended in child order, so it sits among
                            ' prefixed columns in the same order as the schema.
                            Dim ptrColumn As New CColumn(currentChildTable.name & "-REF")
                            collapsedTable.columns.Add(ptrColumn)

                        Else
                            ' A single-occurrence child is flattened: each column is renamed
                            ' "<child>-<column>", e.g. Addr and city give Addr-city.
                            If currentChildTable.HasColumns Then

                                'expand the current child table onto the collapsed table
                                Dim currentColumn As CColumn
                                For Each currentColumn In currentChildTable.columns

                                    ' Only the immediate child's name is used as the prefix, not
                                    ' the full path from the root.
                                    Dim newcolumnName As New CColumn(currentChildTable.name & "-" & currentColumn.name)
                                    collapsedTable.columns.Add(newcolumnName)

                                Next

                            End If

                            If currentChildTable.HasChildTables Then
                                ' Deeper levels below a single-occurrence child are merged into
                                ' collapsedTable by CollapseChildTables, which calls back into
                                ' CollapseColumns for repeating levels.
                                CollapseChildTables(collapsedTable, currentChildTable)
                            End If
                        End If

                    Next

                End If

                ' Returns the new table; repeating descendants sit in its ChildTables, each
                ' collapsed the same way.
                Return collapsedTable

            Catch ex As Exception
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' Merges the descendants of a single-occurrence table proTable into proRootTable using the
        ''' same rules as CollapseColumns, so the two methods recurse into each other level by
        ''' level.
        ''' </summary>
        Private Shared Sub CollapseChildTables(ByRef proRootTable As CTable, ByRef proTable As CTable)

            Try

                ' A scratch table collects this level's results, which are moved onto proRootTable
                ' only after the whole loop finishes.
                Dim pachildTable As New CTable
                Dim currentChildTable As CTable

                For Each currentChildTable In proTable.ChildTables

                    ' Repeating grandchildren become separate collapsed tables with a "<name>-REF"
                    ' column, exactly as in CollapseColumns.
                    If currentChildTable.MaxOccurs > 1 Then
                        'Convert this relationship into a 1:M row
                        Dim pachildTableCollapsed As CTable
                        pachildTableCollapsed = CollapseColumns(currentChildTable)
                        'Add child table and then a column named for its parent table to the parent table filled with Ptr_TableName filelds
                        pachildTable.ChildTables.Add(pachildTableCollapsed)
                        ' The name is the grandchild's own, e.g. a repeating Phone under Addr adds
                        ' Phone-REF to the root, not Addr-Phone-REF.
                        Dim ptrColumn As New CColumn(currentChildTable.name & "-REF")
                        pachildTable.columns.Add(ptrColumn)

                    Else
                        ' IF (this child table table has columns) 
                        If currentChildTable.HasColumns Then

                            'expand the current child table onto itself
                            Dim currentColumn As CColumn
                            For Each currentColumn In currentChildTable.columns

                                ' Prefixing uses only the table that owns the column, so Geo
                                ' (MaxOccurs 1) under Addr with column lat adds Geo-lat to the
                                ' root.
                                Dim newcolumnName As New CColumn(currentChildTable.name & "-" & currentColumn.name)
                                pachildTable.columns.Add(newcolumnName)

                            Next '  Next currentColumn

                        End If
                        '
                        ' END IF (this child table table has columns) 
                        '
                        ' IF (this child table has children) 
                        If currentChildTable.HasChildTables Then

                            ' Recursion targets the scratch table, so deeper results arrive on
                            ' proRootTable when the scratch contents are transferred below.
                            CollapseChildTables(pachildTable, currentChildTable)


                        End If
                        '
                        ' END IF (this child table has children) 
                        '
                    End If

                Next '  Next currentChildTable

                ' All columns gathered at this level are appended after any columns proRootTable
                ' already has.
                For Each objColumn As CColumn In pachildTable.columns
                    proRootTable.columns.Add(objColumn)
                Next

                ' Transfer child tables from the producer table to the current
                For Each objChildTable As CTable In pachildTable.ChildTables
                    ' Repeating tables found at this level become direct children of proRootTable.
                    proRootTable.ChildTables.Add(objChildTable)
                Next


            Catch ex As Exception
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try

        End Sub

    End Class

End Namespace
