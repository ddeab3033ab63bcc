''' -----------------------------------------------------------------------------
''' <summary>
''' This class is a collection of Database objects. Databases can be referenced
''' by index number or by name.
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Namespace DBM.Jet
''' <summary>
''' AutoDual exposes this collection to COM callers. Early-bound callers depend on member order and
''' signatures.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class JetDatabases
    Implements dalnoNex.IDAO.IDatabases

#Region "Private Member Variables"

    ''' <summary>
    ''' This stays Nothing after the parameterless constructor. In that state Count, Item and
    ''' enumeration all fail, and the failure reaches the caller as a wrapped Exception.
    ''' </summary>
    Private _Databases As gInt8d.DDatabases

#End Region

#Region "Constructor"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Constructor methods for this collection, used when a collection is extracted
    ''' from the database manager. 
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub New()
        Me._Databases = Nothing
    End Sub
    Public Sub New(ByVal pDatabases As gInt8d.DDatabases)
        ' This chains to the parameterless constructor first, so anything initialised there runs
        ' before the collection is stored.
        Me.New()
        Try
            Me._Databases = pDatabases
        Catch Ex As Exception
            Throw New Exception("Error in New(): " & Ex.Message)
        End Try
    End Sub

#End Region

#Region "Property Methods"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Get the number of databases currently in the collection.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property Count() As Integer Implements dalnoNex.IDAO.IDatabases.Count
        Get
            Try
                ' MoveNext in the enumerator reads this same Count on every step, so the two stay
                ' consistent.
                Return Me._Databases.Count
            Catch Ex As Exception
                Throw New Exception("Error in Count() get: " & Ex.Message)
            End Try
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return a specified Database object from the collection, given an index number.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property Item(ByVal pviIndex As Integer) As dalnoNex.IDAO.IDatabase
        Get
            Try
                ' The index goes to the collection unchanged. The enumerator reads this same item
                ' with positions 0 through Count - 1. The Item overloads carry no Implements
                ' clause, so they are reachable only through the class.
                Dim Db As gInt8d.DDataBase = Me._Databases.Item(pviIndex)
                Return New JetDatabase(Db)
            Catch Ex As Exception
                Throw New Exception("Error in Item(Int) get: " & Ex.Message)
            End Try
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return a specified Database object from the collection, given a string value.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property Item(ByVal pvsIndex As String) As dalnoNex.IDAO.IDatabase
        Get
            Try
                ' This is a lookup by name. A name not in the collection surfaces as the wrapped
                ' Exception below.
                Dim Db As gInt8d.DDataBase = Me._Databases.Item(pvsIndex)
                Return New JetDatabase(Db)
            Catch Ex As Exception
                Throw New Exception("Error in Item(String) get: " & Ex.Message)
            End Try
        End Get
    End Property

#End Region

#Region "Public Methods"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Method to add a database to the collection.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub Add(ByVal poDatabase As dalnoNex.IDAO.IDatabase) Implements dalnoNex.IDAO.IDatabases.Add

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Tests for the existence of a database, given a database name.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function Exists(ByVal pvsName As String) As Boolean Implements dalnoNex.IDAO.IDatabases.Exists
        Throw New NotImplementedException("Exists")
    End Function

#End Region

#Region "Enumerator Methods"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Get the Enumerator for the JetDatabases Collection. This function enables
    ''' support of the "For Each" statement.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    <System.Runtime.InteropServices.DispId(-4)> _
    Public Function GetEnumerator() As <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType:="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler,CustomMarshalers,Version=2.0.0.0, Culture=Neutral, PublicKeyToken=b03f5f7f11d50a3a")> System.Collections.IEnumerator Implements dalnoNex.IDAO.IDatabases.GetEnumerator
        Try
            ' DispId -4 is the dispatch id that COM uses for enumeration, and the custom marshaler
            ' turns the returned IEnumerator into a COM IEnumVARIANT. Together they let COM For
            ' Each loops walk this collection. Each call returns a new enumerator positioned
            ' before the first item.
            Return New JetDatabasesEnumerator(Me._Databases)
        Catch Ex As Exception
            Throw New Exception("Error in GetEnumerator(): " & Ex.Message)
        End Try
    End Function

#End Region

End Class
End Namespace
