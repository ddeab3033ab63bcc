Imports dalnoNex.IDAO


Namespace DaoShim
''' <summary>
''' DAO Database Manager Interface
''' </summary>
<Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> Public Interface IDDatabaseManager
    ''' <summary>
    ''' Schema of databases
    ''' </summary>
    ReadOnly Property Databases() As IDDatabases

    ''' <summary>
    ''' Creates a database catalog
    ''' </summary>
    ''' <param name="pvsName">Name of the database</param>
    ''' <param name="pveLocale">Language for the database</param>
    ''' <param name="pveOptions">Options</param>
    ReadOnly Property CreateDatabase(ByVal pvsName As String, ByVal pveLocale As LanguageConstants.ABX_DB_LANGUAGE_ENUM, Optional ByVal pveOptions As Constants.DatabaseTypeEnum = Constants.DatabaseTypeEnum.dbVersion30) As IDDatabase

    ''' <summary>
    ''' Open a database.
    ''' </summary>
    ''' <param name="pvsName">Name of the database</param>
    ''' <param name="pvbExclusive">True to open this database in exclusive mode.</param>
    ''' <param name="pvbReadOnly">True to open this database in read-only mode; false (default) to open it in read/write mode. If this database is already opened in exclusive mode by another user or process, the Open operation may give a "File already open" error; if this error occurs set pvbReadOnly to False and try again with true as the pvbExclusive argument.</param>
    ''' <param name="pvsConnect">If not specified, an error may occur or a user profile may be used.</param>
    ReadOnly Property OpenDatabase(ByVal pvsName As String, Optional ByVal pvbExclusive As Boolean = False, Optional ByVal pvbReadOnly As Boolean = False, Optional ByVal pvsConnect As String = "") As IDDatabase

    ''' <summary>
    ''' This method takes a snapshot of the data in an existing catalog, uses it to compress the data in a Database-level object, 
    ''' and writes the compressed data into a new or an existing destination catalog. The default characteristics of the source 
    ''' catalog are used for the destination catalog if arguments are omitted.
    ''' </summary>
    ''' <param name="SrcName">The complete name of the source catalog. Include the drive and path as necessary.</param>
    ''' <param name="DstName">The complete name of the destination catalog. Include the drive and path as necessary.</param>
    ''' <param name="Locale">An optional string expression used to specify a locale when creating the target catalog. Use one of the constants </param>
    ''' <param name="Options">The following optional arguments can be in any order and be combined with the + symbol. They are used to specify an option.</param>
    Sub CompactDatabase(ByVal SrcName As String, ByVal DstName As String, Optional ByVal Locale As String = Nothing, Optional ByVal Options As Constants.DatabaseTypeEnum = Constants.DatabaseTypeEnum.dbSameAsSourceDb)

    ''' <summary>
    ''' Start a transaction
    ''' </summary>
    Sub BeginTrans()

    ''' <summary>
    ''' End a transaction, committing the changes
    ''' </summary>
    Sub CommitTrans()

    ''' <summary>
    ''' End a transaction, rolling back the changes
    ''' </summary>
    Sub Rollback()
End Interface
End Namespace
