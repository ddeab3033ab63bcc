' Holds the definition of one index for the Net provider: flags, a name, its own field collection
' and a property collection. Changes in the field collection arrive through WithEvents handlers
' and are raised again with this index's name added, so listeners know which index changed.
' Renaming the index raises Index_Rename before the new name is stored. CreateField builds a
' NetField and places it straight into the field collection's Items.
Imports dalnoNex.DBM.Any
Imports dalnoNex.DBM.Net
Imports dalnoNex.IDAO
Imports dalnoNex.IDAO.IDAO_Constants
Namespace DBM.Net
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class NetIndex
    Implements IIndex

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' The name goes through the Name property, so Index_Rename fires with "" as the old name. No
    ''' handler can be attached before the constructor returns, so that event reaches no one.
    ''' </summary>
    Public Sub New(ByVal pvsName As String)
        Me.New()
        Me.Name = pvsName
    End Sub

    Public Property Clustered() As Boolean Implements IIndex.Clustered
        Get
            Return _Clustered
        End Get
        Set(ByVal pvbClustered As Boolean)
            _Clustered = pvbClustered
        End Set
    End Property

    ''' <summary>
    ''' The optional defaults pass through unchanged to NetField, for example no name, dbTypeNotSet
    ''' and size -1. The field is added to Items without a key and without calling Append, so it is
    ''' reachable by position or enumeration rather than by name key.
    ''' </summary>
    Public Function CreateField(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As DataTypeEnum = DataTypeEnum.dbTypeNotSet, Optional ByVal pvlSize As Int32 = -1) As IField Implements IIndex.CreateField
        Dim _Item As NetField
        Try
            _Item = New NetField(pvsName, pveType, pvlSize)
            CType(_Fields.Items, VBA.Collection).Add(_Item)
            Return _Item
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Function

    Public ReadOnly Property DistinctCount() As System.Int32 Implements IIndex.DistinctCount
        Get
            Throw New NotImplementedException("CNetIndex.DistinctCount")
        End Get
    End Property

#Region "Fields Property"
    ''' <summary>
    ''' Because the field is WithEvents, assigning a new object through the Fields setter moves the
    ''' three Handles subscriptions from the old collection to the new one.
    ''' </summary>
    Private WithEvents _Fields As New IndexFields

    Friend Event Index_Field_Append As IIndex.Index_Field_AppendEventHandler
    ''' <summary>
    ''' Each relay adds Me.Name as its first argument. A field-level event from IndexFields
    ''' therefore becomes an index-level event naming the index it belongs to.
    ''' </summary>
    Private Sub ehFieldAppend(ByVal pvoField As IField) Handles _Fields.Field_Append
        'NetIndex incoming event
        Try
            RaiseEvent Index_Field_Append(Me.Name, pvoField)
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    Friend Event Index_Field_Delete As IIndex.Index_Field_DeleteEventHandler
    Private Sub ehFieldDelete(ByVal pvsName As String) Handles _Fields.Field_Delete
        'NetIndex incoming event
        Try
            RaiseEvent Index_Field_Delete(Me.Name, pvsName)
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    Friend Event Index_Field_Rename As IIndex.Index_Field_RenameEventHandler
    Private Sub ehFieldRename(ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String) Handles _Fields.Field_Rename
        'NetIndex incoming event
        Try
            RaiseEvent Index_Field_Rename(Me.Name, pvsOldFieldName, pvsNewFieldName)
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    Public Property Fields() As IFields Implements IIndex.Fields
        Get
            Return Me._Fields
        End Get
        Set(value As IFields)
            ' The value is typed IFields but stored in an IndexFields field, so the implicit
            ' conversion throws InvalidCastException for any other IFields implementation, for
            ' example NetFields.
            _Fields = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Nothing in this class assigns _Foreign after initialization, so this reads False.
    ''' </summary>
    Public ReadOnly Property Foreign() As Boolean Implements IIndex.Foreign
        Get
            Return _Foreign
        End Get
    End Property

    Public Property IgnoreNulls() As Boolean Implements IIndex.IgnoreNulls
        Get
            Return _IgnoreNulls
        End Get
        Set(ByVal pvbIgnoreNulls As Boolean)
            _IgnoreNulls = pvbIgnoreNulls
        End Set
    End Property

    Friend Event Index_Rename As IIndex.Index_RenameEventHandler
    ''' <summary>
    ''' The event is raised before assignment, so handlers that read Name during Index_Rename still
    ''' see the old value. The event also fires when the new name equals the old one.
    ''' </summary>
    Public Property Name() As String Implements IIndex.Name
        Get
            Return _Name
        End Get
        Set(ByVal pvsName As String)
            'Raise event.
            RaiseEvent Index_Rename(_Name, pvsName)
            'Set property.
            _Name = pvsName
        End Set
    End Property

    Public Property Primary() As Boolean Implements IIndex.Primary
        Get
            Return _Primary
        End Get
        Set(ByVal pvbPrimary As Boolean)
            _Primary = pvbPrimary
        End Set
    End Property

#Region "Properties Property"
    Private WithEvents _Properties As New NetProperties
    Public Property Properties() As IProperties Implements IIndex.Properties
        Get
            Return _Properties
        End Get
        Set(value As IProperties)
            _Properties = value
        End Set
    End Property
#End Region

    Public Property Required() As Boolean Implements IIndex.Required
        Get
            Return _Required
        End Get
        Set(ByVal pvbRequired As Boolean)
            _Required = pvbRequired
        End Set
    End Property

    Public Property Unique() As Boolean Implements IIndex.Unique
        Get
            Return _Unique
        End Get
        Set(ByVal pvbUnique As Boolean)
            _Unique = pvbUnique
        End Set
    End Property

    Private _Clustered As Boolean = False
    Private _Foreign As Boolean = False
    ''' <summary>
    ''' IgnoreNulls is the one flag that starts True. Every other flag starts False, and the name
    ''' starts as an empty string.
    ''' </summary>
    Private _IgnoreNulls As Boolean = True
    Private _Name As String = ""
    Private _Primary As Boolean = False
    Private _Required As Boolean = False
    Private _Unique As Boolean = False
End Class
End Namespace
