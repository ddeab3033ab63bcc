' Converts LandXML files into the gIGL object model and answers lighter queries: it lists
' alignment or surface names, and it exports one surface's points and faces to a text file or to
' collections. The DOM-based methods assign the path to XmlFile, which reloads the shared XmlDoc
' and rejects any root not named LandXML. The methods ending in 2 stream the file with an
' XmlReader instead. ToGiGL hands each top-level element to a Process routine, which walks the
' children by name and adds its results to the GDocument or parent object it is given. Point text
' is split on spaces, parsed with the invariant culture, and has its first two values swapped.
Option Explicit On

Imports dalnoNex.Xml.gIGL
Imports System
Imports System.Collections
Imports System.Xml
Imports System.Xml.Schema
Imports System.IO

Namespace Global.dalnoNex.Xml.LandXML

    ''' <summary>
    ''' Holds one loaded document at a time in _XmlDoc. Each public query reloads from its own path
    ''' argument, so an instance carries nothing between calls except the last file loaded. The
    ''' private Process routines receive their target object ByRef and add to its collections, so
    ''' the order of child elements in the file becomes the order of items in the resulting lists.
    ''' </summary>
    Public Class GImportLandXml


#Region " Private Members "

        ''' <summary>
        ''' Keeps only the text of the most recent validation event, because each event overwrites
        ''' it; it starts as an empty string.
        ''' </summary>
        Private _ValidationMessage As String
        ''' <summary>
        ''' Starts True and is set back to True at every load through XmlFile. Only ValidationEH
        ''' sets it False, so it reflects validation events seen since the last load.
        ''' </summary>
        Private _ValidDocument As Boolean
        ''' <summary>
        ''' Nothing until XmlFile is first set. Each load replaces it with a new XmlDocument, so a
        ''' reference obtained earlier through XmlDoc keeps pointing at the older document.
        ''' </summary>
        Private _XmlDoc As XmlDocument
        ''' <summary>
        ''' Path of the last file assigned through XmlFile; it is kept even when that load fails.
        ''' </summary>
        Private _XmlFile As String

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Leaves _XmlDoc as Nothing; a document exists only after XmlFile is set or after a public
        ''' method that takes a file name has run.
        ''' </summary>
        Public Sub New()

            'Fields
            _XmlFile = ""
            _ValidDocument = True
            _ValidationMessage = ""

        End Sub

        ''' <summary>
        ''' Loads the file immediately through the XmlFile setter, so a missing file, malformed XML
        ''' or non-LandXML root makes construction fail rather than a later call.
        ''' </summary>
        Public Sub New(ByVal pvsXmlFileName As String)
            ' Runs the parameterless constructor first, so the flags and strings have their
            ' defaults before the load can throw.
            Me.New()

            Try

                Me.XmlFile = pvsXmlFileName

            Catch ex As Exception
                ' The message carries the declaring type and ".ctor", for example "Error in
                ' dalnoNex.Xml.LandXML.GImportLandXml..ctor:Exception loading (a.xml) : ...". Only
                ' the message text is carried on, not the inner exception.
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                    GetCurrentMethod.DeclaringType.ToString & "." & _
                 System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Sub

#End Region

#Region " Validation "

        ''' <summary>
        ''' Has the ValidationEventHandler signature. Each event marks the document invalid and
        ''' replaces the stored message, so after several errors only the last message remains.
        ''' Nothing here sets the flag back to True, which is why XmlFile resets it before each
        ''' load.
        ''' </summary>
        Private Sub ValidationEH(ByVal sender As Object, ByVal ve As ValidationEventArgs)
            _ValidDocument = False
            _ValidationMessage = ve.Message
        End Sub

#End Region

#Region " Public Properties "

        ''' <summary>
        ''' True unless a validation event has arrived since the last load through XmlFile.
        ''' </summary>
        Public ReadOnly Property IsValidDocument() As Boolean
            Get
                Return _ValidDocument
            End Get
        End Property

        ''' <summary>
        ''' Setting this directly swaps the document without the LandXML root check, without the
        ''' flag reset done by XmlFile, and without changing XmlFile. The public query methods do
        ''' not read a document set this way, because each one reloads from its path argument.
        ''' </summary>
        Public Property XmlDoc() As XmlDocument
            Get
                Return _XmlDoc
            End Get
            Set(ByVal Value As XmlDocument)
                _XmlDoc = Value
            End Set
        End Property

        ''' <summary>
        ''' Setting the path is what loads a document; every DOM-based public method goes through
        ''' this setter.
        ''' </summary>
        Public Property XmlFile() As String
            Get
                Return _XmlFile
            End Get
            Set(ByVal Value As String)

                ' The path is stored before loading. After a failed load, XmlFile still reports
                ' the new path, and XmlDoc already refers to the new XmlDocument rather than the
                ' previous one.
                Try
                    _XmlFile = Value 'instruct the XmlDoc to Load Value
                    ' Reset so that IsValidDocument reflects only events raised for this file.
                    _ValidDocument = True
                    _XmlDoc = New XmlDocument()
                    _XmlDoc.XmlResolver = Nothing 'do not resolve external entities
                    _XmlDoc.Load(_XmlFile) 'fetch the doc and load into memory
                    ' Name includes any prefix, and the check below is exact and case-sensitive. A
                    ' root written as lx:LandXML or landxml is therefore rejected even when it is
                    ' in the LandXML namespace.
                    Dim rootNode As XmlElement = Me.XmlDoc.DocumentElement
                    'Make sure that this file is a LandXML file
                    If rootNode.Name <> "LandXML" Then Throw New Exception(_XmlFile & " is not a LandXML document.")
                Catch xe As XmlException
                    ' A malformed file reaches this branch, and XmlException.Message carries the
                    ' line and position, so the wrapped text points at the bad spot in the file.
                    Throw New Exception("XML Error loading (" & Me._XmlFile & ") :" & xe.Message)
                Catch ex As Exception
                    ' Any other failure lands here, including the not-a-LandXML exception thrown
                    ' just above. For example, a root named Project gives "Exception loading
                    ' (a.xml) : a.xml is not a LandXML document."
                    Throw New Exception("Exception loading (" & Me._XmlFile & ") : " & ex.Message)
                End Try

            End Set
        End Property

#End Region

#Region " Public Methods "

#Region " Document Converters "

        ''' <summary>
        ''' Builds a complete GDocument from one file. It loads the file through XmlFile, then
        ''' visits only the direct children of the root and hands each recognised one to its Process
        ''' routine. Deeper data reaches the document only through those routines, so an Alignment
        ''' placed directly under the root, outside Alignments, is not picked up here, while
        ''' GetAlignment, which searches the whole tree, would find it.
        ''' </summary>
        Public Function ToGiGL(ByVal pvsXmlFileName As String) As dalnoNex.Xml.gIGL.GDocument

            Try
                ' Created before loading so that every Process routine writes into the same
                ' instance. The instance is returned whole, or not at all if any step throws.
                Dim AGDoc As New dalnoNex.Xml.gIGL.GDocument
                'Load the Xml file into the XMLDoc
                Me.XmlFile = pvsXmlFileName
                'Get the root from the XmlDoc
                Dim rootNode As XmlElement = Me.XmlDoc.DocumentElement
                'Make a NamespaceManager object and add our
                Dim nsmgr As New XmlNamespaceManager(Me.XmlDoc.NameTable)
                ' GetNamespaceOfPrefix("") returns the root's default namespace; binding it to lx
                ' lets XPath queries name LandXML elements.
                nsmgr.AddNamespace("lx", rootNode.GetNamespaceOfPrefix(""))
                'Loop through all the ChildNodes of the LandXML element
                'Process each Element
                For Each Element As XmlNode In rootNode.ChildNodes
                    ' Element.Name is the qualified name, so matching works when LandXML is the
                    ' default namespace. Children written with a prefix, comments and unlisted
                    ' names match no case and are passed over.
                    Select Case Element.Name
                        Case "Alignments"
                            '1 or more
                            Me.ProcessAlignments(AGDoc, Element)
                        Case "Amendment"
                            '0 or more
                        Case "Application"
                            '0 or 1
                            Me.ProcessApplication(AGDoc, Element)
                        Case "CgPoints"
                            'Coordinate Geometry Points (0 or 1)
                            Me.ProcessCoordinateGeometryPoints(AGDoc, Element)
                        ' These names match and do nothing. VB cases do not fall through, so none
                        ' of them reaches the Surfaces branch below.
                        Case "CoordinateSystem"
                        Case "FeatureDictionary"
                        Case "GradeModel"
                        Case "Monuments"
                        Case "Parcels"
                        Case "PipeNetworks"
                        Case "PlanFeatures"
                        Case "Project"
                        Case "Roadways"
                        Case "Surfaces"
                            '0 or more
                            Me.ProcessSurfaces(AGDoc, Element)
                        Case "Survey"
                        Case "Units"
                            '0 or 1
                            Me.ProcessUnits(AGDoc, Element)
                    End Select
                Next 'end looping through LandXML children
                Return AGDoc
            Catch ex As Exception
                ' Every private step wraps its error the same way, so messages nest. Example for a
                ' Curve without rot: "Error in dalnoNex.Xml.LandXML.GImportLandXml.ToGiGL:Error in
                ' dalnoNex.Xml.LandXML.GImportLandXml.ProcessAlignments:Error in
                ' ...ProcessAlignment:Error in ...ProcessCoordGeom:Error in ...ProcessCurve:Object
                ' reference not set to an instance of an object."
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Function

#End Region

#Region " Get and List Alignments "

        ''' <summary>
        ''' Returns the first Alignment anywhere in the file whose name equals pvsAlignmentName
        ''' exactly, case-sensitive, converted through ProcessAlignment into a scratch GDocument.
        ''' When nothing matches, it returns a GAlignment whose name is "Error" and whose desc gives
        ''' the reason, instead of throwing. Callers must therefore check the name as well as
        ''' catching exceptions.
        ''' </summary>
        Public Function GetAlignment(ByVal pvsXmlFileName As String, ByVal pvsAlignmentName As String) As dalnoNex.Xml.gIGL.GAlignment

            Try
                Const rsConErrName As String = "Error" 'reserved for error return condition
                Const rsConErrDesc As String = "Alignment not processed" 'reserved for error return condition
                Dim lAGAlignment As New dalnoNex.Xml.gIGL.GAlignment
                ' Scratch document: ProcessAlignment only adds to a GDocument, so the single
                ' result is read back from its Alignments list.
                Dim lAGDoc As New dalnoNex.Xml.gIGL.GDocument
                Dim lAGAlign As dalnoNex.Xml.gIGL.GAlignment
                Dim lbAlignmentFound As Boolean = False

                'Load the Xml file into the XMLDoc
                Me.XmlFile = pvsXmlFileName
                'Get the root from the XmlDoc
                Dim rootNode As XmlElement = Me.XmlDoc.DocumentElement
                'Make a NamespaceManager object and add our
                'namespaces to the object in case the LandXML namespace Is present
                Dim nsmgr As New XmlNamespaceManager(Me.XmlDoc.NameTable)
                nsmgr.AddNamespace("lx", rootNode.GetNamespaceOfPrefix(""))
                'use SelectNodes to get all the Alignment elements
                Dim nodes As XmlNodeList = _
                    rootNode.SelectNodes("//lx:Alignment", nsmgr)
                ' //lx:Alignment finds Alignment elements at any depth in document order. With
                ' duplicate names, the first one in the file wins because of the Exit For below.
                For Each lnNode As XmlNode In nodes 'for all Alignment nodes
                    ' Every Alignment visited before the match needs a name attribute; one without
                    ' it raises a null reference, which is wrapped as this method's error.
                    If lnNode.Attributes.GetNamedItem("name").Value = pvsAlignmentName Then
                        lbAlignmentFound = True
                        ProcessAlignment(lAGDoc, lnNode)
                        Exit For
                    End If
                Next 'end checking for Alignment name
                ' Found and Count decide which of three results comes back: the converted
                ' alignment, the "Alignment not processed" marker, or the "Alignment not found"
                ' marker.
                If lbAlignmentFound Then
                    If lAGDoc.Alignments.Items.Count > 0 Then
                        lAGAlign = lAGDoc.Alignments.Items(0)
                        Return lAGAlign
                    Else
                        'Alignment not processed
                        lAGAlignment.name = rsConErrName 'reserved for error return condition
                        lAGAlignment.desc = rsConErrDesc 'reserved for error return condition
                        Return lAGAlignment
                    End If
                Else
                    'alignment not found
                    lAGAlignment.name = rsConErrName 'reserved for error return condition
                    lAGAlignment.desc = "Alignment not found" 'reserved for error return condition
                    Return lAGAlignment
                End If
            Catch xe As XmlException
                Throw New System.Exception("GetAlignment: XML Error :" & xe.Message)
            Catch ex As Exception
                ' Load failures arrive here because XmlFile already rethrows them as plain
                ' exceptions, for example "Error in
                ' dalnoNex.Xml.LandXML.GImportLandXml.GetAlignment:XML Error loading (a.xml)
                ' :...".
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Fills two parallel arrays with the name and description of every Alignment anywhere in
        ''' the file, in document order, and sets the count. The arrays are ByRef, so the caller's
        ''' variables receive new arrays. The count is set to 0 first; if an exception is thrown,
        ''' the count reads 0 and the arrays keep whatever the caller passed in.
        ''' </summary>
        Public Sub ListAlignments(ByVal pvsXmlFileName As String, ByRef prsAlignmentNamesV() As String, ByRef prsAlignmentDescriptionsV() As String, ByRef priAlignmentCount As Short)

            Try
                Dim arAlignmentNames As New ArrayList
                Dim arAlignmentDescriptions As New ArrayList
                Dim liIndexer As Integer
                priAlignmentCount = 0
                'Load the Xml file into the XMLDoc
                Me.XmlFile = pvsXmlFileName
                'Get the root from the XmlDoc
                Dim rootNode As XmlElement = Me.XmlDoc.DocumentElement
                'Make a NamespaceManager object and add our
                'namespaces to the object in case the LandXML namespace Is present
                Dim nsmgr As New XmlNamespaceManager(Me.XmlDoc.NameTable)
                nsmgr.AddNamespace("lx", rootNode.GetNamespaceOfPrefix(""))
                'use SelectNodes to get all the Alignment elements
                Dim nodes As XmlNodeList = _
                    rootNode.SelectNodes("//lx:Alignment", nsmgr)
                For Each lnNode As XmlNode In nodes
                    ' A missing name attribute throws here and fails the whole listing. Names are
                    ' not de-duplicated, so two Alignments sharing a name both appear.
                    arAlignmentNames.Add(lnNode.Attributes.GetNamedItem("name").Value)
                    ' An absent desc falls back to the name, so the description list keeps one
                    ' entry per name. A desc that is present but empty is kept as an empty string,
                    ' whereas ListAlignments2 replaces an empty desc with the name as well.
                    If lnNode.Attributes.GetNamedItem("desc") Is Nothing Then
                        arAlignmentDescriptions.Add(lnNode.Attributes.GetNamedItem("name").Value)
                    Else
                        arAlignmentDescriptions.Add(lnNode.Attributes.GetNamedItem("desc").Value)
                    End If
                Next
                ' With no alignments the upper bound is -1, which ReDim turns into a zero-length
                ' array without error; the copy loop below then does not run.
                ReDim prsAlignmentNamesV(arAlignmentNames.Count - 1) 'dimension the arrays 0 based
                ReDim prsAlignmentDescriptionsV(arAlignmentNames.Count - 1) 'dimension the arrays 0 based
                For liIndexer = 0 To arAlignmentNames.Count - 1 '0 based arrar
                    prsAlignmentNamesV(liIndexer) = arAlignmentNames.Item(liIndexer).ToString
                    prsAlignmentDescriptionsV(liIndexer) = arAlignmentDescriptions.Item(liIndexer).ToString
                Next
                ' The count is assigned to a Short, so more than 32767 alignments would overflow
                ' and be reported through the general error branch.
                priAlignmentCount = (arAlignmentNames.Count)
            Catch xe As XmlException
                Throw New System.Exception("XML Error in ListAlignments:" & xe.Message)
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Produces the same outputs as ListAlignments by streaming the file with an XmlReader
        ''' instead of loading a DOM, leaving XmlDoc and XmlFile untouched. It steps into Alignments
        ''' elements and reads Alignment elements, and it skips every other element whole.
        ''' Alignments nested inside other elements are therefore not found, and the root's name is
        ''' not checked.
        ''' </summary>
        Public Sub ListAlignments2(ByVal pvsXmlFileName As String, ByRef prsAlignmentNamesV() As String, ByRef prsAlignmentDescriptionsV() As String, ByRef priAlignmentCount As Short)
            Dim ArAlignmentNames As New ArrayList
            Dim ArAlignmentDescriptions As New ArrayList
            Dim lbMoreNodes As Boolean

            Dim lxsReaderSetting As New XmlReaderSettings()
            Dim lxrXmlReader As XmlReader = Nothing
            Dim lsAlignmentName As String
            Dim lsAlignmentDesc As String
            Dim liIndexer As Integer

            Try
                'defaults to set: XmlReaderSettings will have defaults that you want to accept or change
                With lxsReaderSetting
                    .IgnoreComments = True         'ignore comment nodes
                    .IgnoreWhitespace = True       'ignore whitespace
                End With 'end of XmlReaderSetting defaults changes

                'create an instance of the XmlTextReader from the static method Create (.net > 1.1)
                lxrXmlReader = XmlReader.Create(pvsXmlFileName, lxsReaderSetting)

                'sits on the doc level pointing to the higest level element at the
                'beginning of the file; in the end, it will be on the end of file marker
                lxrXmlReader.MoveToContent() 'set to the first element
                ' MoveToContent leaves the reader on the root start tag. This Read steps inside,
                ' to the root's first child, so the root element itself never reaches the Select
                ' below.
                lbMoreNodes = lxrXmlReader.Read() 'This seems to initialize the reader

                'Set up for a loop using the current position as a navifation pointer in the xml doc
                While lbMoreNodes
                    ' Each branch advances the reader once, by Read or by Skip, but only Read
                    ' updates lbMoreNodes. When a Skip reaches the end of input, the next pass
                    ' lands in Case Else, whose Read returns False and ends the loop.
                    Select Case lxrXmlReader.NodeType
                        Case XmlNodeType.Element
                            'the reader is pointing to an Element node
                            If lxrXmlReader.Name = "Alignments" Then
                                'Found the parent node; keep looking for the children
                                'because there is no text there
                                lbMoreNodes = lxrXmlReader.Read()
                            ElseIf lxrXmlReader.Name = "Alignment" Then
                                'Found an Alignment Node
                                'see if there are any attributes
                                If lxrXmlReader.HasAttributes Then
                                    ' Item returns Nothing for a missing attribute. An Alignment
                                    ' with attributes but no name adds Nothing, whose ToString in
                                    ' the copy loop raises the wrapped error. An Alignment with no
                                    ' attributes at all is skipped and not listed.
                                    lsAlignmentName = lxrXmlReader.Item("name") 'use the item's name to pluck out its current value
                                    lsAlignmentDesc = lxrXmlReader.Item("desc")
                                    ArAlignmentNames.Add(lsAlignmentName)
                                    ' VB string comparison with "" treats Nothing as empty, so a
                                    ' missing desc and an empty desc both fall back to the name.
                                    If lsAlignmentDesc = "" Then
                                        'No description so put in a name value
                                        ArAlignmentDescriptions.Add(lsAlignmentName)
                                    Else
                                        'put in the found description
                                        ArAlignmentDescriptions.Add(lsAlignmentDesc)
                                    End If
                                End If
                                'Skip all the children
                                'By skipping all the children, the reader should be pointing
                                '  at the next Alignment element
                                lxrXmlReader.Skip()
                            Else
                                'Not interested in processing the element
                                lxrXmlReader.Skip()
                            End If
                        ' Steps over end tags, text and other non-element nodes one at a time;
                        ' this branch is also what moves the reader past the closing Alignments
                        ' tag.
                        Case Else
                            'Not interested in processing the node
                            lbMoreNodes = lxrXmlReader.Read()
                    End Select
                End While
                ' The reader is closed again in Finally; a second Close on an XmlReader has no
                ' further effect.
                lxrXmlReader.Close()

                ' Same zero-length handling as ListAlignments when nothing is found.
                ReDim prsAlignmentNamesV(ArAlignmentNames.Count - 1) 'dimension the arrays 0 based
                ReDim prsAlignmentDescriptionsV(ArAlignmentNames.Count - 1) 'dimension the arrays 0 based

                For liIndexer = 0 To ArAlignmentNames.Count - 1 '0 based arrar
                    prsAlignmentNamesV(liIndexer) = ArAlignmentNames.Item(liIndexer).ToString
                    prsAlignmentDescriptionsV(liIndexer) = ArAlignmentDescriptions.Item(liIndexer).ToString
                Next
                priAlignmentCount = (ArAlignmentNames.Count)

            Catch xe As XmlException
                Throw New System.Exception("XML Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & xe.Message)
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            Finally
                If lxrXmlReader IsNot Nothing Then lxrXmlReader.Close()
            End Try

        End Sub

#End Region

#Region " Get and List Surfaces "

        ''' <summary>
        ''' Writes one surface to a text file. The output is a **POINTS block of
        ''' "id,second,first,third" lines, then a line holding a single space, then a **FACES block
        ''' of comma-separated vertex ids. The surface is found by exact name among Surface elements
        ''' anywhere in the tree, through the recursive SelectNodes, and only the first match is
        ''' used. Pnts and Faces are read by position, as the first and second children of
        ''' Definition.
        ''' </summary>
        Public Sub GetSurface(ByVal pvsXmlFileName As String, ByVal pvsOutputFileName As String, ByVal pvsSurfaceName As String)
            Dim OutFile As StreamWriter = Nothing

            Try
                Dim lsOutputFileName As String = ""
                lsOutputFileName = pvsOutputFileName
                ' The output file is created, and truncated if it already exists, before the XML
                ' is loaded. A bad input path or a missing surface therefore still leaves an empty
                ' or partly written output file.
                OutFile = New StreamWriter(lsOutputFileName)
                Dim arSurfaceNames As ArrayList
                Dim liIndexer1 As Integer
                Dim bSurfaceFound, bSurfaceDefFound As Boolean
                Dim lsSurfaceID, lsPoint3D, lsOutLine As String

                'Load the Xml file into the XMLDoc
                Me.XmlFile = pvsXmlFileName
                'Get the root from the XmlDoc
                Dim rootNode As XmlElement = Me.XmlDoc.DocumentElement
                'Make a NamespaceManager object and add our
                'namespaces to the object in case the LandXML namespace Is present
                Dim nsmgr As New XmlNamespaceManager(Me.XmlDoc.NameTable)
                nsmgr.AddNamespace("lx", rootNode.GetNamespaceOfPrefix(""))

                Dim lsPointList() As String
                Dim lsFaceList() As String

                'Find the correct Surface
                bSurfaceFound = False
                'use SelectNodes to get all the Surface elements

                arSurfaceNames = Me.SelectNodes(rootNode, "Surface")

                ' Surfaces are checked in document order. Each one visited before the match must
                ' carry a name attribute, or the lookup throws.
                For Each lnSurface As XmlNode In arSurfaceNames
                    If lnSurface.Attributes.GetNamedItem("name").Value = pvsSurfaceName Then
                        bSurfaceFound = True
                        bSurfaceDefFound = False
                        'Find the correct Defintion
                        For liIndexer1 = 0 To lnSurface.ChildNodes.Count - 1
                            ' The Exit For inside this block stops the child scan at the first
                            ' Definition, and the check after this loop then leaves the surface
                            ' loop too.
                            If lnSurface.ChildNodes(liIndexer1).Name = "Definition" Then
                                bSurfaceDefFound = True
                                Dim lnDef As XmlNode = lnSurface.ChildNodes(liIndexer1)
                                'The indices depend on the schema!!!!
                                If lnDef.HasChildNodes Then
                                    OutFile.WriteLine("**POINTS")
                                    ' ChildNodes(0) is treated as Pnts whatever its name.
                                    ' XmlDocument.Load drops whitespace-only text by default, so
                                    ' indentation does not shift the index, but a comment or
                                    ' another element placed first would.
                                    Dim ilsPoints As XmlNodeList = lnDef.ChildNodes(0).ChildNodes

                                    For Each lnPoint As XmlNode In ilsPoints
                                        lsSurfaceID = lnPoint.Attributes.GetNamedItem("id").Value
                                        lsPoint3D = lnPoint.InnerText.Trim
                                        lsPointList = lsPoint3D.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)

                                        ' The coordinate text is written as it appears in the
                                        ' file, not reparsed, with the first two values swapped:
                                        ' <P id="7">5000.0 2000.0 100.5</P> becomes
                                        ' 7,2000.0,5000.0,100.5. A point with fewer than three
                                        ' values raises an index error.
                                        lsOutLine = lsSurfaceID & "," & _
                                                                    lsPointList(1) & "," & _
                                                                    lsPointList(0) & "," & _
                                                                    lsPointList(2)
                                        OutFile.WriteLine(lsOutLine)
                                    Next
                                    ' The separator line holds one space character rather than
                                    ' being empty.
                                    OutFile.WriteLine(" ")

                                    OutFile.WriteLine("**FACES")
                                    ' ChildNodes(1) is treated as Faces. For a Definition with a
                                    ' single child, the indexer yields Nothing and this line fails
                                    ' after the points block has already been written.
                                    Dim ilsFaces As XmlNodeList = lnDef.ChildNodes(1).ChildNodes
                                    For Each lnFaces As XmlNode In ilsFaces
                                        ' Only F elements are written; other children of Faces are
                                        ' passed over.
                                        If lnFaces.Name = "F" Then
                                            lsPoint3D = lnFaces.InnerText.Trim
                                            lsFaceList = lsPoint3D.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                                            If lsFaceList.Length < 3 Then
                                                MsgBox("Not Enough Points to make a Face")
                                            End If
                                            ' Only the first three ids are written and any further
                                            ' values on a face are dropped; for example, <F>1 2
                                            ' 3</F> gives 1,2,3.
                                            lsOutLine = lsFaceList(0) & "," & _
                                                        lsFaceList(1) & "," & _
                                                        lsFaceList(2)
                                            OutFile.WriteLine(lsOutLine)
                                        End If
                                    Next
                                    Exit For
                                Else
                                    Throw New Exception("No <Pnts> or <Faces> in Surface " & pvsSurfaceName & " <Definition>")
                                End If
                            End If
                        Next
                        ' A matching Surface with no Definition child is an error; the search does
                        ' not go on to a later Surface with the same name.
                        If bSurfaceDefFound Then
                            Exit For
                        Else
                            Throw New Exception("No <Definition> in <Surface>" & pvsSurfaceName & "</Surface>")
                        End If
                    End If
                Next
                ' Closed before the not-found check, so whatever was written is flushed to disk
                ' even when the method then throws.
                OutFile.Close()

                If Not bSurfaceFound Then
                    Throw New Exception("No <Surface> " & pvsSurfaceName & " in " & pvsXmlFileName)
                End If
            Catch xe As XmlException
                Throw New System.Exception("XML Error in GetSurface:" & xe.Message)
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            Finally
                If OutFile IsNot Nothing Then OutFile.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Streams the file with an XmlReader to write the same output format as GetSurface without
        ''' building a DOM. It relies on element order: after finding the named Surface, it expects
        ''' Definition's first child to be Pnts holding only P elements, followed directly by Faces.
        ''' The scan stops at the first &lt;/Faces&gt; reached, so later surfaces are not read.
        ''' </summary>
        Public Sub GetSurface2(ByVal pvsXmlFileName As String, ByVal pvsOutputFileName As String, ByVal pvsSurfaceName As String)
            Dim OutFile As StreamWriter = Nothing
            Dim lxrXmlReader As XmlReader = Nothing

            Try
                Dim lsOutputFileName As String = ""
                Dim lsSurfaceID, lsPoint3D, lsOutLine As String
                Dim lsPointList() As String
                Dim lsFaceList() As String
                Dim lxsReaderSetting As New XmlReaderSettings()
                lsOutputFileName = pvsOutputFileName
                ' As in GetSurface, the output file is created before any input is read.
                OutFile = New StreamWriter(lsOutputFileName)
                Dim lbSurfaceDefFound As Boolean
                Dim bSurfaceFound, lbMoreNodes As Boolean

                'Find the correct Surface
                lbSurfaceDefFound = False
                bSurfaceFound = False

                'defaults to set: XmlReaderSettings will have defaults that you want to accept or change
                With lxsReaderSetting
                    .IgnoreComments = True         'ignore comment nodes
                    .IgnoreWhitespace = True       'ignore whitespace
                End With 'end of XmlReaderSetting defaults changes

                'create an instance of the XmlTextReader from the static method Create (.net > 1.1)
                lxrXmlReader = XmlReader.Create(pvsXmlFileName, lxsReaderSetting)

                'sits on the doc level pointing to the higest level element at the
                'beginning of the file; in the end, it will be on the end of file marker
                lxrXmlReader.MoveToContent() 'set to the first element
                ' Steps past the root start tag so that the loop sees the root's children.
                lbMoreNodes = lxrXmlReader.Read() 'This seems to initialize the reader

                'Set up for a loop using the current position as a navifation pointer in the xml doc
                While lbMoreNodes
                    Select Case lxrXmlReader.NodeType
                        Case XmlNodeType.Element
                            'the reader is pointing to an Element node
                            If lxrXmlReader.Name = "Surfaces" Then
                                'Found the parent node; keep looking for the children
                                'because there is no text there
                                lbMoreNodes = lxrXmlReader.Read()
                            ElseIf lxrXmlReader.Name = "Surface" Then
                                'check the current node for the required surface name
                                lsSurfaceID = lxrXmlReader.Item("name")
                                ' The name comparison is exact; a Surface with any other name is
                                ' skipped whole by Skip.
                                If lsSurfaceID = pvsSurfaceName Then
                                    bSurfaceFound = True
                                    'Read until the end element to look for the Defintion element
                                    If lxrXmlReader.ReadToDescendant("Definition") Then
                                        ' ReadToDescendant searches only inside the current
                                        ' Surface. When it finds nothing, no error is raised and
                                        ' scanning carries on, whereas GetSurface throws for a
                                        ' missing Definition.
                                        lbSurfaceDefFound = True
                                        ' Read moves from the Definition start tag to its first
                                        ' child, which must be Pnts for anything to be written.
                                        lbMoreNodes = lxrXmlReader.Read()
                                        'it should be at the first child of the Definition element
                                        'check to see if there is a Pnts element; if not error
                                        If lbMoreNodes Then
                                            ' If the first child is not Pnts, nothing is written
                                            ' for this surface and the outer loop resumes from
                                            ' that node.
                                            If lxrXmlReader.Name = "Pnts" Then
                                                OutFile.WriteLine("**POINTS")
                                                'found Pnts so skip over to the Pnts'first child
                                                lbMoreNodes = lxrXmlReader.Read()
                                                ' The loop continues while the current node's name
                                                ' is P. Each ReadInnerXml leaves the reader on the
                                                ' node after </P>, so every pass moves forward, and
                                                ' the loop ends at </Pnts>, whose name is not P.
                                                Do While lxrXmlReader.Name = "P"
                                                    If lxrXmlReader.NodeType = XmlNodeType.Element Then
                                                        lsSurfaceID = lxrXmlReader.Item("id")
                                                        ' The id has to be read before ReadInnerXml, because
                                                        ' that call moves the reader off the element and its
                                                        ' attributes.
                                                        lsPoint3D = lxrXmlReader.ReadInnerXml.Trim
                                                        lsPointList = lsPoint3D.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)

                                                        lsOutLine = lsSurfaceID & "," & _
                                                                                        lsPointList(1) & "," & _
                                                                                        lsPointList(0) & "," & _
                                                                                        lsPointList(2)
                                                        OutFile.WriteLine(lsOutLine)
                                                    End If
                                                Loop

                                                'lxrXmlReader will be pointing at the end element </Pnts>; skip and get next
                                                lbMoreNodes = lxrXmlReader.Read()
                                                ' The **FACES header is written even when no Faces
                                                ' element follows.
                                                OutFile.WriteLine(" ")
                                                OutFile.WriteLine("**FACES")

                                                ' Faces must come directly after </Pnts>; with
                                                ' anything in between, no face lines are written.
                                                If lxrXmlReader.Name = "Faces" Then
                                                    lbMoreNodes = lxrXmlReader.Read()
                                                    ' The inner loop shares lbMoreNodes with the outer
                                                    ' While. Setting it False at </Faces> ends both
                                                    ' loops, and the rest of the file is not scanned.
                                                    Do While lbMoreNodes
                                                        If lxrXmlReader.NodeType = XmlNodeType.Element Then
                                                            If lxrXmlReader.Name = "F" Then
                                                                ' As with points, ReadInnerXml both returns the face
                                                                ' text and moves the reader past </F>.
                                                                lsPoint3D = lxrXmlReader.ReadInnerXml.Trim
                                                                lsFaceList = lsPoint3D.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                                                                If lsFaceList.Length < 3 Then
                                                                    MsgBox("Not Enough Points to make a Face")
                                                                End If
                                                                lsOutLine = lsFaceList(0) & "," & _
                                                                            lsFaceList(1) & "," & _
                                                                            lsFaceList(2)
                                                                OutFile.WriteLine(lsOutLine)
                                                            End If
                                                        ElseIf lxrXmlReader.NodeType = XmlNodeType.EndElement And lxrXmlReader.Name = "Faces" Then
                                                            ' Reaching </Faces> is how this loop ends.
                                                            lbMoreNodes = False
                                                        End If
                                                    Loop
                                                End If
                                            End If
                                        Else
                                            ' Reached when the Read after the Definition start tag
                                            ' hits the end of input.
                                            Throw New Exception("No <Pnts> or <Faces> in Surface " & pvsSurfaceName & " <Definition>")
                                        End If
                                    End If
                                Else
                                    'Not interested in processing the element
                                    lxrXmlReader.Skip()
                                End If
                            Else
                                'Not interested in processing the element
                                lxrXmlReader.Skip()
                            End If
                        Case Else
                            'Not interested in processing the node
                            lbMoreNodes = lxrXmlReader.Read()
                    End Select
                End While
                ' Closed before the not-found check, so the output is complete on disk when the
                ' exception is raised; Finally closes both again.
                lxrXmlReader.Close()
                OutFile.Close()

                ' This is the only remaining check. A surface that was found but whose Definition
                ' lacks the expected layout yields an empty or partly filled file, with no error.
                If Not bSurfaceFound Then
                    Throw New Exception("No <Surface> " & pvsSurfaceName & " in " & pvsXmlFileName)
                End If
            Catch xe As XmlException
                Throw New System.Exception("XML Error in GetSurface:" & xe.Message)
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            Finally
                If lxrXmlReader IsNot Nothing Then lxrXmlReader.Close()
                If OutFile IsNot Nothing Then OutFile.Close()
            End Try

        End Sub

        ''' <summary>
        ''' Fills caller-supplied references with one surface's points and faces instead of writing
        ''' a file. Faces keep their vertex ids exactly as written in the file. The surface is
        ''' matched by exact name, first match only, as in GetSurface.
        ''' </summary>
        Public Sub GetSurfaceV(ByVal pvsXmlFileName As String, ByVal pvsSurfaceName As String, ByRef proPoints As dalnoNex.Xml.gIGL.GPoint3Ds, ByRef proFaces As dalnoNex.Xml.gIGL.GFaces)

            Try
                ' Replacing the ByRef arguments first means the caller's earlier collections are
                ' not modified. If parsing fails, the caller holds new empty or partly filled
                ' collections.
                proPoints = New dalnoNex.Xml.gIGL.GPoint3Ds
                proFaces = New dalnoNex.Xml.gIGL.GFaces
                Dim liIndexer1 As Integer
                Dim bSurfaceFound, bSurfaceDefFound As Boolean
                Dim lsSurfaceID, lsCoords As String
                Dim lsCoordList(), lsFaceList() As String
                Dim lPnt As dalnoNex.Xml.gIGL.GPoint3D
                Dim lFace As dalnoNex.Xml.gIGL.GFace

                'Load the Xml file into the XMLDoc
                Me.XmlFile = pvsXmlFileName
                'Get the root from the XmlDoc
                Dim rootNode As XmlElement = Me.XmlDoc.DocumentElement
                'Make a NamespaceManager object and add our
                'namespaces to the object in case the LandXML namespace Is present
                Dim nsmgr As New XmlNamespaceManager(Me.XmlDoc.NameTable)
                nsmgr.AddNamespace("lx", rootNode.GetNamespaceOfPrefix(""))

                Dim unNodes As XmlNodeList = _
                    rootNode.SelectNodes("//lx:Units", nsmgr)
                ' The unit check runs only when a Units element with at least one child is present.
                If unNodes.Count > 0 AndAlso unNodes(0).HasChildNodes Then
                    Dim lnUnit As XmlNode = unNodes(0).ChildNodes(0)
                    If lnUnit.Attributes.GetNamedItem("linearUnit").Value = "meter" Then
                    End If
                End If

                'Find the correct Surface
                bSurfaceFound = False
                'use SelectNodes to get all the Surface elements
                Dim nodes As XmlNodeList = _
                    rootNode.SelectNodes("//lx:Surface", nsmgr)
                ' Same first-match search as GetSurface, but through XPath //lx:Surface. It
                ' depends on the lx binding made above and finds Surface elements in the root's
                ' default namespace.
                For Each lnSurface As XmlNode In nodes
                    If lnSurface.Attributes.GetNamedItem("name").Value = pvsSurfaceName Then
                        bSurfaceFound = True
                        bSurfaceDefFound = False
                        'Find the correct Defintion
                        For liIndexer1 = 0 To lnSurface.ChildNodes.Count - 1
                            If lnSurface.ChildNodes(liIndexer1).Name = "Definition" Then
                                bSurfaceDefFound = True
                                Dim lnDef As XmlNode = lnSurface.ChildNodes(liIndexer1)
                                'The indices depend on the schema!!!!
                                If lnDef.HasChildNodes Then
                                    ' Points and faces are taken by position, as the first and
                                    ' second children of Definition, as in GetSurface.
                                    Dim lnPoints As XmlNodeList = lnDef.ChildNodes(0).ChildNodes
                                    For Each lnPoint As XmlNode In lnPoints
                                        lsSurfaceID = lnPoint.Attributes.GetNamedItem("id").Value
                                        lsCoords = lnPoint.InnerText
                                        lsCoordList = lsCoords.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                                        ' Parsing uses the invariant culture, so 5000.25 reads the
                                        ' same under any regional setting, and the first two
                                        ' values are swapped as in the file exports. The text is
                                        ' not trimmed, but empty entries are removed, so extra
                                        ' spaces do not matter.
                                        lPnt = New dalnoNex.Xml.gIGL.GPoint3D(Double.Parse(lsCoordList(1), System.Globalization.CultureInfo.InvariantCulture), _
                                                                                    Double.Parse(lsCoordList(0), System.Globalization.CultureInfo.InvariantCulture), _
                                                                                    Double.Parse(lsCoordList(2), System.Globalization.CultureInfo.InvariantCulture))
                                        proPoints.Add(lPnt)
                                    Next
                                    ' Unlike GetSurface, every child of Faces becomes a face, not
                                    ' only F elements; a child with non-numeric content raises a
                                    ' conversion error.
                                    Dim lnFacess As XmlNodeList = lnDef.ChildNodes(1).ChildNodes
                                    For Each lnFace As XmlNode In lnFacess
                                        lsCoords = lnFace.InnerText
                                        lsFaceList = lsCoords.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                                        ' CInt rounds, so a non-integer id such as 2.5 converts to
                                        ' 2 rather than failing.
                                        lFace = New dalnoNex.Xml.gIGL.GFace(CInt(lsFaceList(0)), _
                                                                                    CInt(lsFaceList(1)), _
                                                                                    CInt(lsFaceList(2)))
                                        proFaces.Add(lFace)
                                    Next
                                    Exit For
                                Else
                                    Throw New Exception("No <Pnts> or <Faces> in Surface " & pvsSurfaceName & " <Definition>")
                                End If
                            End If
                        Next
                        ' Throws for a matching Surface with no Definition; by this point
                        ' proPoints and proFaces have already been replaced with empty
                        ' collections.
                        If Not bSurfaceDefFound Then
                            Throw New Exception("No <Definition> in <Surface>" & pvsSurfaceName & "</Surface>")
                        End If
                    End If
                Next
                If Not bSurfaceFound Then
                    Throw New Exception("No <Surface> " & pvsSurfaceName & " in " & pvsXmlFileName)
                End If
            Catch xe As XmlException
                Throw New System.Exception("XML Error in GetSurfaceV: " & xe.Message)
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Lists the name and surfType of each Definition that passes the type filter, searching
        ''' Surface elements anywhere in the tree with the recursive SelectNodes. The filter
        ''' compares surfType exactly with pvsSurfaceType, which defaults to TIN, and ALL matches
        ''' every Definition. A Surface with two matching Definition children appears twice.
        ''' </summary>
        Public Sub ListSurfaces(ByVal pvsXmlFileName As String, ByRef prsSurfaceNames() As String, ByRef prsSurfaceTypes() As String, ByRef priSurfaceCount As Short, Optional ByVal pvsSurfaceType As String = "TIN")

            Try
                'Load the Xml file into the XMLDoc
                Dim arSurfaceNames As New ArrayList
                Dim arSurfaceTypes As New ArrayList
                Dim lxElement As XmlElement
                Dim lnSurface, lnDefinition As XmlNode
                Dim liIndexer1 As Integer
                Dim oSchemaSet As New XmlSchemaSet
                Dim bSurfaceDefFound As Boolean
                ' Set to 0 first, so a failure before the end leaves the count at 0.
                priSurfaceCount = 0

                Me.XmlFile = pvsXmlFileName
                'Get the root from the XmlDoc
                lxElement = Me.XmlDoc.DocumentElement
                'Make a NamespaceManager object and add our
                'namespaces to the object in case the LandXML namespace Is present
                Dim nsmgr As New XmlNamespaceManager(Me.XmlDoc.NameTable)
                nsmgr.AddNamespace("lx", lxElement.GetNamespaceOfPrefix(""))
                ' This SelectNodes is the private recursive helper returning an ArrayList, not
                ' XmlNode.SelectNodes. It matches on element name without regard to namespace.
                Dim nodes = SelectNodes(lxElement, "Surface")

                'for all Surface nodes
                For Each lnSurface In nodes
                    bSurfaceDefFound = False
                    ' Every child is examined, so all Definition children of a Surface are
                    ' considered, not just the first.
                    For liIndexer1 = 0 To lnSurface.ChildNodes.Count - 1
                        If lnSurface.ChildNodes.Item(liIndexer1).Name = "Definition" Then
                            bSurfaceDefFound = True
                            lnDefinition = lnSurface.ChildNodes.Item(liIndexer1)
                            ' OrElse stops before reading surfType when the filter is ALL.
                            ' Otherwise, a Definition without surfType raises a null reference and
                            ' fails the whole listing.
                            If pvsSurfaceType = "ALL" OrElse lnDefinition.Attributes.GetNamedItem("surfType").Value = pvsSurfaceType Then
                                arSurfaceNames.Add(lnSurface.Attributes.GetNamedItem("name").Value)
                                Try
                                    ' Comparing with Nothing treats it as an empty string, so an
                                    ' empty surfType is listed as Unknown. A missing surfType,
                                    ' which can only get this far under ALL, throws inside this
                                    ' Try and is caught below, also giving Unknown.
                                    If lnDefinition.Attributes.GetNamedItem("surfType").Value <> Nothing Then
                                        arSurfaceTypes.Add(lnDefinition.Attributes.GetNamedItem("surfType").Value)
                                    Else
                                        arSurfaceTypes.Add("Unknown")
                                    End If
                                Catch ex As Exception
                                    arSurfaceTypes.Add("Unknown")
                                End Try
                            End If
                        End If
                    Next
                Next

                ' The type array is sized from the name count; both lists are added to together
                ' above, so they stay parallel.
                ReDim prsSurfaceNames(arSurfaceNames.Count - 1) 'dimension the arrays 0 based
                ReDim prsSurfaceTypes(arSurfaceNames.Count - 1) 'dimension the arrays 0 based

                For liIndexer1 = 0 To arSurfaceNames.Count - 1 '0 based array
                    prsSurfaceNames(liIndexer1) = arSurfaceNames.Item(liIndexer1).ToString
                    prsSurfaceTypes(liIndexer1) = arSurfaceTypes.Item(liIndexer1).ToString
                Next
                priSurfaceCount = (arSurfaceNames.Count)
            Catch xe As XmlException
                Throw New System.Exception("ListSurfaces: XML Error :" & xe.Message)
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Streams the file to produce the same lists as ListSurfaces. Only the first Definition
        ''' found at any depth inside each Surface is read. Surface elements are reached only
        ''' through the root or a chain of Surfaces elements, and the root's name is not checked.
        ''' </summary>
        Public Sub ListSurfaces2(ByVal pvsXmlFileName As String, ByRef prsSurfaceNames() As String, ByRef prsSurfaceTypes() As String, ByRef priSurfaceCount As Short, Optional ByVal pvsSurfaceType As String = "TIN")
            Dim arSurfaceNames As New ArrayList
            Dim arSurfaceTypes As New ArrayList
            Dim lbMoreNodes As Boolean
            Dim lxsReaderSetting As New XmlReaderSettings()
            Dim lxrXmlReader As XmlReader = Nothing
            Dim lsSurfacename As String
            Dim lsSurfaceType As String
            Dim liIndexer1 As Integer

            Try
                With lxsReaderSetting
                    .IgnoreComments = True         'ignore comment nodes
                    .IgnoreWhitespace = True       'ignore whitespace
                End With 'end of XmlReaderSetting defaults changes
                priSurfaceCount = 0
                Dim arSurfaceNodesToSkip As New ArrayList
                'create an instance of the XmlTextReader from the static method Create (.net > 1.1)
                lxrXmlReader = XmlReader.Create(pvsXmlFileName, lxsReaderSetting)

                'sits on the doc level pointing to the higest level element at the
                'beginning of the file; in the end, it will be on the end of file marker
                lxrXmlReader.MoveToContent() 'set to the first element
                lbMoreNodes = lxrXmlReader.Read() 'This seems to initialize the reader

                'Set up for a loop using the current position as a navifation pointer in the xml doc
                While lbMoreNodes
                    Select Case lxrXmlReader.NodeType
                        Case XmlNodeType.Element
                            'the reader is pointing to an Element node
                            If lxrXmlReader.Name = "Surfaces" Then
                                'Found the parent node; keep looking for the children
                                'because there is no text there
                                lbMoreNodes = lxrXmlReader.Read()
                            ElseIf lxrXmlReader.Name = "Surface" Then
                                ' The name is read while the reader is still on the Surface start
                                ' tag; after ReadToDescendant moves on, that element's attributes
                                ' are no longer available.
                                lsSurfacename = lxrXmlReader.Item("name")
                                ' A Surface without a Definition is not listed; the Else branch
                                ' then reads on from wherever ReadToDescendant left the reader.
                                If lxrXmlReader.ReadToDescendant("Definition") Then

                                    lsSurfaceType = lxrXmlReader.Item("surfType")
                                    ' Item returns Nothing for a missing surfType, and Nothing
                                    ' does not equal a non-empty filter value. Such a Surface is
                                    ' therefore listed only under ALL, as Unknown, where
                                    ' ListSurfaces would throw for it.
                                    If pvsSurfaceType = "ALL" Or lsSurfaceType = pvsSurfaceType Then
                                        arSurfaceNames.Add(lsSurfacename)
                                        If lsSurfaceType <> Nothing Then
                                            arSurfaceTypes.Add(lsSurfaceType)
                                        Else
                                            arSurfaceTypes.Add("Unknown")
                                        End If
                                    End If

                                    'Skip the Definition element and its children
                                    lxrXmlReader.Skip()
                                Else
                                    lbMoreNodes = lxrXmlReader.Read()
                                End If
                            Else
                                'Not interested in processing the element
                                lxrXmlReader.Skip()
                            End If
                        Case Else
                            'Not interested in processing the node
                            lbMoreNodes = lxrXmlReader.Read()
                    End Select
                End While 'moving through the xml doc
                ' Closed here and again in Finally; the second Close has no further effect.
                lxrXmlReader.Close()

                ' With no matches, both arrays come back with zero length and the count is 0.
                ReDim prsSurfaceNames(arSurfaceNames.Count - 1) 'dimension the arrays 0 based
                ReDim prsSurfaceTypes(arSurfaceNames.Count - 1) 'dimension the arrays 0 based

                For liIndexer1 = 0 To arSurfaceNames.Count - 1 '0 based array
                    prsSurfaceNames(liIndexer1) = arSurfaceNames.Item(liIndexer1).ToString
                    prsSurfaceTypes(liIndexer1) = arSurfaceTypes.Item(liIndexer1).ToString
                Next
                priSurfaceCount = (arSurfaceNames.Count)
            Catch xe As XmlException
                Throw New System.Exception("XML Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & xe.Message)
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            Finally
                If lxrXmlReader IsNot Nothing Then lxrXmlReader.Close()
            End Try

        End Sub

#End Region

#End Region

#Region " Private Methods "

#Region " Node Selection (Recursive Functions) "

        ''' <summary>
        ''' Collects every element named pvsTag below prxRoot, depth first in document order, and
        ''' does not return prxRoot itself. A matching node is added but not searched further, so a
        ''' pvsTag element nested inside another is not returned: with
        ''' &lt;Surfaces&gt;&lt;Surface&gt;&lt;Surface/&gt;&lt;/Surface&gt;&lt;/Surfaces&gt;, only
        ''' the outer Surface comes back. Comparison uses Name, so a prefixed element does not match
        ''' an unprefixed tag.
        ''' </summary>
        Private Function SelectNodes(ByRef prxRoot As XmlElement, ByVal pvsTag As String) As ArrayList
            Try
                Dim laNodes As New ArrayList
                ' For a root with no children the result is an empty list, not Nothing, so callers
                ' can loop over it directly.
                If prxRoot.HasChildNodes Then
                    For Each lxNode As XmlNode In prxRoot.ChildNodes
                        If lxNode.Name = pvsTag Then
                            laNodes.Add(lxNode)
                        Else
                            ' Non-matching children go to SelectMoNodes, which adds into the same
                            ' list, so the overall order stays document order.
                            Me.SelectMoNodes(laNodes, lxNode, pvsTag)
                        End If
                    Next
                End If
                Return laNodes
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection. _
                   MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try
        End Function

        'This is a re-entrant function
        Private Sub SelectMoNodes(ByRef praNodes As ArrayList, ByRef prxRoot As XmlNode, ByVal pvsTag As String)
            ' Recursive worker for SelectNodes. It appends matches to the shared praNodes list
            ' instead of returning its own, and it follows the same rule of not descending into a
            ' match.
            Try
                If prxRoot.HasChildNodes Then
                    For Each lxNode As XmlNode In prxRoot.ChildNodes
                        If lxNode.Name = pvsTag Then
                            praNodes.Add(lxNode)
                        Else
                            ' The HasChildNodes check skips leaf nodes such as text before
                            ' recursing; for them the call would add nothing anyway.
                            If lxNode.HasChildNodes Then
                                'recurse
                                Me.SelectMoNodes(praNodes, lxNode, pvsTag)
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection. _
                   MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Sub

#End Region

#Region " Xml to gIGL Object Model Conversions "

#Region " Helper Object Conversions "

        ''' <summary>
        ''' Accepts two or three space-separated numbers and returns a GPoint4D with the first two
        ''' swapped: "5000 2000" gives (2000, 5000), and "5000 2000 10" gives (2000, 5000, 10). Any
        ''' other count, including empty text, throws. Station is not set here; ProcessLine,
        ''' ProcessCurve and ProcessSpiral fill it in for Start and End.
        ''' </summary>
        Private Function ToPoint4DfromAny(ByVal pvsPointXD As String) As dalnoNex.Xml.gIGL.GPoint4D

            Try
                Const lcsDelimiter As Char = " "c
                ' Trim together with RemoveEmptyEntries means leading, trailing and repeated
                ' spaces do not change the count. Only the space character separates values,
                ' though, so numbers divided only by a line break stay in one token and the count
                ' comes out wrong.
                Dim lsPointXD As String = pvsPointXD.Trim
                Dim lsPointList() As String = lsPointXD.Split(New Char() {lcsDelimiter}, StringSplitOptions.RemoveEmptyEntries)
                Dim lPoint As dalnoNex.Xml.gIGL.GPoint4D
                Select Case lsPointList.Length
                    Case 2
                        lPoint = New dalnoNex.Xml.gIGL.GPoint4D(Double.Parse(lsPointList(1), System.Globalization.CultureInfo.InvariantCulture), _
                                                      Double.Parse(lsPointList(0), System.Globalization.CultureInfo.InvariantCulture))
                    Case 3
                        lPoint = New dalnoNex.Xml.gIGL.GPoint4D(Double.Parse(lsPointList(1), System.Globalization.CultureInfo.InvariantCulture), _
                                                      Double.Parse(lsPointList(0), System.Globalization.CultureInfo.InvariantCulture), _
                                                      Double.Parse(lsPointList(2), System.Globalization.CultureInfo.InvariantCulture))
                    Case Else
                        Throw New System.Exception("ToPoint4DfromAny: Unable to convert Point text to Point object")
                End Select

                Return lPoint
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Function

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' Same contract as ToPoint4DfromAny but returns a GPoint3D. ProcessCGPoint uses it, so a
        ''' CgPoint written with two values gets a point built by the two-argument constructor.
        ''' </summary>
        Private Function ToPoint3DfromAny(ByVal pvsPointXD As String) As dalnoNex.Xml.gIGL.GPoint3D

            Try
                Const lcsDelimiter As Char = " "c
                Dim lsPointXD As String = pvsPointXD.Trim
                Dim lsPointList() As String = lsPointXD.Split(New Char() {lcsDelimiter}, StringSplitOptions.RemoveEmptyEntries)
                Dim lPoint As dalnoNex.Xml.gIGL.GPoint3D
                Select Case lsPointList.Length
                    Case 2
                        lPoint = New dalnoNex.Xml.gIGL.GPoint3D(Double.Parse(lsPointList(1), System.Globalization.CultureInfo.InvariantCulture), _
                                                      Double.Parse(lsPointList(0), System.Globalization.CultureInfo.InvariantCulture)) 'ie we got N E
                    Case 3
                        lPoint = New dalnoNex.Xml.gIGL.GPoint3D(Double.Parse(lsPointList(1), System.Globalization.CultureInfo.InvariantCulture), _
                                                      Double.Parse(lsPointList(0), System.Globalization.CultureInfo.InvariantCulture), _
                                                      Double.Parse(lsPointList(2), System.Globalization.CultureInfo.InvariantCulture)) 'ie we got N E Z
                    Case Else
                        Throw New System.Exception("ToPoint3DfromAny: Unable to convert Point text to Point object")
                End Select

                Return lPoint
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' Takes the first two values, swapped, and ignores any further ones; untrimmed text is
        ''' fine because empty entries are removed. Fewer than two values raise an index error,
        ''' wrapped with this method's name.
        ''' </summary>
        Private Function ToPoint2D(ByVal pvsPoint2D As String) As dalnoNex.Xml.gIGL.GPoint2D

            Try
                Const lcsDelimiter As Char = " "c
                Dim lsPoint2D As String = pvsPoint2D
                Dim lsPointList() As String = lsPoint2D.Split(New Char() {lcsDelimiter}, StringSplitOptions.RemoveEmptyEntries)
                Dim lPoint As dalnoNex.Xml.gIGL.GPoint2D
                lPoint = New dalnoNex.Xml.gIGL.GPoint2D(Double.Parse(lsPointList(1), System.Globalization.CultureInfo.InvariantCulture), _
                                              Double.Parse(lsPointList(0), System.Globalization.CultureInfo.InvariantCulture))
                Return lPoint
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Like ToPoint2D but needs at least three values: "5000 2000 10" gives (2000, 5000, 10),
        ''' and extra values are ignored.
        ''' </summary>
        Private Function ToPoint3D(ByVal pvsPoint3D As String) As dalnoNex.Xml.gIGL.GPoint3D

            Try
                Const lcsDelimiter As Char = " "c
                Dim lsPoint3D As String = pvsPoint3D
                Dim lsPointList() As String = lsPoint3D.Split(New Char() {lcsDelimiter}, StringSplitOptions.RemoveEmptyEntries)
                Dim lPoint As dalnoNex.Xml.gIGL.GPoint3D
                lPoint = New dalnoNex.Xml.gIGL.GPoint3D(Double.Parse(lsPointList(1), System.Globalization.CultureInfo.InvariantCulture), _
                                              Double.Parse(lsPointList(0), System.Globalization.CultureInfo.InvariantCulture), _
                                              Double.Parse(lsPointList(2), System.Globalization.CultureInfo.InvariantCulture))
                Return lPoint
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

        ''' <summary>
        ''' Reads the text as consecutive pairs, swapping each pair: "10 20 30 40" gives (20, 10)
        ''' then (40, 30). The loop body runs before its test, so empty text fails on the first
        ''' index, and an odd count fails on the last lone value.
        ''' </summary>
        Private Function ToPointList2D(ByVal pvsPointList2D As String) As dalnoNex.Xml.gIGL.GPointList2D

            Try
                Dim li As Integer = 0
                Dim lPnt2D As dalnoNex.Xml.gIGL.GPoint2D
                Dim lsPointList() As String
                Dim lPntList2D As New dalnoNex.Xml.gIGL.GPointList2D
                lsPointList = pvsPointList2D.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                Do
                    lPnt2D = New dalnoNex.Xml.gIGL.GPoint2D(Double.Parse(lsPointList(li + 1), System.Globalization.CultureInfo.InvariantCulture), _
                                                  Double.Parse(lsPointList(li), System.Globalization.CultureInfo.InvariantCulture))
                    lPntList2D.Add(lPnt2D)
                    li += 2
                Loop While li < lsPointList.Length

                Return lPntList2D
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Same pairing as ToPointList2D, but builds GPoint3D objects through the two-argument
        ''' constructor, so a 2D list can be stored where a GPointList3D is expected.
        ''' </summary>
        Private Function ToPointList3Dfrom2D(ByVal pvsPointList2D As String) As dalnoNex.Xml.gIGL.GPointList3D

            Try
                Dim li As Integer = 0
                Dim lPnt3D As dalnoNex.Xml.gIGL.GPoint3D
                Dim lsPointList() As String
                Dim lPntList3D As New dalnoNex.Xml.gIGL.GPointList3D
                lsPointList = pvsPointList2D.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                Do
                    lPnt3D = New dalnoNex.Xml.gIGL.GPoint3D(Double.Parse(lsPointList(li + 1), System.Globalization.CultureInfo.InvariantCulture), _
                                                  Double.Parse(lsPointList(li), System.Globalization.CultureInfo.InvariantCulture))
                    lPntList3D.Add(lPnt3D)
                    li += 2
                Loop While li < lsPointList.Length

                Return lPntList3D
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Consumes triples, swapping the first two of each: "10 20 5 30 40 6" gives (20, 10, 5)
        ''' then (40, 30, 6). A count that is not a multiple of three fails with an index error on
        ''' the last partial triple, and empty text fails at once.
        ''' </summary>
        Private Function ToPointList3D(ByVal pvsPointList3D As String) As dalnoNex.Xml.gIGL.GPointList3D

            Try
                Dim li As Integer = 0
                Dim lPnt3D As dalnoNex.Xml.gIGL.GPoint3D
                Dim lsPointList() As String
                Dim lPntList3D As New dalnoNex.Xml.gIGL.GPointList3D
                lsPointList = pvsPointList3D.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                Do
                    lPnt3D = New dalnoNex.Xml.gIGL.GPoint3D(Double.Parse(lsPointList(li + 1), System.Globalization.CultureInfo.InvariantCulture), _
                                                  Double.Parse(lsPointList(li), System.Globalization.CultureInfo.InvariantCulture), _
                                                  Double.Parse(lsPointList(li + 2), System.Globalization.CultureInfo.InvariantCulture))
                    lPntList3D.Add(lPnt3D)
                    li += 3
                Loop While li < lsPointList.Length

                Return lPntList3D
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Function

#End Region

#Region " Rotation Conversion "

        ''' <summary>
        ''' Maps LandXML rot text to the gIGL enum, ignoring case and surrounding spaces, so " CW "
        ''' becomes CLOCKWISE. Any other text throws instead of falling back to a default, so a
        ''' Curve or Spiral with an unrecognised rot fails its whole alignment.
        ''' </summary>
        Private Function GiglRotation(ByVal LandXmlRotation As String) As dalnoNex.Xml.gIGL.CGIGL.RotationDirectionEnum

            Try
                Dim lsRotation As String = LandXmlRotation.Trim.ToLower
                Select Case lsRotation
                    Case "cw"
                        Return dalnoNex.Xml.gIGL.CGIGL.RotationDirectionEnum.CLOCKWISE
                    Case "ccw"
                        Return dalnoNex.Xml.gIGL.CGIGL.RotationDirectionEnum.COUNTER_CLOCKWISE
                    Case Else
                        Throw New System.Exception("GiglRotation: Invalid LandXML Rotation value (" & LandXmlRotation & ")")
                End Select
            Catch ex As Exception
                ' Example of the resulting message for rot="left": "Error in
                ' dalnoNex.Xml.LandXML.GImportLandXml.GiglRotation:GiglRotation: Invalid LandXML
                ' Rotation value (left)".
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Function

#End Region

#Region " Document "

        ''' <summary>
        ''' Passes each Alignment child to ProcessAlignment in file order, which fixes the order of
        ''' proDocument.Alignments. Feature children and any other nodes are ignored.
        ''' </summary>
        Private Sub ProcessAlignments(ByRef proDocument As dalnoNex.Xml.gIGL.GDocument, _
                          ByVal pvxAlignments As XmlNode)

            Try
                For Each lxChildNode As XmlNode In pvxAlignments.ChildNodes
                    Select Case lxChildNode.Name
                        Case "Alignment"
                            ProcessAlignment(proDocument, lxChildNode)
                        Case "Feature"
                    End Select
                Next
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Copies an Application element into a new GApplication and sets it on the document,
        ''' replacing any set earlier, so with several Application elements the last one wins. The
        ''' name attribute is required: without it, GetNamedItem returns Nothing and the call fails.
        ''' </summary>
        Private Sub ProcessApplication(ByRef proDocument As dalnoNex.Xml.gIGL.GDocument, _
                      ByVal pvxApplication As XmlNode)

            Try
                Dim lApplication As New dalnoNex.Xml.gIGL.GApplication

                lApplication.name = pvxApplication.Attributes. _
                                        GetNamedItem("name").Value
                ' manufacturer and version are optional; when absent they keep the GApplication
                ' defaults.
                If pvxApplication.Attributes.GetNamedItem("manufacturer") _
                    IsNot Nothing Then
                    lApplication.manufacturer = pvxApplication.Attributes. _
                        GetNamedItem("manufacturer").Value
                End If
                If pvxApplication.Attributes.GetNamedItem("version") _
                    IsNot Nothing Then
                    lApplication.version = pvxApplication.Attributes. _
                        GetNamedItem("version").Value
                End If
                If pvxApplication.HasChildNodes Then
                    ' With several Author children, each one replaces the previous, because
                    ' ProcessAuthor assigns rather than adds.
                    For Each lxChildNode As XmlNode In pvxApplication.ChildNodes
                        Select Case lxChildNode.Name
                            Case "Author"
                                ProcessAuthor(lApplication, lxChildNode)
                        End Select
                    Next
                End If
                proDocument.Application = lApplication 'push the state onto the document

            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Reads the optional company and createdBy attributes into a new GAuthor and assigns it to
        ''' the application; absent attributes leave the GAuthor defaults.
        ''' </summary>
        Private Sub ProcessAuthor(ByRef proApplicaton As dalnoNex.Xml.gIGL.GApplication, _
                                  ByVal prxAuthor As XmlNode)

            Try
                Dim lAuthor As New dalnoNex.Xml.gIGL.GAuthor

                If prxAuthor.Attributes.GetNamedItem("company") _
                    IsNot Nothing Then
                    lAuthor.company = prxAuthor.Attributes. _
                        GetNamedItem("company").Value
                End If
                If prxAuthor.Attributes.GetNamedItem("createdBy") _
                    IsNot Nothing Then
                    lAuthor.createdBy = prxAuthor.Attributes. _
                        GetNamedItem("createdBy").Value
                End If
                proApplicaton.Author = lAuthor
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Sub

#End Region

#Region " Alignment "

        ''' <summary>
        ''' Builds one GAlignment from its attributes and its CoordGeom and Profile children. It
        ''' appends the alignment to the document only after every child has succeeded, so a failure
        ''' leaves no half-built alignment in the list. name is required, and desc falls back to
        ''' name.
        ''' </summary>
        Private Sub ProcessAlignment(ByRef proDocument As dalnoNex.Xml.gIGL.GDocument, _
                          ByVal pvxAlignment As XmlNode)

            Try
                Dim lsLength, lsStaStart, lsDesc As String
                Dim lAlignment As New dalnoNex.Xml.gIGL.GAlignment

                lAlignment.name = pvxAlignment.Attributes.GetNamedItem("name").Value
                If pvxAlignment.Attributes.GetNamedItem("desc") Is Nothing Then
                    lsDesc = pvxAlignment.Attributes.GetNamedItem("name").Value
                Else
                    lsDesc = pvxAlignment.Attributes.GetNamedItem("desc").Value
                End If
                lAlignment.desc = lsDesc
                'setup the GiGL attributes of the alignment other than name and desc
                'length
                If pvxAlignment.Attributes.GetNamedItem("length") IsNot Nothing Then
                    lsLength = pvxAlignment.Attributes.GetNamedItem("length").Value
                    ' A present but blank length is skipped rather than parsed, so length="" does
                    ' not throw; any other text must be a number in invariant-culture form.
                    If lsLength.Trim.Length > 0 Then
                        lAlignment.length = Double.Parse(lsLength, System.Globalization.CultureInfo.InvariantCulture)
                    End If
                End If
                'staStart
                If pvxAlignment.Attributes.GetNamedItem("staStart") IsNot Nothing Then
                    ' staStart seeds every station computed for this alignment's geometry. An
                    ' absent attribute gives 0; a blank one is skipped and leaves whatever
                    ' staStart the new GAlignment holds.
                    lsStaStart = pvxAlignment.Attributes.GetNamedItem("staStart").Value
                    If lsStaStart.Trim.Length > 0 Then
                        lAlignment.staStart = Double.Parse(lsStaStart, System.Globalization.CultureInfo.InvariantCulture)
                    End If
                Else
                    lAlignment.staStart = 0
                End If

                For Each lxChildNode As XmlNode In pvxAlignment.ChildNodes
                    Select Case lxChildNode.Name
                        Case "CoordGeom"
                            ' Each CoordGeom starts again from staStart because ProcessCoordGeom
                            ' copies the value. With two CoordGeom elements, the second restarts
                            ' the stationing instead of continuing from where the first ended.
                            ProcessCoordGeom(lAlignment, lxChildNode, lAlignment.staStart)
                        Case "Profile"
                            ' Profile data is attached to the alignment itself and does not affect
                            ' stationing.
                            ProcessProfile(lAlignment, lxChildNode)
                        Case "Feature"
                    End Select
                Next

                proDocument.Alignments.Add(lAlignment)

            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Dispatches each Profile child by name: ProfAlign goes to ProcessProfAlign and ProfSurf
        ''' to ProcessProfSurf, and other children are ignored. Several Profile elements on one
        ''' alignment all feed the same alignment.
        ''' </summary>
        Private Sub ProcessProfile(ByRef proAlignment As dalnoNex.Xml.gIGL.GAlignment, _
                                      ByVal prxProfile As XmlNode)

            Try
                If prxProfile.HasChildNodes Then
                    For Each lxChildNode As XmlNode In prxProfile.ChildNodes
                        Select Case lxChildNode.Name
                            Case "ProfAlign"
                                ProcessProfAlign(proAlignment, lxChildNode)
                            Case "ProfSurf"
                                ProcessProfSurf(proAlignment, lxChildNode)
                            Case "Feature"
                                'currently not implemented
                        End Select
                    Next
                End If
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Reads the optional name, desc and state attributes of a ProfSurf and collects each
        ''' PntList2D child into the GProfSurf's PointLists in file order. Parsing of the point text
        ''' is left to the GPointList2D constructor.
        ''' </summary>
        Private Sub ProcessProfSurf(ByRef proAlignment As dalnoNex.Xml.gIGL.GAlignment, _
                                         ByVal prxProfAlign As XmlNode)

            Try
                Dim lProfSurf As New dalnoNex.Xml.gIGL.GProfSurf
                If prxProfAlign.Attributes.GetNamedItem("name") _
                    IsNot Nothing Then
                    lProfSurf.name = prxProfAlign.Attributes. _
                        GetNamedItem("name").Value.ToString
                End If

                If prxProfAlign.Attributes.GetNamedItem("desc") _
                    IsNot Nothing Then
                    lProfSurf.desc = prxProfAlign.Attributes. _
                        GetNamedItem("desc").Value.ToString
                End If

                If prxProfAlign.Attributes.GetNamedItem("state") _
                    IsNot Nothing Then
                    lProfSurf.state = prxProfAlign.Attributes. _
                        GetNamedItem("state").Value.ToString
                End If

                If prxProfAlign.HasChildNodes Then
                    For Each lxChildNode As XmlNode In prxProfAlign.ChildNodes
                        'GiGL doesn't support 3 (or greater) dimensional curve lists
                        'so only the PntList2D element is parsed
                        If lxChildNode.Name = "PntList2D" Then
                            Dim lPntList2D As New dalnoNex.Xml.gIGL.GPointList2D(lxChildNode.InnerText)
                            lProfSurf.PointLists.Add(lPntList2D)
                        End If
                    Next
                End If
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Creates a GProfAlign, names it when a name attribute exists, and adds ParaCurve and PVI
        ''' children to one Items list in file order, so the vertical geometry keeps its sequence.
        ''' The result is added to the alignment's ProfAligns even when it has no children.
        ''' </summary>
        Private Sub ProcessProfAlign(ByRef proAlignment As dalnoNex.Xml.gIGL.GAlignment, _
                                         ByVal prxProfAlign As XmlNode)

            Try
                Dim lProfAlign As New dalnoNex.Xml.gIGL.GProfAlign
                'up to now my experience is that there is only
                'one attribute, name for ProfAlign
                If prxProfAlign.Attributes.GetNamedItem("name") _
                    IsNot Nothing Then
                    lProfAlign.name = prxProfAlign.Attributes. _
                        GetNamedItem("name").Value.ToString
                End If

                If prxProfAlign.HasChildNodes Then
                    For Each lxChildNode As XmlNode In prxProfAlign.ChildNodes
                        Select Case lxChildNode.Name
                            Case "ParaCurve"
                                ProcessParaCurve(lProfAlign, lxChildNode)
                            Case "PVI"
                                ProcessPVI(lProfAlign, lxChildNode)
                        End Select
                    Next
                End If
                proAlignment.ProfAligns.Add(lProfAlign)
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Passes the curve's inner text unparsed to GParaCurve together with its length; without a
        ''' length attribute, the length passed is 0, the default for a Double.
        ''' </summary>
        Private Sub ProcessParaCurve(ByRef proProfAlign As dalnoNex.Xml.gIGL.GProfAlign, _
                                         ByVal prxParaCurve As XmlNode)

            Try
                Dim ldLength As Double
                If prxParaCurve.Attributes.GetNamedItem("length") _
                    IsNot Nothing Then
                    ldLength = Double.Parse(prxParaCurve.Attributes. _
                        GetNamedItem("length").Value, System.Globalization.CultureInfo.InvariantCulture)
                End If
                If prxParaCurve.InnerText IsNot Nothing Then
                    Dim lParaCurve As New dalnoNex.Xml.gIGL.GParaCurve(prxParaCurve.InnerText, ldLength)
                    proProfAlign.Items.Add(lParaCurve)
                End If
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Hands the PVI's inner text to the GPVI constructor without parsing it here, then appends
        ''' the result to the same Items list that holds parabolic curves.
        ''' </summary>
        Private Sub ProcessPVI(ByRef proProfAlign As dalnoNex.Xml.gIGL.GProfAlign, _
                                         ByVal prxPVI As XmlNode)

            Try
                Dim lPVI As New dalnoNex.Xml.gIGL.GPVI(prxPVI.InnerText)
                proProfAlign.Items.Add(lPVI)
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Walks the CoordGeom children in file order and passes one running station ByRef to each
        ''' Line, Curve and Spiral handler, which advance it by their length. For example, staStart
        ''' 1000 followed by a Line of length 150 and a Curve of length 78.54 gives stations 1000
        ''' and 1150 for the Line, then 1150 and 1228.54 for the Curve.
        ''' </summary>
        Private Sub ProcessCoordGeom(ByRef proAlignment As dalnoNex.Xml.gIGL.GAlignment, _
                                         ByVal prxCoordGeom As XmlNode, ByVal pvdStationStart As Double)

            Try
                Dim ldStation As Double = pvdStationStart 'need a variable for passing ByRef

                ' Enumerating an XmlNode visits its child nodes, the same as ChildNodes; comments
                ' and other unlisted children match no case.
                For Each lxChildNode As XmlNode In prxCoordGeom
                    Select Case lxChildNode.Name
                        Case "Line"
                            ProcessLine(proAlignment, lxChildNode, ldStation)
                        Case "Curve"
                            ProcessCurve(proAlignment, lxChildNode, ldStation)
                        Case "Spiral"
                            ProcessSpiral(proAlignment, lxChildNode, ldStation)
                    End Select
                Next

            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Sub

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' Builds a GLine from length, dir and its Start and End children, and adds it to the
        ''' alignment's CoordGeom. Start takes the station current on arrival, and End adds the
        ''' line's length to the shared station, so stationing advances only when an End child
        ''' exists. If End came before Start in the file, Start would receive the already advanced
        ''' station.
        ''' </summary>
        Private Sub ProcessLine(ByRef proAlignment As dalnoNex.Xml.gIGL.GAlignment, _
                                         ByVal prxLine As XmlNode, ByRef prdStation As Double)
            Try
                Dim lLine As New dalnoNex.Xml.gIGL.GLine
                Dim lsLength, lsDirection As String

                If prxLine.Attributes.GetNamedItem("length") _
                    IsNot Nothing Then
                    lsLength = prxLine.Attributes. _
                                               GetNamedItem("length").Value
                    ' A blank length is skipped; the station then advances by whatever Length the
                    ' new GLine holds.
                    If lsLength.Trim.Length > 0 Then
                        lLine.Length = Double.Parse(lsLength, System.Globalization.CultureInfo.InvariantCulture)
                    End If
                End If

                If prxLine.Attributes.GetNamedItem("dir") _
                    IsNot Nothing Then
                    lsDirection = prxLine.Attributes. _
                                               GetNamedItem("dir").Value
                    ' dir is stored as the number written in the file; no unit conversion happens
                    ' here.
                    If lsDirection.Trim.Length > 0 Then
                        lLine.dir = Double.Parse(lsDirection, System.Globalization.CultureInfo.InvariantCulture)
                    End If
                End If

                If prxLine.HasChildNodes Then
                    For Each lxChildNode As XmlNode In prxLine.ChildNodes
                        Select Case lxChildNode.Name
                            Case "Start"
                                lLine.Start = ToPoint4DfromAny(lxChildNode.InnerText)
                                lLine.Start.Station = prdStation
                            Case "End"
                                lLine.End = ToPoint4DfromAny(lxChildNode.InnerText)
                                'update the station based on start station anf delta length
                                prdStation = prdStation + lLine.Length
                                lLine.End.Station = prdStation
                        End Select
                    Next
                End If
                proAlignment.CoordGeom.Items.Add(lLine)
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try
        End Sub

#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

        ''' <summary>
        ''' Builds a GCurve from chord, crvType, length, radius and the required rot attribute, plus
        ''' its Start, Center and End points. Station handling matches ProcessLine: length is taken
        ''' as the arc length and added at End, and Center gets no station. A Curve without rot
        ''' fails here, which fails the whole conversion.
        ''' </summary>
        Private Sub ProcessCurve(ByRef proAlignment As dalnoNex.Xml.gIGL.GAlignment, _
                                         ByVal prxCurve As XmlNode, ByRef prdStation As Double)
            Try
                Dim lCurve As New dalnoNex.Xml.gIGL.GCurve
                Dim lsChord, lsLength, lsRadius As String

                If prxCurve.Attributes.GetNamedItem("chord") _
                    IsNot Nothing Then
                    lsChord = prxCurve.Attributes. _
                                               GetNamedItem("chord").Value
                    ' The chord attribute is read twice, once to test for blank text and once to
                    ' parse; both reads return the same value.
                    If lsChord.Trim.Length > 0 Then
                        lCurve.chord = Double.Parse(prxCurve.Attributes. _
                                               GetNamedItem("chord").Value, System.Globalization.CultureInfo.InvariantCulture)
                    End If
                End If

                If prxCurve.Attributes.GetNamedItem("crvType") _
                    IsNot Nothing Then
                    lCurve.crvType = prxCurve.Attributes. _
                        GetNamedItem("crvType").Value
                End If

                If prxCurve.Attributes.GetNamedItem("length") _
                    IsNot Nothing Then
                    lsLength = prxCurve.Attributes. _
                                GetNamedItem("length").Value
                    If lsLength.Trim.Length > 0 Then
                        lCurve.Length = Double.Parse(lsLength, System.Globalization.CultureInfo.InvariantCulture)
                    End If
                End If

                If prxCurve.Attributes.GetNamedItem("radius") _
                    IsNot Nothing Then
                    lsRadius = prxCurve.Attributes. _
                                GetNamedItem("radius").Value
                    If lsRadius.Trim.Length > 0 Then
                        lCurve.radius = Double.Parse(lsRadius, System.Globalization.CultureInfo.InvariantCulture)
                    End If
                End If
                lCurve.rotation = GiglRotation(prxCurve.Attributes. _
                                     GetNamedItem("rot").Value)

                If prxCurve.HasChildNodes Then
                    For Each lxChildNode As XmlNode In prxCurve.ChildNodes
                        Select Case lxChildNode.Name
                            Case "Start"
                                lCurve.Start = ToPoint4DfromAny(lxChildNode.InnerText)
                                lCurve.Start.Station = prdStation
                            Case "Center"
                                lCurve.Center = ToPoint4DfromAny(lxChildNode.InnerText)
                            Case "End"
                                lCurve.End = ToPoint4DfromAny(lxChildNode.InnerText)
                                'update the station based on start station and delta arc length
                                prdStation = prdStation + lCurve.Length 'this is the arc length
                                lCurve.End.Station = prdStation
                        End Select
                    Next
                End If
                proAlignment.CoordGeom.Items.Add(lCurve)
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Builds a GSpiral from chord, length, the start and end radii, rot and spiType, plus its
        ''' Start, PI and End points, and advances the shared station by the spiral length at End.
        ''' rot and spiType are required; a missing one throws.
        ''' </summary>
        Private Sub ProcessSpiral(ByRef proAlignment As dalnoNex.Xml.gIGL.GAlignment, _
                                         ByVal prxSpiral As XmlNode, ByRef prdStation As Double)
            Try
                Dim lSpiral As New dalnoNex.Xml.gIGL.GSpiral
                Dim lsChord, lsLength, lsRadiusEnd, lsRadiusStart As String

                If prxSpiral.Attributes.GetNamedItem("chord") _
                    IsNot Nothing Then
                    lsChord = prxSpiral.Attributes. _
                                               GetNamedItem("chord").Value
                    If lsChord.Trim.Length > 0 Then
                        lSpiral.chord = Double.Parse(prxSpiral.Attributes. _
                                               GetNamedItem("chord").Value, System.Globalization.CultureInfo.InvariantCulture)
                    End If
                End If

                If prxSpiral.Attributes.GetNamedItem("length") _
                    IsNot Nothing Then
                    lsLength = prxSpiral.Attributes. _
                                               GetNamedItem("length").Value
                    If lsLength.Trim.Length > 0 Then
                        lSpiral.Length = Double.Parse(lsLength, System.Globalization.CultureInfo.InvariantCulture)
                    End If
                End If

                If prxSpiral.Attributes.GetNamedItem("radiusEnd") _
                    IsNot Nothing Then
                    lsRadiusEnd = prxSpiral.Attributes. _
                                               GetNamedItem("radiusEnd").Value.Trim
                    If lsRadiusEnd.Length > 0 Then
                        ' INF in any letter case, after trimming, marks an infinite radius and is
                        ' stored as -1. For example, radiusEnd="INF" becomes -1, while
                        ' radiusEnd="500" becomes 500.
                        If lsRadiusEnd.ToUpper = "INF" Then
                            lSpiral.radiusEnd = -1
                        Else
                            lSpiral.radiusEnd = Double.Parse(lsRadiusEnd, System.Globalization.CultureInfo.InvariantCulture)
                        End If
                    End If
                End If

                If prxSpiral.Attributes.GetNamedItem("radiusStart") _
                    IsNot Nothing Then
                    lsRadiusStart = prxSpiral.Attributes. _
                                               GetNamedItem("radiusStart").Value.Trim
                    If lsRadiusStart.Length > 0 Then
                        ' radiusStart follows the same rule, with -1 standing for INF.
                        If lsRadiusStart.ToUpper = "INF" Then
                            lSpiral.radiusStart = -1
                        Else
                            lSpiral.radiusStart = Double.Parse(lsRadiusStart, System.Globalization.CultureInfo.InvariantCulture)
                        End If
                    End If
                End If
                lSpiral.rotation = GiglRotation(prxSpiral.Attributes. _
                                     GetNamedItem("rot").Value)
                lSpiral.spiType = prxSpiral.Attributes. _
                                               GetNamedItem("spiType").Value

                If prxSpiral.HasChildNodes Then
                    For Each lxChildNode As XmlNode In prxSpiral.ChildNodes
                        Select Case lxChildNode.Name
                            Case "Start"
                                lSpiral.Start = ToPoint4DfromAny(lxChildNode.InnerText)
                                lSpiral.Start.Station = prdStation
                            Case "PI"
                                ' The PI point is stored without a station.
                                lSpiral.PI = ToPoint4DfromAny(lxChildNode.InnerText)
                            Case "End"
                                lSpiral.End = ToPoint4DfromAny(lxChildNode.InnerText)
                                'update the station based on start station and delta arc length
                                prdStation = prdStation + lSpiral.Length 'this is the arc length
                                lSpiral.End.Station = prdStation
                        End Select
                    Next
                End If
                proAlignment.CoordGeom.Items.Add(lSpiral)
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try
        End Sub

#End Region

#Region " Surveys "

        ''' <summary>
        ''' Receives the CgPoints element from ToGiGL and turns its CgPoint children into GCGPoint
        ''' objects appended to proDocument.CGPoints in file order. A child that is itself a
        ''' CgPoints group is walked one level deeper with the same handling, so grouped points are
        ''' flattened into one list.
        ''' </summary>
        Private Sub ProcessCoordinateGeometryPoints(ByRef proDocument As dalnoNex.Xml.gIGL.GDocument, _
                              ByVal pvxCGPoints As XmlNode)

            Try
                Dim lbCGPntFound As Boolean = False
                For Each lxChildNode As XmlNode In pvxCGPoints.ChildNodes
                    ' Reset for each child, so a point is added only in the pass that read a
                    ' CgPoint.
                    lbCGPntFound = False
                    If lxChildNode.Name = "CgPoints" Then
                        If lxChildNode.HasChildNodes Then
                            Dim lCGPoint As New dalnoNex.Xml.gIGL.GCGPoint
                            For Each lxPntNode As XmlNode In lxChildNode.ChildNodes
                                Select Case lxPntNode.Name
                                    Case "CgPoint"
                                        lbCGPntFound = True
                                        ' Inside a group, each point is added right after
                                        ' conversion.
                                        lCGPoint = ProcessCGPoint(proDocument, lxPntNode)
                                        proDocument.CGPoints.Add(lCGPoint)
                                    Case "Feature"
                                        ' A Feature inside a group is applied to the object held
                                        ' for the most recent CgPoint of that group, or to a fresh
                                        ' one when no point precedes it.
                                        ProcessCgPointFeature(lCGPoint, lxPntNode)
                                End Select
                            Next
                        End If
                    Else
                        Dim lCGPoint As New dalnoNex.Xml.gIGL.GCGPoint
                        Select Case lxChildNode.Name
                            Case "CgPoint"
                                lbCGPntFound = True
                                lCGPoint = ProcessCGPoint(proDocument, lxChildNode)
                            Case "Feature"
                                ProcessCgPointFeature(lCGPoint, lxChildNode)
                        End Select
                        ' Only a CgPoint child sets the flag, so other direct children add
                        ' nothing.
                        If lbCGPntFound Then
                            proDocument.CGPoints.Add(lCGPoint)
                        End If
                    End If
                Next
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Sub

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' Converts one CgPoint. name is required, code is optional, and desc fills code only when
        ''' code is empty. Coordinates come from ToPoint3DfromAny, so two or three values are
        ''' accepted with the first two swapped: &lt;CgPoint name="12" desc="TREE"&gt;5000 2000
        ''' 10&lt;/CgPoint&gt; gets code TREE and takes X, Y and Z from the point built as (2000,
        ''' 5000, 10).
        ''' </summary>
        Private Function ProcessCGPoint(ByRef proDocument As dalnoNex.Xml.gIGL.GDocument, _
                          ByVal pvxCGPoint As XmlNode) As dalnoNex.Xml.gIGL.GCGPoint

            Try
                Dim lCGPoint As New dalnoNex.Xml.gIGL.GCGPoint

                lCGPoint.name = pvxCGPoint.Attributes.GetNamedItem("name").Value
                If pvxCGPoint.Attributes.GetNamedItem("code") IsNot Nothing Then
                    lCGPoint.code = pvxCGPoint.Attributes.GetNamedItem("code").Value
                End If
                ' desc stands in for the code only where the point has no code of its own.
                If pvxCGPoint.Attributes.GetNamedItem("desc") IsNot Nothing AndAlso lCGPoint.code = "" Then
                    lCGPoint.code = pvxCGPoint.Attributes.GetNamedItem("desc").Value
                End If
                Dim GeomPoint As dalnoNex.Xml.gIGL.GPoint3D = ToPoint3DfromAny(pvxCGPoint.InnerText)
                lCGPoint.X = GeomPoint.X
                lCGPoint.Y = GeomPoint.Y
                lCGPoint.Z = GeomPoint.Z

                Return lCGPoint
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Reads the Property children of a Feature and sets two GCGPoint fields by label, ignoring
        ''' case. bearing takes only the first space-separated value, so value="45.5 deg" stores
        ''' 45.5, while height parses the whole value. Properties without a label or value, and any
        ''' other labels, are ignored.
        ''' </summary>
        Private Sub ProcessCgPointFeature(ByRef proCgPoint As dalnoNex.Xml.gIGL.GCGPoint, _
            ByVal pvxCgPoint As XmlNode)

            Try
                Dim lsProperty As String
                Dim lsValue As String
                Dim lsPnt() As String

                For Each lxChildNode As XmlNode In pvxCgPoint.ChildNodes
                    Select Case lxChildNode.Name
                        Case "Property"
                            If lxChildNode.Attributes.GetNamedItem("label") IsNot Nothing Then
                                lsProperty = lxChildNode.Attributes.GetNamedItem("label").Value.ToString
                                If lxChildNode.Attributes.GetNamedItem("value") IsNot Nothing Then
                                    lsValue = lxChildNode.Attributes.GetNamedItem("value").Value.ToString
                                    Select Case lsProperty.ToLower
                                        'now do the set conditions to load the appropriate GCGPoint property value
                                        Case "bearing" : lsPnt = lsValue.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries) : proCgPoint.bearing = Double.Parse(lsPnt(0), System.Globalization.CultureInfo.InvariantCulture)
                                        Case "height" : proCgPoint.height = Double.Parse(lsValue, System.Globalization.CultureInfo.InvariantCulture)
                                    End Select
                                End If
                            End If
                    End Select
                Next
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try
        End Sub
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

#End Region

#Region " Surfaces "

        ''' <summary>
        ''' Creates one GSurface per Surface child, named from its required name attribute, with
        ''' desc falling back to the name. It fills the surface from Definition and SourceData
        ''' children and adds it to the document after they succeed. Watersheds and Feature are
        ''' matched and ignored.
        ''' </summary>
        Private Sub ProcessSurfaces(ByRef proDocument As dalnoNex.Xml.gIGL.GDocument, _
                          ByVal pvxSurfaces As XmlNode)

            Try
                For Each lxChildNode As XmlNode In pvxSurfaces.ChildNodes
                    Select Case lxChildNode.Name
                        Case "Surface"
                            Dim lsSurfaceDesc As String
                            If lxChildNode.Attributes.GetNamedItem("desc") Is Nothing Then
                                lsSurfaceDesc = lxChildNode.Attributes.GetNamedItem("name").Value
                            Else
                                lsSurfaceDesc = lxChildNode.Attributes.GetNamedItem("desc").Value
                            End If
                            Dim lSurface As New dalnoNex.Xml.gIGL.GSurface(lxChildNode.Attributes.GetNamedItem("name").Value, lsSurfaceDesc)
                            For Each lxSurfChildNode As XmlNode In lxChildNode.ChildNodes
                                Select Case lxSurfChildNode.Name
                                    Case "Definition"
                                        ProcessDefinition(lSurface, lxSurfChildNode)
                                    Case "SourceData"
                                        ProcessSourceData(lSurface, lxSurfChildNode)
                                    Case "Watersheds"
                                End Select
                            Next
                            proDocument.Surfaces.Add(lSurface)
                        Case "Feature"
                            'currently not implemented
                    End Select
                Next
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Builds a GTIN for a Definition whose surfType is exactly TIN, case-sensitive, and adds
        ''' it to the surface's TINs; any other surfType, including grid, adds nothing. surfType is
        ''' required, and reading it from a Definition that lacks it fails.
        ''' </summary>
        Private Sub ProcessDefinition(ByRef proSurface As dalnoNex.Xml.gIGL.GSurface, _
                                         ByVal pvxDefinition As XmlNode)

            Try
                Dim lPnt3D As dalnoNex.Xml.gIGL.GPoint3D
                Dim lFace As dalnoNex.Xml.gIGL.GFace
                Dim lTIN As dalnoNex.Xml.gIGL.GTIN

                If pvxDefinition.Attributes.GetNamedItem("surfType").Value = "TIN" Then
                    Dim lsSurfaceID, lsPoint3D As String
                    Dim lsPointList() As String

                    lTIN = New dalnoNex.Xml.gIGL.GTIN(proSurface.name)
                    If pvxDefinition.HasChildNodes Then
                        'The indices are schema based!!!!
                        Dim ilsPoints As XmlNodeList = pvxDefinition.ChildNodes(0).ChildNodes
                        ' Pnts is taken as the first child by position, as in GetSurface. Each P
                        ' needs an integer id, kept on the point, and three values, with the first
                        ' two swapped.
                        For Each lnPoint As XmlNode In ilsPoints
                            lsSurfaceID = lnPoint.Attributes.GetNamedItem("id").Value
                            lsPoint3D = lnPoint.InnerText.Trim
                            lsPointList = lsPoint3D.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                            lPnt3D = New dalnoNex.Xml.gIGL.GPoint3D(Double.Parse(lsPointList(1), System.Globalization.CultureInfo.InvariantCulture), _
                                                            Double.Parse(lsPointList(0), System.Globalization.CultureInfo.InvariantCulture), _
                                                            Double.Parse(lsPointList(2), System.Globalization.CultureInfo.InvariantCulture))
                            ' CInt rounds numeric text such as 7.0 to 7; a non-numeric id fails
                            ' the conversion.
                            lPnt3D.id = CInt(lsSurfaceID)
                            lTIN.Points.Add(lPnt3D)
                        Next
                        ' Faces is taken as the second child. Only F elements become faces, each
                        ' built from its first three vertex ids.
                        Dim ilsFaces As XmlNodeList = pvxDefinition.ChildNodes(1).ChildNodes
                        For Each lnFace As XmlNode In ilsFaces
                            If lnFace.Name = "F" Then
                                lsPoint3D = lnFace.InnerText.Trim
                                lsPointList = lsPoint3D.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                                lFace = New dalnoNex.Xml.gIGL.GFace(CInt(lsPointList(0)), _
                                                            CInt(lsPointList(1)), _
                                                            CInt(lsPointList(2)))
                                lTIN.Faces.Add(lFace)
                            End If
                        Next
                        proSurface.TINs.Add(lTIN)
                    Else
                        ' A TIN Definition with no children at all is an error, which fails the
                        ' whole surface.
                        Throw New System.Exception("No <Pnts> or <Faces> in Surface " & proSurface.name & " <Definition>")
                    End If
                End If

                If pvxDefinition.Attributes.GetNamedItem("surfType").Value = "grid" Then
                    'do nothing
                End If

            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Routes SourceData children to the boundary, breakline, contour and data-point handlers,
        ''' each of which adds to its own list on the surface; Chain and PointFiles are matched and
        ''' ignored.
        ''' </summary>
        Private Sub ProcessSourceData(ByRef proSurface As dalnoNex.Xml.gIGL.GSurface, _
                                          ByVal pvxSourceData As XmlNode)

            Try
                For Each lxChildNode As XmlNode In pvxSourceData.ChildNodes
                    Select Case lxChildNode.Name
                        Case "Boundaries"
                            ProcessBoundaries(proSurface, lxChildNode)
                        Case "Breaklines"
                            ProcessBreaklines(proSurface, lxChildNode)
                        Case "Chain"
                        Case "Contours"
                            ProcessContours(proSurface, lxChildNode)
                        Case "DataPoints"
                            ProcessDataPoints(proSurface, lxChildNode)
                        Case "PointFiles"
                    End Select
                Next
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Adds one GBoundary3D per Boundary child, named from its name attribute or else from the
        ''' surface's name. Points come from PntList2D or PntList3D; if both appear, the later one
        ''' in the file replaces the earlier, because each assignment overwrites PointList3D.
        ''' </summary>
        Private Sub ProcessBoundaries(ByRef proSurface As dalnoNex.Xml.gIGL.GSurface, _
                                          ByVal pvxBoundaries As XmlNode)
            Try
                Dim lBoundary3D As dalnoNex.Xml.gIGL.GBoundary3D
                For Each lxChildNode As XmlNode In pvxBoundaries.ChildNodes
                    If lxChildNode.Name = "Boundary" Then
                        lBoundary3D = New dalnoNex.Xml.gIGL.GBoundary3D
                        If lxChildNode.Attributes.GetNamedItem("name") Is Nothing Then
                            lBoundary3D.name = proSurface.name
                        Else
                            lBoundary3D.name = lxChildNode.Attributes.GetNamedItem("name").Value
                        End If
                        If lxChildNode.Attributes.GetNamedItem("bndType") IsNot Nothing Then
                            lBoundary3D.bndType = lxChildNode.Attributes.GetNamedItem("bndType").Value
                        End If
                        If lxChildNode.Attributes.GetNamedItem("edgeTrim") IsNot Nothing Then
                            ' CBool converts text such as true or false; text it cannot convert
                            ' raises an error that fails the whole surface.
                            lBoundary3D.edgeTrim = CBool(lxChildNode.Attributes.GetNamedItem("edgeTrim").Value)
                        End If
                        For Each lxBndChildNode As XmlNode In lxChildNode.ChildNodes
                            Select Case lxBndChildNode.Name
                                Case "PntList2D"
                                    lBoundary3D.PointList3D = ToPointList3Dfrom2D(lxBndChildNode.InnerText.Trim)
                                Case "PntList3D"
                                    lBoundary3D.PointList3D = ToPointList3D(lxBndChildNode.InnerText.Trim)
                                Case "Feature"
                            End Select
                        Next
                        proSurface.Boundaries.Add(lBoundary3D)
                    End If
                Next
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Follows the same pattern as ProcessBoundaries for Breakline children. name falls back to
        ''' the surface name, brkType is stored as breakType, desc is optional, and the last point
        ''' list in the file wins.
        ''' </summary>
        Private Sub ProcessBreaklines(ByRef proSurface As dalnoNex.Xml.gIGL.GSurface, _
                                          ByVal pvxBreaklines As XmlNode)
            Try
                Dim lBreakline3D As dalnoNex.Xml.gIGL.GBreakLine3D
                For Each lxChildNode As XmlNode In pvxBreaklines.ChildNodes
                    If lxChildNode.Name = "Breakline" Then
                        lBreakline3D = New dalnoNex.Xml.gIGL.GBreakLine3D
                        If lxChildNode.Attributes.GetNamedItem("name") Is Nothing Then
                            lBreakline3D.name = proSurface.name
                        Else
                            lBreakline3D.name = lxChildNode.Attributes.GetNamedItem("name").Value
                        End If
                        If lxChildNode.Attributes.GetNamedItem("brkType") IsNot Nothing Then
                            lBreakline3D.breakType = lxChildNode.Attributes.GetNamedItem("brkType").Value
                        End If
                        If lxChildNode.Attributes.GetNamedItem("desc") IsNot Nothing Then
                            lBreakline3D.desc = lxChildNode.Attributes.GetNamedItem("desc").Value
                        End If
                        For Each lxBndChildNode As XmlNode In lxChildNode.ChildNodes
                            Select Case lxBndChildNode.Name
                                Case "PntList2D"
                                    lBreakline3D.PointList3D = ToPointList3Dfrom2D(lxBndChildNode.InnerText.Trim)
                                Case "PntList3D"
                                    lBreakline3D.PointList3D = ToPointList3D(lxBndChildNode.InnerText.Trim)
                                Case "Feature"
                            End Select
                        Next
                        proSurface.Breaklines.Add(lBreakline3D)
                    End If
                Next
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Adds a GContour per Contour child. With an elev attribute, the elevation is parsed and
        ''' the raw text also becomes the name, so elev="102.5" gives Elevation 102.5 and name
        ''' "102.5". Without elev, -1 is stored and the name is left as GContour sets it.
        ''' </summary>
        Private Sub ProcessContours(ByRef proSurface As dalnoNex.Xml.gIGL.GSurface, _
                                        ByVal pvxContours As XmlNode)
            Try
                Dim lContour As dalnoNex.Xml.gIGL.GContour
                For Each lxChildNode As XmlNode In pvxContours.ChildNodes
                    If lxChildNode.Name = "Contour" Then
                        lContour = New dalnoNex.Xml.gIGL.GContour
                        If lxChildNode.Attributes.GetNamedItem("elev") Is Nothing Then
                            lContour.Elevation = CDbl(-1)
                        Else
                            lContour.Elevation = Double.Parse(lxChildNode.Attributes.GetNamedItem("elev").Value, System.Globalization.CultureInfo.InvariantCulture)
                            lContour.name = lxChildNode.Attributes.GetNamedItem("elev").Value
                        End If
                        For Each lxBndChildNode As XmlNode In lxChildNode.ChildNodes
                            ' Only PntList2D is read, through ToPointList2D, so contour points are
                            ' pairs with their two values swapped; if there are several, the last
                            ' one wins.
                            If lxBndChildNode.Name = "PntList2D" Then
                                lContour.PointList2D = ToPointList2D(lxBndChildNode.InnerText)
                            End If
                        Next
                        proSurface.Contours.Add(lContour)
                    End If
                Next
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Adds one GDataPoint per DataPoints element. name and desc fall back to the surface's,
        ''' pointGeometry is optional, and the last PntList3D child supplies the triples parsed by
        ''' ToPointList3D.
        ''' </summary>
        Private Sub ProcessDataPoints(ByRef proSurface As dalnoNex.Xml.gIGL.GSurface, _
                              ByVal pvxDataPoints As XmlNode)

            Try
                Dim lDataPointStore As New dalnoNex.Xml.gIGL.GDataPoint


                If pvxDataPoints.Attributes.GetNamedItem("name") Is Nothing Then
                    lDataPointStore.name = proSurface.name
                Else
                    lDataPointStore.name = pvxDataPoints.Attributes.GetNamedItem("name").Value
                End If
                If pvxDataPoints.Attributes.GetNamedItem("desc") Is Nothing Then
                    lDataPointStore.desc = proSurface.desc
                Else
                    lDataPointStore.desc = pvxDataPoints.Attributes.GetNamedItem("desc").Value
                End If

                If pvxDataPoints.Attributes.GetNamedItem("pointGeometry") IsNot Nothing Then
                    lDataPointStore.pointGeometry = pvxDataPoints.Attributes.GetNamedItem("pointGeometry").Value
                End If

                For Each lnNode As XmlNode In pvxDataPoints.ChildNodes
                    If lnNode.Name = "PntList3D" Then
                        lDataPointStore.PointList3D = ToPointList3D(lnNode.InnerText.Trim)
                    End If
                Next

                proSurface.DataPoints.Add(lDataPointStore)
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Sub

#End Region

#Region " Units "

        ''' <summary>
        ''' Copies unit attributes from every child of Units into one GUnits and sets it on the
        ''' document. With several children, such as a metric and an imperial element, attributes on
        ''' a later child overwrite those from an earlier one, and attributes the later child lacks
        ''' keep their earlier values.
        ''' </summary>
        Private Sub ProcessUnits(ByRef proDocument As dalnoNex.Xml.gIGL.GDocument, _
                          ByVal pvxUnits As XmlNode)

            Try
                Dim lUnits As New dalnoNex.Xml.gIGL.GUnits
                For Each lxChildNode As XmlNode In pvxUnits.ChildNodes
                    If lxChildNode.Attributes.GetNamedItem("angularUnit") IsNot Nothing Then
                        lUnits.angularUnit = lxChildNode.Attributes.GetNamedItem("angularUnit").Value.ToString
                    End If
                    If lxChildNode.Attributes.GetNamedItem("areaUnit") IsNot Nothing Then
                        lUnits.areaUnit = lxChildNode.Attributes.GetNamedItem("areaUnit").Value.ToString
                    End If
                    If lxChildNode.Attributes.GetNamedItem("directionUnit") IsNot Nothing Then
                        lUnits.directionUnit = lxChildNode.Attributes.GetNamedItem("directionUnit").Value.ToString
                    End If
                    If lxChildNode.Attributes.GetNamedItem("linearUnit") IsNot Nothing Then
                        lUnits.linearUnit = lxChildNode.Attributes.GetNamedItem("linearUnit").Value.ToString
                    End If
                    If lxChildNode.Attributes.GetNamedItem("pressureUnit") IsNot Nothing Then
                        lUnits.pressureUnit = lxChildNode.Attributes.GetNamedItem("pressureUnit").Value.ToString
                    End If
                    If lxChildNode.Attributes.GetNamedItem("temperatureUnit") IsNot Nothing Then
                        lUnits.temperatureUnit = lxChildNode.Attributes.GetNamedItem("temperatureUnit").Value.ToString
                    End If
                    If lxChildNode.Attributes.GetNamedItem("volumeUnit") IsNot Nothing Then
                        lUnits.volumeUnit = lxChildNode.Attributes.GetNamedItem("volumeUnit").Value.ToString
                    End If
                Next
                ' Replaces any GUnits set by an earlier Units element.
                proDocument.Units = lUnits
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase. _
                   GetCurrentMethod.DeclaringType.ToString & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try

        End Sub

#End Region

#End Region

#End Region

    End Class

End Namespace
