' Holds the schema description and current value of one column as a set of properties, each getter
' and setter reading or writing its own private backing field with no checks between them. The
' AutoDual class-interface attribute exposes these members to COM clients through a dual
' interface. Values reach the object through the property setters, through the three-argument
' constructor or through SetValueObject, and nothing here validates, converts or persists them.
' CreateProperty only builds a detached property object, so attaching it to Properties is left to
' the caller.
Imports dalnoNex.IDAO
Namespace DBM.Any
	<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
	Friend Class Field
		Implements IField
		Public Property AllowZeroLength() As Boolean Implements IField.AllowZeroLength
			Get
				AllowZeroLength = _AllowZeroLength
			End Get
			Set(ByVal Value As Boolean)
				_AllowZeroLength = Value
			End Set
		End Property
        Public Sub AppendChunk(psSource As Object) Implements IField.AppendChunk
            Throw New NotImplementedException(System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Sub
        Private _AllowZeroLength As Boolean = False




        ''' <summary>
        ''' The integer is passed through unchanged, and no flag bits are interpreted or masked
        ''' here.
        ''' </summary>
        Public Property Attributes() As Integer Implements IField.Attributes
			Get
				Attributes = _Attributes
			End Get
			Set(ByVal Value As Integer)
				_Attributes = Value
			End Set
		End Property
		Private _Attributes As Integer = 0
        Public Property Caption() As String Implements IField.Caption
			Get
				Caption = _Caption
			End Get
			Set(ByVal Value As String)
				_Caption = Value
			End Set
		End Property
		Private _Caption As String = ""
        Public Property CaptionIsVertical() As Boolean Implements IField.CaptionIsVertical
			Get
				CaptionIsVertical = _CaptionIsVertical
			End Get
			Set(ByVal Value As Boolean)
				_CaptionIsVertical = Value
			End Set
		End Property
		Private _CaptionIsVertical As Boolean = False


        ''' <summary>
        ''' Builds a new Property from the name, type and DDL flag. The value argument is applied
        ''' afterwards only when it is not Nothing, so leaving it out keeps whatever initial value
        ''' the Property constructor sets instead of clearing it. The result is not added to this
        ''' field's Properties, so the caller appends it if it should stay attached.
        ''' </summary>
        Function CreateProperty(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As IDAO_Constants.DataTypeEnum = IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvsValue As String = Nothing, Optional ByVal pvbDDL As Boolean = False) As IProperty Implements IField.CreateProperty
			Try
				CreateProperty = New [Property](pvsName, pveType, pvbDDL)
				If pvsValue IsNot Nothing Then CreateProperty.Value = pvsValue
			Catch ex As Exception
				' A failure is rethrown as a plain Exception whose message is the method name, a
				' colon and the original message. The original exception type and stack are not
				' attached as an inner exception.
				Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
			End Try
		End Function
        Public ReadOnly Property DataUpdatable() As Boolean Implements IField.DataUpdatable
            Get
                DataUpdatable = _DataUpdatable
            End Get
        End Property
		Private _DataUpdatable As Boolean = False
        Public Property DefaultValue() As String Implements IField.DefaultValue
			Get
				DefaultValue = _DefaultValue
			End Get
			Set(ByVal Value As String)
				_DefaultValue = Value
			End Set
		End Property
		Private _DefaultValue As String = ""
        Public Property Description() As String Implements IField.Description
			Get
				Description = _Description
			End Get
			Set(ByVal Value As String)
				_Description = Value
			End Set
		End Property
		Private _Description As String = ""

        Public ReadOnly Property FieldSize() As Integer Implements IField.FieldSize
            Get
                FieldSize = _FieldSize
            End Get
        End Property
        Private _FieldSize As Integer = 0

        Private Event Field_Prop_Append As IField.Field_Property_AppendEventHandler
        Private Event Field_Prop_Delete As IField.Field_Property_DeleteEventHandler

        Friend Event Field_Rename As IField.Field_RenameEventHandler
        Public Property ForeignName() As String Implements IField.ForeignName
			Get
				ForeignName = _ForeignName
			End Get
			Set(ByVal Value As String)
				_ForeignName = Value
			End Set
		End Property
		Private _ForeignName As String = ""
        Public ReadOnly Property GetChunk(ByVal pvlOffset As Integer, ByVal pvlNumBytes As Integer) As Object
            Get
                Throw New NotImplementedException(System.Reflection.MethodBase.GetCurrentMethod.Name)
            End Get
        End Property
        Public ReadOnly Property IsModified() As Boolean Implements IField.IsModified
            Get
                IsModified = _IsModified
            End Get
        End Property
        Private _IsModified As Boolean = False
        Public Property Name() As String Implements IField.Name
			Get
				Name = _Name
			End Get
			Set(ByVal Value As String)
				_Name = Value
			End Set
		End Property
		Private _Name As String = ""
        Public Property OrdinalPosition() As Integer Implements IField.OrdinalPosition
			Get
				OrdinalPosition = _OrdinalPosition
			End Get
			Set(ByVal Value As Integer)
				_OrdinalPosition = Value
			End Set
		End Property
		Private _OrdinalPosition As Integer = 0
        ''' <summary>
        ''' This is declared WithEvents on the concrete Properties class, so events that class
        ''' raises can be handled here. It stays Nothing until the Properties setter assigns it.
        ''' </summary>
        Private WithEvents _Properties As Properties
        Public Property Properties() As IProperties Implements IField.Properties
            Get
                Return _Properties
            End Get
            Set(value As IProperties)
                ' The setter receives an IProperties but stores it in a field typed as the
                ' concrete Properties class. The implicit conversion succeeds only for that class
                ' or Nothing, and any other implementation fails at runtime.
                _Properties = value
            End Set
        End Property


        Public Property Required() As Boolean Implements IField.Required
			Get
				Required = _Required
			End Get
			Set(ByVal Value As Boolean)
				_Required = Value
			End Set
		End Property
		Private _Required As Boolean = False
        ''' <summary>
        ''' Size is the writable length set by the constructor. FieldSize has its own backing field,
        ''' so setting Size does not change FieldSize.
        ''' </summary>
        Public Property Size() As Integer Implements IField.Size
			Get
				Size = _Size
			End Get
			Set(ByVal Value As Integer)
				_Size = Value
			End Set
		End Property
		Private _Size As Integer = 0
        Public ReadOnly Property SourceField() As String Implements IField.SourceField
            Get
                SourceField = _SourceField
            End Get
        End Property
        Private _SourceField As String = ""
        Public ReadOnly Property SourceTable() As String Implements IField.SourceTable
            Get
                SourceTable = _SourceTable
            End Get
        End Property
        Private _SourceTable As String = ""
        Public Property Type() As IDAO_Constants.DataTypeEnum Implements IField.Type
			Get
				Type = _Type
			End Get
			Set(ByVal Value As IDAO_Constants.DataTypeEnum)
				_Type = Value
			End Set
		End Property
		''' <summary>
		''' This starts as dbTypeNotSet, the same default that CreateProperty and Index.CreateField
		''' use when no type is given.
		''' </summary>
		Private _Type As IDAO_Constants.DataTypeEnum = IDAO_Constants.DataTypeEnum.dbTypeNotSet
		''' <summary>
		''' ValidateOnSet, ValidationRule and ValidationText are only stored. Neither the Value
		''' setter nor SetValueObject consults them.
		''' </summary>
		Public Property ValidateOnSet() As Boolean Implements IField.ValidateOnSet
			Get
				ValidateOnSet = _ValidateOnSet
			End Get
			Set(ByVal Value As Boolean)
				_ValidateOnSet = Value
			End Set
		End Property
		Private _ValidateOnSet As Boolean = False
        Public Property ValidationRule() As String Implements IField.ValidationRule
			Get
				ValidationRule = _ValidationRule
			End Get
			Set(ByVal Value As String)
				_ValidationRule = Value
			End Set
		End Property
		Private _ValidationRule As String = ""
        Public Property ValidationText() As String Implements IField.ValidationText
			Get
				ValidationText = _ValidationText
			End Get
			Set(ByVal Value As String)
				_ValidationText = Value
			End Set
		End Property
		Private _ValidationText As String = ""
        ''' <summary>
        ''' The object is stored as given, with no check against Type, Size, Required or
        ''' AllowZeroLength.
        ''' </summary>
        Public Property Value() As Object Implements IField.Value
			Get
				Value = _Value
			End Get
			Set(ByVal Value As Object)
				_Value = Value
			End Set
		End Property
		Private _Value As Object = Nothing
        ''' <summary>
        ''' This writes the same backing field as the Value setter, so the two paths give the same
        ''' result.
        ''' </summary>
        Public Sub SetValueObject(pvoValue As Object) Implements IField.SetValueObject
            _Value = pvoValue
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Assigns through the public setters in the order Name, Type, Size. Index.CreateField
        ''' reaches this with Size -1 when no size is supplied, and the negative value is stored
        ''' unchanged.
        ''' </summary>
        Public Sub New(pvsName As String, pveType As IDAO_Constants.DataTypeEnum, pviSize As Integer)
            Me.New()
            Try
                Name = pvsName
                Type = pveType
                Size = pviSize
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Sub
    End Class
End Namespace
