' Stores per-table properties for a project as rows of WH_TableProperties, keyed by project ID,
' table name and property name. Each method first checks Enabled, which needs a Connection and an
' existing table; otherwise it does nothing or returns False. SetProperty calls Update when Exists
' finds the row and Add otherwise. Update reads the stored value first, so boolean properties are
' combined by OR. Values are kept as strings produced by StringFunctions from the declared data
' type, and every string value in the SQL has its single quotes doubled.
Option Strict On
Option Explicit On

Imports dalnoNex.IDAL
Imports dalnoNex.IDAO
Namespace DBM
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class CTableProperties

	''' <summary>
	''' Must be set by the owner before use. While it is Nothing, Enabled is False and every method
	''' does nothing.
	''' </summary>
	Private _Connection As IRALConnection

#Region " Construction/Destruction "

	Public Sub New()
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
			' AndAlso avoids touching Provider when no connection is set. Each read queries the
			' database for the table.
			Return (Not Connection Is Nothing) AndAlso (Connection.Provider.TableExists("WH_TableProperties"))
		End Get
	End Property

#End Region

#Region " Procedures "

	Public Sub Add(ByVal pvsTableName As String, ByVal pvsPropertyName As String,
	   ByVal pviPropertyType As IDAO_Constants.DataTypeEnum, ByVal pvoPropertyValue As Object, Optional ByVal pvlProjectID As Integer = 0)
		Dim lsPropertyValueString As String
		Dim lsSql As String
		Try
			If Enabled Then
				lsPropertyValueString = StringFunctions.PropertyToString(pviPropertyType, pvoPropertyValue)

				' With no column list, the values follow the CreateWhTable order ProjectID,
				' TableName, PropertyName, PropertyType, PropertyValue. The type is written as the
				' enum's integer.
				lsSql = "INSERT INTO WH_TableProperties VALUES (" & pvlProjectID.ToString & ", " &
				   "'" & Replace(pvsTableName, "'", "''") & "','" & Replace(pvsPropertyName, "'", "''") & "', " & CInt(pviPropertyType).ToString & ", " &
				   "'" & Replace(lsPropertyValueString, "'", "''") & "' )"

				Connection.Provider.Execute(lsSql)
			End If
		Catch lxEx As Exception
			Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " : " & lxEx.Message)
		End Try
	End Sub

	''' <summary>
	''' This object's Connection must be set for the guard, while the CREATE runs on proConnection.
	''' It fails at the database if the table already exists.
	''' </summary>
	Public Sub CreateWhTable(ByRef proConnection As IRALConnection)
		Try
			If (Not Connection Is Nothing) Then
				proConnection.Provider.Execute("CREATE TABLE WH_TableProperties ( " &
						" ProjectID INT NOT NULL,   " &
						" TableName Character Varying(128)  NOT NULL,   " &
						" PropertyName Character Varying(128) NOT NULL,   " &
						" PropertyType INT NOT NULL,   " &
						" PropertyValue Character Varying(4000) NULL, " &
						"CONSTRAINT PK_TableProperties PRIMARY KEY (   " &
						" ProjectID,   " &
						" TableName,   " &
						" PropertyName) )")
			End If
		Catch lxEx As Exception
			Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " : " & lxEx.Message)
		End Try
	End Sub

	Public Sub Delete(ByVal pvsTableName As String, ByVal pvsPropertyName As String, Optional ByVal pvlProjectID As Integer = 0)
		Dim lsSql As String

		Try
			If Enabled Then
				' Quotes are doubled, so a name such as it's appears as 'it''s' in the SQL text.
				lsSql = "DELETE FROM WH_TableProperties WHERE TableName = '" & Replace(pvsTableName, "'", "''") & "' AND " &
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
				' Clears every table property of the given project. Str puts a leading space
				' before non-negative IDs, which the SQL accepts.
				sql = "DELETE FROM WH_TableProperties WHERE ProjectID=" & Str(pvlProjectID)
				Connection.Provider.Execute(sql)
			End If
		Catch lxEx As Exception
			Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " : " & lxEx.Message)
		End Try
	End Sub

	Public Function Exists(ByVal pvsTableName As String, ByVal pvsPropertyName As String,
				   Optional ByVal pvlProjectID As Integer = 0) As Boolean
		Dim llCount As Integer
		Dim lsSql As String

		Try
			If Enabled Then
				lsSql = "SELECT Count(*) " & " FROM WH_TableProperties " &
			 "WHERE TableName = '" & Replace(pvsTableName, "'", "''") & "'  AND PropertyName = '" & Replace(pvsPropertyName, "'", "''") & "'  AND ProjectID=" & pvlProjectID
				' Under the primary key the count is at most 1, so any positive result means the
				' row exists.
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
	''' Each nested call checks Enabled again, so one call issues up to three existence queries
	''' before its row queries.
	''' </summary>
	Public Sub SetProperty(ByVal pvsTableName As String, ByVal pvsPropertyName As String,
		 ByVal pviPropertyType As IDAO_Constants.DataTypeEnum, ByVal pvoPropertyValue As Object, Optional ByVal pvlProjectID As Integer = 0)
		Try
			If Enabled Then
				If Exists(pvsTableName, pvsPropertyName, pvlProjectID) Then
					Update(pvsTableName, pvsPropertyName, pviPropertyType, pvoPropertyValue, pvlProjectID)
				Else
					Add(pvsTableName, pvsPropertyName, pviPropertyType, pvoPropertyValue, pvlProjectID)
				End If
			End If
		Catch lxEx As Exception
			Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " : " & lxEx.Message)
		End Try
	End Sub

	Public Sub Update(ByVal pvsTableName As String, ByVal pvsPropertyName As String,
						 ByVal pviPropertyType As IDAO_Constants.DataTypeEnum, ByVal pvoPropertyValue As Object, Optional ByVal pvlProjectID As Integer = 0)

		Dim loCurrentPropertyValue As Object
		Dim lsCurrentPropertyValue As String
		Dim loNewPropertyValue As Object
		Dim lsNewPropertyValueString As String
		Dim lsSql As String

		Try
			If Enabled Then
				lsSql = "SELECT PropertyValue FROM WH_TableProperties WHERE ProjectID=" & pvlProjectID.ToString & " AND " &
				 "TableName = '" & Replace(pvsTableName, "'", "''") & "'  AND " &
				 "PropertyName = '" & Replace(pvsPropertyName, "'", "''") & "'"
				lsCurrentPropertyValue = Connection.Provider.SqlCmdS(lsSql)
				loCurrentPropertyValue = StringFunctions.ToVariant(pviPropertyType, lsCurrentPropertyValue)

				Select Case pviPropertyType
					Case IDAO_Constants.DataTypeEnum.dbBoolean
						' OR with the stored value: stored False plus True becomes True, and
						' stored True plus False stays True, so flags can only be raised here.
						loNewPropertyValue = CBool(pvoPropertyValue) Or CBool(loCurrentPropertyValue)
					Case Else
						loNewPropertyValue = pvoPropertyValue
				End Select

				lsNewPropertyValueString = StringFunctions.PropertyToString(pviPropertyType, loNewPropertyValue)

				' Only PropertyValue changes; the stored PropertyType keeps its first value even
				' if another type is passed.
				lsSql = "UPDATE WH_TableProperties SET PropertyValue = '" & Replace(lsNewPropertyValueString, "'", "''") & "' WHERE ProjectID=" & pvlProjectID.ToString & " AND " &
				 "TableName = '" & Replace(pvsTableName, "'", "''") & "'  AND " &
				 "PropertyName = '" & Replace(pvsPropertyName, "'", "''") & "'"
				Connection.Provider.Execute(lsSql)
			End If
		Catch lxEx As Exception
			' Only the inner message survives, prefixed with the method name, so a call through
			' SetProperty reports "Error in SetProperty : Error in Update : ...".
			Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " : " & lxEx.Message)
		End Try
	End Sub

#End Region

End Class
End Namespace
