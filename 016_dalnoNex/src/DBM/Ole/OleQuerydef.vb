' Stores a query definition's name, SQL text and connect string, along with its own fields and
' properties collections, behind the IQuerydef interface. The values are only held in memory.
' Close does nothing, and Execute, OpenRecordset and ToXml throw, so the SQL is never run through
' this object. CreateProperty only builds a property; adding it to this query's Properties takes a
' separate Append call.
Imports System.Xml

Namespace DBM.Ole
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
    Friend Class OleQuerydef
        Implements IDAO.IQuerydef


#Region "Data Members"
        Private _Connect As String = ""
        Private _DateCreated As Date
        ''' <summary>
        ''' Each instance starts with its own empty Fields and Properties collections. The setters
        ''' can replace them with any IFields or IProperties implementation.
        ''' </summary>
        Private _Fields As OleFields = New OleFields
        Private _LastUpdated As Date
        Private _Name As String = ""
        Private _Properties As OleProperties = New OleProperties
        Private _SQL As String = ""
        ''' <summary>
        ''' Type, DateCreated, LastUpdated and Updatable are read-only and nothing in this class
        ''' assigns them. Type therefore stays -1, both dates keep the default Date value and
        ''' Updatable stays False.
        ''' </summary>
        Private _Type As DAL.Constants.DataTypeEnum = -1
        Private _Updatable As Boolean = False


#End Region

#Region "Constructors"
        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' This constructor sets the field directly, while the two-argument one goes through the
        ''' Name and SQL setters. Both end in the same state, because those setters only assign.
        ''' </summary>
        Public Sub New(pvsName As String)
            Me.New
            Me._Name = pvsName
        End Sub
        Public Sub New(pvsName As String, pvsSQL As String)
            Me.New
            Me.Name = pvsName
            Me.SQL = pvsSQL
        End Sub
#End Region

#Region "Methods"
        Public Overloads Sub Close() Implements IDAO.IQuerydef.Close
        End Sub

        Public Property Connect As String Implements IDAO.IQuerydef.Connect
            Get
                Return Me._Connect
            End Get
            Set(value As String)
                Me._Connect = value
            End Set
        End Property

        ''' <summary>
        ''' The default pvoValue is an empty string, which is not Nothing, so the new property's
        ''' Value becomes an empty string. A passed value is stored as its string form, so 3.5
        ''' becomes "3.5". The property is returned without being attached to Properties.
        ''' </summary>
        Public Overloads Function CreateProperty(Optional pvsName As String = "",
                                                 Optional pveType As IDAO.IDAO_Constants.DataTypeEnum = IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet,
                                                 Optional pvoValue As Object = "",
                                                 Optional pvbDDL As Boolean = False) As IDAO.IProperty Implements IDAO.IQuerydef.CreateProperty
            Try
                Dim var As OleProperty = New OleProperty(pvsName, pveType, pvoValue, pvbDDL)
                Return var
            Catch ex As Exception
                Throw New Exception("Error in CreateProperty: " & ex.Message)
            End Try
        End Function

        Public Overloads ReadOnly Property DateCreated As Date Implements IDAO.IQuerydef.DateCreated
            Get
                Return Me._DateCreated
            End Get
        End Property

        Public Overloads Sub Execute(pvsSource As String, pveOptions As Object) Implements IDAO.IQuerydef.Execute
            ' Always throws NotImplementedException, so callers cannot run SQL through a query
            ' definition.
            Throw New NotImplementedException("CNetQuerydef.Execute")
        End Sub

        Public Overloads Property Fields As IDAO.IFields Implements IDAO.IQuerydef.Fields
            Get
                Return Me._Fields
            End Get
            Set(value As IDAO.IFields)
                Me._Fields = value
            End Set
        End Property

        Public Overloads ReadOnly Property LastUpdated As Date Implements IDAO.IQuerydef.LastUpdated
            Get
                Return Me._LastUpdated
            End Get
        End Property

        Public Overloads Property Name As String Implements IDAO.IQuerydef.Name
            Get
                Return Me._Name
            End Get
            Set(value As String)
                Me._Name = value
            End Set
        End Property

        Public Overloads Function OpenRecordset(psSource As String, peType As Object,
                                                peOptions As Object,
                                                peLockEdits As Object) As IDAO.IRecordset Implements IDAO.IQuerydef.OpenRecordset
            ' Always throws NotSupportedException, whatever arguments are passed.
            Throw New NotSupportedException("QueryDef.OpenRecordset")
        End Function

        Public Overloads Property Properties As IDAO.IProperties Implements IDAO.IQuerydef.Properties
            Get
                Return Me._Properties
            End Get
            Set(value As IDAO.IProperties)
                Me._Properties = value
            End Set
        End Property

        Public Overloads Property SQL As String Implements IDAO.IQuerydef.SQL
            Get
                Return Me._SQL
            End Get
            Set(value As String)
                Me._SQL = value
            End Set
        End Property

        Public Overloads Function ToXml() As XmlDocument Implements IDAO.IQuerydef.ToXml
            Throw New NotImplementedException("ToXml")
        End Function


        ''' <summary>
        ''' This Type uses DAL.Constants.DataTypeEnum, which is a different enum from the
        ''' IDAO_Constants.DataTypeEnum that CreateProperty takes.
        ''' </summary>
        Public Overloads ReadOnly Property Type As DAL.Constants.DataTypeEnum Implements IDAO.IQuerydef.Type
            Get
                Return Me._Type
            End Get
        End Property

        Public Overloads ReadOnly Property Updatable As Boolean Implements IDAO.IQuerydef.Updatable
            Get
                Return Me._Updatable
            End Get
        End Property
#End Region


    End Class
End Namespace
