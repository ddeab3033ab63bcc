' Presents a single belleLia8d.DIndex as an IDAO.IIndex. Each property getter and setter reads or
' writes the same-named member of the wrapped index. Each failure is rethrown as a plain Exception
' whose message names the member and accessor, followed by the underlying message. Child objects
' are not cached: CreateField, Fields and Properties build a new JetField, JetIndexFields or
' JetProperties wrapper around whatever the index returns, on every call. The wrapped index sits
' in a Friend field so JetIndexes.Append can hand it back to the underlying collection.
Option Explicit

Imports System
Imports System.Runtime.InteropServices
Imports belleLia8d
Imports dalnoNex.IDAO

Namespace DBM.Jet
    <ClassInterfaceAttribute(ClassInterfaceType.AutoDual)> _
    Class JetIndex
        Implements dalnoNex.IDAO.IIndex
        ''' <summary>
        ''' Friend so sibling classes such as JetIndexes can unwrap it. It is Nothing after the
        ''' parameterless constructor, and every member then fails inside its Try and reports with
        ''' its own prefix.
        ''' </summary>
        Friend _Index As belleLia8d.DIndex

        Public Sub New()
            _Index = Nothing
        End Sub
        ''' <summary>
        ''' Keeps a reference to the given index. The chained Me.New() runs first, so the field is
        ''' Nothing until the assignment below.
        ''' </summary>
        Public Sub New(ByVal pIndex As belleLia8d.DIndex)
            Me.New()
            Try
                _Index = pIndex
            Catch ex As Exception
                Throw New Exception("Error in New(index): " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Reads and writes go straight to the wrapped index and nothing is cached here, so a
        ''' change made elsewhere on the same DIndex is seen on the next get. The other Boolean and
        ''' String properties below follow the same pattern.
        ''' </summary>
        Public Property Clustered() As Boolean Implements IDAO.IIndex.Clustered
            Get
                Try
                    Clustered = _Index.Clustered
                Catch ex As Exception
                    Throw New Exception("Error in Clustered() get: " & ex.Message)
                End Try
            End Get
            Set(ByVal Value As Boolean)
                Try
                    _Index.Clustered = Value
                Catch ex As Exception
                    Throw New Exception("Error in Clustered() set: " & ex.Message)
                End Try
            End Set
        End Property

        ''' <summary>
        ''' The defaults (a Nothing name, dbTypeNotSet type and size -1) are forwarded as given, so
        ''' omitted arguments reach DIndex.CreateField as those values. The new field is returned
        ''' wrapped in a JetField but is not appended to the index's fields here.
        ''' </summary>
        Public Function CreateField(Optional ByVal pvsName As String = Nothing, _
                                    Optional ByVal pveType As IDAO.IDAO_Constants.DataTypeEnum = IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet, _
                                     Optional ByVal pvlSize As Integer = -1 _
                                     ) As IDAO.IField Implements IDAO.IIndex.CreateField
            Dim pField As belleLia8d.DField
            Dim pJetField As JetField

            Try
                pField = _Index.CreateField(pvsName, pveType, pvlSize)
                pJetField = New JetField(pField)
                CreateField = pJetField
            Catch ex As Exception
                Throw New Exception("Error in CreateField() : " & ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Read-only; the value is fetched from the wrapped index on each get.
        ''' </summary>
        Public ReadOnly Property DistinctCount() As Integer Implements IDAO.IIndex.DistinctCount
            Get
                Try
                    DistinctCount = _Index.DistinctCount
                Catch ex As Exception
                    Throw New Exception("Error in DistinctCount() get: " & ex.Message)
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Each get wraps the index's current field collection in a new JetIndexFields, so two gets
        ''' return distinct wrapper objects.
        ''' </summary>
        Public Property Fields() As IDAO.IFields Implements IDAO.IIndex.Fields
            Get
                Try
                    Fields = New JetIndexFields(_Index.Fields)
                Catch ex As Exception
                    Throw New Exception("Error in Fields() get: " & ex.Message)
                End Try
            End Get
            Set(ByVal Value As IDAO.IFields)
                Throw New NotImplementedException("Fields() set")
            End Set
        End Property

        Friend Event Index_Field_Append As IDAO.IIndex.Index_Field_AppendEventHandler
        Friend Event Index_Field_Delete As IDAO.IIndex.Index_Field_DeleteEventHandler
        Friend Event Index_Field_Rename As IDAO.IIndex.Index_Field_RenameEventHandler

        Public ReadOnly Property Foreign() As Boolean Implements IDAO.IIndex.Foreign
            Get
                Try
                    Foreign = _Index.Foreign
                Catch ex As Exception
                    Throw New Exception("Error in Foreign() get: " & ex.Message)
                End Try
            End Get
        End Property

        Public Property IgnoreNulls() As Boolean Implements IDAO.IIndex.IgnoreNulls
            Get
                Try
                    IgnoreNulls = _Index.IgnoreNulls
                Catch ex As Exception
                    Throw New Exception("Error in IgnoreNulls() get: " & ex.Message)
                End Try
            End Get

            Set(ByVal value As Boolean)
                Try
                    _Index.IgnoreNulls = value
                Catch ex As Exception
                    Throw New Exception("Error in IgnoreNulls() set: " & ex.Message)
                End Try
            End Set
        End Property

        Public Property Name() As String Implements IDAO.IIndex.Name
            Get
                Try
                    Name = _Index.Name
                Catch ex As Exception
                    Throw New Exception("Error in Name() get: " & ex.Message)
                End Try
            End Get
            Set(ByVal Value As String)
                Try
                    _Index.Name = Value
                Catch ex As Exception
                    Throw New Exception("Error in Name() set: " & ex.Message)
                End Try
            End Set
        End Property

        Friend Event Index_Rename As IDAO.IIndex.Index_RenameEventHandler

        Public Property Primary() As Boolean Implements IDAO.IIndex.Primary
            Get
                Try
                    Primary = _Index.Primary
                Catch ex As Exception
                    Throw New Exception("Error in Primary() get: " & ex.Message)
                End Try
            End Get
            Set(ByVal Value As Boolean)
                Try
                    _Index.Primary = Value
                Catch ex As Exception
                    Throw New Exception("Error in Primary() set: " & ex.Message)
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Like Fields, each get produces a new JetProperties wrapper around the index's property
        ''' collection.
        ''' </summary>
        Public Property Properties() As IDAO.IProperties Implements IDAO.IIndex.Properties
            Get
                Try
                    Properties = New JetProperties(_Index.Properties)
                Catch ex As Exception
                    Throw New Exception("Error in Properties() get: " & ex.Message)
                End Try
            End Get
            Set(ByVal Value As IDAO.IProperties)
                Throw New NotImplementedException("Properties() set")
            End Set
        End Property

        Public Property Required() As Boolean Implements IDAO.IIndex.Required
            Get
                Try
                    Required = _Index.Required
                Catch ex As Exception
                    Throw New Exception("Error in Required() get: " & ex.Message)
                End Try
            End Get
            Set(ByVal Value As Boolean)
                Try
                    _Index.Required = Value
                Catch ex As Exception
                    Throw New Exception("Error in Required() set: " & ex.Message)
                End Try
            End Set
        End Property

        Public Property Unique() As Boolean Implements IDAO.IIndex.Unique
            Get
                Try
                    Unique = _Index.Unique
                Catch ex As Exception
                    Throw New Exception("Error in Unique() get: " & ex.Message)
                End Try
            End Get
            Set(ByVal Value As Boolean)
                Try
                    _Index.Unique = Value
                Catch ex As Exception
                    Throw New Exception("Error in Unique() set: " & ex.Message)
                End Try
            End Set
        End Property
    End Class
End Namespace
