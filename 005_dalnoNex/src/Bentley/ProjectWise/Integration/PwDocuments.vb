' Keeps PwDocument objects in a VBA Collection keyed by each document's Filename and lets COM and
' .NET callers find them by position, filename, URL or URN. Append removes any entry with the same
' filename before adding, so each filename is held once. Filename, URL and URN lookups upper-case
' both sides and scan the whole collection in order. Callers use zero-based positions, which Item
' and PwDocumentEnumerator shift by one onto the one-based VBA collection; the enumerator walks
' the same collection instance that GetEnumerator passes to it.
Imports VBA 'Added to access Collection
Imports System.Runtime.InteropServices

Namespace Bentley.ProjectWise.Integration
<GuidAttribute("BA3CD88D-614B-4c6e-827B-65E89F1244BF")> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class PwDocuments
    Implements IEnumerable

#Region "Members"
    Public Sub New()
        ' The collection is created here, so Count and the lookups can run on a fresh, empty
        ' instance and return zero or no match.
        _PwDocumentCollection = New VBACollectionFactory.CollectionFactory().NewVBACollection
    End Sub

    Private _PwDocumentCollection As VBA.Collection

#End Region

#Region "Properties"
    Public ReadOnly Property Count() As Integer
        Get
            Return _PwDocumentCollection.Count
        End Get
    End Property

    ''' <summary>
    ''' Only documents whose DocumentAction is CHECK_OUT or CREATE count as checked out; a document
    ''' with the same filename but COPY_OUT or CHECKED_IN gives False.
    ''' </summary>
    Public Function IsFileCheckedOut(ByVal pvsFilename As String) As Boolean
        Try
            Dim lpszFilename As String = pvsFilename.ToUpper()
            If TypeOf _PwDocumentCollection Is VBA.Collection Then
                ' Check for registered documents
                For Each Document As PwDocument In _PwDocumentCollection
                    If Document.DocumentAction = PwDocument.PwDocumentActionEnum.CHECK_OUT Or Document.DocumentAction = PwDocument.PwDocumentActionEnum.CREATE Then
                        ' the saved filename is always saved to the cache in capital letters....
                        If Document.Filename.ToUpper = lpszFilename Then
                            Return True
                        End If
                    End If
                Next
            End If
            Return False
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function

    ' ByVal pvoIndex as object - to use both integer and string for specifying the Document in the collection
    Default Public ReadOnly Property Item(ByVal pvoIndex As Object) As PwDocument
        Get
            Try
                If TypeOf pvoIndex Is String Then
                    ' A string index is used as the collection key, which Append sets to the
                    ' document's Filename.
                    Return _PwDocumentCollection.Item(CStr(pvoIndex))
                ElseIf TypeOf (pvoIndex) Is Short Or TypeOf (pvoIndex) Is Integer Then
                    ' Callers pass zero-based positions, so Item(0) reads VBA item 1 and
                    ' Item(Count - 1) reads the last item.
                    Return _PwDocumentCollection.Item(CInt(pvoIndex) + 1) 'Because the Documents collection is different from the VBA collection we must always add 1
                End If
                ' Any other index type, such as Long or Double, returns Nothing instead of raising
                ' an error.
                Return Nothing
            Catch exp As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & exp.Message)
            End Try
        End Get
    End Property

#End Region

#Region "Methods"


    ''' <summary>
    ''' VBA Collection.Add raises an error on a duplicate key, so a document with a matching
    ''' filename (case ignored) is removed first; the new object then sits at the end of the order.
    ''' </summary>
    Public Sub Append(ByVal proDocument As PwDocument)
        Try
            If Exists(proDocument.Filename) Then
                Delete(proDocument)
            End If
            _PwDocumentCollection.Add(proDocument, proDocument.Filename)
        Catch exp As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & exp.Message)
        End Try
    End Sub


    Public Sub Delete(ByVal pvoDocument As PwDocument)
        Try
            ' Removal is by the Filename key of the document passed in, so any held document with
            ' that filename is removed, even if it is a different object.
            _PwDocumentCollection.Remove(pvoDocument.Filename.ToString()) 'This will throw an error if the document doesn't exist
        Catch exp As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & exp.Message)
        End Try
    End Sub

    Public Function Exists(ByVal pvsFilename As String) As Boolean
        Try
            Dim lvsFilename As String = pvsFilename.ToUpper()
            If TypeOf _PwDocumentCollection Is VBA.Collection Then
                For Each Document As PwDocument In _PwDocumentCollection
                    If Document.Filename.ToUpper = lvsFilename Then
                        Return True
                    End If
                Next
            End If
            Return False
        Catch exp As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & exp.Message)
        End Try
    End Function
    Public Function UrnExists(ByVal pvsURN As String) As Boolean
        Try
            ' Each document's URN is computed on every pass through Moniker, which calls
            ' ProjectWise, so this scan makes one call per document until a match.
            Dim lvsURN As String = pvsURN.ToUpper()
            If TypeOf _PwDocumentCollection Is VBA.Collection Then
                For Each Document As PwDocument In _PwDocumentCollection
                    ' Unregistered documents (ProjectID or DocumentID not above zero) report an
                    ' empty URN, so passing "" matches as soon as one of them is present.
                    If Document.URN.ToUpper = lvsURN Then
                        Return True
                    End If
                Next
            End If
            Return False
        Catch exp As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & exp.Message)
        End Try
    End Function


    Public Function UrlExists(ByVal pvsURL As String) As Boolean
        Try
            Dim lvsURL As String = pvsURL.ToUpper()
            If TypeOf _PwDocumentCollection Is VBA.Collection Then
                For Each Document As PwDocument In _PwDocumentCollection
                    ' As with URNs, a document without IDs yields an empty URL, so "" matches any
                    ' unregistered document.
                    If Document.URL.ToUpper = lvsURL Then
                        Return True
                    End If
                Next
            End If
            Return False
        Catch exp As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & exp.Message)
        End Try
    End Function

    ' Check if document with given filename exists in the documents inventory
    Public Function FileExists(ByVal pvsFilename As String) As Boolean
        Try
            ' Same result as Exists; errors are rewrapped with this method's name.
            Return Exists(pvsFilename)
        Catch exp As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & exp.Message)
        End Try
    End Function
    Public Function IndexByFilename(ByVal pvsFilename As String) As Integer
        Try
            Dim lvsFilename As String = pvsFilename.ToUpper()
            ' The index returned is zero-based and fits Item; for example, a match on the third
            ' stored document returns 2, and no match returns -1.
            For tlIndex As Integer = 0 To _PwDocumentCollection.Count() - 1
                If Me.Item(tlIndex).Filename.ToUpper = lvsFilename Then
                    Return tlIndex
                End If
            Next
            Return -1
        Catch exp As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & exp.Message)
        End Try
    End Function

    Public Function DocumentByUrl(ByVal pvsURL As String) As PwDocument
        Try
            Dim lvsURL As String = pvsURL.ToUpper()
            If TypeOf _PwDocumentCollection Is VBA.Collection Then
                For Each Document As PwDocument In _PwDocumentCollection
                    ' The first document in collection order with a matching URL is returned;
                    ' later matches are ignored.
                    If Document.URL.ToUpper = lvsURL Then
                        Return Document
                    End If
                Next
            End If
            Return Nothing
        Catch exp As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & exp.Message)
        End Try
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Try
            ' The enumerator gets the collection itself, not a copy, so Append or Delete during a
            ' For Each moves items under the current position.
            Return New PwDocumentEnumerator(_PwDocumentCollection)
        Catch exp As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & exp.Message)
        End Try
    End Function

#End Region

End Class

<ClassInterface(ClassInterfaceType.AutoDual)> _
Friend Class PwDocumentEnumerator 'Internal Interfaces cannot support being a COM object classinterface must be generated
    Implements IEnumerator, System.IDisposable

#Region "Instance"

#Region "Members"

    ''' <summary>
    ''' Starts before the first item; Current is only meaningful after MoveNext has returned True.
    ''' </summary>
    Private _Position As Integer = -1
    ''' <summary>
    ''' Holds the collection owned by PwDocuments when built from GetEnumerator.
    ''' </summary>
    Private _Items As VBA.Collection 'Use VBA Collection because it has a Current property

#End Region

#Region "Instancing"

    Public Sub New()
        _Items = New VBACollectionFactory.CollectionFactory().NewVBACollection
    End Sub

    Public Sub New(ByVal pvoVBACollection As VBA.Collection)
        ' The empty collection built by the parameterless constructor is replaced straight away by
        ' the one passed in.
        Me.New()
        _Items = pvoVBACollection
    End Sub

#End Region

#End Region

#Region "Methods"


    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only this enumerator's reference is dropped; the PwDocuments collection it pointed to
        ' keeps its items.
        _Items = Nothing
        GC.Collect()
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property Current() As Object Implements IEnumerator.Current
        Get
            Try
                ' _Position is zero-based, so after the first MoveNext (_Position = 0) this reads
                ' VBA item 1.
                Return CType(_Items.Item(_Position + 1), PwDocument) 'Because the Documents collection is different from the VBA collection we must always add 1
            Catch exp As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & exp.Message)
            End Try
        End Get
    End Property


    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        Try
            _Position += 1
            ' With two items, successive calls move to positions 0, 1 and 2 and return True, True
            ' and then False.
            Return _Position < _Items.Count
        Catch exp As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & exp.Message)
        End Try
    End Function

    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        Try
            ' Going back to -1 means the next MoveNext lands on the first item again.
            _Position = -1
        Catch exp As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & exp.Message)
        End Try
    End Sub
#End Region

End Class
End Namespace
