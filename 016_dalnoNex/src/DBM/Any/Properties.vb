Option Strict Off
Option Explicit On

Imports belleLia.DAO

Namespace DBM.Any
''' <summary>
''' Holds Property objects in a VBA.Collection. Unlike IndexFields, Append and Delete here raise no
''' events and do not call DoEvents.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Friend Class Properties
	Implements dalnoNex.IDAO.IProperties
	
	'**********************************************************************
	'
	' Any Version:  Database-specific implementation of the Properties
	'               class.  This class will proxy to the underlying 
	'               database's API.  This class must mimic the structure
	'               and functionality defined for the underlying database's
	'               class.  For example, all properties and methods of the
	'               underlying database's class must be found in this class,
	'               despite the fact that this class may not implement all of
	'               the presented capabilities.
	'
	'**********************************************************************

    ' Property Collection

    Private Event Property_Append(ByVal pvoProperty As dalnoNex.IDAO.IProperty)
    Private Event Property_Delete(ByVal pvsName As String)
    Private _Items As VBA.Collection

    ' Property Collection Methods

    ' Appends a new Property to the Properties Collection
    Public Sub Append(ByVal pvoProperty As dalnoNex.IDAO.IProperty) Implements dalnoNex.IDAO.IProperties.Append
		Dim loError As System.Exception
		
		Try
            ' Only [Property] instances are accepted. Any other IProperty fails the cast and is
            ' not added. Items are stored without a key.
            _Items.Add(CType(pvoProperty, [Property]))
			Exit Sub
			
		Catch loError
			Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loError.Message)
		End Try
		
	End Sub

    ' Returns total number of Properties in the Properties Collection
    Public ReadOnly Property Count() As Integer Implements dalnoNex.IDAO.IProperties.Count
        Get
            Return _Items.Count
        End Get
    End Property

    ' Deletes a Property from the Properties Collection
    Public Sub Delete(ByRef pvsName As String) Implements dalnoNex.IDAO.IProperties.Delete
        Dim loError As System.Exception

        Try
            ' Removing a name that is not present throws, and the error is rethrown as a plain
            ' exception carrying only the message.
            _Items.Remove(FindKey(pvsName))
            Exit Sub

        Catch loError
            Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loError.Message)
        End Try

    End Sub

    ' Checks for the existence of a Property with the specified name in the Properties Collection
    Public Function Exists(ByVal pvsPropertyName As String) As Boolean Implements dalnoNex.IDAO.IProperties.Exists
        Dim loProperty As [Property]
        Dim loError As System.Exception

        Try
            ' The first match ends the scan, so with duplicate names this only tells that at least
            ' one exists. An empty collection gives False.
            For Each loProperty In _Items
                If (loProperty.Name = pvsPropertyName) Then
                    Exists = True
                    Exit Function
                End If
            Next loProperty
            Exists = False
            Exit Function

        Catch loError
            Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loError.Message)
        End Try

    End Function

    ' Get an enumerator for the collection
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements dalnoNex.IDAO.IProperties.GetEnumerator
        Try
            ' The enumerator gets the same _Items instance, so changes made during enumeration are
            ' seen by it.
            Return New dalnoNex.DBM.Any.PropertiesEnumerator(_Items)
        Catch loError As System.Exception
            Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loError.Message)
        End Try
    End Function

    ' Retrieves a Property with the specified index from the Properties Collection
    Public ReadOnly Property Item(ByVal pvoIndex As Object) As dalnoNex.IDAO.IProperty Implements dalnoNex.IDAO.IProperties.Item
        Get
            Dim loError As System.Exception

            Try
                If (TypeOf pvoIndex Is String) Then
                    Item = CType(_Items.Item(FindKey(CStr(pvoIndex))), [Property])
                ElseIf (TypeOf pvoIndex Is Int16) Or (TypeOf pvoIndex Is Int32) Then
                    ' Int16 and Int32 are zero-based and shifted by one for the one-based
                    ' collection, so Item(2) reads element 3. Types other than String, Int16 and
                    ' Int32 give Nothing.
                    Item = CType(_Items.Item(CInt(pvoIndex) + 1), [Property])
                Else
                    Item = Nothing
                End If

                Exit Property

            Catch loError
                Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loError.Message)
            End Try

        End Get
    End Property

    ' Returns the one-based position of the first Property with the given name, or the name itself
    ' when none matches
    Private Function FindKey(ByVal pvsName As String) As Object
        Dim i As Integer
        For i = 1 To _Items.Count
            If (CType(_Items.Item(i), [Property]).Name = pvsName) Then
                Return i
            End If
        Next i
        Return pvsName
    End Function

    ' Refreshes the Properties Collection
    Public Sub Refresh() Implements dalnoNex.IDAO.IProperties.Refresh

        Throw New System.NotImplementedException(System.Reflection.MethodBase.GetCurrentMethod.Name)

    End Sub
    'Initialize the Properties Collection
    Public Sub New()
        Dim loFactory As New VBACollectionFactory.CollectionFactory
        _Items = loFactory.NewVBACollection()
    End Sub
End Class

''' <summary>
''' _Position is zero-based and starts at -1, before the first item.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Friend Class PropertiesEnumerator
    Implements System.Collections.IEnumerator, System.IDisposable

    '**************************************************************************
    '
    ' Any Version:  This class provides a standard implementation of the
    '               IEnumerator interface against a VBA Collection object.
    '
    '**************************************************************************

    ' PropertiesEnumerator class -- Manually implements IEnumerator interface
    '	Member variables
    Private _Position As Integer = -1
    Private _Items As VBA.Collection

    Public Sub New(ByVal poPropertiesCollection As VBA.Collection)
        _Items = poPropertiesCollection
    End Sub

    ' Dispose method required by IDisposable interface
    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' This runs at the end of every For Each over the collection, and it forces a full garbage
        ' collection each time.
        _Items = Nothing
        GC.Collect()
    End Sub

    ' Current item (enumerator's default item)
    Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Dim loError As System.Exception

            Try
                ' Before the first MoveNext, the position -1 maps to element 0 and the read
                ' throws. After the first MoveNext, it reads element 1.
                Current = CType(_Items.Item(_Position + 1), [Property])
                Exit Property

            Catch loError
                Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loError.Message)
            End Try
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        '----------------------------------
        ' MoveNext method (required by IEnumerator interface)
        '----------------------------------
        Try
            _Position = _Position + 1
            ' This returns False once _Position reaches Count. On an empty collection, the first
            ' call already returns False.
            MoveNext = _Position < _Items.Count
            Exit Function

        Catch loError As System.Exception
            Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loError.Message)
        End Try
    End Function

    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        '----------------------------------
        ' Reset method (required by IEnumerator interface)
        '----------------------------------
        Try
            _Position = -1
            Exit Sub

        Catch loError As System.Exception
            Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loError.Message)
        End Try
    End Sub
End Class
End Namespace
