Imports dalnoNex.IDAO

Namespace DBM.Ole
    ''' <summary>
    ''' AutoDual exposes this class to COM clients through a dual interface built from its public
    ''' members. Adding, removing or reordering members changes that interface for early-bound
    ''' clients.
    ''' </summary>
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
    Friend Class OleProperties
        Implements IProperties
        Implements System.Collections.IEnumerable

#Region "Data Members"
        ''' <summary>
        ''' VBA Collection keyed by property name. Its positions are 1-based, which is why the
        ''' zero-based public indexes add 1.
        ''' </summary>
        Private _Items As VBA.Collection
#End Region

#Region "Events"
        Friend Event Property_Append As IProperties.Property_AppendEventHandler
        Friend Event Property_Delete As IProperties.Property_DeleteEventHandler
#End Region

#Region "Constructors"
        Public Sub New()
            Me._Items = New VBACollectionFactory.CollectionFactoryClass().NewVBACollection
        End Sub

        ''' <summary>
        ''' Copies each entry of a System.Data.PropertyCollection as a dbText property whose value
        ''' is the entry's string form. An entry whose value is Nothing fails at ToString, and that
        ''' error is not wrapped.
        ''' </summary>
        Public Sub New(pvoProperties As System.Data.PropertyCollection)
            Me.New()
            Dim oProperty As OleProperty
            Dim objDictionaryEntry As DictionaryEntry
            Dim iEnumerator As System.Collections.IDictionaryEnumerator = pvoProperties.GetEnumerator
            Do While iEnumerator.MoveNext
                objDictionaryEntry = iEnumerator.Current

                ' Create the BELLELIAPropery and assign the values:
                oProperty = New OleProperty(objDictionaryEntry.Key.ToString,
                                            IDAO_Constants.DataTypeEnum.dbText,
                                            objDictionaryEntry.Value.ToString)
                oProperty.Value = objDictionaryEntry.Value.ToString


                ' VBA Collection keys ignore case, so entries whose keys differ only in case
                ' collide here and the second Add raises an error.
                Me._Items.Add(oProperty, oProperty.Name)
            Loop
        End Sub
#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Procedure adds a Property object to the collection
        ''' </summary>
        ''' <param name="pvoProperty"></param>
        Public Sub Append(pvoProperty As IProperty) Implements IProperties.Append
            Try
                ' Stores a copy, so setting Name, Type or Value on the caller's object afterwards
                ' does not change the stored item.
                Dim var As OleProperty = New OleProperty(pvoProperty)
                ' The name becomes the key, so appending a second property with the same name
                ' fails. The error surfaces as a plain Exception whose message starts "Error in
                ' Append: ".
                _Items.Add(var, var.Name)
            Catch ex As Exception
                Throw New Exception("Error in Append: " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Count of the collection
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property Count As Integer Implements IProperties.Count
            Get
                Try
                    Return Me._Items.Count()
                Catch ex As Exception
                    Throw New Exception("Error in Count: " & ex.Message)
                End Try
            End Get
        End Property


        ''' <summary>
        ''' Procedure removes a Property object from the collection.
        ''' </summary>
        ''' <param name="pvsName"></param>
        Public Sub Delete(ByRef pvsName As String) Implements IProperties.Delete
            Try
                ' Removes by key. A name that is not present raises an error, rethrown as "Error
                ' in Delete: ...".
                Me._Items.Remove(pvsName)
            Catch ex As Exception
                Throw New Exception("Error in Delete: " & ex.Message)
            End Try
        End Sub


        ''' <summary>
        ''' Function returns a Boolean value indicating whether a Property object exists in a collection
        ''' </summary>
        ''' <param name="pvsPropertyName"></param>
        ''' <returns></returns>
        Public Function Exists(pvsPropertyName As String) As Boolean Implements IProperties.Exists
            Try
                Dim var As OleProperty
                ' Linear scan that compares names ignoring case, as the keys do. An empty collection returns False.
                For Each var In Me._Items
                    If String.Equals(var.Name, pvsPropertyName, StringComparison.OrdinalIgnoreCase) Then
                        Return True
                    End If
                Next
                Return False
            Catch ex As Exception
                Throw New Exception("Error in Exists: " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Index 0 based.
        ''' </summary>
        ''' <param name="pvoIndex"></param>
        ''' <returns></returns>
        Public ReadOnly Property Item(pvoIndex As Object) As IProperty Implements dalnoNex.IDAO.IProperties.Item
            Get
                Try
                    ' A String is looked up as a key. An Int16 or Int32 is a zero-based position:
                    ' Item(0) returns collection item 1. Any other index type, including Long,
                    ' returns Nothing. A position that is out of range raises an error.
                    If TypeOf (pvoIndex) Is String Then
                        Return Me._Items.Item(pvoIndex)
                    ElseIf TypeOf (pvoIndex) Is Int16 _
                            Or TypeOf (pvoIndex) Is Int32 Then
                        Return Me._Items.Item(pvoIndex + 1)
                    End If
                    Return Nothing
                Catch ex As Exception
                    Throw New Exception("Error in Item: " & ex.Message)
                End Try
            End Get
        End Property

        ''' <summary>
        ''' No refresh necessary.  it's a concrete implementaion.
        ''' </summary>
        Public Sub Refresh() Implements IProperties.Refresh
            Throw New NotImplementedException("Refresh")
        End Sub
#End Region

#Region "Enumerator"
        ''' <summary>
        ''' Reference: http://msdn.microsoft.com/en-us/library/04k8xxs3%28v=vs.80%29.aspx
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>
        ''' Implement a GetEnumerator method that returns an object of a type derived from 
        ''' the IEnumerator interface. If a GetEnumerator method can be called successfully 
        ''' and returns null (Nothing in Visual Basic), the class is regarded as a collection. 
        ''' However, the usage of that class is restricted to a foreach statement (For Each..
        ''' in Visual Basic). For an example, see the IEnumerator interface.
        ''' </remarks>
        Public Function GetEnumerator() As System.Collections.IEnumerator _
                                                Implements IProperties.GetEnumerator, _
                                                            System.Collections.IEnumerable.GetEnumerator
            Try
                ' The enumerator holds this same collection, not a snapshot, so adds or deletes
                ' during For Each change what it visits.
                Return New OlePropertiesEnumerator(Me._Items)
            Catch ex As Exception
                Throw New Exception("Error in GetEnumerator: " & ex.Message)
            End Try
        End Function
#End Region

    End Class

#Region "Enumerator"
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
    Friend Class OlePropertiesEnumerator
        Implements System.Collections.IEnumerator
        Implements IDisposable

#Region "Data Members"
        ''' <summary>
        ''' -1 places the enumerator before the first item. The first MoveNext moves it to 0.
        ''' </summary>
        Private _Position As Int32 = -1
        Private _Items As VBA.Collection
#End Region

#Region "Constructors"
        Public Sub New(ByVal pvoPropertiesCollection As VBA.Collection)
            Me._Items = pvoPropertiesCollection
        End Sub
#End Region

#Region "Public Methods"
        Public Sub Dispose() Implements IDisposable.Dispose
            ' After Dispose the collection reference is gone, so MoveNext and Current then fail.
            Me._Items = Nothing
            System.GC.Collect()
        End Sub

        Public ReadOnly Property Current() As Object _
                                    Implements System.Collections.IEnumerator.Current
            Get
                Try
                    ' Position 0 maps to collection item 1. Reading Current before the first
                    ' MoveNext asks for item 0, which raises an error.
                    Return CType(Me._Items.Item(Me._Position + 1), OleProperty)
                Catch ex As Exception
                    Throw New Exception("Error in Current: " & ex.Message)
                End Try
            End Get
        End Property

        Public Function MoveNext() As Boolean _
                             Implements System.Collections.IEnumerator.MoveNext
            Try
                Me._Position += 1
                ' With 3 items, MoveNext returns True at positions 0, 1 and 2 and False at 3.
                Return (Me._Position < Me._Items.Count)
            Catch ex As Exception
                Throw New Exception("Error in MoveNext: " & ex.Message)
            End Try
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            Try
                Me._Position = -1
            Catch ex As Exception
                Throw New Exception("Error in Reset: " & ex.Message)
            End Try
        End Sub
#End Region

    End Class
#End Region

End Namespace
