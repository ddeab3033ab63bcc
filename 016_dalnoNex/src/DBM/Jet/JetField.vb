Namespace DBM.Jet
''' <summary>
''' AutoDual exposes this field wrapper to COM callers. Early-bound callers depend on member order
''' and signatures.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class JetField
    Implements dalnoNex.IDAO.IField
#Region "Private Member Variables"

    ''' <summary>
    ''' This is Nothing after the parameterless constructor. Every member that forwards to it then
    ''' fails with a wrapped Exception. Caption, CaptionIsVertical, Description and IsModified still
    ''' work because they do not read it.
    ''' </summary>
    Friend _Field As gInt8d.DField
    Private _IsInitialized As Boolean
    Private _IsModified As Boolean
    ''' <summary>
    ''' Caption, CaptionIsVertical and Description live only in this wrapper and are not written to
    ''' the DAO field. Each new wrapper starts with Nothing, False and Nothing, and a second wrapper
    ''' over the same field does not see values set here.
    ''' </summary>
    Private _Caption As String = vbNullString
    Private _CaptionIsVertical As Boolean = False
    Private _Description As String = vbNullString

#End Region

#Region "Constructor"

    Public Sub New()
        Me._Field = Nothing
        Me._IsInitialized = False
        Me._IsModified = False
    End Sub
    ''' <summary>
    ''' pField is passed ByRef but only read, so the caller's variable keeps its reference.
    ''' </summary>
    Public Sub New(ByRef pField As gInt8d.DField)
        Me.New()
        Try
            Me._Field = pField
            Me._IsInitialized = True
        Catch Ex As Exception
            Throw New Exception("Error in New(): " & Ex.Message)
        End Try
    End Sub

#End Region

#Region "Property Methods"

    Public ReadOnly Property IsModified() As Boolean _
        Implements dalnoNex.IDAO.IField.IsModified
        Get
            Try
                ' This is the non-short-circuit And, and both flags must be True for the result to
                ' be True.
                Return Me._IsInitialized And Me._IsModified
            Catch Ex As Exception
                Throw New Exception("Error in IsModified() get: " & Ex.Message)
            End Try
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns/sets a value that indicates whether a field accepts zero-length strings.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' <b>True</b> allows you to put a zero-length string ("") into the field.
    ''' <para>
    ''' </para>
    ''' To store zero-length strings in fields, the AllowZeroLength property of the 
    ''' field must be set to True.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property AllowZeroLength() As Boolean _
        Implements dalnoNex.IDAO.IField.AllowZeroLength
        Get
            Try
                ' This reads and writes the DAO field directly; the engine decides whether a
                ' change is allowed for the field's current state.
                Return _Field.AllowZeroLength
            Catch Ex As Exception
                Throw New Exception("Error in AllowZeroLength() get: " & Ex.Message)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                _Field.AllowZeroLength = Value
                Me._IsModified = True
            Catch Ex As Exception
                Throw New Exception("Error in AllowZeroLength() set: " & Ex.Message)
            End Try
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Appends data to a Memo or OLE field. Not implemented.
    ''' </summary>
    ''' <param name="psSource">Data to append.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub AppendChunk(ByVal psSource As Object) _
        Implements dalnoNex.IDAO.IField.AppendChunk
        Throw New NotImplementedException("AppendChunk")
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Indicates characteristics of a field.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' The default value for the Attributes property is 0 (zero). The Attributes 
    ''' property can be one or more of the field attribute constants.
    ''' </remarks>
    ''' <example>
    ''' For Each fldLoop In rstExample.Fields
    ''' <para>
    ''' </para>
    ''' Debug.Print fldLoop.Name, fldLoop.Attributes
    ''' </example>
    ''' -----------------------------------------------------------------------------
    Public Property Attributes() As Integer Implements dalnoNex.IDAO.IField.Attributes
        Get
            Try
                ' Attributes is a combination of field attribute constants, and the setter
                ' replaces the whole combination. To add one flag, combine it with the current
                ' value. For example, a current value of 1 and a flag worth 2 give 1 Or 2 = 3.
                Return Me._Field.Attributes
            Catch Ex As Exception
                Throw New Exception("Error in Attributes() get: " & Ex.Message)
            End Try
        End Get
        Set(ByVal Value As Integer)
            Try
                Me._Field.Attributes = CType(Value, Integer)
                Me._IsModified = True
            Catch Ex As Exception
                Throw New Exception("Error in Attributes() set: " & Ex.Message)
            End Try
        End Set
    End Property

    Public Property Caption() As String Implements dalnoNex.IDAO.IField.Caption
        Get
            Try
                ' This is a wrapper-only value, so nothing in the database changes when it is set.
                Return _Caption
            Catch Ex As Exception
                Throw New Exception("Error in Caption() get: " & Ex.Message)
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                _Caption = Value
                Me._IsModified = True
            Catch Ex As Exception
                Throw New Exception("Error in Caption() set: " & Ex.Message)
            End Try
        End Set
    End Property

    Public Property CaptionIsVertical() As Boolean Implements dalnoNex.IDAO.IField.CaptionIsVertical
        Get
            Try
                Return _CaptionIsVertical
            Catch Ex As Exception
                Throw New Exception("Error in CaptionIsVertical() get: " & Ex.Message)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                _CaptionIsVertical = Value
                Me._IsModified = True
            Catch Ex As Exception
                Throw New Exception("Error in CaptionIsVertical() set: " & Ex.Message)
            End Try
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Creates a new Property object for a Field object.
    ''' </summary>
    ''' <param name="pvsName">Optional. A String value that uniquely identifies the new Property object.</param>
    ''' <param name="pveType">Optional. The data type of the new property value.</param>
    ''' <param name="pvsValue">Optional. The value of the new Property object.</param>
    ''' <param name="pvbDDL">Optional. If you set this argument to True, the new Property 
    ''' object is a DDL object.</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Use CreateProperty to create a user-defined Property object for a Field 
    ''' object, supplying it with a name and an optional type and value. To delete a 
    ''' user-defined property, you must use the Delete method of the Properties 
    ''' collection. You can't delete built-in properties.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function CreateProperty( _
        Optional ByVal pvsName As String = vbNullString, _
        Optional ByVal pveType As dalnoNex.IDAO.IDAO_Constants.DataTypeEnum = dalnoNex.IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet, _
        Optional ByVal pvsValue As String = vbNullString, _
        Optional ByVal pvbDDL As Boolean = False) As dalnoNex.IDAO.IProperty _
        Implements dalnoNex.IDAO.IField.CreateProperty
        Try
            Dim dProp As gInt8d.DProperty
            ' Omitted arguments arrive as Nothing, dbTypeNotSet, Nothing and False. The value is
            ' typed String here, so a non-text property value must be passed as text. The new
            ' property is not appended to the field's Properties collection by this call; the
            ' caller must append it.
            dProp = Me._Field.CreateProperty(pvsName, pveType, pvsValue, pvbDDL)

            ' Each call returns a new JetProperty around the created property.
            Return New JetProperty(dProp)
        Catch Ex As Exception
            Throw New Exception("Error in CreateProperty(): " & Ex.Message)
        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns a value that indicates whether the current value of a field can be 
    ''' modified.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' The value of the DataUpdatable property is Boolean. It is <b>True</b> if the 
    ''' value of the current field can be modified; otherwise, it is <b>False</b>.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property DataUpdatable() As Boolean Implements dalnoNex.IDAO.IField.DataUpdatable
        Get
            Try
                Return Me._Field.DataUpdatable
            Catch Ex As Exception
                Throw New Exception("Error in DataUpdatable() get: " & Ex.Message)
            End Try
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns/sets the default value of a field. 
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' <p>
    ''' Read/write String.
    ''' </p>
    ''' <p>
    ''' Use this property to specify the initial value of the field when a new record 
    ''' is created. Changes to the DefaultValue property of a field do not affect 
    ''' existing records.
    ''' </p>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property DefaultValue() As String Implements dalnoNex.IDAO.IField.DefaultValue
        Get
            Try
                ' The default value is a String expression stored on the field. Changing it does
                ' not alter records that already exist.
                Return Me._Field.DefaultValue
            Catch Ex As Exception
                Throw New Exception("Error in DefaultValue() get: " & Ex.Message)
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                Me._Field.DefaultValue = Value
                Me._IsModified = True
            Catch Ex As Exception
                Throw New Exception("Error in DefaultValue() set: " & Ex.Message)
            End Try
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns/sets the description of an object. 
    ''' </summary>
    ''' <value>Read/write String.</value>
    ''' <remarks>
    ''' Use the Description property to store additional information about an object. 
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property Description() As String Implements dalnoNex.IDAO.IField.Description
        Get
            Try
                Return _Description
            Catch Ex As Exception
                Throw New Exception("Error in Description() get: " & Ex.Message)
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                _Description = Value
                Me._IsModified = True
            Catch Ex As Exception
                Throw New Exception("Error in Description() set: " & Ex.Message)
            End Try
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns the size in bytes of a field.
    ''' </summary>
    ''' <value>Read-only Integer.</value>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property FieldSize() As Integer Implements dalnoNex.IDAO.IField.FieldSize
        Get
            Try
                ' FieldSize is read-only here; there is no setter to forward.
                Return Me._Field.FieldSize
            Catch Ex As Exception
                Throw New Exception("Error in FieldSize() get: " & Ex.Message)
            End Try
        End Get
    End Property

    Public Property ForeignName() As String Implements dalnoNex.IDAO.IField.ForeignName
        Get
            Try
                ' This is passed straight through to the DAO field; the field decides whether the
                ' name applies.
                Return Me._Field.ForeignName
            Catch Ex As Exception
                Throw New Exception("Error in ForeignName() get: " & Ex.Message)
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                Me._Field.ForeignName = CType(Value, String)
                Me._IsModified = True
            Catch Ex As Exception
                Throw New Exception("Error in ForeignName() set: " & Ex.Message)
            End Try
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns data from a Memo or OLE field. Not implemented.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' pviOffset: the zero-based index of the first byte to copy.
    ''' <para>
    ''' </para>
    ''' pviNumBytes: the number of bytes to copy.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property GetChunk(ByVal pviOffset As Integer, ByVal pviNumBytes As Integer) As Object
        Get
            Throw New NotImplementedException("GetChunk() get")
        End Get
    End Property

    ''' <summary>
    ''' Friend access limits handling these events through the class to this assembly. Code outside
    ''' the assembly can still attach handlers through the IField interface.
    ''' </summary>
    Friend Event Field_Rename As dalnoNex.IDAO.IField.Field_RenameEventHandler
    Friend Event Field_Property_Append As dalnoNex.IDAO.IField.Field_Property_AppendEventHandler
    Friend Event Field_Property_Delete As dalnoNex.IDAO.IField.Field_Property_DeleteEventHandler

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets or sets the name of an object.
    ''' </summary>
    ''' <value>Read/write String.</value>
    ''' <remarks>
    ''' Use from 1 through 64 characters in an object name. If the Name property is 
    ''' set to a zero-length string, then the object can't be appended to its 
    ''' collection.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property Name() As String Implements dalnoNex.IDAO.IField.Name
        Get
            Try
                Return Me._Field.Name
            Catch Ex As Exception
                Throw New Exception("Error in Name() get: " & Ex.Message)
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                ' The engine enforces the 1 to 64 character rule for names, and a rejected name
                ' comes back as the wrapped Exception below.
                Me._Field.Name = Value
                Me._IsModified = True
            Catch Ex As Exception
                Throw New Exception("Error in Name() set: " & Ex.Message)
            End Try
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets or sets the ordinal position of a field. 
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' The value of the property is an integer where 0 represents the first field 
    ''' in the collection. The value must fit in a Short.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property OrdinalPosition() As Integer Implements dalnoNex.IDAO.IField.OrdinalPosition
        Get
            Try
                Return Me._Field.OrdinalPosition
            Catch Ex As Exception
                Throw New Exception("Error in OrdinalPosition() get: " & Ex.Message)
            End Try
        End Get
        Set(ByVal Value As Integer)
            Try
                ' CType to Short throws OverflowException for values outside -32768 to 32767
                ' before DAO sees them. For example, 40000 fails here and is rethrown as "Error in
                ' OrdinalPosition() set: ...".
                Me._Field.OrdinalPosition = CType(Value, Short)
                Me._IsModified = True
            Catch Ex As Exception
                Throw New Exception("Error in OrdinalPosition() set: " & Ex.Message)
            End Try
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns the Properties collection of the field.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' To create your own properties, use the CreateProperty method and then append 
    ''' the new property to the Properties collection. Setting the collection is not 
    ''' implemented.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property Properties() As dalnoNex.IDAO.IProperties Implements dalnoNex.IDAO.IField.Properties
        Get
            Try
                Dim Props As gInt8d.DProperties
                ' Each read builds a new JetProperties wrapper over the field's collection.
                Props = Me._Field.Properties
                Return New JetProperties(Props)
            Catch Ex As Exception
                Throw New Exception("Error in Properties() get: " & Ex.Message)
            End Try
        End Get
        Set(ByVal Value As dalnoNex.IDAO.IProperties)
            ' Only the collection's own members can change its contents; replacing the whole
            ' collection always throws here.
            Throw New NotImplementedException("Properties() set")
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns or sets a value that determines whether a field must contain data 
    ''' (Not Null).
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' This property is a Boolean value.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property Required() As Boolean Implements dalnoNex.IDAO.IField.Required
        Get
            Try
                ' This is passed straight through; the engine applies the Not Null rule when
                ' records are saved.
                Return Me._Field.Required
            Catch Ex As Exception
                Throw New Exception("Error in Required() get: " & Ex.Message)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                Me._Field.Required = CType(Value, Boolean)
                Me._IsModified = True
            Catch Ex As Exception
                Throw New Exception("Error in Required() set: " & Ex.Message)
            End Try
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets or sets the maximum number of characters (up to 255) that can be saved 
    ''' in a text field.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property Size() As Integer Implements dalnoNex.IDAO.IField.Size
        Get
            Try
                Return Me._Field.Size
            Catch Ex As Exception
                Throw New Exception("Error in Size() get: " & Ex.Message)
            End Try
        End Get
        Set(ByVal Value As Integer)
            Try
                ' The 255-character limit in the summary is not checked here. The value goes to
                ' the DAO field unchanged, and any rejection comes back wrapped.
                Me._Field.Size = CType(Value, Integer)
                Me._IsModified = True
            Catch Ex As Exception
                Throw New Exception("Error in Size() set: " & Ex.Message)
            End Try
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns the name of the field in the base table that a Field object in a 
    ''' Recordset object is derived from.
    ''' </summary>
    ''' <value>Read-only String.</value>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property SourceField() As String Implements dalnoNex.IDAO.IField.SourceField
        Get
            Try
                Return Me._Field.SourceField
            Catch Ex As Exception
                Throw New Exception("Error in SourceField() get: " & Ex.Message)
            End Try
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns the name of the original source table of the field.
    ''' </summary>
    ''' <value>Read-only String.</value>
    ''' <remarks>
    ''' Use the SourceTable and SourceField properties to determine the original base 
    ''' table or base field.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property SourceTable() As String Implements dalnoNex.IDAO.IField.SourceTable
        Get
            Try
                Return Me._Field.SourceTable
            Catch Ex As Exception
                Throw New Exception("Error in SourceTable() get: " & Ex.Message)
            End Try
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns/sets the data type of a Field.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' When creating new field objects, the Type property must be set before 
    ''' appending the field to a table.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property [Type]() As dalnoNex.IDAO.IDAO_Constants.DataTypeEnum Implements dalnoNex.IDAO.IField.Type
        Get
            Try
                ' CType to an enum does not check that the value is a defined member. A type code
                ' with no matching DataTypeEnum name comes back as a bare number of that enum
                ' type.
                Return CType(Me._Field.FieldType, dalnoNex.IDAO.IDAO_Constants.DataTypeEnum)
            Catch Ex As Exception
                Throw New Exception("Error in Type() get: " & Ex.Message)
            End Try
        End Get
        Set(ByVal pveType As dalnoNex.IDAO.IDAO_Constants.DataTypeEnum)
            Try
                ' The enum is narrowed to Short, so a value outside -32768 to 32767 throws
                ' OverflowException and is rethrown wrapped. The type must be set before the field
                ' is appended to a table.
                Me._Field.FieldType = CType(pveType, Short)
                Me._IsModified = True
            Catch Ex As Exception
                Throw New Exception("Error in Type() set: " & Ex.Message)
            End Try
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets or sets whether the value of a field is validated when it is set.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' <p>
    ''' This property is a Boolean value.
    ''' </p>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property ValidateOnSet() As Boolean Implements dalnoNex.IDAO.IField.ValidateOnSet
        Get
            Try
                ' This is passed straight through to the DAO field without any local check.
                Return Me._Field.ValidateOnSet
            Catch Ex As Exception
                Throw New Exception("Error in ValidateOnSet() get: " & Ex.Message)
            End Try
        End Get
        Set(ByVal pvbValidate As Boolean)
            Try
                Me._Field.ValidateOnSet = pvbValidate
                Me._IsModified = True
            Catch Ex As Exception
                Throw New Exception("Error in ValidateOnSet() set: " & Ex.Message)
            End Try
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets or sets a conditional setting that a value must satisfy before it is 
    ''' accepted when the record is saved.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' <para>
    ''' <list type="bullet">
    ''' <item>The following expressions are examples of legal ValidationRule property
    ''' settings:</item>
    ''' <item>[Color] = "Red" Or [Color] = "Blue" Or [Color] = "Green"</item>
    ''' <item>[OrderDate] &gt;= #1/1/82# And [OrderDate] &lt;= #1/1/95#</item>
    ''' <item>[Code] LIKE "[A-Z][a-z][a-z]*"</item>
    ''' </list>
    ''' </para>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property ValidationRule() As String Implements dalnoNex.IDAO.IField.ValidationRule
        Get
            Try
                ' The rule text is passed unchanged. Its syntax is checked by Jet, not here, so an
                ' invalid rule fails only when the engine evaluates or rejects it.
                Return Me._Field.ValidationRule
            Catch Ex As Exception
                Throw New Exception("Error in ValidationRule() get: " & Ex.Message)
            End Try
        End Get
        Set(ByVal pvsValidationRule As String)
            Try
                Me._Field.ValidationRule = pvsValidationRule
                Me._IsModified = True
            Catch Ex As Exception
                Throw New Exception("Error in ValidationRule() set: " & Ex.Message)
            End Try
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets or sets the text that is shown when a value fails the ValidationRule.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' Read/write String. You can use the ValidationRule and ValidationText 
    ''' properties to set criteria for data that is placed in a field.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property ValidationText() As String Implements dalnoNex.IDAO.IField.ValidationText
        Get
            Try
                ' The text is passed unchanged; it is shown only when a value fails the
                ' ValidationRule.
                Return Me._Field.ValidationText
            Catch Ex As Exception
                Throw New Exception("Error in ValidationText() get: " & Ex.Message)
            End Try
        End Get
        Set(ByVal pvsValidationText As String)
            Try
                Me._Field.ValidationText = pvsValidationText
                Me._IsModified = True
            Catch Ex As Exception
                Throw New Exception("Error in ValidationText() set: " & Ex.Message)
            End Try
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Sets or returns the value of the current Field object.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' Read/write Variant; contained value depends on the type of data in the field.
    ''' Setting Nothing leaves the value unchanged.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property Value() As Object Implements dalnoNex.IDAO.IField.Value
        Get
            Try
                Return Me._Field.Value
            Catch Ex As Exception
                Throw New Exception("Error in Value() get: " & Ex.Message)
            End Try
        End Get
        Set(ByVal Value As Object)
            Try
                ' Nothing is ignored, so this setter cannot clear a value by assigning Nothing.
                ' DBNull.Value is not Nothing, so it is passed on to the field.
                If Value Is Nothing Then Return
                Me._Field.Value = Value
                Me._IsModified = True
            Catch Ex As Exception
                Throw New Exception("Error in Value() set: " & Ex.Message)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Set the Value property of a Field Object. This procedure allows for option-strict
    ''' compliant code.
    ''' </summary>
    ''' <param name="pvoValue"></param>
    ''' <remarks>
    ''' This method is implemented to fulfill the requirement of the 
    ''' IField interface.
    ''' </remarks>
    Public Sub SetValueObject(ByVal pvoValue As Object) Implements dalnoNex.IDAO.IField.SetValueObject
        ' There is no Nothing check and no Try here. Nothing reaches the field, and an exception
        ' from the field comes out unwrapped, unlike the Value setter.
        Me._Field.ValueAsObject = pvoValue
        Me._IsModified = True
    End Sub


#End Region

End Class
End Namespace
