' Groups the project, table and column property stores so they can be checked, created and cleared
' together. The constructor builds one instance of each part. Each part keeps its own Connection,
' so each part must be given one for Enabled to be True. CreateTables and ExtendedPropertiesDelete
' forward to the parts in a fixed order.
Option Strict On
Option Explicit On

Imports dalnoNex.DBM
Imports dalnoNex.IDAL

Namespace DBM
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class CExtendedProperties

	Private _Connection As IRALConnection
	Private _ColumnProperties As CColumnProperties
	Private _ProjectProperties As CProjectProperties
	Private _TableProperties As CTableProperties


	Public Property Connection() As IRALConnection
		Get
			Return _Connection
		End Get
		Set(ByVal value As IRALConnection)
			_Connection = value
		End Set
	End Property

	Public Property ColumnProperties As CColumnProperties
		Get
			Return _ColumnProperties
		End Get
		Set(ByVal value As CColumnProperties)
			_ColumnProperties = value
		End Set
	End Property

	Public ReadOnly Property Enabled() As Boolean
		Get
			' And (not AndAlso) evaluates all three parts even after one is False, so each part
			' runs its own table-existence query.
			Return ProjectProperties.Enabled And TableProperties.Enabled And ColumnProperties.Enabled
		End Get
	End Property


	Public Property ProjectProperties As CProjectProperties
		Get
			Return _ProjectProperties
		End Get
		Set(ByVal value As CProjectProperties)
			_ProjectProperties = value
		End Set
	End Property

	Public Property TableProperties() As CTableProperties
		Get
			Return _TableProperties
		End Get
		Set(ByVal value As CTableProperties)
			_TableProperties = value
		End Set
	End Property

	Public Sub New()
		Try
			_ColumnProperties = New CColumnProperties
			_TableProperties = New CTableProperties
			_ProjectProperties = New CProjectProperties
		Catch lxEx As Exception
			Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " : " & lxEx.Message)
		End Try
	End Sub
	''' <summary>
	''' Creates the project, table, then column tables. If one CREATE fails, for example because its
	''' table exists, the later ones are not attempted.
	''' </summary>
	Public Sub CreateTables(ByRef proConnection As IRALConnection)
		Try
			_ProjectProperties.CreateWhTable(proConnection)
			_TableProperties.CreateWhTable(proConnection)
			_ColumnProperties.CreateWhTable(proConnection)
		Catch lxEx As Exception
			Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " : " & lxEx.Message)
		End Try

	End Sub

	''' <summary>
	''' Deletes column rows first and project rows last for the given ID. It returns True only when
	''' all three tables exist; otherwise the function ends with its default value, False.
	''' </summary>
	Public Function ExtendedPropertiesDelete(Optional ByVal pvlProjectID As Integer = 0) As Boolean
		Try
			If Enabled Then
				_ColumnProperties.DeleteAll(pvlProjectID)
				_TableProperties.DeleteAll(pvlProjectID)
				_ProjectProperties.DeleteAll(pvlProjectID)
				Return True
			End If
		Catch lxEx As Exception
			Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " : " & lxEx.Message)
		End Try
	End Function


End Class
End Namespace
