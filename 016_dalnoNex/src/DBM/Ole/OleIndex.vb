' Holds the definition of one table index: its name, the flags Clustered, Primary, Unique,
' Required and IgnoreNulls, its fields and its property set. Every member simply stores or returns
' a value, with two exceptions. CreateField builds a new OleField and appends it to the Fields
' object. DistinctCount always throws NotImplementedException.
Imports dalnoNex.IDAO.IDAO_Constants

Namespace DBM.Ole
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class OleIndex
    Implements IDAO.IIndex


    '_____ Interface _____
    Public Property Clustered() As Boolean Implements IDAO.IIndex.Clustered
        Get
            Return mbClustered
        End Get
        Set(ByVal Value As Boolean)
            mbClustered = Value
        End Set
    End Property
    Private mbClustered As Boolean = False
    ''' <summary>
    ''' With the defaults, the name is Nothing, the type is dbTypeNotSet and the size is -1. The
    ''' field is added without a key, so it can be reached by position or by scanning but not by
    ''' name.
    ''' </summary>
    Public Function CreateField(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As IDAO.IDAO_Constants.DataTypeEnum = IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvlSize As Integer = -1) As IDAO.IField Implements IDAO.IIndex.CreateField
        Dim locField As OleField

        Try
            locField = New OleField(pvsName, pveType, pvlSize)
            ' Fields is viewed as a VBA.Collection here, so the object held in Fields must support
            ' that conversion, or the call fails and is rethrown below.
            CType(mcolFields, VBA.Collection).Add(locField)

            Return locField
        Catch oError As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & oError.Message)
        End Try
    End Function
    Public ReadOnly Property DistinctCount() As Integer Implements IDAO.IIndex.DistinctCount
        Get
            Throw New NotImplementedException("CNetIndex.DistinctCount")
        End Get
    End Property
#Region "Index_Field_Append"
    Friend Event Index_Field_Append As IDAO.IIndex.Index_Field_AppendEventHandler
#End Region
#Region "Index_Field_Delete"
    Friend Event Index_Field_Delete As IDAO.IIndex.Index_Field_DeleteEventHandler
#End Region
#Region "Index_Field_Rename"
    Friend Event Index_Field_Rename As IDAO.IIndex.Index_Field_RenameEventHandler
#End Region
#Region "Fields"
    Public Property Fields() As IDAO.IFields Implements IDAO.IIndex.Fields
        Get
            Return mcolFields
        End Get
        Set(ByVal Value As IDAO.IFields)
            mcolFields = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts as a DBM.Any.Fields instance; replacing it through the Fields setter changes where
    ''' CreateField adds its fields.
    ''' </summary>
    Private mcolFields As IDAO.IFields = New DBM.Any.Fields
#End Region
#Region "Foreign"
    Public ReadOnly Property Foreign() As Boolean Implements IDAO.IIndex.Foreign
        Get
            Return mbForeign
        End Get
    End Property
    ''' <summary>
    ''' No member of this class sets it, so Foreign reports False for every OleIndex built here.
    ''' </summary>
    Private mbForeign As Boolean = False
#End Region
#Region "IgnoreNulls"
    Public Property IgnoreNulls() As Boolean Implements IDAO.IIndex.IgnoreNulls
        Get
            Return mbIgnoreNulls
        End Get
        Set(ByVal Value As Boolean)
            mbIgnoreNulls = Value
        End Set
    End Property
    ''' <summary>
    ''' IgnoreNulls is the only flag that starts True; Clustered, Primary, Required and Unique all
    ''' start False.
    ''' </summary>
    Private mbIgnoreNulls As Boolean = True
#End Region
#Region "Index_Rename"
    Friend Event Index_Rename As IDAO.IIndex.Index_RenameEventHandler
#End Region
#Region "Name"
    Public Property Name() As String Implements IDAO.IIndex.Name
        Get
            Return msName
        End Get
        Set(ByVal Value As String)
            msName = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts as an empty string, not Nothing.
    ''' </summary>
    Private msName As String = ""
#End Region
#Region "Primary"
    Public Property Primary() As Boolean Implements IDAO.IIndex.Primary
        Get
            Return mbPrimary
        End Get
        Set(ByVal Value As Boolean)
            mbPrimary = Value
        End Set
    End Property
    Private mbPrimary As Boolean = False
#End Region
#Region "Properties"
    Public Property Properties() As IDAO.IProperties Implements IDAO.IIndex.Properties
        Get
            Return mcolProperties
        End Get
        Set(ByVal Value As IDAO.IProperties)
            mcolProperties = Value
        End Set
    End Property
    ''' <summary>
    ''' Each index gets its own OleProperties instance when it is constructed.
    ''' </summary>
    Private mcolProperties As IDAO.IProperties = New OleProperties
#End Region
#Region "Required"
    Public Property Required() As Boolean Implements IDAO.IIndex.Required
        Get
            Return mbRequired
        End Get
        Set(ByVal Value As Boolean)
            mbRequired = Value
        End Set
    End Property
    Private mbRequired As Boolean = False
#End Region
#Region "Unique"
    Public Property Unique() As Boolean Implements IDAO.IIndex.Unique
        Get
            Return mbUnique
        End Get
        Set(ByVal Value As Boolean)
            mbUnique = Value
        End Set
    End Property
    Private mbUnique As Boolean = False
#End Region

    '_____ Helpers _____
#Region "New"
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal pvsName As String)
        ' Chaining to New() runs the field initializers first, so Name is set on an otherwise
        ' default index.
        Me.New()
        Me.Name = pvsName
    End Sub
#End Region
End Class
End Namespace
