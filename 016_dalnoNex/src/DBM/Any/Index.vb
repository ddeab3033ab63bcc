' Describes one index of a table through a name, a set of flags and the Fields and Properties
' collections it refers to, each held in a private backing field and exposed to COM through a dual
' class interface. CreateField is only a factory: it builds a Field with the given name, type and
' size but does not add it to Fields, so the caller appends it. Fields and Properties both start
' as Nothing and must be assigned before use.
Imports dalnoNex.IDAO
Namespace DBM.Any
	<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
	Friend Class Index
		Implements IIndex
		Public Property Clustered() As Boolean Implements IIndex.Clustered
			Get
				Clustered = _Clustered
			End Get
			Set(ByVal Value As Boolean)
				_Clustered = Value
			End Set
		End Property
		Private _Clustered As Boolean = False
        ''' <summary>
        ''' Omitted arguments become Nothing, dbTypeNotSet and -1, which the Field constructor
        ''' stores unchanged.
        ''' </summary>
        Function CreateField(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As IDAO_Constants.DataTypeEnum = IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvlSize As Integer = - 1) As IField Implements IIndex.CreateField
			Try
				CreateField = New Field(pvsName, pveType, pvlSize)
			Catch ex As Exception
				Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
			End Try
		End Function
        Public ReadOnly Property DistinctCount() As Integer Implements IIndex.DistinctCount
            Get
                DistinctCount = _DistinctCount
            End Get
        End Property
        Private _DistinctCount As Integer = 0

        Friend Event Index_Field_Append As IIndex.Index_Field_AppendEventHandler
        Friend Event Index_Field_Delete As IIndex.Index_Field_DeleteEventHandler

        Friend Event Index_Field_Rename As IIndex.Index_Field_RenameEventHandler

        ''' <summary>
        ''' This starts as Nothing. The Fields setter takes an IFields but stores it in this
        ''' IndexFields field, so assigning another implementation fails at runtime during the
        ''' implicit conversion.
        ''' </summary>
        Private _Fields As IndexFields = Nothing
        Public Property Fields() As IFields Implements IIndex.Fields
			Get
				Fields = _Fields
			End Get
			Set(ByVal Value As IFields)
				_Fields = Value
			End Set
		End Property
        Public ReadOnly Property Foreign() As Boolean Implements IIndex.Foreign
            Get
                Foreign = _Foreign
            End Get
        End Property
        Private _Foreign As Boolean = False
        Public Property IgnoreNulls() As Boolean Implements IIndex.IgnoreNulls
			Get
				IgnoreNulls = _IgnoreNulls
			End Get
			Set(ByVal Value As Boolean)
				_IgnoreNulls = Value
			End Set
		End Property
		Private _IgnoreNulls As Boolean = False

        Friend Event Index_Rename As IIndex.Index_RenameEventHandler
        Public Property Name() As String Implements IIndex.Name
			Get
				Name = _Name
			End Get
			Set(ByVal Value As String)
				_Name = Value
			End Set
		End Property
		Private _Name As String = ""
        Public Property Primary() As Boolean Implements IIndex.Primary
			Get
				Primary = _Primary
			End Get
			Set(ByVal Value As Boolean)
				_Primary = Value
			End Set
		End Property
		Private _Primary As Boolean = False
        Public Property Properties() As IProperties Implements IIndex.Properties
			Get
				Properties = _Properties
			End Get
			Set(ByVal Value As IProperties)
				_Properties = Value
			End Set
		End Property
		''' <summary>
		''' This starts as Nothing. The setter stores an IProperties into the concrete Properties
		''' type, so only that class or Nothing converts.
		''' </summary>
		Private _Properties As Properties = Nothing
        Public Property Required() As Boolean Implements IIndex.Required
			Get
				Required = _Required
			End Get
			Set(ByVal Value As Boolean)
				_Required = Value
			End Set
		End Property
		Private _Required As Boolean = False
        Public Property Unique() As Boolean Implements IIndex.Unique
			Get
				Unique = _Unique
			End Get
			Set(ByVal Value As Boolean)
				_Unique = Value
			End Set
		End Property
		Private _Unique As Boolean = False

		Public Sub New()
			MyBase.New()
		End Sub
		
		Public Sub New(ByVal pvsName As String)
			Me.New()
			
			Try
				' Writes the backing field directly instead of going through the Name setter. The
				' two give the same result while the setter is a plain assignment.
				_Name = pvsName
			Catch ex As Exception
				Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
			End Try
		End Sub

	End Class
End Namespace
