''' -----------------------------------------------------------------------------
''' <summary>
''' This class manages all of the databases in the environment. New databases
''' can be created and existing databases can be opened.
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Namespace DBM.Jet
''' <summary>
''' AutoDual generates a dual class interface, so COM callers can reach these members both
''' late-bound and early-bound. Early-bound callers depend on the member order and signatures, so
''' reordering or changing public members changes what they see.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class JetDatabaseManager
    Implements dalnoNex.IDAO.IDatabaseManager

#Region "Private Member Variables"

    ''' <summary>
    ''' This object is created once in the constructor and never reassigned. Every call in this
    ''' class goes to the same underlying manager, so a transaction begun through BeginTrans is the
    ''' one that CommitTrans or Rollback ends.
    ''' </summary>
    Private _DaoDBM As gInt8d.DDatabaseManager

#End Region

#Region "Constructor"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Constructor method used to create this object without arguments.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub New()
        ' The manager is built here rather than on first use, so no member of this class has to
        ' check _DaoDBM for Nothing.
        _DaoDBM = New gInt8d.DDatabaseManager
    End Sub

#End Region

#Region "Transaction Methods"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Begin a transaction.
    ''' </summary>
    ''' <remarks>
    ''' Calling the BeginTrans method means that changes made to data from this point 
    ''' forward, either within the workspace or the current database, can be undone, 
    ''' thereby restoring the data to its condition prior to the BeginTrans method. 
    ''' A transaction ends when you call either the 
    ''' <see cref="IDAO.IDatabaseManager.CommitTrans">CommitTrans</see> method or the 
    ''' <see cref="IDAO.IDatabaseManager.Rollback">Rollback</see> method.
    ''' <para>
    ''' </para>
    ''' Starting a new transaction before completing the previous one automatically 
    ''' commits the previous transaction. Closing a workspace with an open transaction 
    ''' automatically rolls back the open transaction. Terminating an application with 
    ''' an open transaction automatically rolls back the open transaction.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub BeginTrans() Implements dalnoNex.IDAO.IDatabaseManager.BeginTrans
        ' Every wrapper in this class catches any exception and throws a plain Exception whose
        ' message is the method name plus the original message. The original exception is not
        ' attached as InnerException, so callers cannot filter on the underlying COM error type.
        Try
            Me._DaoDBM.BeginTrans()
        Catch Ex As Exception
            Throw New Exception("Error in BeginTrans(): " & Ex.Message)
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Commit a transaction.
    ''' </summary>
    ''' <remarks>
    ''' The CommitTrans method completes a transaction started by the BeginTrans method 
    ''' and saves changes in the transaction back to the disk. An error occurs if no 
    ''' transaction is pending.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub CommitTrans() Implements dalnoNex.IDAO.IDatabaseManager.CommitTrans
        Try
            ' With no pending transaction the underlying call fails, and that failure reaches the
            ' caller as the wrapped Exception below.
            Me._DaoDBM.CommitTrans()
        Catch Ex As Exception
            Throw New Exception("Error in CommitTrans(): " & Ex.Message)
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Roll back a transaction.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub Rollback() Implements dalnoNex.IDAO.IDatabaseManager.Rollback
        Try
            ' Rollback ends the transaction started by BeginTrans, so the same manager must be
            ' used for both calls.
            Me._DaoDBM.Rollback()
        Catch Ex As Exception
            Throw New Exception("Error in Rollback(): " & Ex.Message)
        End Try
    End Sub

#End Region

#Region "Database Methods"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Create a new Microsoft Jet database.
    ''' </summary>
    ''' <remarks>
    ''' The locale and the database options are passed on to the Jet engine.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property CreateDatabase(ByVal pvsName As String, _
        ByVal pveLocale As dalnoNex.IDAO.LanguageConstants.ABX_DB_LANGUAGE_ENUM, _
        Optional ByVal pveOptions As dalnoNex.IDAO.IDAO_Constants.DatabaseTypeEnum = _
            dalnoNex.IDAO.IDAO_Constants.DatabaseTypeEnum.dbVersion30) As dalnoNex.IDAO.IDatabase
        Get
            ' CreateDatabase carries no Implements clause, so callers holding only an
            ' IDatabaseManager reference cannot reach it.
            Try
                Dim DbNew As gInt8d.DDataBase

                ' The name and locale are passed on unchanged. When options are omitted, the new
                ' database is created as dbVersion30.
                DbNew = Me._DaoDBM.CreateDatabase(pvsName, pveLocale, pveOptions)

                ' Each call wraps the new database in a fresh JetDatabase, so two calls never
                ' return the same wrapper object.
                Return New JetDatabase(DbNew)
            Catch Ex As Exception
                Throw New Exception("Error in CreateDatabase() get: " & Ex.Message)
            End Try
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Get the Database collection.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    ''' <example>
    ''' Dim DbsLoop As Database
    ''' <para>
    ''' </para>
    ''' For Each DbsLoop In Dbses.Databases
    ''' <para>
    ''' </para>
    ''' &lt;INSERT CODE&gt;
    ''' <para>
    ''' </para>
    ''' Next DbsLoop
    ''' </example>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property Databases() As dalnoNex.IDAO.IDatabases Implements dalnoNex.IDAO.IDatabaseManager.Databases
        Get
            Try
                Dim DbsTemp As gInt8d.DDatabases

                DbsTemp = Me._DaoDBM.Databases()

                ' Each read builds a new JetDatabases wrapper, so holding one result does not tie
                ' it to later reads.
                Return New JetDatabases(DbsTemp)
            Catch Ex As Exception
                Throw New Exception("Error in Databases() get: " & Ex.Message)
            End Try
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Open a database.
    ''' </summary>
    ''' <remarks>
    ''' This method returns a reference to a Database object. If you don't specify 
    ''' the Connect argument, you can't use the OpenDatabase method to open 
    ''' connections to non-Microsoft Jet databases.
    ''' </remarks>
    ''' <example>
    ''' Set dbsLocal = dbeMain.OpenDatabase ("Northwind.mdb")
    ''' </example>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property OpenDatabase(ByVal pvsName As String, _
        Optional ByVal pvbExclusive As Boolean = False, _
        Optional ByVal pvbReadOnly As Boolean = False, _
        Optional ByVal pvsConnect As String = "") As dalnoNex.IDAO.IDatabase Implements dalnoNex.IDAO.IDatabaseManager.OpenDatabase
        Get
            Try
                Dim DbOpen As gInt8d.DDataBase

                ' With only a name supplied, the database is opened shared, read/write and with an
                ' empty connect string.
                DbOpen = Me._DaoDBM.OpenDatabase(pvsName, pvbExclusive, pvbReadOnly, pvsConnect)

                Return New JetDatabase(DbOpen)
            Catch Ex As Exception
                Throw New Exception("Error in OpenDatabase(): " & Ex.Message)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Locale defaults to vbNullString (Nothing) and Options to dbSameAsSourceDb; both reach the
    ''' engine as given. The source and destination are separate names, and the result is written to
    ''' DstName.
    ''' </summary>
    Public Sub CompactDatabase(ByVal SrcName As String, _
    ByVal DstName As String, _
    Optional ByVal Locale As String = vbNullString, _
    Optional ByVal Options As dalnoNex.IDAO.IDAO_Constants.DatabaseTypeEnum = dalnoNex.IDAO.IDAO_Constants.DatabaseTypeEnum.dbSameAsSourceDb) Implements dalnoNex.IDAO.IDatabaseManager.CompactDatabase
        Try
            Me._DaoDBM.CompactDatabase(SrcName, DstName, Locale, Options)
        Catch Ex As Exception
            Throw New Exception("Error in CompactDatabase(): " & Ex.Message)
        End Try
    End Sub

#End Region

End Class
End Namespace
