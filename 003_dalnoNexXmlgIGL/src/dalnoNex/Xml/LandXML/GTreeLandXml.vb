' Builds a Windows Forms tree outline of a LandXML document that has already been parsed into
' XmlDoc. TreeLandXml walks the direct children of the root element and hands the Alignments,
' CgPoints and Surfaces sections to their own builders, which add one node per matching child
' element; Surfaces goes further down through Definition and SourceData. Each builder fills a
' group node it is given, and that group is attached to its parent only if its section was
' actually met, so empty groups never appear. Every method catches any failure and rethrows a
' plain Exception whose message names the method, so the final message reads as the call path from
' the outermost method to the innermost.
Option Explicit On 

Imports dalnoNex.Xml.gIGL
Imports System.Windows.Forms
Imports System.Xml
Namespace Global.dalnoNex.Xml.LandXML
    ''' <summary>
    ''' Holds the parsed document and a file name; TreeLandXml reads XmlDoc but never loads anything
    ''' into it, so a caller must set XmlDoc before calling.
    ''' </summary>
    Public Class GTreeLandXml

        Private _XmlDoc As XmlDocument
        Property XmlDoc() As XmlDocument
            Get
                Return _XmlDoc
            End Get
            Set(ByVal value As XmlDocument)
                _XmlDoc = value
            End Set
        End Property

        Private _XmlFile As String
        ''' <summary>
        ''' TreeLandXml overwrites this with its file name argument, but the tree is still built
        ''' from XmlDoc and not from this path.
        ''' </summary>
        Property XmlFile() As String
            Get
                Return _XmlFile
            End Get
            Set(ByVal value As String)
                _XmlFile = value
            End Set
        End Property

        ''' <summary>
        ''' Appends up to three group nodes to proTree, always in the order Alignments, CgPoints,
        ''' Surfaces, whatever their order in the file. Precondition: XmlDoc holds a parsed
        ''' document; if it is Nothing the first access fails and surfaces as a wrapped exception.
        ''' Nodes already on proTree are kept, so calling twice adds the groups twice.
        ''' </summary>
        Public Sub TreeLandXml(ByVal pvsXmlFileName As String, ByRef proTree As TreeNode)

            Try

                Dim vlAlignments As Boolean = False
                ' Group nodes are created up front and filled in place; the paired flag records
                ' whether the section appeared, so a file with no Alignments element adds no empty
                ' Alignments node.
                Dim vrAlignmentsTreeNode As TreeNode = New TreeNode("Alignments")

                Dim vlCgPoints As Boolean = False
                Dim vrCgPointsTreeNode As TreeNode = New TreeNode("CgPoints")

                Dim vlSurfaces As Boolean = False
                Dim vrSurfacesTreeNode As TreeNode = New TreeNode("Surfaces")

                XmlFile = pvsXmlFileName

                Dim vrNameSpaceManager As XmlNamespaceManager = New XmlNamespaceManager(XmlDoc.NameTable)
                ' Only direct children of the root element are examined; a section nested deeper
                ' is not visited.
                Dim vrRootElement As XmlElement = XmlDoc.DocumentElement
                vrNameSpaceManager.AddNamespace("lx", vrRootElement.GetNamespaceOfPrefix(""))

                Dim vrXmlNode As XmlNode

                For Each vrXmlNode In vrRootElement.ChildNodes

                    ' Matching is on XmlNode.Name, which includes any prefix, so a section written
                    ' as lx:Alignments is not recognised; comment and text nodes have names like
                    ' #comment and are passed over. Two Alignments elements both feed the same
                    ' group node, so their alignments end up listed together.
                    If vrXmlNode.Name = "Alignments" Then
                        vlAlignments = True
                        TreeAlignments(vrAlignmentsTreeNode, vrXmlNode)

                    End If
                    If vrXmlNode.Name = "Amendment" Then

                    End If
                    If vrXmlNode.Name = "Application" Then

                    End If
                    If vrXmlNode.Name = "CgPoints" Then
                        vlCgPoints = True
                        TreeCgPoints(vrCgPointsTreeNode, vrXmlNode)

                    End If
                    If vrXmlNode.Name = "CoordinateSystem" Then

                    End If
                    If vrXmlNode.Name = "FeatureDictionary" Then

                    End If
                    If vrXmlNode.Name = "GradeModel" Then

                    End If
                    If vrXmlNode.Name = "Monuments" Then

                    End If
                    If vrXmlNode.Name = "Parcels" Then

                    End If
                    If vrXmlNode.Name = "PipeNetworks" Then

                    End If
                    If vrXmlNode.Name = "PlanFeatures" Then

                    End If
                    If vrXmlNode.Name = "Project" Then

                    End If
                    If vrXmlNode.Name = "Roadways" Then

                    End If
                    If vrXmlNode.Name = "Surfaces" Then
                        vlSurfaces = True
                        TreeSurfaces(vrSurfacesTreeNode, vrXmlNode)

                    End If
                    If vrXmlNode.Name = "Survey" Then

                    End If
                    If vrXmlNode.Name = "Units" Then


                    End If

                Next

                ' Groups are attached only after the loop, so if any builder throws, none of the
                ' groups reach proTree and it is left as it was.
                If vlAlignments = True Then
                    proTree.Nodes.Add(vrAlignmentsTreeNode)
                End If
                If vlCgPoints = True Then
                    proTree.Nodes.Add(vrCgPointsTreeNode)
                End If
                If vlSurfaces = True Then
                    proTree.Nodes.Add(vrSurfacesTreeNode)
                End If

            Catch ex As Exception
                ' Only the message is carried over, prefixed with type and method. A missing
                ' alignment name surfaces as "Error in
                ' dalnoNex.Xml.LandXML.GTreeLandXml.TreeLandXml:Error in
                ' dalnoNex.Xml.LandXML.GTreeLandXml.TreeAlignment:" followed by the original
                ' message.
                Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." _
                & Reflection.MethodBase.GetCurrentMethod.Name() _
                 & ":" & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Adds one leaf per Alignment child directly under proTree; children with any other name
        ''' are skipped.
        ''' </summary>
        Private Sub TreeAlignments(ByRef proTree As TreeNode, ByVal pvxAlignments As XmlNode)

            Try
                Dim vrXmlNodeChild As XmlNode
                For Each vrXmlNodeChild In pvxAlignments.ChildNodes

                    If vrXmlNodeChild.Name = "Alignment" Then
                        TreeAlignment(proTree, vrXmlNodeChild)
                    End If
                    If vrXmlNodeChild.Name = "Feature" Then
                    End If

                Next

            Catch ex As Exception
                Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." _
                & Reflection.MethodBase.GetCurrentMethod.Name() _
                 & ":" & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Creates a single leaf for an Alignment element from its name and desc attributes only;
        ''' its child elements are not read.
        ''' </summary>
        Private Sub TreeAlignment(ByRef proTree As TreeNode, ByVal pvxAlignment As XmlNode)

            Try
                Dim vsDesc As String = ""
                ' The name attribute is required here: when it is absent GetNamedItem returns
                ' Nothing, reading Value throws, and the whole tree is aborted. desc is optional.
                Dim vsName As String = pvxAlignment.Attributes.GetNamedItem("name").Value

                If Not pvxAlignment.Attributes.GetNamedItem("desc") Is Nothing Then
                    vsDesc = pvxAlignment.Attributes.GetNamedItem("desc").Value
                End If

                ' The label is name, a space, then desc: name C-1 with desc Main gives "C-1 Main";
                ' with no desc it is "C-1 " with a trailing space.
                Dim vrAlignmentTreeNode As TreeNode = New TreeNode(vsName & " " & vsDesc)

                proTree.Nodes.Add(vrAlignmentTreeNode)

            Catch ex As Exception
                Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." _
                & Reflection.MethodBase.GetCurrentMethod.Name() _
                 & ":" & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Adds one node per Surface child, each carrying its own Definition and SourceData
        ''' subgroups beneath it.
        ''' </summary>
        Private Sub TreeSurfaces(ByRef proTree As TreeNode, ByVal pvxSurfaces As XmlNode)

            Try
                Dim vsName As String

                Dim vrXmlNodeChild As XmlNode
                For Each vrXmlNodeChild In pvxSurfaces.ChildNodes

                    If vrXmlNodeChild.Name = "Surface" Then

                        ' Declared inside the loop so every Surface gets fresh group nodes and
                        ' flags; if they were shared across iterations, later surfaces would add
                        ' to and re-attach the first surface's groups.
                        Dim vsDesc As String = ""
                        Dim vlDefinition As Boolean = False
                        Dim vrDefinitionTreeNode As TreeNode = New TreeNode("Definition")

                        Dim vlSourceData As Boolean = False
                        Dim vrSourceDataTreeNode As TreeNode = New TreeNode("SourceData")

                        ' Unlike alignments, a missing name falls back to the text Surface, so an
                        ' unnamed surface with desc Existing is labelled "Surface Existing".
                        If Not vrXmlNodeChild.Attributes.GetNamedItem("name") Is Nothing Then
                            vsName = vrXmlNodeChild.Attributes.GetNamedItem("name").Value
                        Else
                            vsName = "Surface"
                        End If

                        If Not vrXmlNodeChild.Attributes.GetNamedItem("desc") Is Nothing Then
                            vsDesc = vrXmlNodeChild.Attributes.GetNamedItem("desc").Value
                        End If
                        Dim vrSurfaceTreeNode As TreeNode = New TreeNode(vsName & " " & vsDesc)

                        Dim vrXmlNodeGrandChild As XmlNode
                        For Each vrXmlNodeGrandChild In vrXmlNodeChild.ChildNodes

                            If vrXmlNodeGrandChild.Name = "Definition" Then
                                vlDefinition = True
                                TreeDefinition(vrDefinitionTreeNode, vrXmlNodeGrandChild)
                            End If
                            If vrXmlNodeGrandChild.Name = "SourceData" Then
                                vlSourceData = True
                                TreeSourceData(vrSourceDataTreeNode, vrXmlNodeGrandChild)
                            End If
                            If vrXmlNodeGrandChild.Name = "Watersheds" Then
                            End If

                        Next

                        ' Definition is attached before SourceData whatever their order inside the
                        ' Surface element.
                        If vlDefinition Then vrSurfaceTreeNode.Nodes.Add(vrDefinitionTreeNode)
                        If vlSourceData Then vrSurfaceTreeNode.Nodes.Add(vrSourceDataTreeNode)

                        proTree.Nodes.Add(vrSurfaceTreeNode)
                    End If
                    If vrXmlNodeChild.Name = "Feature" Then
                    End If

                Next

            Catch ex As Exception
                Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." _
                & Reflection.MethodBase.GetCurrentMethod.Name() _
                 & ":" & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Adds a single TIN or Grid leaf for the surface type; any other surfType value, including
        ''' a differently cased one such as tin, adds nothing.
        ''' </summary>
        Private Sub TreeDefinition(ByRef proTree As TreeNode, ByVal pvxDefinition As XmlNode)

            Try
                Dim vlGridOrTin As Boolean = False
                Dim vrGridOrTinTreeNode As TreeNode = New TreeNode

                ' surfType must be present: a Definition without it makes Value throw on Nothing,
                ' and the error is rethrown up through every caller.
                If pvxDefinition.Attributes.GetNamedItem("surfType").Value = "TIN" Then
                    vlGridOrTin = True
                    vrGridOrTinTreeNode.Text = "TIN"
                End If
                If pvxDefinition.Attributes.GetNamedItem("surfType").Value = "grid" Then
                    vlGridOrTin = True
                    vrGridOrTinTreeNode.Text = "Grid"
                End If

                If vlGridOrTin Then
                    proTree.Nodes.Add(vrGridOrTinTreeNode)
                End If

            Catch ex As Exception
                Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." _
                & Reflection.MethodBase.GetCurrentMethod.Name() _
                 & ":" & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Fills the Boundaries, Breaklines, Contours and DataPoints subgroups of one SourceData
        ''' element and attaches those that occurred, in that fixed order.
        ''' </summary>
        Private Sub TreeSourceData(ByRef proTree As TreeNode, ByVal pvxSourceData As XmlNode)

            Dim vlBoundaries As Boolean = False
            Dim vrBoundariesTreeNode As TreeNode = New TreeNode("Boundaries")

            Dim vlBreaklines As Boolean = False
            Dim vrBreaklinesTreeNode As TreeNode = New TreeNode("Breaklines")

            Dim vlContours As Boolean = False
            Dim vrContoursTreeNode As TreeNode = New TreeNode("Contours")

            Dim vlDataPoints As Boolean = False
            Dim vrDataPointsTreeNode As TreeNode = New TreeNode("DataPoints")

            Try
                Dim vrXmlNodeChild As XmlNode
                For Each vrXmlNodeChild In pvxSourceData.ChildNodes

                    If vrXmlNodeChild.Name = "Boundaries" Then
                        vlBoundaries = True
                        TreeBoundaries(vrBoundariesTreeNode, vrXmlNodeChild)
                    End If

                    If vrXmlNodeChild.Name = "Breaklines" Then
                        vlBreaklines = True
                        TreeBreaklines(vrBreaklinesTreeNode, vrXmlNodeChild)
                    End If

                    If vrXmlNodeChild.Name = "Chain" Then
                    End If

                    If vrXmlNodeChild.Name = "Contours" Then
                        vlContours = True
                        TreeContours(vrContoursTreeNode, vrXmlNodeChild)
                    End If

                    ' Each DataPoints element becomes one leaf under the shared DataPoints group,
                    ' so three DataPoints elements give three leaves.
                    If vrXmlNodeChild.Name = "DataPoints" Then
                        vlDataPoints = True
                        TreeDataPoints(vrDataPointsTreeNode, vrXmlNodeChild)
                    End If

                    If vrXmlNodeChild.Name = "PointFiles" Then
                    End If

                Next

                If vlBoundaries Then proTree.Nodes.Add(vrBoundariesTreeNode)
                If vlBreaklines Then proTree.Nodes.Add(vrBreaklinesTreeNode)
                If vlContours Then proTree.Nodes.Add(vrContoursTreeNode)
                If vlDataPoints Then proTree.Nodes.Add(vrDataPointsTreeNode)

            Catch ex As Exception
                Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." _
                & Reflection.MethodBase.GetCurrentMethod.Name() _
                 & ":" & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Adds a plain Boundary leaf per Boundary child; no attributes are read, so all boundaries
        ''' carry the same label.
        ''' </summary>
        Private Sub TreeBoundaries(ByRef proTree As TreeNode, ByVal pvxBoundaries As XmlNode)

            Dim vrXmlNodeChild As XmlNode

            Try
                For Each vrXmlNodeChild In pvxBoundaries.ChildNodes

                    If vrXmlNodeChild.Name = "Boundary" Then

                        Dim vrBoundaryTreeNode As TreeNode = New TreeNode("Boundary")
                        proTree.Nodes.Add(vrBoundaryTreeNode)

                    End If


                Next

            Catch ex As Exception
                Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." _
                & Reflection.MethodBase.GetCurrentMethod.Name() _
                 & ":" & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' One leaf per Breakline, labelled with name and desc as alignments are, but with the text
        ''' Breakline used when name is missing instead of failing.
        ''' </summary>
        Private Sub TreeBreaklines(ByRef proTree As TreeNode, ByVal pvxBreaklines As XmlNode)

            Dim vsName As String

            Dim vrXmlNodeChild As XmlNode
            Try
                For Each vrXmlNodeChild In pvxBreaklines.ChildNodes

                    If vrXmlNodeChild.Name = "Breakline" Then
                        Dim vsDesc As String = ""
                        If vrXmlNodeChild.Attributes.GetNamedItem("name") Is Nothing Then
                            vsName = "Breakline"
                        Else
                            vsName = vrXmlNodeChild.Attributes.GetNamedItem("name").Value
                        End If
                        If Not vrXmlNodeChild.Attributes.GetNamedItem("desc") Is Nothing Then
                            vsDesc = vrXmlNodeChild.Attributes.GetNamedItem("desc").Value
                        End If
                        Dim vrBreaklineTreeNode As TreeNode = New TreeNode(vsName & " " & vsDesc)
                        proTree.Nodes.Add(vrBreaklineTreeNode)

                    End If

                Next

            Catch ex As Exception
                Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." _
                & Reflection.MethodBase.GetCurrentMethod.Name() _
                 & ":" & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' One Contour leaf per Contour child, with no attributes read, so every leaf has the same
        ''' label.
        ''' </summary>
        Private Sub TreeContours(ByRef proTree As TreeNode, ByVal pvxContours As XmlNode)

            Dim vrXmlNodeChild As XmlNode

            Try
                For Each vrXmlNodeChild In pvxContours.ChildNodes

                    If vrXmlNodeChild.Name = "Contour" Then
                        Dim vrContourTreeNode As TreeNode = New TreeNode("Contour")
                        proTree.Nodes.Add(vrContourTreeNode)
                    End If

                Next

            Catch ex As Exception
                Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." _
                & Reflection.MethodBase.GetCurrentMethod.Name() _
                 & ":" & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' CgPoint elements directly under the section node are listed, as are those inside a
        ''' nested CgPoints element, only one level deep. All listed points
        ''' go flat under proTree.
        ''' </summary>
        Private Sub TreeCgPoints(ByRef proTree As TreeNode, ByVal pvxCgPoints As XmlNode)

            Dim vrXmlNodeChild As XmlNode
            Dim vrXmlNodeGrandChild As XmlNode

            Try
                For Each vrXmlNodeChild In pvxCgPoints.ChildNodes
                    If vrXmlNodeChild.Name = "CgPoint" Then
                        ' Direct and nested points are interleaved in document order under the
                        ' same parent, with no sub-node marking where a nested CgPoints group
                        ' began.
                        TreeCgPoint(proTree, vrXmlNodeChild)
                    End If
                    If vrXmlNodeChild.Name = "CgPoints" Then
                        If vrXmlNodeChild.HasChildNodes Then
                            For Each vrXmlNodeGrandChild In vrXmlNodeChild.ChildNodes
                                If vrXmlNodeGrandChild.Name = "CgPoint" Then
                                    TreeCgPoint(proTree, vrXmlNodeGrandChild)
                                End If
                            Next
                        End If
                    End If
                Next

            Catch ex As Exception
                Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." _
                & Reflection.MethodBase.GetCurrentMethod.Name() _
                 & ":" & ex.Message)
            End Try


        End Sub

        ''' <summary>
        ''' The label joins name and code with a colon: name 101 with code MH gives "101:MH"; a
        ''' missing code leaves "101:", and a missing name gives "CgPoint:MH".
        ''' </summary>
        Private Sub TreeCgPoint(ByRef proTree As TreeNode, ByVal pvxCgPoint As XmlNode)


            Try
                Dim vsCode As String = ""
                Dim vsName As String
                If pvxCgPoint.Attributes.GetNamedItem("name") Is Nothing Then
                    vsName = "CgPoint"
                Else
                    vsName = pvxCgPoint.Attributes.GetNamedItem("name").Value.ToString
                End If

                If Not pvxCgPoint.Attributes.GetNamedItem("code") Is Nothing Then
                    vsCode = pvxCgPoint.Attributes.GetNamedItem("code").Value
                End If

                Dim vrCgPointTreeNode As TreeNode = New TreeNode(vsName & ":" & vsCode)

                proTree.Nodes.Add(vrCgPointTreeNode)

            Catch ex As Exception
                Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." _
                & Reflection.MethodBase.GetCurrentMethod.Name() _
                 & ":" & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Labels the DataPoints element as a whole, not the points inside it; name falls back to
        ''' DataPoint, so an unnamed set with desc Survey shows as "DataPoint Survey".
        ''' </summary>
        Private Sub TreeDataPoints(ByRef proTree As TreeNode, ByVal pvxDataPoints As XmlNode)

            Try
                Dim vsName As String
                Dim vsDesc As String = ""

                If pvxDataPoints.Attributes.GetNamedItem("name") Is Nothing Then
                    vsName = "DataPoint"
                Else
                    vsName = pvxDataPoints.Attributes.GetNamedItem("name").Value
                End If

                If Not pvxDataPoints.Attributes.GetNamedItem("desc") Is Nothing Then
                    vsDesc = pvxDataPoints.Attributes.GetNamedItem("desc").Value
                End If
                Dim vrDataPointTreeNode As TreeNode = New TreeNode(vsName & " " & vsDesc)

                proTree.Nodes.Add(vrDataPointTreeNode)

            Catch ex As Exception
                Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." _
                & Reflection.MethodBase.GetCurrentMethod.Name() _
                 & ":" & ex.Message)
            End Try
        End Sub

    End Class
End Namespace
