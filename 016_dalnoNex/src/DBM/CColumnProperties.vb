' Stores per-column properties for a project as rows of WH_ColumnProperties, keyed by project ID,
' table, column and property name. Every operation first checks Enabled, which needs a Connection
' and an existing table; when Enabled is False, methods do nothing and Exists returns False.
' SetProperty is the usual entry point: it asks Exists and then routes to Update or Add. Update
' reads the stored value first, so booleans can be raised but not cleared. Values are stored as
' strings that StringFunctions converts according to the declared data type, and the SQL is built
' as text with single quotes doubled.
Option Strict On
Option Explicit On

Imports dalnoNex.IDAL
Imports dalnoNex.IDAO
Imports dalnoNex.Library

Namespace DBM
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class CColumnProperties

	''' <summary>
	''' Used by every SQL method. While it is Nothing, Enabled is False and each method does
	''' nothing.
	''' </summary>
	Private _Connection As IRALConnection
#Region " Constructors "
	Public Sub New()
	End Sub
#End Region

#Region " Accessors "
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
			' AndAlso skips the TableExists query when no connection is set. The check hits the
			' database on every read, so repeated Enabled tests repeat the query.
			Return (Not Connection Is Nothing) AndAlso (Connection.Provider.TableExists("WH_ColumnProperties"))
		End Get
	End Property
#End Region

#Region " Procedures "
	Public Sub Add(ByVal pvsTableName As String, ByVal pvsColumnName As String,
	 ByVal pvsPropertyName As String, ByVal pviPropertyType As IDAO_Constants.DataTypeEnum, ByVal pvoPropertyValue As Object, Optional ByVal pvlProjectID As Integer = 0)

		Dim lsPropertyValueString As String
		Dim lsSql As String

		Try
			If Enabled Then
				lsPropertyValueString = StringFunctions.PropertyToString(pviPropertyType, pvoPropertyValue)

				' With no column list, the values must follow the CreateWhTable column order:
				' ProjectID, TableName, ColumnName, PropertyName, PropertyType, PropertyValue. The
				' type is stored as the enum's integer, and a duplicate key fails at the database
				' and is rethrown below.
				lsSql = "INSERT INTO WH_ColumnProperties VALUES (" & pvlProjectID & "," & CAx0.AddSingleQuotesFnS(Replace(pvsTableName, "'", "''")) & "," &
						CAx0.AddSingleQuotesFnS(Replace(pvsColumnName, "'", "''")) & "," & CAx0.AddSingleQuotesFnS(Replace(pvsPropertyName, "'", "''")) & "," & CInt(pviPropertyType) & "," & CAx0.AddSingleQuotesFnS(Replace(lsPropertyValueString, "'", "''")) & ")"
				Connection.Provider.Execute(lsSql)
			End If
		Catch lxEx As Exception
			' Only the message is kept, prefixed with the method name. Nested calls stack the
			' prefixes, e.g. "Error in SetProperty : Error in Add : ...".
			Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " : " & lxEx.Message)
		End Try
	End Sub

	''' <summary>
	''' The guard tests this object's Connection, while the CREATE runs on proConnection, so
	''' Connection must be set first. The statement fails at the database if the table already
	''' exists.
	''' </summary>
	Public Sub CreateWhTable(ByRef proConnection As IRALConnection)
		Try
			If (Not Connection Is Nothing) Then
				' The primary key makes each property unique per project, table and column.
				proConnection.Provider.Execute("CREATE TABLE WH_ColumnProperties ( " &
											 " ProjectID INT NOT NULL,   " &
											 " TableName Character Varying(128) NOT NULL,   " &
											 " ColumnName Character Varying(128) NOT NULL,   " &
											 " PropertyName Character Varying(128) NOT NULL,   " &
											 " PropertyType INT NOT NULL,   " &
											 " PropertyValue Character Varying(4000) NULL, " &
											 "CONSTRAINT PK_ColumnProperties PRIMARY KEY (   " &
											 " ProjectID,   " &
											 " TableName,   " &
											 " ColumnName,   " &
											 " PropertyName ) )")
			End If
		Catch lxEx As Exception
			Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " : " & lxEx.Message)
		End Try

	End Sub

	Public Sub Delete(ByVal pvsTableName As String, ByVal pvsColumnName As String, ByVal pvsPropertyName As String, Optional ByVal pvlProjectID As Integer = 0)
		Dim lsSql As String
		Try
			If Enabled Then
				lsSql = "DELETE FROM WH_ColumnProperties WHERE TableName = '" & pvsTableName.Replace("'", "''") & "' AND " &
				" ColumnName = '" & pvsColumnName.Replace("'", "''") & "' AND " &
				" PropertyName = '" & Replace(pvsPropertyName, "'", "''") & "' AND ProjectID=" & pvlProjectID.ToString

				Connection.Provider.Execute(lsSql)
			End If
		Catch lxEx As Exception
			Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " : " & lxEx.Message)
		End Try
	End Sub

	Public Sub DeleteAll(Optional ByVal pvlProjectID As Integer = 0)
		Dim sql As String
		Try
			If Enabled Then
				sql = "DELETE FROM WH_ColumnProperties WHERE ProjectID=" & pvlProjectID
				Connection.Provider.Execute(sql)
			End If
		Catch lxEx As Exception
			Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " : " & lxEx.Message)
		End Try

	End Sub

	Public Function Exists(ByVal pvsTableName As String, ByVal pvsColumnName As String,
						 ByVal pvsPropertyName As String, Optional ByVal pvlProjectID As Integer = 0) As Boolean

		Dim lsSql As String
		Dim llCount As Integer
		Try
			If Enabled Then
				lsSql = "SELECT Count(*) " & " FROM WH_ColumnProperties " &
				"WHERE TableName = '" & Replace(pvsTableName, "'", "''") & "'   " &
				" AND ColumnName = '" & Replace(pvsColumnName, "'", "''") & "'   " &
				" AND PropertyName = '" & Replace(pvsPropertyName, "'", "''") & "'   " &
				" AND ProjectID=" & pvlProjectID
				' Under the primary key the count is 0 or 1, so any positive value means the row
				' exists.
				llCount = Connection.Provider.SqlCmdI(lsSql)
				If llCount > 0 Then
					Return True
				End If
			End If
			' Reached on a zero count or when Enabled is False, so a missing table reads as "not
			' present" rather than as an error.
			Exists = False
		Catch lxEx As Exception
			Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " : " & lxEx.Message)
		End Try
	End Function

	''' <summary>
	''' Enabled is checked here and again inside Exists and inside Update or Add. One call therefore
	''' runs up to three table-existence queries before its row queries.
	''' </summary>
	Public Sub SetProperty(ByVal pvsTableName As String, ByVal pvsColumnName As String,
		ByVal pvsPropertyName As String, ByVal pviPropertyType As IDAO_Constants.DataTypeEnum, ByVal pvoPropertyValue As Object, Optional ByVal pvlProjectID As Integer = 0)

		Try
			If Enabled Then
				If Exists(pvsTableName, pvsColumnName, pvsPropertyName, pvlProjectID) Then
					Update(pvsTableName, pvsColumnName, pvsPropertyName, pviPropertyType, pvoPropertyValue, pvlProjectID)
				Else
					Add(pvsTableName, pvsColumnName, pvsPropertyName, pviPropertyType, pvoPropertyValue, pvlProjectID)
				End If
			End If
		Catch lxEx As Exception
			Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " : " & lxEx.Message)
		End Try
	End Sub

	Public Sub Update(ByVal pvsTableName As String, ByVal pvsColumnName As String,
	 ByVal pvsPropertyName As String, ByVal pviPropertyType As IDAO_Constants.DataTypeEnum, ByVal pvoPropertyValue As Object, Optional ByVal pvlProjectID As Integer = 0)

		Dim loCurrentPropertyValue As Object
		Dim lsCurrentPropertyValue As String
		Dim loNewPropertyValue As Object
		Dim lsNewPropertyValueString As String
		Dim lsSql As String

		Try
			If Enabled Then
				lsSql = "SELECT PropertyValue FROM WH_ColumnProperties WHERE ProjectID=" & pvlProjectID & " AND " &
				 "TableName = '" & Replace(pvsTableName, "'", "''") & "'  AND " &
				 "ColumnName = '" & Replace(pvsColumnName, "'", "''") & "'  AND " &
				 "PropertyName = '" & Replace(pvsPropertyName, "'", "''") & "'"

				' The stored string is read so it can be combined with the incoming value;
				' ToVariant converts it to the declared type.
				lsCurrentPropertyValue = Connection.Provider.SqlCmdS(lsSql)
				loCurrentPropertyValue = StringFunctions.ToVariant(pviPropertyType, lsCurrentPropertyValue)

				Select Case pviPropertyType
					Case IDAO_Constants.DataTypeEnum.dbBoolean
						' Booleans are merged by OR: stored True plus passed False stays True.
						' Update can set a flag but not clear it; Delete removes the row instead.
						loNewPropertyValue = CBool(pvoPropertyValue) Or CBool(loCurrentPropertyValue)
					Case Else
						loNewPropertyValue = pvoPropertyValue
				End Select

				lsNewPropertyValueString = StringFunctions.PropertyToString(pviPropertyType, loNewPropertyValue)

				' Only PropertyValue is rewritten; the stored PropertyType keeps whatever Add
				' first wrote.
				lsSql = "UPDATE WH_ColumnProperties SET PropertyValue = '" & Replace(lsNewPropertyValueString, "'", "''") & "'" & " WHERE ProjectID=" & pvlProjectID & " AND " &
				 "TableName = '" & Replace(pvsTableName, "'", "''") & "'  AND " &
				 "ColumnName = '" & Replace(pvsColumnName, "'", "''") & "'  AND " &
				 "PropertyName = '" & Replace(pvsPropertyName, "'", "''") & "'"

				Connection.Provider.Execute(lsSql)

			End If
		Catch lxEx As Exception
			Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " : " & lxEx.Message)
		End Try
	End Sub

#End Region
End Class
End Namespace
