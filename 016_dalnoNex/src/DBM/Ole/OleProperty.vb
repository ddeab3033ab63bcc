' Holds one named property (name, data type, value and an inherited flag) in plain fields behind
' the IProperty interface. Instances are built either by copying another IProperty or from a name,
' type and value, and the setters store what they are given without checks. OleProperties creates
' these when it appends or loads properties, and it keys each one by its Name at that moment.
Namespace DBM.Ole
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
    Friend Class OleProperty
        Implements IDAO.IProperty

#Region "Data Members"
        ''' <summary>
        ''' Only the constructors set this field: the named constructor fills it from pvbDDL, and
        ''' the Inherited property exposes it read-only.
        ''' </summary>
        Private _Inherited As Boolean = False
        Private _Name As String = String.Empty
        Private _Type As IDAO.IDAO_Constants.DataTypeEnum = IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet
        Private _Value As Object = String.Empty
#End Region

#Region "Constructors"
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Copies all four members from any IProperty, not only another OleProperty. Any failure
        ''' while reading them is rethrown as a plain Exception that carries only the original
        ''' message.
        ''' </summary>
        Public Sub New(pvoProperty As IDAO.IProperty)
            Me.New()
            Try
                Me._Inherited = pvoProperty.Inherited
                Me._Name = pvoProperty.Name
                Me._Type = pvoProperty.Type
                Me._Value = pvoProperty.Value
            Catch ex As Exception
                Throw New Exception("Error in OleProperty.New(iProperty) : " & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Example: New OleProperty("Caption", dbText, 42) gives Name "Caption", Type dbText and
        ''' Value "42" as a string, with Inherited False.
        ''' </summary>
        Public Sub New(ByVal pvsName As String,
                       Optional pveType As IDAO.IDAO_Constants.DataTypeEnum = IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet,
                       Optional pvoValue As Object = Nothing,
                       Optional pvbDDL As Boolean = False)
            Me.New()
            Try
                Me.Name = pvsName
                Me.Type = pveType
                ' Value is always stored as its string form. A missing value leaves Value as an
                ' empty string.
                If pvoValue IsNot Nothing Then Me.Value = pvoValue.ToString
                Me._Inherited = pvbDDL
            Catch ex As Exception
                Throw New Exception("Error in OleProperty.New(): " & ex.Message)
            End Try
        End Sub
#End Region

        ''' <summary>
        ''' Specifies if the property is inherited
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property Inherited As Boolean Implements IDAO.IProperty.Inherited
            Get
                Return Me._Inherited
            End Get
        End Property

        ''' <summary>
        ''' Identifies the Property object.
        ''' </summary>
        ''' <returns></returns>
        Public Property Name As String Implements IDAO.IProperty.Name
            Get
                Return Me._Name
            End Get
            Set(value As String)
                ' Renaming a property that is already in OleProperties leaves its collection key
                ' unchanged, so string lookups still use the old name while Exists matches the new
                ' one.
                Me._Name = value
            End Set
        End Property

        ''' <summary>
        ''' Data type of the Property object
        ''' </summary>
        ''' <returns></returns>
        Public Property Type As IDAO.IDAO_Constants.DataTypeEnum Implements IDAO.IProperty.Type
            Get
                Return Me._Type
            End Get
            Set(value As IDAO.IDAO_Constants.DataTypeEnum)
                Me._Type = value
            End Set
        End Property

        ''' <summary>
        ''' Value of the Property object
        ''' </summary>
        ''' <returns></returns>
        Public Property Value As Object Implements IDAO.IProperty.Value
            Get
                Return Me._Value
            End Get
            Set(value As Object)
                ' Unlike the named constructor, this setter keeps the object as given and does not
                ' convert it to a string.
                Me._Value = value
            End Set
        End Property
    End Class

End Namespace
