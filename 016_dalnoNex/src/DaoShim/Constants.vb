' Declares integer enumerations for database kinds, engine options, field types and attributes,
' record-set options and types, and table attributes, and has no code; callers use the values as
' plain integers. Its names and numbers match IDAO.IDAO_Constants except that the IDAO class also
' has RelationAttributeEnum, and since the two are separate types a value passes between them only
' through an integer conversion.
Namespace DaoShim
    Public Class Constants

        Public Enum ABX_DB_TYPE As Integer
            db_MS_Jet = 0
            db_MS_Net = 1
        End Enum

        Public Enum ABX_IDLE_ENUM As Integer
            dbFreeLocks = 1
            dbRefreshCache = 8
        End Enum

        ''' <summary>
        ''' These are single codes, not bit flags: 57 Or 58 gives 59, which is dbImplicitCommitSync,
        ''' so Or-ing two options yields a third.
        ''' </summary>
        Public Enum ABX_SETOPTION_ENUM As Integer
            dbExclusiveAsyncDelay = 60
            dbFlushTransactionTimeout = 66
            dbImplicitCommitSync = 59
            dbLockDelay = 63
            dbLockRetry = 57
            dbMaxBufferSize = 8
            dbMaxLocksPerFile = 62
            dbPageTimeout = 6
            dbRecycleLVs = 65
            dbSharedAsyncDelay = 61
            dbUserCommitSync = 58
        End Enum

        Public Enum DataTypeEnum As Integer
            dbTypeNotSet = -1
            dbBigInt = 16
            dbBinary = 9
            dbBoolean = 1
            dbByte = 2
            dbChar = 18
            dbCurrency = 5
            dbDate = 8
            dbDecimal = 20
            dbDouble = 7
            dbFloat = 21
            dbGUID = 15
            dbInteger = 3
            dbLong = 4
            dbLongBinary = 11
            dbMemo = 12
            dbNumeric = 19
            dbSingle = 6
            dbText = 10
            dbTime = 22
            dbTimeStamp = 23
            dbVarBinary = 17
        End Enum

        Public Enum DatabaseTypeEnum As Integer
            ''' <summary>
            ''' -1 has every bit set, so Or-ing it with dbEncrypt or a version value still gives -1;
            ''' each of the other members is one bit.
            ''' </summary>
            dbSameAsSourceDb = -1
            dbDecrypt = 4
            dbEncrypt = 2
            dbVersion10 = 1
            dbVersion11 = 8
            dbVersion20 = 16
            dbVersion30 = 32
            dbVersion40 = 64
        End Enum

        Public Enum EditModeEnum As Integer
            dbEditNone = 0
            dbEditInProgress = 1
            dbEditAdd = 2
        End Enum

        Public Enum FieldAttributeEnum As Integer
            dbAutoIncrField = 16
            ''' <summary>
            ''' dbDescending and dbFixedField both equal 1, so a stored 1 can't be told apart, and
            ''' converting it back to a name yields only one of them.
            ''' </summary>
            dbDescending = 1
            dbFixedField = 1
            dbHyperlinkField = 32768
            dbSystemField = 8192
            dbUpdatableField = 32
            dbVariableField = 2
        End Enum

        Public Enum LockTypeEnum As Integer
            dbOptimistic = 3
            dbOptimisticBatch = 5
            dbOptimisticValue = 1
            dbPessimistic = 2
        End Enum

        Public Enum ParameterDirectionEnum As Integer
            dbParamInput = 1
            dbParamInputOutput = 3
            dbParamOutput = 2
            dbParamReturnValue = 4
        End Enum

        Public Enum RecordsetOptionEnum As Integer
            ''' <summary>
            ''' Apart from dbNotSet, each member is its own bit, so options combine with Or and are
            ''' tested with And; dbReadOnly Or dbFailOnError gives 132.
            ''' </summary>
            dbNotSet = 0
            dbDenyWrite = 1
            dbDenyRead = 2
            dbReadOnly = 4
            dbAppendOnly = 8
            dbInconsistent = 16
            dbConsistent = 32
            dbSQLPassThrough = 64
            dbFailOnError = 128
            dbForwardOnly = 256
            dbSeeChanges = 512
            dbRunAsync = 1024
            dbExecDirect = 2048
        End Enum

        Public Enum RecordsetTypeEnum As Integer
            dbNotSet = 0
            dbOpenTable = 1
            dbOpenDynaset = 2
            dbOpenSnapshot = 4
            dbOpenForwardOnly = 8
            dbOpenDynamic = 16
        End Enum

        Public Enum TableDefAttributeEnum As Integer
            dbHiddenObject = 1
            ''' <summary>
            ''' In VB &amp;H80000002 is a negative Integer holding the sign bit and the 2 bit, so (x
            ''' And dbSystemObject) &gt; 0 is false even when both are set; compare the And result
            ''' with dbSystemObject itself.
            ''' </summary>
            dbSystemObject = &H80000002
        End Enum

    End Class
End Namespace
