' Compiled only when DAOLIB equals "JET", the JetTabledef class wraps a gInt8d.DTabledef behind
' the dalnoNex.IDAO.ITabledef interface. Scalar properties read and write straight through to the
' wrapped object. The Create and Open methods call the matching method on it and wrap what comes
' back in JetField, JetIndex, JetProperty or JetRecordset. Collection getters wrap the live
' collections in JetFields, JetIndexes or JetProperties. Every member funnels failures into a
' plain Exception whose message starts with the member's name, so callers see one exception type
' whatever went wrong underneath.
#If DAOLIB = "JET" Then

Imports System.Runtime.InteropServices


Namespace DBM.Jet
''' <summary>
''' AutoDual makes COM generate a dual class interface from the public members, so COM clients can
''' bind to them early or late; changing the member order or signatures changes that generated
''' interface.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(ClassInterfaceType.AutoDual)> _
    Class JetTabledef
    Implements dalnoNex.IDAO.ITabledef

    ' //////////////////////////////////////////////////
    ' Variables, Constants, & Enums
    ' //////////////////////////////////////////////////
    Friend _Tabledef As gInt8d.DTabledef

    ' //////////////////////////////////////////////////
    ' Constructor and Destructor
    ' //////////////////////////////////////////////////
    Public Sub New()
        ' A JetTabledef built this way has nothing to forward to, so every later member call fails
        ' inside its With block and comes back as that member's "Error in ..." exception until the
        ' wrapped object is supplied.
        _Tabledef = Nothing
    End Sub

    ''' <summary>
    ''' This is the constructor the wrapper is normally built with: the caller hands over the
    ''' underlying table definition that every member will forward to.
    ''' </summary>
    Public Sub New(ByVal pTabledef As gInt8d.DTabledef)
        ' Runs the parameterless constructor first, so the field is explicitly reset before the
        ' real object is stored.
        Me.New()
        Try
            _Tabledef = pTabledef
        Catch ex As Exception
            ' Only the message text of the caught exception survives; its type, stack trace and
            ' inner exception are dropped because none is passed on. Every other member in the
            ' class follows the same pattern.
            Throw New Exception("Error in New(tabledef): " & ex.Message)
        End Try
    End Sub

    ' //////////////////////////////////////////////////
    ' Properties
    ' //////////////////////////////////////////////////
#Region "Properties"
    ''' <summary>
    ''' Pure pass-through: the integer flags go to and from the wrapped object unchanged, with no
    ''' validation or masking here.
    ''' </summary>
    Public Property Attributes() As Integer Implements dalnoNex.IDAO.ITabledef.Attributes
        Get
            Try
                With _Tabledef
                    Return .Attributes
                End With
            Catch ex As Exception
                Throw New Exception("Error in Attributes() get: " & ex.Message)
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                With _Tabledef
                    .Attributes = value
                End With
            Catch ex As Exception
                Throw New Exception("Error in Attributes() set: " & ex.Message)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The connection string is stored and returned exactly as given; any parsing or checking
    ''' happens in the wrapped object.
    ''' </summary>
    Public Property Connect() As String Implements dalnoNex.IDAO.ITabledef.Connect
        Get
            Try
                With _Tabledef
                    Return .Connect
                End With
            Catch ex As Exception
                Throw New Exception("Error in Connect() get: " & ex.Message)
            End Try
        End Get
        Set(ByVal value As String)
            Try
                With _Tabledef
                    .Connect = value
                End With
            Catch ex As Exception
                Throw New Exception("Error in Connect() set: " & ex.Message)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The optional defaults are forwarded unchanged, so calling CreateField() with no arguments
    ''' passes Nothing, dbTypeNotSet and a size of -1, and the wrapped object decides what those
    ''' mean.
    ''' </summary>
    Public Function CreateField(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As IDAO.IDAO_Constants.DataTypeEnum = IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvlSize As Integer = -1) As dalnoNex.IDAO.IField Implements dalnoNex.IDAO.ITabledef.CreateField
        Try
            Dim daoField As gInt8d.DField

            With _Tabledef
                daoField = .CreateField(pvsName, pveType, pvlSize)
            End With

            ' The wrapper holds whatever the wrapped object returned; this method itself does not
            ' add the field to Fields.
            Return New JetField(daoField)
        Catch ex As Exception
            Throw New Exception("Error in CreateField(): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A name of Nothing is forwarded as-is, and the new index comes back wrapped in a JetIndex.
    ''' </summary>
    Public Function CreateIndex(Optional ByVal pvsName As String = Nothing) As dalnoNex.IDAO.IIndex Implements dalnoNex.IDAO.ITabledef.CreateIndex
        Try
            Dim daoIndex As gInt8d.DIndex

            With _Tabledef
                daoIndex = .CreateIndex(pvsName)
            End With

            Return New JetIndex(DirectCast(daoIndex, gInt8d.DIndex))
        Catch ex As Exception
            Throw New Exception("Error in CreateIndex(): " & ex.Message)
        End Try
    End Function

    Public Function CreateProperty(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As IDAO.IDAO_Constants.DataTypeEnum = IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvoValue As Object = Nothing, Optional ByVal pvbDDL As Boolean = False) As dalnoNex.IDAO.IProperty Implements dalnoNex.IDAO.ITabledef.CreateProperty
        Try
            Dim daoProp As gInt8d.DProperty

            With _Tabledef
                ' The value is handed on as text: an Integer 42 becomes "42", a Boolean True
                ' becomes "True", and Nothing stays Nothing instead of calling ToString on a null
                ' reference.
                daoProp = .CreateProperty(pvsName, pveType, If(pvoValue Is Nothing, Nothing, pvoValue.ToString()), pvbDDL)
                ' Returning from inside the With block is fine; the wrapper is built before
                ' control leaves the Try.
                Return New JetProperty(DirectCast(daoProp, gInt8d.DProperty))
            End With
        Catch ex As Exception
            Throw New Exception("Error in CreateProperty(): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Typed as Object, so callers receive whatever the wrapped object returns and must convert it
    ''' themselves.
    ''' </summary>
    ReadOnly Property DateCreated() As Object Implements dalnoNex.IDAO.ITabledef.DateCreated
        Get
            Try
                With _Tabledef
                    Return .DateCreated
                End With
            Catch ex As Exception
                Throw New Exception("Error in DateCreated() get: " & ex.Message)
            End Try
        End Get
    End Property

    Public Property Fields() As dalnoNex.IDAO.IFields Implements dalnoNex.IDAO.ITabledef.Fields
        Get
            Try
                With _Tabledef
                    ' Each read builds a new JetFields around the current collection, so two reads
                    ' give different wrapper instances; compare their contents, not their
                    ' references.
                    Return New JetFields(.Fields)
                End With
            Catch ex As Exception
                Throw New Exception("Error in Fields() get: " & ex.Message)
            End Try
        End Get
        Set(ByVal value As IDAO.IFields)
            ' The collection can only be changed through the object returned by the getter;
            ' assigning a whole collection always throws.
            Throw New NotImplementedException("Fields() set")
        End Set
    End Property


    ''' <summary>
    ''' These field-change events are declared Friend, so code outside the assembly can attach
    ''' handlers only through the ITabledef interface.
    ''' </summary>
    Friend Event Table_Field_Append As dalnoNex.IDAO.ITabledef.Table_Field_AppendEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Field_Append
    Friend Event Table_Field_Delete As dalnoNex.IDAO.ITabledef.Table_Field_DeleteEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Field_Delete
    Friend Event Table_Field_Rename As dalnoNex.IDAO.ITabledef.Table_Field_RenameEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Field_Rename
    Friend Event Table_Field_Property_Append As dalnoNex.IDAO.ITabledef.Table_Field_Property_AppendEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Field_Property_Append
    Friend Event Table_Field_Property_Delete As dalnoNex.IDAO.ITabledef.Table_Field_Property_DeleteEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Field_Property_Delete

    ''' <summary>
    ''' As with Fields, each read wraps the current Indexes collection in a fresh JetIndexes object.
    ''' </summary>
    Public Property Indexes() As dalnoNex.IDAO.IIndexes Implements dalnoNex.IDAO.ITabledef.Indexes
        Get
            Try
                With _Tabledef
                    Return New JetIndexes(.Indexes)
                End With
            Catch ex As Exception
                Throw New Exception("Error in Indexes() get: " & ex.Message)
            End Try
        End Get
        Set(ByVal value As IDAO.IIndexes)
            Throw New NotImplementedException("Indexes() set")
        End Set
    End Property

    ''' <summary>
    ''' The index events follow the same Friend-plus-interface access rule as the field events
    ''' above.
    ''' </summary>
    Friend Event Table_Index_Append As dalnoNex.IDAO.ITabledef.Table_Index_AppendEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Index_Append
    Friend Event Table_Index_Delete As dalnoNex.IDAO.ITabledef.Table_Index_DeleteEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Index_Delete
    Friend Event Table_Index_Rename As dalnoNex.IDAO.ITabledef.Table_Index_RenameEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Index_Rename
    Friend Event Table_Index_Field_Append As dalnoNex.IDAO.ITabledef.Table_Index_Field_AppendEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Index_Field_Append
    Friend Event Table_Index_Field_Delete As dalnoNex.IDAO.ITabledef.Table_Index_Field_DeleteEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Index_Field_Delete
    Friend Event Table_Index_Field_Rename As dalnoNex.IDAO.ITabledef.Table_Index_Field_RenameEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Index_Field_Rename

    ''' <summary>
    ''' Typed as Object like DateCreated; the value comes through unconverted.
    ''' </summary>
    ReadOnly Property LastUpdated() As Object Implements dalnoNex.IDAO.ITabledef.LastUpdated
        Get
            Try
                With _Tabledef
                    Return .LastUpdated
                End With
            Catch ex As Exception
                Throw New Exception("Error in LastUpdated() get: " & ex.Message)
            End Try
        End Get
    End Property

    Friend Event Table_Rename As dalnoNex.IDAO.ITabledef.Table_RenameEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Rename

    ''' <summary>
    ''' Renames go straight to the wrapped object, and a failure comes back wrapped as "Error in
    ''' Name() set".
    ''' </summary>
    Public Property Name() As String Implements dalnoNex.IDAO.ITabledef.Name
        Get
            Try
                With _Tabledef
                    Return .Name
                End With
            Catch ex As Exception
                Throw New Exception("Error in Name() get: " & ex.Message)
            End Try
        End Get
        Set(ByVal value As String)
            Try
                With _Tabledef
                    .Name = value
                End With
            Catch ex As Exception
                Throw New Exception("Error in Name() set: " & ex.Message)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Both enum arguments default to dbNotSet and are passed on unchanged, so the wrapped object
    ''' chooses the recordset type and options when they are omitted.
    ''' </summary>
    Public Function OpenRecordset(Optional ByVal pveType As dalnoNex.IDAO.IDAO_Constants.RecordsetTypeEnum = dalnoNex.IDAO.IDAO_Constants.RecordsetTypeEnum.dbNotSet, Optional ByVal pveOptions As dalnoNex.IDAO.IDAO_Constants.RecordsetOptionEnum = dalnoNex.IDAO.IDAO_Constants.RecordsetOptionEnum.dbNotSet) As dalnoNex.IDAO.IRecordset Implements dalnoNex.IDAO.ITabledef.OpenRecordset
        Try
            Dim daoRecordset As gInt8d.DRecordset

            With _Tabledef
                daoRecordset = .OpenRecordset(pveType, pveOptions)
            End With

            ' The wrapped object's recordset is returned inside a JetRecordset, so callers only
            ' ever see the IRecordset interface.
            Return New JetRecordset(daoRecordset)
        Catch ex As Exception
            Throw New Exception("Error in OpenRecordset(): " & ex.Message)
        End Try
    End Function

    Public Property Properties() As dalnoNex.IDAO.IProperties Implements dalnoNex.IDAO.ITabledef.Properties
        Get
            Try
                With _Tabledef
                    ' A fresh JetProperties wrapper is built on every read, the same as the Fields
                    ' and Indexes getters.
                    Return New JetProperties(.Properties)
                End With
            Catch ex As Exception
                Throw New Exception("Error in Properties() get: " & ex.Message)
            End Try
        End Get
        Set(ByVal value As IDAO.IProperties)
            ' Individual properties are added through CreateProperty and the returned collection;
            ' assigning a whole collection always throws.
            Throw New NotImplementedException("Properties() set")
        End Set
    End Property

    Friend Event Table_Property_Append As dalnoNex.IDAO.ITabledef.Table_Property_AppendEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Property_Append
    Friend Event Table_Property_Delete As dalnoNex.IDAO.ITabledef.Table_Property_DeleteEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Property_Delete


    ''' <summary>
    ''' The count comes straight from the wrapped object on each read; nothing is cached here.
    ''' </summary>
    ReadOnly Property RecordCount() As Integer Implements dalnoNex.IDAO.ITabledef.RecordCount
        Get
            Try
                With _Tabledef
                    Return .RecordCount
                End With
            Catch ex As Exception
                Throw New Exception("Error in RecordCount() get: " & ex.Message)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Read and written straight through, with failures reported as "Error in SourceTableName()"
    ''' get or set.
    ''' </summary>
    Public Property SourceTableName() As String Implements dalnoNex.IDAO.ITabledef.SourceTableName
        Get
            Try
                With _Tabledef
                    Return .SourceTableName
                End With
            Catch ex As Exception
                Throw New Exception("Error in SourceTableName() get: " & ex.Message)
            End Try
        End Get
        Set(ByVal value As String)
            Try
                With _Tabledef
                    .SourceTableName = value
                End With
            Catch ex As Exception
                Throw New Exception("Error in SourceTableName() set: " & ex.Message)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Read-only here; the answer is whatever the wrapped object reports at the moment of the call.
    ''' </summary>
    ReadOnly Property Updatable() As Boolean Implements dalnoNex.IDAO.ITabledef.Updatable
        Get
            Try
                With _Tabledef
                    Return .Updatable
                End With
            Catch ex As Exception
                Throw New Exception("Error in Updatable() get: " & ex.Message)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The rule text is passed through untouched; it is not parsed or checked before being stored.
    ''' </summary>
    Public Property ValidationRule() As String Implements dalnoNex.IDAO.ITabledef.ValidationRule
        Get
            Try
                With _Tabledef
                    Return .ValidationRule
                End With
            Catch ex As Exception
                Throw New Exception("Error in ValidationRule() get: " & ex.Message)
            End Try
        End Get
        Set(ByVal value As String)
            Try
                With _Tabledef
                    .ValidationRule = value
                End With
            Catch ex As Exception
                Throw New Exception("Error in ValidationRule() set: " & ex.Message)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Stored and returned as given, with no length or content check in this wrapper.
    ''' </summary>
    Public Property ValidationText() As String Implements dalnoNex.IDAO.ITabledef.ValidationText
        Get
            Try
                With _Tabledef
                    Return .ValidationText
                End With
            Catch ex As Exception
                Throw New Exception("Error in ValidationText() get: " & ex.Message)
            End Try
        End Get
        Set(ByVal value As String)
            Try
                With _Tabledef
                    .ValidationText = value
                End With
            Catch ex As Exception
                Throw New Exception("Error in ValidationText() set: " & ex.Message)
            End Try
        End Set
    End Property

#End Region
End Class
End Namespace

#End If
