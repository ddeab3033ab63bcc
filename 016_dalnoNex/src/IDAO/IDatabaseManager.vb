' Declares the internal engine-level contract that opens and compacts databases and brackets work
' between BeginTrans and either CommitTrans or Rollback; unlike DaoShim.IDDatabaseManager, it has
' no CreateDatabase.
Namespace IDAO
''' <summary>
''' Database Manager Interface
''' </summary>
Public Interface IDatabaseManager

    ReadOnly Property Databases() As IDatabases

    ReadOnly Property OpenDatabase(ByVal pvsName As String, Optional ByVal pvbExclusive As Boolean = False, Optional ByVal pvbReadOnly As Boolean = False, Optional ByVal pvsConnect As String = "") As IDatabase

    Sub CompactDatabase(ByVal SrcName As String, ByVal DstName As String, Optional ByVal Locale As String = Nothing, Optional ByVal Options As IDAO_Constants.DatabaseTypeEnum = IDAO_Constants.DatabaseTypeEnum.dbSameAsSourceDb)

    Sub BeginTrans()

    Sub CommitTrans()

    Sub Rollback()
End Interface
End Namespace
