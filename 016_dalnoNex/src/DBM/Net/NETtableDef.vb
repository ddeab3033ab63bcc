' Holds one table definition in memory behind the ITabledef interface: plain settable metadata,
' plus three child collections (fields, indexes, properties) created with the object. Every change
' event those collections raise is re-raised here as a table-level event whose first argument is
' the table's current Name, so one subscriber can watch many tables. Each forwarding handler
' raises its table event, then pumps the Windows Forms message queue, and wraps any failure in a
' plain Exception naming the handler. The Create methods only build standalone objects and add
' nothing to the collections. OpenRecordset always throws NotImplementedException.
Option Explicit On

Imports System.Reflection
Imports System.Runtime.InteropServices
Imports dalnoNex.IDAO

Namespace DBM.Net
''' <summary>
''' AutoDual makes COM generate a dual interface for the class, so COM clients can bind to its
''' members early or late.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Friend Class NetTableDef
    Implements ITabledef


    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Chains to the parameterless constructor, where the field initializers and the three child
    ''' collections are set up. It then writes the backing field directly, so building a named table
    ''' never raises Table_Rename.
    ''' </summary>
    Public Sub New(ByVal pvsName As String)
        Me.New()
        _Name = pvsName
    End Sub

#Region "Properties"

    ' function ReadOnly Property Attributes() As Integer
    Public Property Attributes() As Integer Implements IDAO.ITabledef.Attributes
        Get
            Return _Attributes
        End Get
        Set(ByVal value As Integer)
            _Attributes = value
        End Set
    End Property

    Private _Attributes As Integer = 0

    ' function ReadOnly Property Connect() As String
    Public Property Connect() As String Implements IDAO.ITabledef.Connect
        Get
            Return _Connect
        End Get
        Set(ByVal value As String)
            _Connect = value
        End Set
    End Property

    Private _Connect As String = ""

    ' function ReadOnly Property DateCreated() As Date
    Public ReadOnly Property DateCreated() As Object Implements IDAO.ITabledef.DateCreated
        Get
            Return _DateCreated
        End Get
    End Property

    ''' <summary>
    ''' No member of this class assigns this private field, so DateCreated always returns Nothing.
    ''' </summary>
    Private _DateCreated As Object = Nothing

    ' function Fields() As dao.Fields
#Region "Table_Field Event Definitions"
    ''' <summary>
    ''' Every table-level field event carries the table Name ahead of the collection's own
    ''' arguments, so a listener attached to several tables can tell which one changed.
    ''' </summary>
    Friend Event Table_Field_Append As IDAO.ITabledef.Table_Field_AppendEventHandler Implements IDAO.ITabledef.Table_Field_Append
    Friend Event Table_Field_Delete As IDAO.ITabledef.Table_Field_DeleteEventHandler Implements IDAO.ITabledef.Table_Field_Delete
    Friend Event Table_Field_Rename As IDAO.ITabledef.Table_Field_RenameEventHandler Implements IDAO.ITabledef.Table_Field_Rename

    Friend Event Table_Field_Property_Append As IDAO.ITabledef.Table_Field_Property_AppendEventHandler Implements IDAO.ITabledef.Table_Field_Property_Append
    Friend Event Table_Field_Property_Delete As IDAO.ITabledef.Table_Field_Property_DeleteEventHandler Implements IDAO.ITabledef.Table_Field_Property_Delete
#End Region

    ''' <summary>
    ''' Declared WithEvents and created with the object, so the Handles clauses below are wired up
    ''' as soon as the table exists.
    ''' </summary>
    Private WithEvents _Fields As New NetFields

    Private Sub ehFieldAppend(pvoField As IField) Handles _Fields.Field_Append

        Try
            ' The appended field is cast to NetField. Any other IField implementation raises
            ' InvalidCastException here, which the Catch below rewraps.
            RaiseEvent Table_Field_Append(Name, DirectCast(pvoField, NetField))

            ' Runs only if every subscriber returned without throwing. DoEvents processes pending
            ' UI messages before control goes back to the collection, so other handlers may run
            ' and change this table before the call returns.
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            ' The message names the failing handler, for example "Error in ehFieldAppend : ..."
            ' built via GetCurrentMethod. Only the inner Message is kept, so callers always
            ' receive a plain Exception with no inner exception attached.
            Throw New Exception("Error in " & MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
        End Try

    End Sub

    Private Sub ehFieldDelete(pvsName As String) Handles _Fields.Field_Delete

        Try
            RaiseEvent Table_Field_Delete(Name, pvsName)

            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New Exception("Error in " & MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
        End Try

    End Sub

    Private Sub ehFieldRename(pvsOldFieldName As String, pvsNewFieldName As String) Handles _Fields.Field_Rename

        Try
            RaiseEvent Table_Field_Rename(Name, pvsOldFieldName, pvsNewFieldName)

            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New Exception("Error in " & MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
        End Try

    End Sub

    Private Sub ehFieldPropertyAppend(ByVal pvsFieldName As String, ByVal pvoProperty As IProperty) Handles _Fields.Field_Property_Append

        Try
            RaiseEvent Table_Field_Property_Append(Name, pvsFieldName, pvoProperty)

            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New Exception("Error in " & MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
        End Try

    End Sub

    Private Sub ehFieldPropertyDelete(ByVal pvsFieldName As String, ByVal pvsPropertyName As String) Handles _Fields.Field_Property_Delete

        Try
            RaiseEvent Table_Field_Property_Delete(Name, pvsFieldName, pvsPropertyName)

            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New Exception("Error in " & MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
        End Try

    End Sub

    Public Property Fields() As iFields Implements IDAO.ITabledef.Fields
        Get
            Return _Fields
        End Get
        Set(ByVal value As iFields)
            ' Because the field is WithEvents, assignment detaches the handlers from the old
            ' collection and attaches them to the new one. The value is converted to NetFields at
            ' run time, so any other iFields implementation throws InvalidCastException. Assigning
            ' Nothing leaves no collection to forward events from.
            _Fields = value
        End Set
    End Property

    ' function Indexes() As dao.Indexes
#Region "Table_Index Event Definitions"
    Friend Event Table_Index_Append As IDAO.ITabledef.Table_Index_AppendEventHandler Implements IDAO.ITabledef.Table_Index_Append
    Friend Event Table_Index_Delete As IDAO.ITabledef.Table_Index_DeleteEventHandler Implements IDAO.ITabledef.Table_Index_Delete
    Friend Event Table_Index_Rename As IDAO.ITabledef.Table_Index_RenameEventHandler Implements IDAO.ITabledef.Table_Index_Rename

    Friend Event Table_Index_Field_Append As IDAO.ITabledef.Table_Index_Field_AppendEventHandler Implements IDAO.ITabledef.Table_Index_Field_Append
    Friend Event Table_Index_Field_Delete As IDAO.ITabledef.Table_Index_Field_DeleteEventHandler Implements IDAO.ITabledef.Table_Index_Field_Delete
    Friend Event Table_Index_Field_Rename As IDAO.ITabledef.Table_Index_Field_RenameEventHandler Implements IDAO.ITabledef.Table_Index_Field_Rename
#End Region

    ''' <summary>
    ''' Same pattern as the fields collection: created with the table and wired through Handles, so
    ''' index and index-field changes surface as Table_Index_* events.
    ''' </summary>
    Private WithEvents _Indexes As New NetIndexes

    Private Sub ehIndexAppend(pvoIndex As IIndex) Handles _Indexes.Index_Append

        Try
            ' Unlike the field handler, the index is passed on as IIndex without any cast, so any
            ' implementation is accepted.
            RaiseEvent Table_Index_Append(Name, pvoIndex)

            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New Exception("Error in " & MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
        End Try

    End Sub

    Private Sub ehIndexDelete(pvsName As String) Handles _Indexes.Index_Delete

        Try
            RaiseEvent Table_Index_Delete(Name, pvsName)

            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New Exception("Error in " & MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
        End Try

    End Sub

    Private Sub ehIndexRename(pvsOldIndexName As String, pvsNewIndexName As String) Handles _Indexes.Index_Rename

        Try
            RaiseEvent Table_Index_Rename(Name, pvsOldIndexName, pvsNewIndexName)

            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New Exception("Error in " & MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
        End Try

    End Sub

    Private Sub ehIndexFieldAppend(pvsIndexName As String, pvoField As IField) Handles _Indexes.Index_Field_Append

        Try
            ' Carries three identifiers: the table Name, the index name, and the field being added
            ' to that index.
            RaiseEvent Table_Index_Field_Append(Name, pvsIndexName, pvoField)

            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New Exception("Error in " & MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
        End Try

    End Sub

    Private Sub ehIndexFieldDelete(pvsIndexName As String, pvsFieldName As String) Handles _Indexes.Index_Field_Delete

        Try
            RaiseEvent Table_Index_Field_Delete(Name, pvsIndexName, pvsFieldName)

            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New Exception("Error in " & MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
        End Try

    End Sub

    Private Sub ehIndexFieldRename(pvsIndexName As String, pvsOldFieldName As String, pvsNewFieldName As String) Handles _Indexes.Index_Field_Rename

        Try
            RaiseEvent Table_Index_Field_Rename(Name, pvsIndexName, pvsOldFieldName, pvsNewFieldName)

            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New Exception("Error in " & MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
        End Try

    End Sub

    Public Property Indexes() As iIndexes Implements IDAO.ITabledef.Indexes
        Get
            Return _Indexes
        End Get
        Set(ByVal value As iIndexes)
            ' Assignment rewires the Handles clauses to the new collection. The value must be a
            ' NetIndexes at run time, or the conversion throws InvalidCastException.
            _Indexes = value
        End Set
    End Property

    ' function ReadOnly Property LastUpdated() As Date
    Public ReadOnly Property LastUpdated() As Object Implements IDAO.ITabledef.LastUpdated
        Get
            Return _LastUpdated
        End Get
    End Property

    ''' <summary>
    ''' No member of this class assigns this field, so LastUpdated always returns Nothing.
    ''' </summary>
    Private _LastUpdated As Object = Nothing

    ' function Name() As String
    Friend Event Table_Rename As IDAO.ITabledef.Table_RenameEventHandler Implements IDAO.ITabledef.Table_Rename

    Public Property Name() As String Implements IDAO.ITabledef.Name
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            ' The event fires before the new name is stored, so handlers still see the old name
            ' through Name. For example, renaming "Orders" to "Sales" raises
            ' Table_Rename("Orders", "Sales") and only then stores "Sales". It fires even when the
            ' new value equals the old one. Child events raised afterwards carry the new name.
            RaiseEvent Table_Rename(_Name, value)
            _Name = value
        End Set
    End Property

    Private _Name As String = ""

    ' function OpenRecordset(pveType As dao.RecordsetTypeEnum = Nothing, pveOptions As dao.RecordsetOptionEnum = Nothing) As dao.Recordset
    Public Function OpenRecordset(Optional pveType As IDAO_Constants.RecordsetTypeEnum = IDAO_Constants.RecordsetTypeEnum.dbNotSet, Optional pveOptions As IDAO_Constants.RecordsetOptionEnum = IDAO_Constants.RecordsetOptionEnum.dbNotSet) As IDAO.IRecordset Implements IDAO.ITabledef.OpenRecordset
        ' Always throws, whatever arguments are passed. Callers must not rely on this class to
        ' read rows.
        Throw New NotImplementedException("NetTableDef.OpenRecordset()")
    End Function

    ' function Properties() As dao.Properties
#Region "Table_Property Event Definitions"
    Friend Event Table_Property_Append As IDAO.ITabledef.Table_Property_AppendEventHandler Implements IDAO.ITabledef.Table_Property_Append
    Friend Event Table_Property_Delete As IDAO.ITabledef.Table_Property_DeleteEventHandler Implements IDAO.ITabledef.Table_Property_Delete
#End Region

    ''' <summary>
    ''' Property-collection changes surface as Table_Property_Append and Table_Property_Delete
    ''' through the handlers below, using the same raise, DoEvents and wrap sequence.
    ''' </summary>
    Private WithEvents _Properties As New NetProperties

    Private Sub ehPropertyAppend(pvoProperty As IProperty) Handles _Properties.Property_Append

        Try
            ' Forwards the property object unchanged, prefixed with the current table Name.
            RaiseEvent Table_Property_Append(Name, pvoProperty)

            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New Exception("Error in " & MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
        End Try

    End Sub

    Private Sub ehPropertyDelete(pvsPropertyName As String) Handles _Properties.Property_Delete

        Try
            RaiseEvent Table_Property_Delete(Name, pvsPropertyName)

            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New Exception("Error in " & MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
        End Try

    End Sub

    Public Property Properties() As iProperties Implements IDAO.ITabledef.Properties
        Get
            Return _Properties
        End Get
        Set(ByVal value As iProperties)
            ' Assignment rewires the handlers to the new collection. A value that is not a
            ' NetProperties at run time throws InvalidCastException during conversion.
            _Properties = value
        End Set
    End Property

    ' function ReadOnly Property RecordCount() As Integer
    Public ReadOnly Property RecordCount() As Integer Implements IDAO.ITabledef.RecordCount
        Get
            Return _RecordCount
        End Get
    End Property

    ''' <summary>
    ''' Never assigned by this class, so RecordCount always returns 0.
    ''' </summary>
    Private _RecordCount As Integer = 0

    ' function ReadOnly Property SourceTableName() As String
    Public Property SourceTableName() As String Implements IDAO.ITabledef.SourceTableName
        Get
            Return _SourceTableName
        End Get
        Set(ByVal value As String)
            _SourceTableName = value
        End Set
    End Property

    Private _SourceTableName As String = ""

    ' function ReadOnly Property Updatable() As Boolean
    Public ReadOnly Property Updatable() As Boolean Implements IDAO.ITabledef.Updatable
        Get
            Return _Updatable
        End Get
    End Property

    ''' <summary>
    ''' Never assigned by this class, so Updatable always returns False.
    ''' </summary>
    Private _Updatable As Boolean = False

    ' function ValidationRule() As String
    Public Property ValidationRule() As String Implements IDAO.ITabledef.ValidationRule
        Get
            Return _ValidationRule
        End Get
        Set(ByVal value As String)
            _ValidationRule = value
        End Set
    End Property

    Private _ValidationRule As String = ""

    ' function ValidationText() As String

    Public Property ValidationText() As String Implements IDAO.ITabledef.ValidationText
        Get
            Return _ValidationText
        End Get
        Set(ByVal value As String)
            _ValidationText = value
        End Set
    End Property

    Private _ValidationText As String = ""

#End Region 'Properties

#Region "Methods"
    ' function ReadOnly Property CreateField(Optional pvsName As String = Nothing, Optional pveType As DataTypeEnum = Nothing, Optional pvlSize As Integer = Nothing) As dao.Field
    Public Function CreateField(Optional pvsName As String = Nothing, Optional pveType As IDAO_Constants.DataTypeEnum = IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional pvlSize As Integer = -1) As IDAO.IField Implements IDAO.ITabledef.CreateField

        Try
            ' The defaults dbTypeNotSet and -1 mark type and size as not given, and NetField
            ' receives them unchanged. The new field is returned without being appended to Fields,
            ' so no Table_Field_Append event is raised until the caller adds it to the collection.
            Dim loField As New NetField(pvsName, pveType, pvlSize)
            Return loField

        Catch ex As Exception
            ' Constructor failures are rethrown as a plain Exception whose message starts with
            ' "Error in CreateField: ". Only the inner message is kept.
            Throw New Exception("Error in CreateField: " & ex.Message)
        End Try

    End Function

    ' Function ReadOnly Property CreateIndex(Optional pvsName As String = Nothing) As dao.Index
    Public Function CreateIndex(Optional pvsName As String = Nothing) As IDAO.IIndex Implements IDAO.ITabledef.CreateIndex

        Try
            ' Builds a detached index with the given name, or Nothing if none is given. Nothing is
            ' added to Indexes here, so no Table_Index_Append fires.
            Dim loIndex As New NetIndex(pvsName)
            Return loIndex

        Catch ex As Exception
            Throw New Exception("Error in CreateIndex: " & ex.Message)
        End Try

    End Function

    'Function CreateProperty(Optional pvsName As String = Nothing, Optional pveType As dao.DataTypeEnum = Nothing, Optional pvoValue As Object = Nothing, ...) As dao.Property
    Public Function CreateProperty(Optional pvsName As String = Nothing, Optional pveType As IDAO_Constants.DataTypeEnum = IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional pvoValue As Object = Nothing, Optional pvbDDL As Boolean = False) As IDAO.IProperty Implements IDAO.ITabledef.CreateProperty

        Try
            ' Passes all four arguments, including the DDL flag, straight to NetProperty. The
            ' property is not added to Properties, so no Table_Property_Append is raised by this
            ' call.
            Dim loProperty As New NetProperty(pvsName, pveType, pvoValue, pvbDDL)
            Return loProperty

        Catch ex As Exception
            ' As with the other Create methods, the failure is rewrapped with a fixed method-name
            ' prefix instead of the GetCurrentMethod lookup the event handlers use.
            Throw New Exception("Error in CreateProperty: " & ex.Message)
        End Try

    End Function

#End Region 'Methods

End Class 'NetTableDef
End Namespace
