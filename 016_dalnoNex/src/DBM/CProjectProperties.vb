' Stores project-wide properties as rows of WH_ProjectProperties, keyed by project ID and property
' name. Every operation is gated by Enabled, and SetProperty chooses Update or Add through Exists.
' Values are converted to and from strings by StringFunctions using the declared data type. Update
' merges the new value with the stored one: booleans are OR-ed, and gintGroupSequence, matched in
' any letter case, is merged as a comma-separated list.
Option Strict On
Option Explicit On
Imports dalnoNex.IDAL
Imports dalnoNex.IDAO
Imports dalnoNex.Library
Imports VBACollectionFactory
Namespace DBM
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class CProjectProperties

	Private _Connection As IRALConnection
	''' <summary>
	''' Created in the constructor through the COM collection factory, so Properties is not Nothing
	''' unless a caller assigns Nothing.
	''' </summary>
	Private _Properties As VBA.Collection

#Region " Construction/Destruction "

	Public Sub New()
		Try
			Dim loCollectionFactory As New CollectionFactoryClass
			_Properties = loCollectionFactory.NewVBACollection()
		Catch lxEx As Exception
			Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " : " & lxEx.Message)
		End Try
	End Sub

	Public Property Connection() As IRALConnection
		Get
			Return _Connection
		End Get

		Set(ByVal value As IRALConnection)
			_Connection = value
		End Set
	End Property
	Public ReadOnly Property Enabled() As Boolean
		Get
			Return (Not Connection Is Nothing) AndAlso (Connection.Provider.TableExists("WH_ProjectProperties"))
		End Get
	End Property

	Public Property Properties() As VBA.Collection
		Get
			Return _Properties
		End Get
		Set(ByVal value As VBA.Collection)
			_Properties = value
		End Set
	End Property
#End Region

#Region " Procedures "

	Public Sub Add(ByVal pvsPropertyName As String, ByVal pviPropertyType As IDAO_Constants.DataTypeEnum, ByVal pvoPropertyValue As Object, Optional ByVal pvlProjectID As Integer = 0)
		Dim lsPropertyValueString As String
		Dim lsSql As String

		Try
			If Enabled Then
				lsPropertyValueString = StringFunctions.PropertyToString(pviPropertyType, pvoPropertyValue)

				' With no column list, the values must follow the order ProjectID, PropertyName,
				' PropertyType, PropertyValue from CreateWhTable. A duplicate project and name
				' fails at the database and is rethrown with this method's name.
				lsSql = "INSERT INTO WH_ProjectProperties VALUES (" & pvlProjectID & ", " & "'" & Replace(pvsPropertyName, "'", "''") & "', " & CInt(pviPropertyType) & ",'" & Replace(lsPropertyValueString, "'", "''") & "' )"
				Connection.Provider.Execute(lsSql)
			End If
		Catch lxEx As Exception
			Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " : " & lxEx.Message)
		End Try
	End Sub

	''' <summary>
	''' The guard tests this object's Connection while the CREATE runs on proConnection, so both
	''' must be set. An existing table makes the statement fail and surface through the Catch.
	''' </summary>
	Public Sub CreateWhTable(ByRef proConnection As IRALConnection)
		Try
			If (Not Connection Is Nothing) Then
				proConnection.Provider.Execute("CREATE TABLE WH_ProjectProperties ( " &
					 " ProjectID INT NOT NULL,   " &
					 " PropertyName Character Varying(128) NOT NULL,   " &
					 " PropertyType INT NOT NULL,   " &
					 " PropertyValue Character Varying(4000) NULL, " &
					 "CONSTRAINT PK_ProjectProperties PRIMARY KEY (   " &
					 " ProjectID,   " &
					 " PropertyName) )")
			End If
		Catch lxEx As Exception
			Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " : " & lxEx.Message)
		End Try
	End Sub

	Public Sub Delete(ByVal pvsPropertyName As String, Optional ByVal pvlProjectID As Integer = 0)

		Try
			Dim lsSql As String
			If Enabled Then
				' Str gives non-negative numbers a leading space, e.g. 5 becomes " 5", which the
				' SQL accepts after the equals sign.
				lsSql = "DELETE FROM WH_ProjectProperties WHERE " &
					" PropertyName = '" & Replace(pvsPropertyName, "'", "''") & "' AND ProjectID=" & Str(pvlProjectID)

				Connection.Provider.Execute(lsSql)

			End If
		Catch lxEx As Exception
			Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " : " & lxEx.Message)
		End Try
	End Sub

	Public Sub DeleteAll(Optional ByVal pvlProjectID As Integer = 0)
		Try
			If Enabled Then
				Dim sql As String
				sql = "DELETE FROM WH_ProjectProperties WHERE ProjectID=" & Str(pvlProjectID)
				Connection.Provider.Execute(sql)
			End If
		Catch lxEx As Exception
			Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " : " & lxEx.Message)
		End Try
	End Sub

	Public Function Exists(ByVal pvsPropertyName As String, Optional ByVal pvlProjectID As Integer = 0) As Boolean
		Try
			If Enabled Then
				Dim lsSql As String
				Dim llCount As Integer
				lsSql = "SELECT Count(*) " & " FROM WH_ProjectProperties " &
				 "WHERE PropertyName = '" & Replace(pvsPropertyName, "'", "''") & "' " &
				 " AND ProjectID=" & Str(pvlProjectID)
				' Under the primary key the count is 0 or 1. A zero count or a disabled store ends
				' at Exists = False.
				llCount = Connection.Provider.SqlCmdI(lsSql)
				If llCount > 0 Then
					Return True
				End If
			End If
			Exists = False
		Catch lxEx As Exception
			Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " : " & lxEx.Message)
		End Try
	End Function

	''' <summary>
	''' Each nested call re-checks Enabled, so one upsert runs the table-existence query up to three
	''' times.
	''' </summary>
	Public Sub SetProperty(ByVal pvsPropertyName As String, ByVal pviPropertyType As IDAO_Constants.DataTypeEnum, ByVal pvoPropertyValue As Object, Optional ByVal pvlProjectID As Integer = 0)
		Try
			If Enabled Then
				If Exists(pvsPropertyName, pvlProjectID) Then
					Update(pvsPropertyName, pviPropertyType, pvoPropertyValue, pvlProjectID)
				Else
					Add(pvsPropertyName, pviPropertyType, pvoPropertyValue, pvlProjectID)
				End If
			End If
		Catch lxEx As Exception
			Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " : " & lxEx.Message)
		End Try
	End Sub

	Public Sub Update(ByVal pvsPropertyName As String, ByVal pviPropertyType As IDAO_Constants.DataTypeEnum, ByVal pvoPropertyValue As Object, Optional ByVal pvlProjectID As Integer = 0)
		Dim loCurrentPropertyValue As Object
		Dim lsCurrentPropertyValue As String
		Dim loNewPropertyValue As Object
		Dim lsNewPropertyValueString As String
		Dim lsSql As String
		Dim li As Integer
		Dim lvArray As String()
		Try
			If Enabled Then
				lsSql = "SELECT PropertyValue FROM WH_ProjectProperties WHERE ProjectID=" & pvlProjectID & " AND PropertyName = '" & Replace(pvsPropertyName, "'", "''") & "'"
				lsCurrentPropertyValue = Connection.Provider.SqlCmdS(lsSql)
				' The stored string is converted to the declared type so it can be combined with
				' the incoming value.
				loCurrentPropertyValue = StringFunctions.ToVariant(pviPropertyType, lsCurrentPropertyValue)
				Select Case pviPropertyType
					Case IDAO_Constants.DataTypeEnum.dbBoolean
						' OR merge: once the stored value is True, passing False leaves it True.
						loNewPropertyValue = CBool(pvoPropertyValue) Or CBool(loCurrentPropertyValue)
					Case Else
						loNewPropertyValue = pvoPropertyValue
				End Select
				' UCase on both sides means any casing of gintGroupSequence takes this path, and
				' the path replaces the value chosen above.
				Select Case UCase(pvsPropertyName)
					Case UCase("gintGroupSequence")
						' When the passed list differs from the stored one, each passed item that
						' CAx0.StringInCommaListFnB does not find in the stored list is appended
						' after a comma. With stored "1,2" and passed "2,3", if only "3" is absent
						' the result is "1,2,3". Stored items are never removed and their order is
						' kept.
						If CStr(pvoPropertyValue) <> lsCurrentPropertyValue Then
							lvArray = Split(CStr(pvoPropertyValue), ",")
							For li = 0 To UBound(lvArray)
								If Not CAx0.StringInCommaListFnB(lsCurrentPropertyValue, lvArray(li)) Then
									lsCurrentPropertyValue = lsCurrentPropertyValue & "," & lvArray(li)
								End If
							Next
							loNewPropertyValue = lsCurrentPropertyValue
						End If
				End Select
				lsNewPropertyValueString = StringFunctions.PropertyToString(pviPropertyType, loNewPropertyValue)

				' Only PropertyValue changes; PropertyType keeps the value written by Add even if
				' a different type is passed now.
				lsSql = "UPDATE WH_ProjectProperties SET PropertyValue = '" & Replace(lsNewPropertyValueString, "'", "''") & "' " & " WHERE ProjectID=" & pvlProjectID & " And PropertyName = '" & Replace(pvsPropertyName, "'", "''") & "'"
				Connection.Provider.Execute(lsSql)
			End If
		Catch lxEx As Exception
			Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " : " & lxEx.Message)
		End Try
	End Sub


#End Region

End Class
End Namespace
