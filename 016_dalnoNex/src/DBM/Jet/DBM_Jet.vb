' Adapts COM objects from the gInt8d library to the IDAO interfaces: index field collections,
' single properties, property collections and query definitions each get a thin Friend wrapper
' that holds one COM reference and forwards calls to it. Wrappers build further wrappers on
' demand, so a JetQuerydef hands out new JetFields, JetProperties, JetProperty and JetRecordset
' objects around the COM objects it gets back. The collection wrappers hand out enumerators that
' walk the same COM collection by position. No wrapper caches results, so each call goes back to
' the COM object. Most members catch any exception and throw a new System.Exception whose message
' names the member and appends the original message, with no InnerException attached.
Imports System.Runtime.InteropServices
Imports dalnoNex.IDAO
Imports dalnoNex.DAL

Namespace DBM.Jet

    ''' <summary>
    ''' AutoDual exposes a generated dual class interface, so COM clients can bind to this wrapper
    ''' both early and late.
    ''' </summary>
    <ClassInterface(ClassInterfaceType.AutoDual)> _
    Friend Class JetIndexFields
        Implements IFields

        ''' <summary>
        ''' The wrapped COM collection, which is Nothing after the parameterless constructor. In
        ''' that state, calls that reach the COM object fail with a NullReferenceException, which
        ''' their Catch blocks rewrap.
        ''' </summary>
        Private _Fields As gInt8d.DIndexFields

        Friend Event Field_Append As IFields.Field_AppendEventHandler
        Friend Event Field_Delete As IFields.Field_DeleteEventHandler
        Friend Event Field_Property_Append As IFields.Field_Property_AppendEventHandler
        Friend Event Field_Property_Delete As IFields.Field_Property_DeleteEventHandler
        Friend Event Field_Rename As IFields.Field_RenameEventHandler

        Public Sub New()
            _Fields = Nothing

        End Sub

        ''' <summary>
        ''' Chains to the parameterless constructor first and then stores the reference without
        ''' copying or checking it, so Nothing is accepted here and only fails on first use.
        ''' </summary>
        Public Sub New(ByVal pFields As gInt8d.DIndexFields)
            Me.New()
            Try
                _Fields = pFields
            Catch ex As Exception
                Throw New Exception("Error in New(fields): " & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Only a JetField can be appended, because the argument is cast to JetField to reach its
        ''' _Field COM object. Any other IField implementation raises InvalidCastException, which is
        ''' rewrapped as an Append() error.
        ''' </summary>
        Public Sub Append(ByVal pvoField As IField) Implements IFields.Append
            Try
                CType(_Fields, gInt8d._DIndexFields).Append(CType(pvoField, JetField)._Field)
            Catch ex As Exception
                Throw New Exception("Error in Append(): " & ex.Message)
            End Try

        End Sub

        Public ReadOnly Property Count() As Integer Implements IFields.Count
            Get
                Try
                    ' Read from the COM collection on every call, so the count reflects appends
                    ' and deletes made through any wrapper over the same collection.
                    Return CType(_Fields, gInt8d._DIndexFields).Count
                Catch ex As Exception
                    Throw New Exception("Error in Count() get: " & ex.Message)
                End Try
            End Get
        End Property

        Public Sub Delete(ByVal pvsName As String) Implements IFields.Delete
            Try
                ' The name goes straight to the COM collection, and any error it raises, such as
                ' for an unknown name, comes back rewrapped.
                CType(_Fields, gInt8d._DIndexFields).Delete(pvsName)
            Catch ex As Exception
                Throw New Exception("Error in Delete(name): " & ex.Message)
            End Try

        End Sub

        Public ReadOnly Property Exists(ByVal pvsFieldName As String) As Boolean
            Get
                Throw New NotImplementedException("Exists() get")

            End Get
        End Property

        ''' <summary>
        ''' Accepts a name or a zero-based position. Int16 and Integer positions are shifted up by
        ''' one before reaching the COM collection, so Item(0) asks COM for item 1 and Item(2) for
        ''' item 3, while strings pass through unchanged. Any other type, including Long, falls into
        ''' the Else branch.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal pvoIndex As Object) As IField Implements IFields.Item
            Get
                Dim oField As gInt8d.DField

                Try
                    If TypeOf pvoIndex Is String Then
                        oField = CType(_Fields, gInt8d._DIndexFields) _
                          .Item(CStr(pvoIndex))
                    ElseIf TypeOf pvoIndex Is Int16 Then
                        oField = CType(_Fields, gInt8d._DIndexFields) _
                          .Item(CInt(pvoIndex) + 1)
                    ElseIf TypeOf pvoIndex Is Integer Then
                        oField = CType(_Fields, gInt8d._DIndexFields) _
                          .Item(CInt(pvoIndex) + 1)
                    Else
                        ' The message names the runtime class and the getter's method name
                        ' (get_Item), and the outer Catch prefixes it again with the Item() get
                        ' text. A Nothing index also lands here and fails at pvoIndex.GetType,
                        ' which surfaces as the same wrapped error.
                        Throw New Exception( _
                          Me.GetType.ToString & "." & _
                          System.Reflection.MethodInfo.GetCurrentMethod.Name & _
                          ": Invalid index type - must be String or Integer," & _
                          "is actually " & pvoIndex.GetType.ToString)
                    End If

                    ' A new JetField is created on every read, so two reads of the same index give
                    ' distinct wrapper objects over whatever field COM returned.
                    Return New JetField(oField)

                Catch ex As Exception
                    Throw New Exception("Error in Item() get: " & ex.Message)
                End Try

            End Get
        End Property

        ''' <summary>
        ''' Builds a fresh VBA.Collection through the factory on each read and fills it with a new
        ''' JetField for each COM field in enumeration order. A collection already returned does not
        ''' pick up later appends or deletes on the COM side.
        ''' </summary>
        Public Property Items() As VBA.Collection Implements IFields.Items
            Get
                Dim oFactory As New VBACollectionFactory.CollectionFactoryClass
                Dim oOut As VBA.Collection

                Try
                    oOut = oFactory.NewVBACollection()

                    ' Walks the COM collection's Items member rather than its indexer, so no
                    ' zero-to-one position shift is involved here.
                    For Each oField As gInt8d.DField In CType(_Fields, gInt8d._DIndexFields).Items
                        oOut.Add(New JetField(oField))
                    Next

                    Return oOut

                Catch ex As Exception
                    Throw New Exception("Error in Items() get: " & ex.Message)
                End Try
            End Get
            Set(ByVal Value As VBA.Collection)
                Throw New NotImplementedException("Items() set")
            End Set
        End Property

        Public Sub Refresh() Implements IFields.Refresh
            Try
                ' Delegated unchanged. Count and Item always query the COM object, so no state in
                ' this wrapper needs resetting afterward.
                CType(_Fields, gInt8d._DIndexFields).Refresh()
            Catch ex As Exception
                Throw New Exception("Error in Refresh(): " & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' DispId -4 marks the COM enumeration member. The custom marshaler turns the returned .NET
        ''' IEnumerator into an IEnumVARIANT, which lets COM clients such as VBA use For Each over
        ''' this collection.
        ''' </summary>
        <DispId(-4)> _
        Public Function GetEnumerator() As <MarshalAs(UnmanagedType.CustomMarshaler, MarshalType:="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler,CustomMarshalers,Version=2.0.0.0, Culture=Neutral, PublicKeyToken=b03f5f7f11d50a3a")> System.Collections.IEnumerator Implements IFields.GetEnumerator
            Try
                ' Each call returns an independent enumerator positioned before the first field.
                ' It shares the live COM collection rather than a copy of it.
                Return New JetIndexFieldsEnumerator(_Fields)
            Catch ex As Exception
                Throw New Exception("Error in GetEnumerator() : " & ex.Message)
            End Try

        End Function 'GetEnumerator 

    End Class 'Fields

    <ClassInterface(ClassInterfaceType.AutoDual)> _
    Friend Class JetIndexFieldsEnumerator
        Implements System.Collections.IEnumerator
        Implements IDisposable

        ''' <summary>
        ''' Zero-based cursor that starts before the first element. MoveNext advances it, and
        ''' Current adds one to reach the matching COM index.
        ''' </summary>
        Private _Position As Integer = -1
        Private _Items As gInt8d.DIndexFields

        Public Sub New(ByVal poFieldsCollection As gInt8d.DIndexFields)
            MyBase.New()
            Try
                _Items = poFieldsCollection
            Catch ex As Exception
                Throw New Exception("Error in New(): " & ex.Message)
            End Try

        End Sub

        Public Sub Dispose() Implements System.IDisposable.Dispose
            Me.Finalize()

        End Sub

        Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                Try
                    Dim oField As gInt8d.DField
                    ' Reads the COM item at _Position + 1 on each access, so after the first
                    ' MoveNext (position 0) it fetches COM index 1. Every read builds a new
                    ' JetField.
                    oField = CType(_Items, gInt8d._DIndexFields).Item(_Position + 1)
                    Return New JetField(oField)
                Catch ex As Exception
                    Throw New Exception("Error in Current() get: " & ex.Message)
                End Try
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            Dim fOK As Boolean
            Try
                ' The position is incremented before the bound test. With Count = 3, successive
                ' calls return True at positions 0, 1 and 2 and False at 3, and further calls keep
                ' incrementing and keep returning False. Count is re-read on each call.
                _Position = _Position + 1
                If _Position < CType(_Items, gInt8d._DIndexFields).Count Then
                    fOK = True
                Else
                    fOK = False
                End If

                Return fOK
            Catch ex As Exception
                Throw New Exception("Error in MoveNext(): " & ex.Message)
            End Try

        End Function 'MoveNext

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            Try
                ' Returns the enumerator to its before-first state, so the next MoveNext lands on
                ' position 0 again.
                _Position = -1
            Catch ex As Exception
                Throw New Exception("Error in Reset(): " & ex.Message)
            End Try

        End Sub
    End Class

    <ClassInterface(ClassInterfaceType.AutoDual)> _
    Friend Class JetProperty
        Implements IProperty

        ''' <summary>
        ''' Friend rather than Private so that JetProperties.Append can pull the COM object out of a
        ''' JetProperty. It is Nothing after the parameterless constructor.
        ''' </summary>
        Friend _Property As gInt8d.DProperty

        Public Sub New()
            _Property = Nothing

        End Sub

        Public Sub New(ByVal pProperty As gInt8d.DProperty)
            Me.New()
            Try
                _Property = pProperty
            Catch ex As Exception
                Throw New Exception("Error in New(property): " & ex.Message)
            End Try

        End Sub

        Public ReadOnly Property Inherited() As Boolean Implements IProperty.Inherited
            Get
                Try
                    Return CType(_Property, gInt8d._DProperty).Inherited
                Catch ex As Exception
                    Throw New Exception("Error in Inherited() get: " & ex.Message)
                End Try
            End Get
        End Property

        Public Property Name() As String Implements IProperty.Name
            Get
                Try
                    Return CType(_Property, gInt8d._DProperty).Name
                Catch ex As Exception
                    Throw New Exception("Error in Name() get: " & ex.Message)
                End Try
            End Get
            Set(ByVal vsValue As String)
                Try
                    CType(_Property, gInt8d._DProperty).Name = vsValue
                Catch ex As Exception
                    Throw New Exception("Error in Name() set: " & ex.Message)
                End Try

            End Set
        End Property

        Public Property Type() As IDAO_Constants.DataTypeEnum Implements IProperty.Type
            Get
                Try
                    ' The COM PropertyType is cast numerically to IDAO_Constants.DataTypeEnum
                    ' without a range check, so a code with no matching enum member still comes
                    ' back as that number.
                    Return CType(CType(_Property, gInt8d._DProperty).PropertyType, IDAO_Constants.DataTypeEnum)
                Catch ex As Exception
                    Throw New Exception("Error in Type() set: " & ex.Message)
                End Try
            End Get
            Set(ByVal vnType As IDAO_Constants.DataTypeEnum)
                Try
                    ' The enum is sent to COM as its underlying Integer value.
                    CType(_Property, gInt8d._DProperty).PropertyType = CType(vnType, Integer)
                Catch ex As Exception
                    Throw New Exception("Error in Type() set: " & ex.Message)
                End Try
            End Set
        End Property

        Public Property Value() As Object Implements IProperty.Value
            Get
                Try
                    Return CType(_Property, gInt8d._DProperty).Value
                Catch ex As Exception
                    Throw New Exception("Error in Value() get: " & ex.Message)
                End Try
            End Get
            Set(ByVal vvValue As Object)
                Try
                    ' Every value is stored as its ToString() text, so the number 12 is written as
                    ' "12" and a Date as its current-culture string. Assigning Nothing raises
                    ' NullReferenceException, which is rewrapped as a Value() set error. The
                    ' getter returns whatever COM hands back.
                    CType(_Property, gInt8d._DProperty).Value = vvValue.ToString()
                Catch ex As Exception
                    Throw New Exception("Error in Value() set: " & ex.Message)
                End Try
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Wraps a COM DProperties collection behind IProperties. Append, Count, Delete, Item and Refresh
    ''' all pass through to the COM object.
    ''' </summary>
    <ClassInterface(ClassInterfaceType.AutoDual)> _
    Friend Class JetProperties
        Implements IProperties

        ''' <summary>
        ''' Nothing after the parameterless constructor, in which case calls that reach the COM
        ''' object fail with a rewrapped NullReferenceException.
        ''' </summary>
        Private _Properties As gInt8d.DProperties

        Friend Event Property_Append As IProperties.Property_AppendEventHandler
        Friend Event Property_Delete As IProperties.Property_DeleteEventHandler

        Public Sub New()
            _Properties = Nothing

        End Sub

        Public Sub New(ByVal pProperties As gInt8d.DProperties)
            Me.New()
            Try
                _Properties = pProperties
            Catch ex As Exception
                Throw New Exception("Error in New(properties): " & ex.Message)
            End Try

        End Sub

        Public Sub Append(ByVal pvoProperty As IProperty) Implements IProperties.Append
            Try
                ' The IProperty must be a JetProperty, since its Friend _Property field supplies
                ' the COM object. Other implementations raise InvalidCastException, which is
                ' rewrapped.
                CType(_Properties, gInt8d._DProperties).Append(CType(pvoProperty, JetProperty)._Property)
            Catch ex As Exception
                Throw New Exception("Error in Append(): " & ex.Message)
            End Try

        End Sub

        Public ReadOnly Property Count() As Integer Implements IProperties.Count
            Get
                Try
                    Return CType(_Properties, gInt8d._DProperties).Count
                Catch ex As Exception
                    Throw New Exception("Error in Count() get: " & ex.Message)
                End Try

            End Get
        End Property

        ''' <summary>
        ''' ByRef matches the IProperties.Delete signature, and the name is passed on without being
        ''' modified here.
        ''' </summary>
        Public Sub Delete(ByRef pvsName As String) Implements IProperties.Delete
            Try
                CType(_Properties, gInt8d._DProperties).Delete(pvsName)
            Catch ex As Exception
                Throw New Exception("Error in Delete(): " & ex.Message)
            End Try

        End Sub

        Public Function Exists(ByVal pvsPropertyName As String) As Boolean Implements IProperties.Exists
            Throw New NotImplementedException("Exists")

        End Function

        ''' <summary>
        ''' Returns a fresh enumerator over the same COM collection. No DispId or custom marshaler
        ''' attribute is applied to this member.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements IProperties.GetEnumerator
            Try
                Return New JetPropertiesEnumerator(_Properties)
            Catch ex As Exception
                Throw New Exception("Error in GetEnumerator(): " & ex.Message)
            End Try

        End Function 'GetEnumerator 

        Public ReadOnly Property Item(ByVal pvoIndex As Object) As IProperty Implements dalnoNex.IDAO.IProperties.Item
            Get
                Try
                    Dim oProperty As gInt8d.DProperty
                    ' The index goes to COM untouched, with no zero-to-one shift as in
                    ' JetIndexFields.Item. Item(0) therefore asks COM for its index 0, and a
                    ' string is looked up by name.
                    oProperty = CType(_Properties, gInt8d._DProperties).Item(pvoIndex)
                    Return New JetProperty(oProperty)
                Catch ex As Exception
                    Throw New Exception("Error in Item() get: " & ex.Message)
                End Try

            End Get
        End Property

        Public Sub Refresh() Implements IProperties.Refresh
            Try
                CType(_Properties, gInt8d._DProperties).Refresh()
            Catch ex As Exception
                Throw New Exception("Error in Refresh(): " & ex.Message)
            End Try

        End Sub

    End Class

    <ClassInterface(ClassInterfaceType.AutoDual)> _
    Friend Class JetPropertiesEnumerator
        Implements System.Collections.IEnumerator
        Implements IDisposable

        ''' <summary>
        ''' The cursor starts before the first element. Unlike the index field enumerator, Current
        ''' passes it to COM without adjustment.
        ''' </summary>
        Private _Position As Integer = -1
        Private _Items As gInt8d.DProperties

        Public Sub New(ByVal poProperties As gInt8d.DProperties)
            MyBase.New()
            Try
                _Items = poProperties
            Catch ex As Exception
                Throw New Exception("Error in New(): " & ex.Message)
            End Try
        End Sub

        Public Sub Dispose() Implements System.IDisposable.Dispose
            Me.Finalize()

        End Sub

        Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                Try
                    Dim oObject As gInt8d.DProperty
                    ' After the first MoveNext, _Position is 0, and 0 is what COM receives here.
                    ' Each read creates a new JetProperty.
                    oObject = CType(_Items, gInt8d._DProperties).Item(_Position)
                    Return New JetProperty(oObject)
                Catch ex As Exception
                    Throw New Exception("Error in Current() get: " & ex.Message)
                End Try
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            Dim fOK As Boolean
            Try
                ' Uses the same increment-then-test scheme as the index field enumerator. With
                ' Count = 2, positions 0 and 1 return True and position 2 returns False.
                _Position = _Position + 1
                If _Position < CType(_Items, gInt8d._DProperties).Count Then
                    fOK = True
                Else
                    fOK = False
                End If
                Return fOK
            Catch ex As Exception
                Throw New Exception("Error in MoveNext(): " & ex.Message)
            End Try

        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            Try
                ' Puts the cursor back before the first element, so enumeration restarts at COM
                ' index 0.
                _Position = -1
            Catch ex As Exception
                Throw New Exception("Error in Reset(): " & ex.Message)
            End Try

        End Sub
    End Class

    <ClassInterface(ClassInterfaceType.AutoDual)> _
    Friend Class JetQuerydef
        Implements IQuerydef

        ''' <summary>
        ''' The wrapped COM query definition, which is Nothing after the parameterless constructor.
        ''' </summary>
        Private _Querydef As gInt8d.DQuerydef

        Public Sub New()
            _Querydef = Nothing

        End Sub

        Public Sub New(ByVal pQuerydef As gInt8d.DQuerydef)
            Me.New()
            Try
                _Querydef = pQuerydef
            Catch ex As Exception
                Throw New Exception("Error in New(querydef): " & ex.Message)
            End Try

        End Sub

        Public Sub Close() Implements IQuerydef.Close
            Try
                ' Forwards to QuerydefClose on the COM object. The wrapper keeps its reference
                ' afterwards, so later calls still go to the same COM object.
                CType(_Querydef, gInt8d._DQuerydef).QuerydefClose()
            Catch ex As Exception
                Throw New Exception("Error in Close(): " & ex.Message)
            End Try

        End Sub

        Public Property Connect() As String Implements IQuerydef.Connect
            Get
                Try
                    Return CType(_Querydef, gInt8d._DQuerydef).Connect
                Catch ex As Exception
                    Throw New Exception("Error in Connect() get: " & ex.Message)
                End Try
            End Get
            Set(ByVal vsValue As String)
                Try
                    CType(_Querydef, gInt8d._DQuerydef).Connect = vsValue
                Catch ex As Exception
                    Throw New Exception("Error in Connect() set: " & ex.Message)
                End Try
            End Set
        End Property

        ''' <summary>
        ''' All parameters are optional, so an empty call sends an empty name, dbTypeNotSet as its
        ''' Integer code, an empty-string value and False. The value is converted with ToString()
        ''' before reaching COM, as in JetProperty.Value, so passing Nothing explicitly raises a
        ''' rewrapped NullReferenceException. This method does not append the new property to
        ''' Properties.
        ''' </summary>
        Public Function CreateProperty( _
                Optional ByVal pvsName As String = "", _
                Optional ByVal pveType As IDAO_Constants.DataTypeEnum = IDAO_Constants.DataTypeEnum.dbTypeNotSet, _
                Optional ByVal pvoValue As Object = "", _
                Optional ByVal pvbDDL As Boolean = False) _
            As IProperty Implements IQuerydef.CreateProperty
            Try
                Dim oProperty As gInt8d.DProperty
                oProperty = CType(_Querydef, gInt8d._DQuerydef).CreateProperty( _
                              pvsName, _
                              CType(pveType, Integer), _
                              pvoValue.ToString(), _
                              pvbDDL)
                Return New JetProperty(oProperty)
            Catch ex As Exception
                Throw New Exception("Error in CreateProperty(): " & ex.Message)
            End Try

        End Function

        Public ReadOnly Property DateCreated() As Date Implements IQuerydef.DateCreated
            Get
                Try
                    Return CType(_Querydef, gInt8d._DQuerydef).DateCreated
                Catch ex As Exception
                    Throw New Exception("Error in DateCreated() get: " & ex.Message)
                End Try

            End Get
        End Property

        Public Sub Execute(ByVal pvsSource As String, ByVal pveOptions As Object) Implements IQuerydef.Execute
            Try
                CType(_Querydef, gInt8d._DQuerydef).Execute(pveOptions)
            Catch ex As Exception
                Throw New Exception("Error in Execute(): " & ex.Message)
            End Try

        End Sub

        Public Property Fields() As IFields Implements IQuerydef.Fields
            Get
                Try
                    ' Each read wraps the COM Fields collection in a new JetFields object, and
                    ' nothing is cached in this wrapper.
                    Return New JetFields(CType(_Querydef, gInt8d._DQuerydef).Fields)
                Catch ex As Exception
                    Throw New Exception("Error in Fields() get: " & ex.Message)
                End Try

            End Get
            Set(ByVal value As IFields)
                Throw New NotImplementedException("Fields() set")
            End Set
        End Property

        Public ReadOnly Property LastUpdated() As Date Implements IQuerydef.LastUpdated
            Get
                Try
                    Return CType(_Querydef, gInt8d._DQuerydef).LastUpdated
                Catch ex As Exception
                    Throw New Exception("Error in LastUpdated() get: " & ex.Message)
                End Try

            End Get
        End Property

        Public Property Name() As String Implements IQuerydef.Name
            Get
                Try
                    Return CType(_Querydef, gInt8d._DQuerydef).Name
                Catch ex As Exception
                    Throw New Exception("Error in Name() get: " & ex.Message)
                End Try

            End Get
            Set(ByVal value As String)
                Try
                    CType(_Querydef, gInt8d._DQuerydef).Name = value
                Catch ex As Exception
                    Throw New Exception("Error in Name() set: " & ex.Message)
                End Try

            End Set
        End Property

        Public Function OpenRecordset( _
                ByVal pvsSource As String, _
                ByVal pveType As Object, _
                ByVal pveOptions As Object, _
                ByVal pveLockEdits As Object) _
            As IRecordset Implements IQuerydef.OpenRecordset
            Try
                Dim oRecordset As gInt8d.DRecordset
                ' All four arguments, including the Object-typed type, options and lock settings,
                ' go to COM without conversion. The resulting COM recordset is wrapped in a new
                ' JetRecordset.
                oRecordset = CType(_Querydef, gInt8d._DQuerydef).OpenRecordset(pvsSource, pveType, pveOptions, pveLockEdits)
                Return New JetRecordset(oRecordset)

            Catch ex As Exception
                Throw New Exception("Error in OpenRecordset(): " & ex.Message)
            End Try

        End Function

        Public Property Properties() As IProperties Implements IQuerydef.Properties
            Get
                Try
                    ' Each read wraps the current COM Properties collection in a new JetProperties
                    ' object.
                    Return New JetProperties(CType(_Querydef, gInt8d._DQuerydef).Properties)
                Catch ex As Exception
                    Throw New Exception("Error in Properties() get: " & ex.Message)
                End Try

            End Get
            Set(ByVal value As IProperties)
                Throw New NotImplementedException("Properties() set")
            End Set
        End Property

        Public Property SQL() As String Implements IQuerydef.SQL
            Get
                Try
                    Return CType(_Querydef, gInt8d._DQuerydef).SQL
                Catch ex As Exception
                    Throw New Exception("Error in SQL() get: " & ex.Message)
                End Try
            End Get
            Set(ByVal vsValue As String)
                Try
                    ' The text is handed to COM as is, so any syntax or validation error comes
                    ' from the COM object and is rewrapped.
                    CType(_Querydef, gInt8d._DQuerydef).SQL = vsValue
                Catch ex As Exception
                    Throw New Exception("Error in SQL() set: " & ex.Message)
                End Try
            End Set
        End Property

        Public Function ToXml() As System.Xml.XmlDocument Implements IQuerydef.ToXml
            Throw New NotImplementedException("ToXml")
        End Function

        Public ReadOnly Property Type() As DAL.Constants.DataTypeEnum Implements IQuerydef.Type
            Get
                Try
                    ' QuerydefType is narrowed with CShort before the enum cast, and CShort throws
                    ' OverflowException for values outside -32768..32767, which is rewrapped. This
                    ' enum comes from DAL.Constants, while JetProperty.Type uses IDAO_Constants.
                    Return CType(CShort(CType(_Querydef, gInt8d._DQuerydef).QuerydefType), DAL.Constants.DataTypeEnum)
                Catch ex As Exception
                    Throw New Exception("Error in Type() get: " & ex.Message)
                End Try
            End Get
        End Property

        Public ReadOnly Property Updatable() As Boolean Implements IQuerydef.Updatable
            Get
                Try
                    ' Read straight from COM on each access, like DateCreated and LastUpdated,
                    ' with nothing stored in the wrapper.
                    Return CType(_Querydef, gInt8d._DQuerydef).Updatable
                Catch ex As Exception
                    Throw New Exception("Error in Updatable(): " & ex.Message)
                End Try

            End Get
        End Property
    End Class

End Namespace
