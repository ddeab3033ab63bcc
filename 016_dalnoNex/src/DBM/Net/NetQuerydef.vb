' Holds the settings of one query definition: its name, SQL text, connection string, and its field
' and property collections. NetQueryDefs uses Name as the key when the definition is appended.
' Execute, OpenRecordset and ToXml throw instead of doing any work, so the object only carries
' data.
Imports dalnoNex.IDAO
Imports dalnoNex.DBM.Net
Imports dalnoNex.IDAO.IDAOErrors
Imports System.Runtime.InteropServices

Namespace DBM.Net
<ClassInterface(ClassInterfaceType.AutoDual)> _
Friend Class NetQuerydef
	Implements IQuerydef

	Private _Connect As String = ""
	Private _DateCreated As Date
	''' <summary>
	''' Each instance starts with its own new NetFields and NetProperties objects, which the Fields
	''' and Properties setters replace outright.
	''' </summary>
	Private _Fields As New NetFields
	Private _LastUpdated As Date
	Private _Name As String = ""
	Private _Properties As New NetProperties
	Private _SQL As String = ""
	''' <summary>
	''' Nothing in this class assigns this field or _DateCreated, _LastUpdated and _Updatable, so
	''' their read-only properties keep returning these starting values.
	''' </summary>
	Private _Type As dalnoNex.DAL.Constants.DataTypeEnum = -1
	Private _Updatable As Boolean

	Public Sub New()
	End Sub

	Public Sub New(ByVal pvsName As String)
		Me._Name = pvsName
	End Sub

	''' <summary>
	''' Goes through the Name and SQL setters, which only store the value, so the result is the same
	''' as setting both fields directly.
	''' </summary>
	Public Sub New(ByVal pvsName As String, ByVal pvsSQL As String)
		Name = pvsName
		SQL = pvsSQL
	End Sub

	''' <summary>
	''' Has no body, so calling it leaves the definition as it was.
	''' </summary>
	Public Sub Close() Implements dalnoNex.IDAO.IQuerydef.Close
	End Sub

	Public Property Connect As String Implements IQuerydef.Connect
		Get
			Return _Connect
		End Get
		Set (ByVal Value As String)
			_Connect = Value
		End Set
	End Property

	Public Function CreateProperty(Optional ByVal pvsName As String = "",
	                         Optional pveType As IDAO.IDAO_Constants.DataTypeEnum = IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet,
	                         Optional ByVal pvoValue As Object = "",
	                         Optional pvbDDL As Boolean = False) As IProperty Implements IQuerydef.CreateProperty
		Try
			' The new property is returned without being added to Properties; it only becomes part
			' of this definition if the caller adds it there.
			Dim newProperty As New NetProperty(pvsName, pveType, pvoValue, pvbDDL)
			Return newProperty
		Catch ex As System.Exception
			Throw New System.Exception("Error in CreateProperty: " & ex.Message)
		End Try
	End Function

	Public ReadOnly Property DateCreated As Date Implements IQuerydef.DateCreated
		Get
			Return _DateCreated
		End Get
	End Property

	Public Sub Execute(ByVal pvsSource As String, ByVal pveOptions As Object) Implements IQuerydef.Execute
		Throw New NotImplementedException("CNetQuerydef.Execute")
	End Sub

	Public Property Fields As IFields Implements IQuerydef.Fields
		Get
			Return _Fields
		End Get
		Set (ByVal Value As IFields)
			_Fields = Value
		End Set
	End Property

	Public ReadOnly Property LastUpdated As Date Implements IQuerydef.LastUpdated
		Get
			Return _LastUpdated
		End Get
	End Property

	Public Property Name As String Implements IQuerydef.Name
		Get
			Return _Name
		End Get
		Set (ByVal Value As String)
			' Changing Name after Append leaves the key stored by NetQueryDefs unchanged, so Item
			' and Delete with the new name miss this definition.
			_Name = Value
		End Set
	End Property

	Public Function OpenRecordset(ByVal psSource As String, ByVal peType As Object, ByVal peOptions As Object, ByVal peLockEdits As Object) As IRecordset Implements IQuerydef.OpenRecordset
		Throw New NotSupportedException("OpenRecordset")
	End Function

	Public Property Properties As Idao.IProperties Implements IQuerydef.Properties
		Get
			Return _Properties
		End Get
		Set (ByVal Value As Idao.IProperties)
			_Properties = Value
		End Set
	End Property

	Public Property SQL As String Implements IQuerydef.SQL
		Get
			Return _SQL
		End Get
		Set (ByVal Value As String)
			_SQL = Value
		End Set
	End Property

	Public Function ToXml() As System.Xml.XmlDocument Implements IQuerydef.ToXml
		Throw New NotImplementedException("ToXml")
	End Function

	Public ReadOnly Property Type As dalnoNex.DAL.Constants.DataTypeEnum Implements IQuerydef.Type
		Get
			Return _Type
		End Get
	End Property

	Public ReadOnly Property Updatable As Boolean Implements IQuerydef.Updatable
		Get
			Return _Updatable
		End Get
	End Property
End Class
End Namespace
