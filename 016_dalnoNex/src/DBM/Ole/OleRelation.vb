' Holds the description of one relation between a table and a foreign table: its name, both table
' names, attributes, the fields it joins on and extra properties. The constructors chain to the
' parameterless one, so the default values are in place before any setter runs. Renaming raises
' Relation_Rename so a listener can react.
Imports dalnoNex.IDAO.IDAO_Constants

Namespace DBM.Ole
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Friend Class OleRelation
        Implements IDAO.IRelation

        Private _Attributes As Integer = 0
        ''' <summary>
        ''' Typed as OleFields, so the Fields setter needs an OleFields at run time even though it
        ''' accepts any IFields; the same holds for _Properties and OleProperties.
        ''' </summary>
        Private _Fields As New OleFields
        Private _ForeignTable As String = ""
        Private _Name As String = ""
        Private _Properties As New OleProperties
        Private _Table As String = ""

        Public Sub New()
            MyBase.new()
        End Sub

        Public Sub New(ByVal pvsName As String)
            Me.New()
            Name = pvsName
        End Sub

        Public Sub New(ByVal pvsName As String, ByVal pvsTable As String, ByVal pvsForeignTable As String, ByRef proFields As OleFields)
            Me.New
            Name = pvsName
            Table = pvsTable
            ForeignTable = pvsForeignTable
            ' Stores the passed collection itself, so later changes made through the caller's
            ' reference show up in this relation.
            Fields = proFields
        End Sub

        Public Property Attributes() As Integer Implements IDAO.IRelation.Attributes
            Get
                Return _Attributes
            End Get
            Set(ByVal Value As Integer)
                _Attributes = Value
            End Set
        End Property

        Public Function CreateField(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As DataTypeEnum = DataTypeEnum.dbTypeNotSet, Optional ByVal pvlSize As Integer = -1) As IDAO.IField Implements IDAO.IRelation.CreateField
            Dim proField As New OleField
            Try
                ' Builds a detached field from the arguments. It is not added to Fields, so the
                ' caller must append it to keep it in the relation.
                proField = New OleField(pvsName, pveType, pvlSize)
                Return proField
            Catch ex As Exception
                Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Function

        Friend Event Relation_Field_Append As IDAO.IRelation.Relation_Field_AppendEventHandler
        Friend Event Relation_Field_Delete As IDAO.IRelation.Relation_Field_DeleteEventHandler
        Friend Event Relation_Field_Rename As IDAO.IRelation.Relation_Field_RenameEventHandler

        Public Property Fields() As IDAO.IFields Implements IDAO.IRelation.Fields
            Get
                Return _Fields
            End Get
            Set(ByVal Value As IDAO.IFields)
                _Fields = Value
            End Set
        End Property

        Public Property ForeignTable() As String Implements IDAO.IRelation.ForeignTable
            Get
                Return _ForeignTable
            End Get
            Set(ByVal Value As String)
                _ForeignTable = Value
            End Set
        End Property

        Friend Event Relation_Rename As IDAO.IRelation.Relation_RenameEventHandler

        Public Property Name() As String Implements IDAO.IRelation.Name
            Get
                Return _Name
            End Get
            Set(ByVal Value As String)
                ' Raised before the assignment, so handlers still see the old name in the Name
                ' property. No handler can be attached during construction, so the constructors'
                ' Name assignment notifies no one.
                RaiseEvent Relation_Rename(_Name, Value)
                _Name = Value
            End Set
        End Property

        Public Property Properties() As IDAO.IProperties Implements IDAO.IRelation.Properties
            Get
                Return _Properties
            End Get
            Set(ByVal Value As IDAO.IProperties)
                _Properties = Value
            End Set
        End Property

        Public Property Table() As String Implements IDAO.IRelation.Table
            Get
                Return _Table
            End Get
            Set(ByVal Value As String)
                _Table = Value
            End Set
        End Property
    End Class
End Namespace
