Option Strict Off
Option Explicit On

Imports belleLia.DAO

Namespace DBM.Any
''' <summary>
''' A named, typed value. Inherited has no setter and can only be given through a constructor.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Friend Class [Property]
	Implements dalnoNex.IDAO.IProperty
	
	'**********************************************************************
	'
	' Any Version:  Database-specific implementation of the Property
	'               class.  This class will proxy to the underlying 
	'               database's API.  This class must mimic the structure
	'               and functionality defined for the underlying database's
	'               class.  For example, all properties and methods of the
	'               underlying database's class must be found in this class,
	'               despite the fact that this class may not implement all of
	'               the presented capabilities.
	'
	'**********************************************************************
	
	' DAO property types
    Public ReadOnly Property Inherited() As Boolean Implements dalnoNex.IDAO.IProperty.Inherited
        Get
            Return _Inherited
        End Get
    End Property
    Public Property Name() As String Implements dalnoNex.IDAO.IProperty.Name
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Public Property Type() As dalnoNex.IDAO.IDAO_Constants.DataTypeEnum Implements dalnoNex.IDAO.IProperty.Type
        Get
            Return _Type
        End Get
        Set(ByVal Value As dalnoNex.IDAO.IDAO_Constants.DataTypeEnum)
            _Type = Value
        End Set
    End Property
    Public Property Value() As Object Implements dalnoNex.IDAO.IProperty.Value
        Get
            Return _Value
        End Get
        Set(ByVal Value As Object)
            _Value = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub
	
	' Property data member
	Private _Inherited As Boolean = False
    ''' <summary>
    ''' These initializers run in the parameterless constructor even though they are declared after
    ''' it. A bare New gives an empty Name, dbTypeNotSet and a Value of Nothing.
    ''' </summary>
    Private _Name As String = ""
    Private _Type As dalnoNex.IDAO.IDAO_Constants.DataTypeEnum = dalnoNex.IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet
	Private _Value As Object = Nothing
	
	' Overloaded constructors
    Public Sub New(ByVal pvsName As String, ByVal pvtType As dalnoNex.IDAO.IDAO_Constants.DataTypeEnum, ByVal pvbInherited As Boolean)
        ' Calling Me.New applies the field defaults once, and the arguments then overwrite Name,
        ' Type and Inherited.
        Me.New()
		Dim loError As System.Exception
		
		Try
			Name = pvsName
			Type = pvtType
			_Inherited = pvbInherited
		Catch loError
			Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & loError.Message)
		End Try
	End Sub
	
    Public Sub New(ByVal pvsName As String, ByVal pvtType As dalnoNex.IDAO.IDAO_Constants.DataTypeEnum, ByVal pvbInherited As Boolean, ByVal pvsValue As String)
        Me.New()
		Dim loError As System.Exception
		
		Try
			Name = pvsName
			Type = pvtType
			_Inherited = pvbInherited
			' The value is kept as the given String, and it is not checked against Type.
			_Value = pvsValue
		Catch loError
			Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & loError.Message)
		End Try
	End Sub
End Class
End Namespace
